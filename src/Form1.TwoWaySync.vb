' Reconciles Outlook appointments with the events of one Google calendar after both sides have
' been loaded into Form1's shared arrays. Each Outlook item is paired with a Google event through
' a shared id, and the side with the later modification time overwrites the other field by field,
' including recurrence, reminders and attendees. Outlook items without a partner, and then Google
' events without a partner, are inserted on the other side or deleted, depending on whether they
' changed since the last sync time and on the two-way checkbox. Progress goes to the status strip
' and failures to the event error log, while cnte_ok and cnte_mfd collect counts. An Outlook or
' Google time zone that cannot be mapped sets except to 1 and ends the whole pass early.
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Util
Imports System.Diagnostics
Imports Microsoft.Office.Interop.Outlook


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks the Outlook appointments by index from 0 to OuCalcnt-1 and then the Google events by
    ''' index from 1 to GmCalcnt. oev and oen are read at the Outlook index, and gev and gen at the
    ''' Google index, so each pair must be filled in step before the call. ReinitializeCheckOutlook
    ''' must yield a namespace that resolves the stored entry ids, and Lstsynctime must parse as a
    ''' date for the delete-or-insert decisions to run.
    ''' </summary>
    Sub SyncLstMdfd()

        ' a counts the pairs already synchronized in either direction during this pass. It is the
        ' next free slot in eventdp1 or eventdp2 and also the search length for the duplicate
        ' check.
        Dim a As Integer
        a = 0
        ' Both tracking arrays are reused across passes, so their old contents are wiped. An array
        ' that was never allocated is skipped here, and a Nothing eventdp1 also stops the pairing
        ' search after its first lookup.
        If eventdp1 IsNot Nothing Then
            Array.Clear(eventdp1, 0, eventdp1.Length) 'clear array
        End If
        If eventdp2 IsNot Nothing Then
            Array.Clear(eventdp2, 0, eventdp2.Length) 'clear array
        End If
        Dim a1x As Integer
        Dim id1 As Integer = 0
        a1x = id1 'just start counter
        Dim e As Microsoft.Office.Interop.Outlook.AppointmentItem
        ' Each iteration is wrapped in its own Try. A COM failure while fetching or processing one
        ' appointment is logged, and the loop moves on to the next index.
        For a1x = id1 To OuCalcnt - 1
            Try
                Dim ieg As Integer = -1
                Dim ieg1 As Integer = 0
                Dim holdr As System.DateTime
                ieg1 = 0
                ' Finds the Google index whose id equals this appointment's id, moving the search
                ' start past candidates that must not be used. These are Google events already
                ' pushed from Outlook in this pass, listed in eventdp1, and Google ids containing
                ' an underscore with no recurrence while the Outlook item recurs. Example: gev
                ' holds the same id at 0 and 2, and 0 is already in eventdp1. The first hit is 0,
                ' ieg1 becomes 1, and the next search stops at 2.
                Do
                    ' An empty or Nothing Outlook id leaves ieg at -1, so the item is treated as
                    ' having no Google partner.
                    If Not oev(a1x) Is Nothing And oev(a1x) <> "" Then
                        ieg = Array.IndexOf(gev, oev(a1x), ieg1)
                    End If
                    ' The namespace is reacquired and the appointment re-resolved from its stored
                    ' entry id on every pass through this loop. This way e reflects the current
                    ' Outlook item before its IsRecurring flag is tested.
                    ns = ReinitializeCheckOutlook()
                    e = DirectCast(ns.GetItemFromID(oen(a1x)), Microsoft.Office.Interop.Outlook.AppointmentItem)
                    If ieg = -1 OrElse eventdp1 Is Nothing Then Exit Do
                    ' Only the first a slots are searched. Cleared slots read 0 and would
                    ' otherwise falsely match Google index 0.
                    If Array.IndexOf(eventdp1, ieg, 0, a) <> -1 Then
                        ieg1 = ieg + 1
                        ieg = -1
                    Else
                        ' This candidate is skipped when its Google id has an underscore, the
                        ' event has no Recurrence, and the Outlook item is recurring. That keeps a
                        ' recurring Outlook series from being paired with a Google event of that
                        ' shape.
                        If gen(ieg).Id.Contains("_") AndAlso gen(ieg).Recurrence Is Nothing AndAlso e.IsRecurring = True Then
                            ieg1 = ieg + 1
                            ieg = -1
                        Else
                            Exit Do
                        End If
                    End If
                Loop
                ' A value other than -1 means a Google partner was found. Both sides exist, and
                ' only the direction of the copy remains to be chosen.
                If ieg <> -1 Then
                    Try
                        ' When Updated does not parse, holdr falls back to the current time. The
                        ' Outlook-to-Google branch is then taken only if Outlook reports a
                        ' modification later than now; otherwise the Google copy wins.
                        holdr = System.DateTime.Parse(gen(ieg).Updated)
                    Catch ex As System.SystemException
                        holdr = Now()
                    End Try
                    Trace.WriteLine("******************************** " & e.LastModificationTime.ToString & " ------------- " & gen(ieg).Updated.ToString)
                    ' Nothing is written on either side unless CheckGmailEventsUpdate reports that
                    ' the pair differs. Equal pairs are neither changed nor recorded in eventdp1
                    ' or eventdp2.
                    If CheckGmailEventsUpdate(gen(ieg), e) Then 'check if gmail event different than outlook event   
                        ' A strictly later Outlook modification sends Outlook's data to Google; an
                        ' equal or earlier time falls to the Else branch, where Google's data
                        ' overwrites the appointment. Example: Outlook modified at 10:05 and
                        ' Google updated at 10:00, so Outlook wins. With both at 10:00, Google
                        ' wins.
                        If e.LastModificationTime > holdr Then
                            ToolStripStatusLabel1.Text = "Synchronizing Outlook To Gmail Event (Last Modified) " & (a1x + 1).ToString + "/" + OuCalcnt.ToString
                            Refresh2()
                            ' The Google index is recorded before the update is sent. Later
                            ' Outlook items with the same id are then not paired with this event
                            ' again, whether or not the update succeeds.
                            eventdp1(a) = ieg
                            a = a + 1

                            gen(ieg).Summary = e.Subject
                            ' Only olBusy maps to opaque. Free, tentative and out-of-office all
                            ' become transparent on Google.
                            If e.BusyStatus = Microsoft.Office.Interop.Outlook.OlBusyStatus.olBusy Then
                                gen(ieg).Transparency = "opaque"
                            Else
                                gen(ieg).Transparency = "transparent"
                            End If
                            ' Any existing Google recurrence is dropped first. A rule is present
                            ' afterwards only if the Outlook item recurs and its type matches one
                            ' of the branches below.
                            If Not gen(ieg).Recurrence Is Nothing Then
                                gen(ieg).Recurrence.Clear()
                                gen(ieg).Recurrence = Nothing
                            End If
                            ' All-day items send date-only values taken from Outlook's start and
                            ' end dates in yyyy-MM-dd form, with no time zone attached.
                            If e.AllDayEvent Then
                                Dim sdt As New EventDateTime
                                sdt.Date = e.Start.ToString("yyyy-MM-dd")
                                gen(ieg).Start = sdt
                                Dim sdt1 As New EventDateTime
                                sdt1.Date = e.End.ToString("yyyy-MM-dd")
                                gen(ieg).End = sdt1
                            Else
                                ' Timed items send a formatted local date-time together with an
                                ' IANA zone name derived from the Outlook start and end time
                                ' zones.
                                Dim sdt As New EventDateTime
                                Dim sdt1 As New EventDateTime
                                sdt.DateTime = CusDateFormat1(e.Start)
                                sdt.TimeZone = WindowstoIana(e.StartTimeZone.ID, e.Subject)
                                ' The offset suffix is added only when the event's zone, mapped
                                ' back to a Windows id, differs from the calendar's own zone in
                                ' etry.TimeZone. Events in the calendar's zone keep an offset-free
                                ' local time.
                                If sdt.TimeZone IsNot Nothing Then
                                    If IanatoWindows(etry.TimeZone, e.Subject) <> IanatoWindows(sdt.TimeZone, e.Subject) Then
                                        ' The offset is the machine's offset at the event's own
                                        ' date, e.g. "+02:00" for a summer date.
                                        sdt.DateTime = CusDateFormat1(e.Start) + New DateTimeOffset(e.Start).ToString("zzz")
                                    End If
                                End If
                                ' An Outlook zone with no IANA mapping sets except to 1 and leaves
                                ' the whole method. Later appointments and the Google-only pass
                                ' are then not processed in this call.
                                If WindowstoIana(e.StartTimeZone.ID, e.Subject) Is Nothing Then
                                    except = 1
                                    Exit Sub
                                End If
                                ' TimeZone is assigned again from the same mapping, which is now
                                ' known to be non-Nothing.
                                sdt.TimeZone = WindowstoIana(e.StartTimeZone.ID, e.Subject)
                                gen(ieg).Start = sdt
                                sdt1.DateTime = CusDateFormat1(e.End)
                                sdt1.TimeZone = WindowstoIana(e.EndTimeZone.ID, e.Subject)
                                ' The end time gets the same comparison against the calendar's
                                ' zone as the start.
                                If sdt1.TimeZone IsNot Nothing Then
                                    If IanatoWindows(etry.TimeZone, e.Subject) <> IanatoWindows(sdt1.TimeZone, e.Subject) Then
                                        sdt1.DateTime = CusDateFormat1(e.End) + New DateTimeOffset(e.End).ToString("zzz")
                                    End If
                                End If
                                ' The same rule applies to the end zone. gen(ieg).Start has
                                ' already been replaced at this point, but nothing has been sent
                                ' to Google yet.
                                If WindowstoIana(e.EndTimeZone.ID, e.Subject) Is Nothing Then
                                    except = 1
                                    Exit Sub
                                End If
                                gen(ieg).End = sdt1
                            End If
                            ' Location and Description are reset from Outlook every time, so an
                            ' empty Outlook field clears the Google one instead of keeping the old
                            ' value.
                            gen(ieg).Location = Nothing
                            If e.Location IsNot Nothing Then
                                gen(ieg).Location = e.Location
                            End If
                            If e.Body IsNot Nothing Then
                                gen(ieg).Description = e.Body
                            Else
                                gen(ieg).Description = Nothing
                            End If
                            ' Each supported Outlook recurrence type is translated into a single
                            ' RRULE string. A type matched by no branch leaves the Google event
                            ' without recurrence, because it was cleared above.
                            If e.IsRecurring Then
                                If e.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursDaily Then 'type daily
                                    Dim datecl As String
                                    Dim dateclr As String
                                    ' datecl is the start date as yyyyMMdd built by hand, with
                                    ' month and day below 10 padded by a leading zero. For
                                    ' example, month 7 and day 4 give the year followed by 0704.
                                    datecl = e.Start.Year.ToString()

                                    If e.Start.Month < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Month.ToString()

                                    If e.Start.Day < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Day.ToString()
                                    ' The DTSTART and DTEND lines built here only reach the trace
                                    ' output. rstart is set to Nothing before the rule is written,
                                    ' and & treats Nothing as an empty string, so the stored text
                                    ' starts with RRULE.
                                    Dim rstart = "DTSTART;VALUE=DATE:" & datecl & vbCrLf
                                    If e.End <> Nothing Then
                                        dateclr = e.End.Year.ToString()
                                        If e.End.Month < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Month.ToString()

                                        If e.End.Day < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Day.ToString()
                                        rstart = rstart & "DTEND;VALUE=DATE:" & dateclr & vbCrLf
                                    End If
                                    ' newdate stays empty when PatternEndDate is the default date.
                                    ' Otherwise it is the pattern's last date as yyyyMMdd, and for
                                    ' timed events that value is replaced with a UTC date-time.
                                    Dim newdate As String = ""
                                    If e.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                        newdate = e.GetRecurrencePattern.PatternEndDate.Year.ToString()
                                        If e.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Month.ToString()

                                        If e.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Day.ToString()
                                        ' For timed events UNTIL is written as a UTC instant. The
                                        ' pattern's last date is joined with the appointment's
                                        ' local end time and shifted by the gap between EndUTC and
                                        ' End. Example: End 18:00 and EndUTC 16:00 on the same day
                                        ' give tsp3 of minus two hours, so UNTIL is that last date
                                        ' at 160000Z.
                                        If e.AllDayEvent = False Then
                                            Dim tsp As System.TimeSpan
                                            Dim tsp1 As System.TimeSpan
                                            Dim tsp2 As System.TimeSpan
                                            Dim tsp3 As System.TimeSpan
                                            Dim sumdate As System.DateTime
                                            Dim sumdate1 As System.DateTime = e.GetRecurrencePattern.PatternEndDate
                                            tsp = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)

                                            sumdate1 = sumdate1.Date + tsp

                                            tsp2 = New TimeSpan(e.EndUTC.Hour, e.EndUTC.Minute, e.EndUTC.Second)
                                            tsp1 = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)
                                            ' The date difference covers a UTC end that falls on
                                            ' another calendar day. Example: End 01:00 and EndUTC
                                            ' 23:00 the day before give 22 hours from the times
                                            ' and minus one day from the dates, so tsp3 is minus
                                            ' two hours.
                                            tsp3 = tsp2 - tsp1 + (e.EndUTC.Date - e.End.Date)

                                            sumdate = sumdate1 + tsp3
                                            ' T and Z are not .NET format specifiers and are
                                            ' copied literally. The result is eight date digits,
                                            ' T, six time digits and Z, the basic iCalendar UTC
                                            ' form.
                                            newdate = sumdate.ToString("yyyyMMddTHHmmssZ")
                                        End If
                                    End If
                                    Trace.WriteLine(rstart)
                                    rstart = Nothing
                                    Dim rpt = e.GetRecurrencePattern
                                    ' The daily rule reads RRULE:FREQ=DAILY;INTERVAL=n, and
                                    ' ;UNTIL=newdate is appended only when the pattern has an end
                                    ' date. No trailing separator is written.
                                    rstart = rstart & "RRULE:FREQ=DAILY"
                                    rstart = rstart & ";INTERVAL=" & e.GetRecurrencePattern.Interval.ToString
                                    If e.GetRecurrencePattern.NoEndDate = False Then
                                        rstart = rstart & ";UNTIL=" & newdate & ""
                                    End If

                                    If gen(ieg).Recurrence Is Nothing Then
                                        gen(ieg).Recurrence = New List(Of String)()
                                    End If
                                    gen(ieg).Recurrence.Add(rstart)
                                ElseIf e.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursWeekly Then
                                    ' The weekly branch repeats the daily date and UNTIL handling;
                                    ' only the RRULE text differs.
                                    Dim datecl As String
                                    Dim dateclr As String
                                    datecl = e.Start.Year.ToString()

                                    If e.Start.Month < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Month.ToString()

                                    If e.Start.Day < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Day.ToString()
                                    Dim rstart = "DTSTART;VALUE=DATE:" & datecl & vbCrLf

                                    If e.End <> Nothing Then
                                        dateclr = e.End.Year.ToString()
                                        If e.End.Month < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Month.ToString()

                                        If e.End.Day < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Day.ToString()
                                        rstart = rstart & "DTEND;VALUE=DATE:" & dateclr & vbCrLf
                                    End If

                                    Dim newdate As String = ""
                                    If e.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                        newdate = e.GetRecurrencePattern.PatternEndDate.Year.ToString()
                                        If e.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Month.ToString()

                                        If e.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Day.ToString()
                                        If e.AllDayEvent = False Then
                                            Dim tsp As System.TimeSpan
                                            Dim tsp1 As System.TimeSpan
                                            Dim tsp2 As System.TimeSpan
                                            Dim tsp3 As System.TimeSpan
                                            Dim sumdate As System.DateTime
                                            Dim sumdate1 As System.DateTime = e.GetRecurrencePattern.PatternEndDate
                                            tsp = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)

                                            sumdate1 = sumdate1.Date + tsp

                                            tsp2 = New TimeSpan(e.EndUTC.Hour, e.EndUTC.Minute, e.EndUTC.Second)
                                            tsp1 = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)
                                            tsp3 = tsp2 - tsp1 + (e.EndUTC.Date - e.End.Date)
                                            sumdate = sumdate1 + tsp3
                                            newdate = sumdate.ToString("yyyyMMddTHHmmssZ")
                                        End If
                                    End If
                                    Trace.WriteLine(rstart)
                                    rstart = Nothing
                                    Dim rpt = e.GetRecurrencePattern
                                    ' Each weekly part is followed by a semicolon, giving for
                                    ' example RRULE:FREQ=WEEKLY;INTERVAL=2;UNTIL=...;BYDAY= and
                                    ' then the weekday list.
                                    rstart = rstart & "RRULE:FREQ=WEEKLY;"
                                    rstart = rstart & "INTERVAL=" & e.GetRecurrencePattern.Interval.ToString & ";"


                                    If e.GetRecurrencePattern.NoEndDate = False Then
                                        rstart = rstart & "UNTIL=" & newdate & ";"
                                    End If
                                    ' The weekday list comes from the Outlook DayOfWeekMask via
                                    ' getoutlookDaysmask; BYDAY is last, so no separator follows
                                    ' it.
                                    rstart = rstart & "BYDAY=" & getoutlookDaysmask(e.GetRecurrencePattern.DayOfWeekMask)
                                    If gen(ieg).Recurrence Is Nothing Then
                                        gen(ieg).Recurrence = New List(Of String)()
                                    End If
                                    gen(ieg).Recurrence.Add(rstart)
                                ElseIf e.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthly Or e.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthNth Then
                                    Dim datecl As String
                                    Dim dateclr As String
                                    datecl = e.Start.Year.ToString()

                                    If e.Start.Month < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Month.ToString()

                                    If e.Start.Day < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Day.ToString()
                                    Dim rstart = "DTSTART;VALUE=DATE:" & datecl & vbCrLf

                                    If e.End <> Nothing Then
                                        dateclr = e.End.Year.ToString()
                                        If e.End.Month < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Month.ToString()

                                        If e.End.Day < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Day.ToString()
                                        rstart = rstart & "DTEND;VALUE=DATE:" & dateclr & vbCrLf
                                    End If


                                    Dim newdate As String = ""
                                    If e.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                        newdate = e.GetRecurrencePattern.PatternEndDate.Year.ToString()
                                        If e.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Month.ToString()

                                        If e.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Day.ToString()
                                        If e.AllDayEvent = False Then
                                            Dim tsp As System.TimeSpan
                                            Dim tsp1 As System.TimeSpan
                                            Dim tsp2 As System.TimeSpan
                                            Dim tsp3 As System.TimeSpan
                                            Dim sumdate As System.DateTime
                                            Dim sumdate1 As System.DateTime = e.GetRecurrencePattern.PatternEndDate
                                            tsp = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)

                                            sumdate1 = sumdate1.Date + tsp

                                            tsp2 = New TimeSpan(e.EndUTC.Hour, e.EndUTC.Minute, e.EndUTC.Second)
                                            tsp1 = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)
                                            tsp3 = tsp2 - tsp1 + (e.EndUTC.Date - e.End.Date)
                                            sumdate = sumdate1 + tsp3
                                            newdate = sumdate.ToString("yyyyMMddTHHmmssZ")
                                        End If
                                    End If
                                    Trace.WriteLine(rstart)
                                    rstart = Nothing
                                    Dim rpt = e.GetRecurrencePattern
                                    rstart = rstart & "RRULE:FREQ=MONTHLY;"
                                    rstart = rstart & "INTERVAL=" & e.GetRecurrencePattern.Interval.ToString & ";"
                                    If e.GetRecurrencePattern.NoEndDate = False Then
                                        rstart = rstart & "UNTIL=" & newdate & ";"
                                    End If
                                    ' A nonzero Instance selects the nth-weekday form.
                                    ' DayOfWeekMask uses Outlook's bit values, Sunday 1 up to
                                    ' Saturday 64. So 65 is Saturday plus Sunday, 62 is Monday to
                                    ' Friday, and 127 is every day; these groups become a BYDAY
                                    ' list narrowed with BYSETPOS.
                                    If e.GetRecurrencePattern.Instance <> 0 Then
                                        If e.GetRecurrencePattern.DayOfWeekMask = 65 Then
                                            ' Instance 5 means the last such day in Outlook and is
                                            ' written as BYSETPOS=-1; values 1 to 4 are copied
                                            ' unchanged. For example, Instance 2 with mask 62
                                            ' gives the second weekday of the month.
                                            If e.GetRecurrencePattern.Instance <> 5 Then
                                                rstart = rstart & "BYDAY=SA,SU;BYSETPOS=" & e.GetRecurrencePattern.Instance.ToString
                                            Else
                                                rstart = rstart & "BYDAY=SA,SU;BYSETPOS=-1"
                                            End If
                                        ElseIf e.GetRecurrencePattern.DayOfWeekMask = 62 Then
                                            If e.GetRecurrencePattern.Instance <> 5 Then
                                                rstart = rstart & "BYDAY=MO,TU,WE,TH,FR;BYSETPOS=" & e.GetRecurrencePattern.Instance.ToString
                                            Else
                                                rstart = rstart & "BYDAY=MO,TU,WE,TH,FR;BYSETPOS=-1"
                                            End If
                                        ElseIf e.GetRecurrencePattern.DayOfWeekMask = 127 Then
                                            If e.GetRecurrencePattern.Instance <> 5 Then
                                                rstart = rstart & "BYDAY=MO,TU,WE,TH,FR,SA,SU;BYSETPOS=" & e.GetRecurrencePattern.Instance.ToString
                                            Else
                                                rstart = rstart & "BYDAY=MO,TU,WE,TH,FR,SA,SU;BYSETPOS=-1"
                                            End If
                                        Else
                                            ' Any other mask is written as the instance number, or
                                            ' -1 for instance 5, placed directly in front of the
                                            ' day text from getoutlookDaysmask. This gives an
                                            ' ordinal BYDAY entry.
                                            rstart = rstart & "BYDAY=" & If(e.GetRecurrencePattern.Instance = 5, "-1", e.GetRecurrencePattern.Instance.ToString) & getoutlookDaysmask(e.GetRecurrencePattern.DayOfWeekMask)
                                        End If

                                    End If

                                    ' A nonzero DayOfMonth appends BYMONTHDAY with that number;
                                    ' for example, 15 gives BYMONTHDAY=15.
                                    If e.GetRecurrencePattern.DayOfMonth <> 0 Then
                                        rstart = rstart & "BYMONTHDAY=" & e.GetRecurrencePattern.DayOfMonth.ToString
                                    End If
                                    If gen(ieg).Recurrence Is Nothing Then
                                        gen(ieg).Recurrence = New List(Of String)()
                                    End If
                                    gen(ieg).Recurrence.Add(rstart)

                                ElseIf e.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursYearly Then
                                    ' The yearly branch uses the same start, end and UNTIL
                                    ' handling as the other recurrence types.
                                    Dim datecl As String
                                    Dim dateclr As String
                                    datecl = e.Start.Year.ToString()

                                    If e.Start.Month < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Month.ToString()

                                    If e.Start.Day < 10 Then
                                        datecl = datecl + "0"
                                    End If
                                    datecl = datecl + e.Start.Day.ToString()
                                    Dim rstart = "DTSTART;VALUE=DATE:" & datecl & vbCrLf

                                    If e.End <> Nothing Then
                                        dateclr = e.End.Year.ToString()
                                        If e.End.Month < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Month.ToString()

                                        If e.End.Day < 10 Then
                                            dateclr = dateclr + "0"
                                        End If
                                        dateclr = dateclr + e.End.Day.ToString()
                                        rstart = rstart & "DTEND;VALUE=DATE:" & dateclr & vbCrLf
                                    End If

                                    Dim newdate As String = ""
                                    If e.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                        newdate = e.GetRecurrencePattern.PatternEndDate.Year.ToString()
                                        If e.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Month.ToString()

                                        If e.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                            newdate = newdate + "0"
                                        End If
                                        newdate = newdate + e.GetRecurrencePattern.PatternEndDate.Day.ToString()
                                        If e.AllDayEvent = False Then
                                            Dim tsp As System.TimeSpan
                                            Dim tsp1 As System.TimeSpan
                                            Dim tsp2 As System.TimeSpan
                                            Dim tsp3 As System.TimeSpan
                                            Dim sumdate As System.DateTime
                                            Dim sumdate1 As System.DateTime = e.GetRecurrencePattern.PatternEndDate
                                            tsp = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)

                                            sumdate1 = sumdate1.Date + tsp

                                            tsp2 = New TimeSpan(e.EndUTC.Hour, e.EndUTC.Minute, e.EndUTC.Second)
                                            tsp1 = New TimeSpan(e.End.Hour, e.End.Minute, e.End.Second)
                                            tsp3 = tsp2 - tsp1 + (e.EndUTC.Date - e.End.Date)
                                            sumdate = sumdate1 + tsp3
                                            newdate = sumdate.ToString("yyyyMMddTHHmmssZ")
                                        End If
                                    End If

                                    rstart = Nothing
                                    Trace.WriteLine(rstart)
                                    Dim rpt = e.GetRecurrencePattern
                                    ' The yearly rule carries INTERVAL=1 from c1 whatever the
                                    ' Outlook pattern's interval is. It has no BYMONTH or
                                    ' BYMONTHDAY part, so day and month are taken from the event's
                                    ' start.
                                    Dim c1 As Integer = 1
                                    rstart = rstart & "RRULE:FREQ=YEARLY;INTERVAL=" & c1.ToString
                                    If e.GetRecurrencePattern.NoEndDate = False Then
                                        rstart = rstart & ";UNTIL=" & newdate
                                    End If
                                    Trace.WriteLine(rstart)
                                    If gen(ieg).Recurrence Is Nothing Then
                                        gen(ieg).Recurrence = New List(Of String)()
                                    End If
                                    gen(ieg).Recurrence.Add(rstart)
                                End If
                            End If
                            ' CheckReminders receives both sides after every other field has been
                            ' set, so it works on the event exactly as it will be sent.
                            CheckReminders(gen(ieg), e)
                            ' With CheckBox18 unchecked, Google's attendee list is rebuilt from
                            ' the Outlook recipients. When it is checked, the attendees on Google
                            ' are left as they are.
                            If CheckBox18.Checked = False Then
                                If Not gen(ieg).Attendees Is Nothing Then
                                    gen(ieg).Attendees.Clear()

                                End If
                                For Each attendee As Microsoft.Office.Interop.Outlook.Recipient In e.Recipients
                                    Dim x As New EventAttendee
                                    ' A recipient is copied only if its address has an @ and no =,
                                    ' and contains neither the Exchange administrative group
                                    ' markers nor /CN=RECIPIENT. Exchange-internal distinguished
                                    ' names are dropped this way. A meeting with no qualifying
                                    ' recipient ends up with an empty or absent attendee list.
                                    If Not attendee.Address Is Nothing AndAlso (attendee.Address.Contains("@") And Not attendee.Address.ToUpper.Contains("/OU=EXCHANGEADMINISTRATIVEGROUP") And Not attendee.Address.ToUpper.Contains("/OU=EXCHANGE ADMINISTRATIVE GROUP") And Not attendee.Address.ToUpper.Contains("/CN=RECIPIENT") And Not attendee.Address.Contains("=")) Then
                                        x.Email = attendee.Address
                                        If gen(ieg).Attendees Is Nothing Then
                                            gen(ieg).Attendees = New List(Of EventAttendee)()
                                        End If
                                        gen(ieg).Attendees.Add(x)
                                    End If
                                Next
                            End If

                            Try

                                ' Events.Update replaces the whole event identified by gen(ieg).Id
                                ' in calendar etry.Id, and Fetch sends the request. cnte_ok is
                                ' counted only after it returns without an exception.
                                serv1.Events.Update(gen(ieg), etry.Id, gen(ieg).Id).Fetch()
                                cnte_ok = cnte_ok + 1
                                Dim up_id As Integer = e.UserProperties.Count
                                ' UserProperties is 1-based and removal shifts later entries, so
                                ' an earlier "Lid" is removed from the last index down.
                                While up_id >= 1
                                    If e.UserProperties(up_id).Name = "Lid" Then e.UserProperties.Remove(up_id)
                                    up_id = up_id - 1
                                End While
                                Try
                                    Dim us3 As Microsoft.Office.Interop.Outlook.UserProperty
                                    ' After a successful update the Outlook item keeps one "Lid"
                                    ' property, holding the Google event id, and is saved.
                                    us3 = e.UserProperties.Add("Lid", Microsoft.Office.Interop.Outlook.OlUserPropertyType.olText, False, 1)
                                    us3.Value = gen(ieg).Id
                                    e.Save()
                                Catch ex As System.Runtime.InteropServices.COMException
                                    WriteEventErrorLog("Cant Change Outlook id " + ex.Message)
                                    ' A COM failure while writing the id ends the whole method,
                                    ' although the Google event has already been updated by then.
                                    Exit Sub
                                Catch ex As System.ArgumentException
                                    ' fgty is set to 1 when Outlook rejects the property
                                    ' arguments. The error is then logged, and the method is left
                                    ' just as in the COM case.
                                    fgty = 1
                                    Try
                                        WriteEventErrorLog("Cant Change Outlook id " + ex.Message)
                                        Exit Sub
                                    Catch ex1 As System.InvalidOperationException
                                        WriteEventErrorLog("Cant Delete Gid " + ex1.Message)
                                        Exit Sub
                                    End Try
                                End Try
                            Catch ex As Google.GoogleApiRequestException

                                ' A rejected Google request is logged with the event summary, and
                                ' the loop continues. The Outlook item and its Lid property are
                                ' left unchanged.
                                WriteEventErrorLog("Cant Sync Event " + ex.Message + " " + gen(ieg).Summary)

                            End Try
                        Else

                            ' In the Google-to-Outlook direction, the appointment is rebuilt from
                            ' the Google event's fields and saved once at the end. A failure
                            ' partway through leaves the edits unsaved.
                            Try

                                Trace.WriteLine(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>")
                                ToolStripStatusLabel1.Text = "Synchronizing Gmail To Outlook Event (Last Modified) " & (a1x + 1).ToString + "/" + OuCalcnt.ToString
                                Refresh2()
                                ' Google-to-Outlook pairs are recorded in eventdp2 as index text,
                                ' sharing the counter a with eventdp1.
                                eventdp2(a) = ieg.ToString
                                a = a + 1

                                ' Any existing series is cleared first so that Start and End below
                                ' apply to a single item. The recurrence can then be rebuilt from
                                ' Google's rule.
                                If e.IsRecurring Then
                                    e.ClearRecurrencePattern()
                                End If

                                If gen(ieg).Summary IsNot Nothing And gen(ieg).Summary IsNot Nothing Then
                                    e.Subject = gen(ieg).Summary
                                End If
                                ' Start and End are reset before being filled from Google. If the
                                ' Google event has neither Date nor DateTime on a side, that side
                                ' keeps this reset value.
                                e.Start = Nothing
                                e.End = Nothing
                                If Not gen(ieg).Start Is Nothing Then
                                    ' A Date value makes the item all-day. A DateTime value,
                                    ' checked second, overrides it and makes the item timed.
                                    If gen(ieg).Start.Date IsNot Nothing Then
                                        e.Start = gen(ieg).Start.Date
                                        e.AllDayEvent = True
                                    End If
                                    If gen(ieg).Start.DateTime IsNot Nothing Then
                                        ' The IANA zone of the Google start is mapped to a Windows
                                        ' id and looked up through tzs1 before Start is assigned.
                                        ' An unmapped zone sets except and ends the method.
                                        If gen(ieg).Start.TimeZone IsNot Nothing Then
                                            If IanatoWindows(gen(ieg).Start.TimeZone, gen(ieg).Summary) Is Nothing Then
                                                except = 1
                                                Exit Sub
                                            End If
                                            Dim ch As String
                                            ch = IanatoWindows(gen(ieg).Start.TimeZone, gen(ieg).Summary)
                                            e.StartTimeZone = tzs1(IanatoWindows(gen(ieg).Start.TimeZone, gen(ieg).Summary))
                                        End If
                                        e.Start = gen(ieg).Start.DateTime
                                        e.AllDayEvent = False
                                    End If
                                End If


                                If Not gen(ieg).End Is Nothing Then
                                    If gen(ieg).End.Date IsNot Nothing Then
                                        ' An all-day end that is not at least one day after the
                                        ' start is moved to start plus one day. Example: a start
                                        ' and end on the same date become a one-day event ending
                                        ' at the next midnight, while an end two days later is
                                        ' kept.
                                        Dim datestart, dateend As DateTime
                                        datestart = gen(ieg).Start.Date
                                        dateend = gen(ieg).End.Date
                                        If DateDiff(DateInterval.Day, datestart, dateend) < 1 Then
                                            dateend = DateAdd(DateInterval.Day, 1, datestart)
                                        End If
                                        e.End = dateend
                                    End If
                                    If gen(ieg).End.DateTime IsNot Nothing Then
                                        If gen(ieg).End.TimeZone IsNot Nothing Then
                                            If IanatoWindows(gen(ieg).End.TimeZone, gen(ieg).Summary) Is Nothing Then
                                                except = 1
                                                Exit Sub
                                            End If
                                            e.EndTimeZone = tzs1(IanatoWindows(gen(ieg).End.TimeZone, gen(ieg).Summary))
                                        End If
                                        e.End = gen(ieg).End.DateTime
                                    End If
                                End If


                                Dim tStart As System.DateTime = e.Start
                                Dim tEnd As System.DateTime = e.End

                                e.Location = Nothing
                                If gen(ieg).Location IsNot Nothing Then
                                    e.Location = gen(ieg).Location
                                End If
                                ' Only the first recurrence entry is read, and its FREQ text from
                                ' GetRecurrenceFreq selects the Outlook pattern type. Each branch
                                ' assigns RecurrenceType before the interval, count, weekdays or
                                ' end date.
                                If gen(ieg).Recurrence IsNot Nothing Then
                                    Dim rp As Microsoft.Office.Interop.Outlook.RecurrencePattern = e.GetRecurrencePattern()
                                    If GetRecurrenceFreq(gen(ieg).Recurrence(0)).Contains("DAILY") Then
                                        rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursDaily
                                        If GetRecurrenceInterval(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Interval = GetRecurrenceInterval(gen(ieg).Recurrence(0))
                                        ' A COUNT becomes Occurrences and an UNTIL becomes
                                        ' PatternEndDate. A rule carrying neither leaves the
                                        ' pattern's end as Outlook sets it for the chosen type.
                                        If GetRecurrenceCount(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Occurrences = CInt(GetRecurrenceCount(gen(ieg).Recurrence(0)))
                                        If GetRecurrenceUntil(gen(ieg).Recurrence(0)) <> Nothing Then rp.PatternEndDate = GetRecurrenceUntil(gen(ieg).Recurrence(0))
                                    ElseIf GetRecurrenceFreq(gen(ieg).Recurrence(0)).Contains("WEEKLY") Then
                                        rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursWeekly
                                        If GetRecurrenceInterval(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Interval = GetRecurrenceInterval(gen(ieg).Recurrence(0))
                                        If GetRecurrenceCount(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Occurrences = GetRecurrenceCount(gen(ieg).Recurrence(0))
                                        Try
                                            ' A weekday mask that cannot be converted is ignored,
                                            ' leaving the mask the pattern already has.
                                            rp.DayOfWeekMask = CType(GetRecurrenceDOW(gen(ieg).Recurrence(0)), Microsoft.Office.Interop.Outlook.OlDaysOfWeek)
                                        Catch ex As System.SystemException
                                        End Try

                                        If GetRecurrenceUntil(gen(ieg).Recurrence(0)) <> Nothing Then rp.PatternEndDate = GetRecurrenceUntil(gen(ieg).Recurrence(0))
                                    ElseIf GetRecurrenceFreq(gen(ieg).Recurrence(0)).Contains("MONTHLY") Then
                                        ' BYMONTHDAY selects a fixed day of the month. Otherwise
                                        ' BYDAY selects the nth-weekday type, with the mask and
                                        ' instance set only when their parsed values are nonzero.
                                        ' A rule with neither stays plain monthly.
                                        If gen(ieg).Recurrence(0).Contains("BYMONTHDAY") Then
                                            rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthly
                                            rp.DayOfMonth = GetRecurrenceDOM(gen(ieg).Recurrence(0))
                                        ElseIf gen(ieg).Recurrence(0).ToUpper.Contains("BYDAY=") Then
                                            rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthNth
                                            Try
                                                If CType(GetRecurrenceDOW(gen(ieg).Recurrence(0)), Microsoft.Office.Interop.Outlook.OlDaysOfWeek) <> 0 Then
                                                    rp.DayOfWeekMask = CType(GetRecurrenceDOW(gen(ieg).Recurrence(0)), Microsoft.Office.Interop.Outlook.OlDaysOfWeek)

                                                End If
                                            Catch ex As System.SystemException
                                            End Try
                                            If GetRecurrenceDOW2(gen(ieg).Recurrence(0)) <> 0 Then
                                                rp.Instance = GetRecurrenceDOW2(gen(ieg).Recurrence(0))
                                            End If

                                        Else
                                            rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthly
                                        End If


                                        If GetRecurrenceInterval(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Interval = GetRecurrenceInterval(gen(ieg).Recurrence(0))
                                        If GetRecurrenceCount(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Occurrences = GetRecurrenceCount(gen(ieg).Recurrence(0))
                                        If GetRecurrenceUntil(gen(ieg).Recurrence(0)) <> Nothing Then rp.PatternEndDate = GetRecurrenceUntil(gen(ieg).Recurrence(0))
                                    ElseIf GetRecurrenceFreq(gen(ieg).Recurrence(0)).Contains("YEARLY") Then
                                        rp.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursYearly
                                        ' For yearly rules the day and month come from
                                        ' GetRecurrenceStartDate and GetRecurrenceStartMonth, but
                                        ' only when they return a non-default value. No interval
                                        ' is copied.
                                        If GetRecurrenceStartDate(gen(ieg).Recurrence(0)) <> Nothing Then rp.DayOfMonth = GetRecurrenceStartDate(gen(ieg).Recurrence(0))
                                        If GetRecurrenceStartMonth(gen(ieg).Recurrence(0)) <> Nothing Then rp.MonthOfYear = GetRecurrenceStartMonth(gen(ieg).Recurrence(0))
                                        If GetRecurrenceCount(gen(ieg).Recurrence(0)) IsNot Nothing Then rp.Occurrences = GetRecurrenceCount(gen(ieg).Recurrence(0))
                                        If GetRecurrenceUntil(gen(ieg).Recurrence(0)) <> Nothing Then
                                            rp.PatternEndDate = GetRecurrenceUntil(gen(ieg).Recurrence(0))
                                        End If
                                    ElseIf GetRecurrenceFreq(gen(ieg).Recurrence(0)).Contains("NO FREQ") Then
                                        If GetRecurrenceStart(gen(ieg).Recurrence(0)) <> Nothing Then
                                            e.Start = GetRecurrenceStart(gen(ieg).Recurrence(0))
                                        End If
                                        If GetRecurrenceEnd(gen(ieg).Recurrence(0)) <> Nothing Then
                                            e.End = GetRecurrenceEnd(gen(ieg).Recurrence(0))
                                        End If
                                    End If
                                End If

                                If gen(ieg).Description IsNot Nothing Then
                                    e.Body = gen(ieg).Description
                                Else
                                    e.Body = Nothing
                                End If
                                ' The reminder is off unless a popup override exists, and the
                                ' first popup override in list order supplies the minutes.
                                ' Example: overrides of email 30 then popup 10 give a 10-minute
                                ' reminder. A Google event with only default reminders gets none.
                                e.ReminderSet = False
                                If gen(ieg).Reminders IsNot Nothing Then
                                    If gen(ieg).Reminders.Overrides IsNot Nothing Then
                                        For Each rem1 As EventReminder In gen(ieg).Reminders.Overrides
                                            If rem1.Method = "popup" Then
                                                e.ReminderSet = True
                                                e.ReminderMinutesBeforeStart = rem1.Minutes
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                                ' Recipients are removed from the last index down, because the
                                ' collection is 1-based and each removal shifts later entries.
                                ' Each Google attendee's email is then added back as a recipient.
                                If CheckBox18.Checked = False Then
                                    Dim rec As Integer = e.Recipients.Count
                                    While rec >= 1
                                        e.Recipients.Remove(rec)
                                        rec = rec - 1
                                    End While
                                    If gen(ieg).Attendees IsNot Nothing Then
                                        For Each attendee As EventAttendee In gen(ieg).Attendees
                                            e.Recipients.Add(attendee.Email)
                                        Next
                                    End If
                                End If
                                ' One Save writes all the changes, and cnte_ok counts it only when
                                ' Save returns.
                                e.Save()
                                cnte_ok = cnte_ok + 1

                            Catch ex As System.NullReferenceException
                                ' Errors stay inside this appointment: null references, COM
                                ' rejections and any other exception are logged. For the known
                                ' Outlook messages about an end before the start or an invalid
                                ' recurrence, the Google start values or the first recurrence
                                ' entry are logged too.
                                WriteEventErrorLog("Error Synchronizing  Event : " & ex.Message)
                            Catch ex As System.Runtime.InteropServices.COMException
                                WriteEventErrorLog("Error Synchronizing Event : " & ex.Message & gen(ieg).Summary)
                                If ex.Message.ToLower().Contains("the end date you entered occurs before the start date") Then
                                    If gen(ieg).Start.Date IsNot Nothing Then
                                        WriteEventErrorLog("GmailStartDate : " & gen(ieg).Start.Date)
                                    End If
                                    If gen(ieg).Start.DateTime IsNot Nothing Then
                                        WriteEventErrorLog("GmailStartDate : " & gen(ieg).Start.DateTime)
                                    End If
                                    WriteEventErrorLog("OutlookStartDate : " & e.Start.ToString())
                                End If

                                If ex.Message.ToLower().Contains("the recurrence pattern is not valid") Then
                                    WriteEventErrorLog("Recurrence : " & gen(ieg).Recurrence(0))
                                End If

                            Catch ex As System.Exception
                                WriteEventErrorLog("Error Synchronizing Event : " & ex.Message)
                                If ex.Message.ToLower().Contains("unknown time zone") Then
                                    WriteEventErrorLog(IanatoWindows(gen(ieg).Start.TimeZone, gen(ieg).Summary))
                                End If
                                If ex.Message.ToLower().Contains("the end date you entered occurs before the start date") Then
                                    If gen(ieg).Start.Date IsNot Nothing Then
                                        WriteEventErrorLog("GmailStartDate : " & gen(ieg).Start.Date)
                                    End If
                                    If gen(ieg).Start.DateTime IsNot Nothing Then
                                        WriteEventErrorLog("GmailStartDate : " & gen(ieg).Start.DateTime)
                                    End If
                                    WriteEventErrorLog("OutlookStartDate : " & e.Start.ToString())
                                End If

                                If ex.Message.ToLower().Contains("the recurrence pattern is not valid") Then
                                    WriteEventErrorLog("Recurrence : " & gen(ieg).Recurrence(0))
                                End If
                            End Try
                            ' A separator line closes the log output of every Google-to-Outlook
                            ' attempt, whether it succeeded or not.
                            WriteEventErrorLog("__________________________________________________________________________________________")
                        End If
                    End If
                Else

                    ' With no Google partner, two-way mode lets the last sync time decide.
                    ' DateDiff in seconds from the Outlook modification time to Lstsynctime is
                    ' zero or more when the item has not changed since then, so its Google
                    ' counterpart counts as deleted and the appointment is removed. A later change
                    ' marks a new item, which is inserted into Google. Example: last sync at 10:00
                    ' and modified at 09:59 give 60, so the item is deleted.
                    Try
                        Dim gmsd As System.DateTime = System.DateTime.Parse(Lstsynctime)
                        If CheckBox5.Checked = True Then 'we are in two direction mode
                            If DateDiff(DateInterval.Second, e.LastModificationTime, gmsd) >= 0 Then
                                DeleteOEntry(e)
                            Else
                                ToolStripStatusLabel1.Text = "Inserting in Gmail Events (Last Modified) " & (a1x + 1).ToString + "/" + OuCalcnt.ToString
                                Refresh2()
                                InsertGEntry(e)
                            End If
                        Else
                            ' In one-direction mode an unmatched Outlook item is always inserted
                            ' into Google and never deleted.
                            ToolStripStatusLabel1.Text = "Adding in Gmail Events (Last Modified) " & (a1x + 1).ToString + "/" + OuCalcnt.ToString()
                            Refresh2()
                            InsertGEntry(e) ' one dir
                        End If
                    Catch ex As System.SystemException
                        ' A Lstsynctime that does not parse raises a FormatException, which is a
                        ' SystemException, so the item is logged and skipped.
                        WriteEventErrorLog("Cant Sync Event " + ex.Message)
                    End Try

                End If
                ' The COM reference is released at the end of each completed iteration, so Outlook
                ' item references do not pile up across the loop.
                If e IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(e) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(e)
                e = Nothing
            Catch ex As System.Runtime.InteropServices.COMException
                ' A COM failure anywhere in the iteration, such as an entry id that no longer
                ' resolves, is logged and the loop continues.
                WriteEventErrorLog("Cant Sync Event2a " + ex.Message)
            End Try
        Next

        ' cnte_mfd starts at the number of Outlook items and grows by one for each Google event
        ' copied into Outlook in one-direction mode.
        cnte_mfd = OuCalcnt
        ' This is the second pass, over the Google events. An event whose id appears nowhere in
        ' oev has no Outlook partner and follows the same last-sync rule as above, with the two
        ' calendars' roles swapped.
        For gef2 = 1 To GmCalcnt
            Dim okok As Integer = -1
            okok = Array.IndexOf(oev, gev(gef2))
            If okok = -1 Then
                ' Failures here are caught and dropped without logging, including an unparseable
                ' Lstsynctime or Updated value.
                Try
                    Dim otsd As System.DateTime = System.DateTime.Parse(Lstsynctime)
                    If CheckBox5.Checked = True Then
                        ' A Google Updated time at or before Lstsynctime means the Outlook side
                        ' was removed after the last sync, so the Google event is deleted. A later
                        ' update inserts the event into Outlook instead.
                        If DateDiff(DateInterval.Second, System.DateTime.Parse(gen(gef2).Updated), otsd) >= 0 Then
                            DeleteGEntry(gen(gef2))
                        Else
                            ToolStripStatusLabel1.Text = "Inserting in Gmail Events (Last Modified) " & (gef2 + 1).ToString + "/" + OuCalcnt.ToString
                            Refresh2()
                            InsertOEntry(gen(gef2))
                        End If
                    Else
                        ' One-direction mode always copies an unmatched Google event into Outlook.
                        cnte_mfd = cnte_mfd + 1
                        ToolStripStatusLabel1.Text = "Adding in Outlook Appointments (Last Modified) " & (gef2 + 1).ToString + "/" + GmCalcnt.ToString
                        Refresh2()
                        InsertOEntry(gen(gef2))

                    End If
                Catch ex As System.SystemException
                End Try
            End If
        Next
    End Sub
End Class
