' Copies Google Calendar events into Outlook. For each Google event it looks for an Outlook
' appointment with the same key that has not yet been claimed in this run. If it finds one, it
' rewrites the appointment's subject, busy status, times, time zones, recurrence, location, body,
' reminder and attendees; if not, it inserts a new Outlook entry. Matching uses class arrays read
' here from index 1 to GmCalcnt: gev and gen hold the Google keys and events, and oev and oen hold
' the Outlook keys and entry IDs. The eventdp2 field records which Outlook indexes have been
' claimed, so repeated Google keys land on distinct appointments. A second routine inserts a fixed
' batch of all-day events into a Google calendar.
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Util
Imports DotNetOpenAuth.OAuth2
Imports DotNetOpenAuth.OpenId
Imports IWshRuntimeLibrary
Imports System.Net.WebRequestMethods
Imports Google.Apis.Requests
Imports System.Math
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Security.Permissions
Imports System.Data.Linq


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to 1 when InsertGEntry22 stops on an Outlook COM error; nothing in this file resets it.
    ''' </summary>
    Dim fgty As Integer
    ''' <summary>
    ''' Set to 1 when a Google time zone has no Windows mapping. SyncOutlookEvents then returns at
    ''' once, so every later event in that run is skipped; nothing here resets it.
    ''' </summary>
    Dim except As Integer
    ''' <summary>
    ''' Indexes into oev, stored as strings, of the Outlook appointments already rewritten in the
    ''' current run. Entries are written at position x, so the array must already hold at least as
    ''' many slots as there are updates in one run.
    ''' </summary>
    Dim eventdp2() As String
    ''' <summary>
    ''' Running count of saved appointments; it is never reset here, so it accumulates across calls.
    ''' </summary>
    Dim cnte_ok As Integer

    ''' <summary>
    ''' Each Google event is handled inside its own Try, so a failure is logged and the loop moves
    ''' on. The one exception is a missing time zone mapping, which ends the whole method.
    ''' </summary>
    Sub SyncOutlookEvents()
        Dim x As Integer
        Dim index As Integer
        Dim oitem As Microsoft.Office.Interop.Outlook.AppointmentItem
        Dim eventFIL() As String
        Dim l As Integer
        Dim nxtindex As Integer
        Dim exp As SystemException
        Dim ev5str As Date
        Dim stimezone As String
        Dim onstart As Date
        Dim onend As Date
        Dim rp As Microsoft.Office.Interop.Outlook.RecurrencePattern
        Dim oexp As SystemException
        Dim oexp2 As SystemException
        ' Array.Clear keeps the length but sets every entry to Nothing, so no index counts as
        ' claimed at the start of a run.
        If eventdp2 IsNot Nothing Then
            Array.Clear(eventdp2, 0, eventdp2.Length)
        End If

        ' x counts the claims in eventdp2 over the whole run.
        x = 0
        For i = 1 To GmCalcnt
            Dim ev4str As Date
            Dim ev3str As Date

            Refresh2()

            oitem = Nothing
            Try
                WriteEventErrorLog("Synchronizing Gmail To Outlook Event " & i.ToString & "/" & GmCalcnt.ToString & " " & gev(i))
                ToolStripStatusLabel1.Text = "Synchronizing Gmail To Outlook Event " & i.ToString & "/" & GmCalcnt.ToString
                Refresh2()
                ' An index of -1 means no match. The loop searches oev from nxtindex onward and,
                ' when the hit is already listed in eventdp2, searches again just past it.
                ' Example: the key sits at 3 and 7 in oev and "3" is claimed, so the second pass
                ' starts at 4 and returns 7.
                index = -1
                nxtindex = 0
                Do While True
                    ' A missing or empty key leaves index at -1, so the event is inserted as a new
                    ' Outlook entry.
                    If gev(i) IsNot Nothing And gev(i) <> "" Then
                        index = Array.IndexOf(oev, gev(i), nxtindex)
                    End If
                    If index <> -1 AndAlso eventdp2 IsNot Nothing AndAlso Array.IndexOf(eventdp2, index.ToString) <> -1 Then
                        nxtindex = index + 1
                        index = -1
                    Else
                        Exit Do
                    End If
                Loop
                Try
                    ' Trace output only; an exception, such as one raised when Start is Nothing,
                    ' is ignored.
                    Trace.WriteLine(gen(i).Start.Date)
                Catch exp
                End Try

                eventFIL = {"/full/"}

                ' The Outlook namespace is obtained again for every event before the item lookup.
                ns = ReinitializeCheckOutlook()

                If index <> -1 Then
                    oitem = ns.GetItemFromID(oen(index))  'Retrieve the appointment
                    ' When CheckGmailEventsUpdate returns False, the item is only released and its
                    ' index is not claimed, so a later Google event with the same key can still
                    ' match it.
                    If CheckGmailEventsUpdate(gen(i), oitem) Then
                        ' The claim is recorded before any change is made, so it stays in place
                        ' even if a later step throws.
                        eventdp2(x) = index.ToString
                        x = x + 1
                        ' Any existing pattern is dropped first; a new one is built further down
                        ' only when the Google event has recurrence rules.
                        oitem.ClearRecurrencePattern()
                        If gen(i).Summary IsNot Nothing And gen(i).Summary IsNot Nothing Then
                            oitem.Subject = gen(i).Summary
                            If gen(i).Summary.Contains("bkv") Then
                                Trace.WriteLine("")
                            End If
                        End If
                        ' Only "transparent" maps to free; every other value, Nothing included,
                        ' maps to busy.
                        If gen(i).Transparency = "transparent" Then
                            oitem.BusyStatus = Microsoft.Office.Interop.Outlook.OlBusyStatus.olFree
                        Else
                            oitem.BusyStatus = Microsoft.Office.Interop.Outlook.OlBusyStatus.olBusy
                        End If
                        oitem.Start = Nothing
                        oitem.End = Nothing

                        ' A Date-only start makes the appointment all-day. A DateTime start makes
                        ' it timed, and because that branch is written second it wins if both are
                        ' present.
                        If gen(i).Start IsNot Nothing Then
                            If gen(i).Start.Date IsNot Nothing Then
                                'only date exists so its a all day event

                                oitem.Start = gen(i).Start.Date
                                oitem.AllDayEvent = True
                            End If
                            If gen(i).Start.DateTime IsNot Nothing Then
                                If gen(i).Start.TimeZone IsNot Nothing Then
                                    ' A failed mapping sets except and leaves the whole sync, not
                                    ' just this event.
                                    If IanatoWindows(gen(i).Start.TimeZone, gen(i).Summary) Is Nothing Then
                                        except = 1
                                        Exit Sub
                                    End If
                                    stimezone = IanatoWindows(gen(i).Start.TimeZone, gen(i).Summary)
                                    ' The IANA zone name is mapped by IanatoWindows, and the
                                    ' result is passed to tzs1 to get the value assigned to
                                    ' StartTimeZone.
                                    oitem.StartTimeZone = tzs1(IanatoWindows(gen(i).Start.TimeZone, gen(i).Summary))


                                End If
                                oitem.Start = gen(i).Start.DateTime
                                oitem.AllDayEvent = False
                                ev5str = CType(gen(i).Start.DateTime, DateTime)

                                oitem.Start = ev5str

                                If gen(i).Start.TimeZone IsNot Nothing AndAlso IanatoWindows(gen(i).Start.TimeZone, gen(i).Summary) Is Nothing Then
                                    except = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                        If gen(i).End IsNot Nothing Then
                            ' For an all-day event the end must fall at least one day after the
                            ' start. Example: start and end are both day D, so DateDiff gives 0
                            ' and the end becomes D+1.
                            If gen(i).End.Date IsNot Nothing Then
                                'only date exists so its a all day event
                                ev3str = CType(gen(i).Start.Date, DateTime)
                                ev4str = CType(gen(i).End.Date, DateTime)
                                If DateDiff(DateInterval.Day, ev3str, ev4str) < 1 Then
                                    ev4str = DateAdd(DateInterval.Day, 1, ev3str)
                                End If

                                oitem.End = ev4str
                            End If
                            If gen(i).End.DateTime IsNot Nothing Then

                                ' The end zone is mapped the same way as the start zone, and the
                                ' end time is written whether or not a zone is present.
                                If gen(i).End.TimeZone IsNot Nothing Then
                                    If gen(i).End.TimeZone IsNot Nothing Then

                                        If IanatoWindows(gen(i).End.TimeZone, gen(i).Summary) Is Nothing Then
                                            except = 1
                                            Exit Sub
                                        End If
                                        oitem.EndTimeZone = tzs1(IanatoWindows(gen(i).End.TimeZone, gen(i).Summary))
                                    End If
                                    oitem.End = gen(i).End.DateTime
                                Else
                                    oitem.End = gen(i).End.DateTime
                                End If

                            End If
                        End If
                        onstart = oitem.Start
                        onend = oitem.End
                        ' Location is cleared first, so a location removed in Google is removed in
                        ' Outlook too.
                        oitem.Location = Nothing

                        If gen(i).Location IsNot Nothing Then
                            oitem.Location = gen(i).Location
                        End If

                        ' Only the first recurrence rule is read. The frequency picks the pattern
                        ' type, which is set before the other pattern properties. Interval, count
                        ' and end date are applied only when their helpers return a value.
                        If gen(i).Recurrence IsNot Nothing Then

                            rp = oitem.GetRecurrencePattern 'Dim to bind to Recurrence pattern
                            If GetRecurrenceFreq(gen(i).Recurrence(0)).Contains("DAILY") Then 'Daily

                                rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursDaily

                                If GetRecurrenceInterval(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Interval = GetRecurrenceInterval(gen(i).Recurrence(0))
                                End If
                                If GetRecurrenceCount(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Occurrences = GetRecurrenceCount(gen(i).Recurrence(0))
                                End If
                                ' Comparing with Nothing tests against the default Date, which
                                ' stands for no end date in the rule.
                                If GetRecurrenceUntil(gen(i).Recurrence(0)) <> Nothing Then
                                    rp.PatternEndDate = GetRecurrenceUntil(gen(i).Recurrence(0))
                                End If
                            ElseIf GetRecurrenceFreq(gen(i).Recurrence(0)).Contains("WEEKLY") Then
                                rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursWeekly
                                If GetRecurrenceInterval(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Interval = GetRecurrenceInterval(gen(i).Recurrence(0))
                                End If
                                If GetRecurrenceCount(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Occurrences = GetRecurrenceCount(gen(i).Recurrence(0))
                                End If
                                ' Errors from the day mask are swallowed, so the weekly pattern
                                ' keeps whatever mask Outlook already holds.
                                Try
                                    rp.DayOfWeekMask = GetRecurrenceDOW(gen(i).Recurrence(0))
                                Catch oexp
                                End Try
                                If GetRecurrenceUntil(gen(i).Recurrence(0)) <> Nothing Then
                                    rp.PatternEndDate = GetRecurrenceUntil(gen(i).Recurrence(0))
                                End If
                            ElseIf GetRecurrenceFreq(gen(i).Recurrence(0)).Contains("MONTHLY") Then
                                ' The BYMONTHDAY test is case-sensitive, while BYDAY= is matched
                                ' on the upper-cased rule. BYMONTHDAY gives a fixed day of the
                                ' month; BYDAY gives an nth-weekday pattern whose Instance comes
                                ' from GetRecurrenceDOW2. A rule with neither falls back to plain
                                ' monthly.
                                If gen(i).Recurrence(0).Contains("BYMONTHDAY") Then
                                    rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthly
                                    rp.DayOfMonth = GetRecurrenceDOM(gen(i).Recurrence(0))
                                ElseIf gen(i).Recurrence(0).ToUpper.Contains("BYDAY=") Then
                                    rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthNth
                                    Try
                                        If GetRecurrenceDOW(gen(i).Recurrence(0)) <> Nothing Then

                                            rp.DayOfWeekMask = GetRecurrenceDOW(gen(i).Recurrence(0))
                                        End If
                                    Catch oexp2
                                    End Try
                                    If GetRecurrenceDOW2(gen(i).Recurrence(0)) <> Nothing Then
                                        rp.Instance = GetRecurrenceDOW2(gen(i).Recurrence(0))
                                    End If


                                Else
                                    rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthly
                                End If

                                If GetRecurrenceInterval(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Interval = GetRecurrenceInterval(gen(i).Recurrence(0))
                                End If
                                If GetRecurrenceCount(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Occurrences = GetRecurrenceCount(gen(i).Recurrence(0))
                                End If

                                If GetRecurrenceUntil(gen(i).Recurrence(0)) <> Nothing Then
                                    rp.PatternEndDate = GetRecurrenceUntil(gen(i).Recurrence(0))
                                End If
                            ElseIf GetRecurrenceFreq(gen(i).Recurrence(0)).Contains("YEARLY") Then
                                ' For yearly rules the day and month come from the helpers, and no
                                ' interval is applied.
                                rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursYearly
                                If GetRecurrenceStartDate(gen(i).Recurrence(0)) <> Nothing Then
                                    rp.DayOfMonth = GetRecurrenceStartDate(gen(i).Recurrence(0))
                                End If

                                If GetRecurrenceStartMonth(gen(i).Recurrence(0)) <> Nothing Then
                                    rp.MonthOfYear = GetRecurrenceStartMonth(gen(i).Recurrence(0))
                                End If
                                If GetRecurrenceCount(gen(i).Recurrence(0)) IsNot Nothing Then
                                    rp.Occurrences = GetRecurrenceCount(gen(i).Recurrence(0))
                                End If
                                If GetRecurrenceUntil(gen(i).Recurrence(0)) <> Nothing Then
                                    rp.PatternEndDate = GetRecurrenceUntil(gen(i).Recurrence(0))
                                End If

                            ElseIf GetRecurrenceFreq(gen(i).Recurrence(0)).Contains("NO FREQ") Then
                                ' No pattern type is set here; instead the appointment's start and
                                ' end are overwritten with values taken from the rule text.
                                If GetRecurrenceStart(gen(i).Recurrence(0)) <> Nothing Then
                                    oitem.Start = GetRecurrenceStart(gen(i).Recurrence(0))
                                End If
                                If GetRecurrenceEnd(gen(i).Recurrence(0)) <> Nothing Then
                                    oitem.End = GetRecurrenceEnd(gen(i).Recurrence(0))
                                End If
                            End If

                        End If

                        ' The body is replaced, or cleared when Google has no description.
                        If gen(i).Description IsNot Nothing Then
                            oitem.Body = gen(i).Description
                        Else
                            oitem.Body = Nothing
                        End If


                        ' The reminder stays off unless an override uses the popup method. The
                        ' first popup override wins, and overrides with other methods are ignored.
                        oitem.ReminderSet = False
                        If gen(i).Reminders IsNot Nothing AndAlso gen(i).Reminders.Overrides IsNot Nothing Then
                            For Each remndr In gen(i).Reminders.Overrides
                                If remndr.Method = "popup" Then
                                    oitem.ReminderSet = True
                                    oitem.ReminderMinutesBeforeStart = remndr.Minutes
                                    Exit For
                                End If
                            Next


                        End If


                        ' When the checkbox is checked, the attendee list is left untouched;
                        ' otherwise it is replaced with the Google attendees. Removal runs from
                        ' the last recipient down because the collection is 1-based and re-indexes
                        ' after each Remove.
                        If Not CheckBox18.Checked Then
                            For l = oitem.Recipients.Count To 1 Step -1

                                oitem.Recipients.Remove(l)
                            Next

                            If gen(i).Attendees IsNot Nothing Then
                                For Each attndee In gen(i).Attendees
                                    oitem.Recipients.Add(attndee.Email)
                                Next
                            End If
                        End If
                        ' Saved before counting, so cnte_ok only counts saves that succeeded.
                        oitem.Save()
                        cnte_ok = cnte_ok + 1
                    End If
                    ' The COM reference is released whether or not the item was changed.
                    If oitem IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(oitem) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oitem)
                    oitem = Nothing
                Else
                    ' No unclaimed match was found, so a new Outlook entry is created from the
                    ' Google event.
                    InsertOEntry(gen(i))
                End If

            Catch exp2 As NullReferenceException
                ' Only the message is logged, and the loop continues with the next event.
                WriteEventErrorLog("Error Synchronizing  Event : " & exp2.Message)
            Catch exp3 As System.Runtime.InteropServices.COMException
                WriteEventErrorLog("Error Synchronizing Event : " & exp3.Message & gen(i).Summary)
                ' Outlook errors are recognised by lowercase message text, and extra details are
                ' logged to help diagnose end-before-start and recurrence failures.
                If exp3.Message.ToLower.Contains("the end date you entered occurs before the start date") Then
                    If gen(i).Start.Date IsNot Nothing Then
                        WriteEventErrorLog("GmailStartDate : " & gen(i).Start.Date)
                    End If
                    If gen(i).Start.DateTime IsNot Nothing Then
                        WriteEventErrorLog("GmailStartDate : " & gen(i).Start.DateTime)
                    End If
                    WriteEventErrorLog("OutlookStartDate : " & oitem.Start.ToString)
                End If
                If exp3.Message.ToLower.Contains("the recurrence pattern is not valid") Then
                    WriteEventErrorLog("Recurrence : " & gen(i).Recurrence(0))
                End If

            Catch exp4 As Exception

                WriteEventErrorLog("Error Synchronizing Event : " & exp4.Message)
                ' For time zone failures, the Windows name mapped from the start zone is logged as
                ' well.
                If exp4.Message.ToLower.Contains("unknown time zone") Then
                    WriteEventErrorLog(IanatoWindows(gen(i).Start.TimeZone, gen(i).Summary))
                End If

                If exp4.Message.ToLower.Contains("the end date you entered occurs before the start date") Then
                    If gen(i).Start.Date IsNot Nothing Then
                        WriteEventErrorLog("GmailStartDate : " & gen(i).Start.Date)
                    End If
                    If gen(i).Start.DateTime IsNot Nothing Then
                        WriteEventErrorLog("GmailStartDate : " & gen(i).Start.DateTime)
                    End If
                    WriteEventErrorLog("OutlookStartDate : " & oitem.Start.ToString)
                End If
                If exp4.Message.ToLower.Contains("the recurrence pattern is not valid") Then
                    WriteEventErrorLog("Recurrence : " & gen(i).Recurrence(0))
                End If

            End Try


        Next
        ' This separator marks the end of a run in the log; it is not written when the method
        ' returns early on a missing time zone mapping.
        WriteEventErrorLog("__________________________________________________________________________________________")

    End Sub
    ''' <summary>
    ''' Creates 10001 all-day events, named Subject0 through Subject10000, in the calendar etry.Id
    ''' through serv1. Each one starts today and ends tomorrow, with the dates written as yyyy-MM-dd
    ''' strings as Google uses for all-day events.
    ''' </summary>
    Sub InsertGEntry22()
        For i = 0 To 10000
            Try
                Dim newev As New [Event]


                newev.Summary = "Subject" & i.ToString
                Dim edt1 As New EventDateTime
                edt1.Date = Now.ToString("yyyy-MM-dd")
                newev.Start = edt1
                Dim edt2 As New EventDateTime

                edt2.Date = Now.AddDays(1).ToString("yyyy-MM-dd")
                newev.End = edt2
                Dim evs As [Event]

                Try
                    ' Fetch runs the insert request and waits for the result before the next
                    ' iteration.
                    evs = serv1.Events.Insert(newev, etry.Id).Fetch()
                    Trace.WriteLine(" inserted  in Gmail Event" & newev.Summary)
                Catch exp As System.Runtime.InteropServices.COMException
                    ' A COM error marks fgty and stops the whole batch; events already inserted
                    ' are left in place.
                    fgty = 1
                    serv1.Events.Delete(etry.Id, newev.Id).Fetch()
                    WriteEventErrorLog("Cant Change Outlook id " & exp.Message)
                    Exit Sub

                Catch exp As Google.GoogleApiRequestException
                    ' A rejected request is logged with the event's subject, then skipped through
                    ' labl so the batch carries on.
                    WriteEventErrorLog("Cant Sync Event " & exp.Message & newev.Summary)
                    GoTo labl

                End Try


            Catch exp As NullReferenceException

                ' A NullReferenceException from anywhere in the iteration is logged and the loop
                ' continues.
                WriteEventErrorLog("Cant Sync Event " & exp.Message)
            Catch exp As System.Runtime.InteropServices.COMException
                fgty = 1
                WriteEventErrorLog("Cant Change Outlook id " & exp.Message)
                Exit Sub
            End Try
' The label sits at the end of the loop body, so jumping to it simply moves on to the next i.
labl:
        Next


    End Sub

End Class
