' Pushes Outlook appointments into a Google calendar. For each Outlook item listed in oen, it
' looks for a Google event whose entry in gev equals the key held in oev for that item. If it
' finds one, it updates that event in gen; otherwise it hands the item to InsertGEntry. An update
' copies the subject, busy status, start and end with IANA time zones, location, body, a
' recurrence rule built from the Outlook pattern, reminders and, optionally, attendees. It then
' sends the event through serv1 to calendar etry and writes the Google id back to the Outlook item
' as the "Lid" user property. eventdp1 and idxev record which Google events this run has already
' claimed, so later Outlook items cannot update them again.
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Util
Imports System.Web
Imports System.Configuration
Imports Google.Apis

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Reads oen, oev, OuCalcnt, gev, gen, etry and serv1 as they stand, so these must be loaded
    ''' before the call. oen and oev share the same index per Outlook item, and gev and gen share
    ''' the same index per Google event. eventdp1 needs a slot for every Google event that can be
    ''' matched in one run.
    ''' </summary>
    Sub SyncGmailEvents()
        ' Clearing only zeroes the slots. This is harmless because every lookup in eventdp1 scans
        ' just the first idxev entries, so leftover zeros are never read as claimed index 0. When
        ' eventdp1 is Nothing, nothing is cleared and the match loop accepts the first hit it
        ' finds.
        If eventdp1 IsNot Nothing Then Array.Clear(eventdp1, 0, eventdp1.Length)
        Dim idxev As Integer = 0 'Array idx

        Dim Exev As Integer
        Dim os As Integer = 0
        Dim indx2 As Integer = 0

        ' indx2 stays 0, so every Outlook item from index 0 to OuCalcnt - 1 is visited in order.
        For i1 As Integer = indx2 To OuCalcnt - 1
            Dim ev As Microsoft.Office.Interop.Outlook.AppointmentItem = Nothing
            Try
                ' The Outlook namespace is fetched again for each item before the appointment is
                ' looked up by its entry id. A COMException here is caught below, and the loop
                ' moves on to the next item.
                ns = ReinitializeCheckOutlook()
                ev = CType(ns.GetItemFromID(oen(i1)), Microsoft.Office.Interop.Outlook.AppointmentItem)
                Refresh2()
                ' Shows a one-based position, so the third of 40 items reads "3/40". Refresh2 runs
                ' on both sides so the label is repainted while the loop is busy.
                ToolStripStatusLabel1.Text = "Synchronizing Outlook To Gmail Event " & (i1 + 1).ToString & "/" & OuCalcnt.ToString
                Refresh2()
                ' Exev (the matched Google index) and os (the search start) are reset for every
                ' Outlook item, so no match carries over from the previous one.
                Exev = -1
                os = 0
                Trace.WriteLine("************************** Subjext : " & ev.Subject)
                ' Repeats Array.IndexOf from position os until it finds a usable Google event or
                ' runs out. Each rejected hit moves os one past it, so the same index is never
                ' tried twice for this item.
                Do
                    ' With a missing or empty key, Exev stays -1, the loop exits at once and the
                    ' item goes down the insert path.
                    If Not oev(i1) Is Nothing And Not oev(i1) = "" Then
                        Exev = Array.IndexOf(gev, oev(i1), os)
                    End If
                    If i1 = 33 Then
                        Trace.WriteLine("")
                    End If
                    If Exev = -1 Or eventdp1 Is Nothing Then
                        Exit Do
                    ElseIf Array.IndexOf(eventdp1, Exev, 0, idxev) <> -1 Then
                        os = Exev + 1
                        Exev = -1
                    ElseIf Not gen(Exev).Id.Contains("_") OrElse gen(Exev).Recurrence IsNot Nothing OrElse Not ev.IsRecurring Then
                        Exit Do
                    Else
                        os = Exev + 1
                        Exev = -1
                    End If
                Loop

                If Exev <> -1 Then
                    ' When CheckGmailEventsUpdate does not return True, nothing is sent and the
                    ' index is not claimed. A later Outlook item with the same key could then
                    ' still match this Google event.
                    If CheckGmailEventsUpdate(gen(Exev), ev) = True Then
                        ' The index is claimed before any field is touched. If the update request
                        ' later fails, the Google event still counts as taken for the rest of the
                        ' run.
                        eventdp1(idxev) = Exev
                        idxev += 1

                        gen(Exev).Summary = ev.Subject


                        ' Only Busy blocks time. Free, Tentative and Out of Office all go out as
                        ' transparent.
                        If ev.BusyStatus = Microsoft.Office.Interop.Outlook.OlBusyStatus.olBusy Then
                            gen(Exev).Transparency = "opaque"
                        Else
                            gen(Exev).Transparency = "transparent"
                        End If

                        ' The old rule list is dropped so the Outlook pattern below replaces it
                        ' rather than adding to it. As a result, Recurrence is Nothing whenever a
                        ' branch below checks it.
                        If gen(Exev).Recurrence IsNot Nothing Then
                            gen(Exev).Recurrence.Clear()
                            gen(Exev).Recurrence = Nothing
                        End If
                        ' All-day events fill only the Date field, as "yyyy-MM-dd". For example,
                        ' an all-day event on 5 March 2024 starts at "2024-03-05", and the end is
                        ' Outlook's End date formatted the same way.
                        If ev.AllDayEvent Then
                            Dim sd As New EventDateTime
                            sd.Date = ev.Start.ToString("yyyy-MM-dd")
                            gen(Exev).Start = sd
                            Dim ed As New EventDateTime

                            ed.Date = ev.End.ToString("yyyy-MM-dd")
                            gen(Exev).End = ed
                        Else
                            Dim st As New EventDateTime()
                            Dim et As New EventDateTime()
                            ' If the Windows zone has no IANA name, except is set and Exit For
                            ' ends the whole run. This skips every remaining Outlook item, not
                            ' just this one.
                            st.DateTime = CusDateFormat1(ev.Start)
                            If WindowstoIana(ev.StartTimeZone.ID, ev.Subject) Is Nothing Then
                                except = 1
                                Exit For
                            End If
                            st.TimeZone = WindowstoIana(ev.StartTimeZone.ID, ev.Subject)

                            ' Both zones are compared by their Windows names: the calendar's zone
                            ' in etry and the event's zone. An offset is added only when they
                            ' differ. Otherwise the plain local time text goes out with only the
                            ' TimeZone name.
                            If st.TimeZone IsNot Nothing AndAlso IanatoWindows(etry.TimeZone, ev.Subject) <> IanatoWindows(st.TimeZone, ev.Subject) Then
                                ' The offset is this machine's offset at the event date, not at
                                ' the moment of the sync. For a summer date on a machine at
                                ' UTC+01:00 standard time, the text gets "+02:00" appended.
                                st.DateTime = CusDateFormat1(ev.Start) & New DateTimeOffset(ev.Start).ToString("zzz")
                            End If

                            gen(Exev).Start = st

                            ' The end is handled like the start but uses EndTimeZone, so the start
                            ' and end can carry different zones.
                            et.DateTime = CusDateFormat1(ev.End)
                            If WindowstoIana(ev.EndTimeZone.ID, ev.Subject) Is Nothing Then
                                except = 1
                                Exit For
                            End If
                            et.TimeZone = WindowstoIana(ev.EndTimeZone.ID, ev.Subject)


                            If et.TimeZone IsNot Nothing AndAlso IanatoWindows(etry.TimeZone, ev.Subject) <> IanatoWindows(et.TimeZone, ev.Subject) Then
                                et.DateTime = CusDateFormat1(ev.End) & New DateTimeOffset(ev.End).ToString("zzz")
                            End If


                            gen(Exev).End = et
                        End If

                        ' A Nothing location or body in Outlook clears the Google field instead of
                        ' leaving the old text in place.
                        If ev.Location IsNot Nothing Then
                            gen(Exev).Location = ev.Location
                        Else
                            gen(Exev).Location = Nothing
                        End If
                        If ev.Body IsNot Nothing Then
                            gen(Exev).Description = ev.Body
                        Else
                            gen(Exev).Description = Nothing
                        End If
                        'setting event recurrence
                        If ev.IsRecurring Then
                            'start date pattern
                            If ev.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursDaily Then
                                ' Builds DTSTART and DTEND text from the event dates, but that
                                ' text only goes to the trace. Below, std is reset and only the
                                ' RRULE line is added to Recurrence.
                                Dim st, en, std, enu As String
                                Dim utc_ofs As TimeSpan
                                Dim en_u As Date
                                Dim rpt As Microsoft.Office.Interop.Outlook.RecurrencePattern
                                st = ev.Start.Year.ToString
                                ' Pads by hand to yyyyMMdd. For 5 March 2024: "2024" then "0" then
                                ' "3" then "0" then "5" gives "20240305".
                                If ev.Start.Month < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Month.ToString
                                If ev.Start.Day < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Day.ToString
                                std = "DTSTART;VALUE=DATE:" & st & vbCrLf

                                ' For a Date, Nothing compares as DateTime.MinValue, so this check
                                ' (and the PatternEndDate check below) only skips an unset date.
                                If ev.End <> Nothing Then
                                    en = ev.End.Year.ToString
                                    If ev.End.Month < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Month.ToString
                                    If ev.End.Day < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Day.ToString
                                    std = std & "DTEND;VALUE=DATE:" & en & vbCrLf
                                End If

                                enu = ""
                                ' All-day events keep the date-only UNTIL, such as "20240630".
                                ' Timed events replace it with a UTC timestamp that carries the
                                ' end time of day.
                                If ev.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                    enu = ev.GetRecurrencePattern.PatternEndDate.Year.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Month.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Day.ToString
                                    If ev.AllDayEvent = False Then
                                        en_u = ev.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(ev.End.Hour, ev.End.Minute, ev.End.Second)
                                        ' The offset is the whole gap between EndUTC and End. An
                                        ' end at 18:00 local with EndUTC at 16:00 gives -2 hours, so
                                        ' the pattern end date at 18:00 becomes 16:00 UTC.
                                        utc_ofs = ev.EndUTC - ev.End
                                        enu = (en_u + utc_ofs).ToString("yyyyMMddTHHmmssZ")
                                    End If
                                End If


                                Trace.WriteLine(std)

                                ' Setting std to Nothing drops the DTSTART/DTEND text.
                                ' Concatenating onto Nothing starts from an empty string, so std
                                ' then begins with "RRULE".
                                std = Nothing
                                rpt = ev.GetRecurrencePattern
                                ' An every-2-days rule ending on the 30 June 2024 UTC stamp
                                ' becomes "RRULE:FREQ=DAILY;INTERVAL=2;UNTIL=20240630T160000Z".
                                ' When NoEndDate is True, UNTIL is left out.
                                std = std & "RRULE:FREQ=DAILY"
                                std = std & ";INTERVAL=" & ev.GetRecurrencePattern.Interval.ToString
                                If ev.GetRecurrencePattern.NoEndDate = False Then
                                    std = std & ";UNTIL=" & enu & ""
                                End If

                                If gen(Exev).Recurrence Is Nothing Then
                                    gen(Exev).Recurrence = New List(Of String)()
                                End If
                                gen(Exev).Recurrence.Add(std)

                            ElseIf ev.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursWeekly Then
                                Dim st, en, std, enu As String
                                Dim utc_ofs As TimeSpan
                                Dim en_u As Date
                                Dim rpt As Microsoft.Office.Interop.Outlook.RecurrencePattern
                                st = ev.Start.Year.ToString
                                If ev.Start.Month < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Month.ToString
                                If ev.Start.Day < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Day.ToString
                                std = "DTSTART;VALUE=DATE:" & st & vbCrLf

                                If ev.End <> Nothing Then
                                    en = ev.End.Year.ToString
                                    If ev.End.Month < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Month.ToString
                                    If ev.End.Day < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Day.ToString
                                    std = std & "DTEND;VALUE=DATE:" & en & vbCrLf
                                End If

                                enu = ""
                                If ev.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                    enu = ev.GetRecurrencePattern.PatternEndDate.Year.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Month.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Day.ToString
                                    If ev.AllDayEvent = False Then
                                        ' This is the same UTC conversion as in the daily branch:
                                        ' the pattern end date takes the event's end time of day,
                                        ' then is shifted by EndUTC minus End.
                                        en_u = ev.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(ev.End.Hour, ev.End.Minute, ev.End.Second)
                                        utc_ofs = ev.EndUTC - ev.End
                                        enu = (en_u + utc_ofs).ToString("yyyyMMddTHHmmssZ")
                                    End If
                                End If
                                Trace.WriteLine(std)

                                std = Nothing
                                rpt = ev.GetRecurrencePattern
                                ' Each part ends with ";" so BYDAY can follow directly. An
                                ' every-week rule with no end reads
                                ' "RRULE:FREQ=WEEKLY;INTERVAL=1;BYDAY=" followed by
                                ' getoutlookDaysmask's text for the day mask.
                                std = std & "RRULE:FREQ=WEEKLY;"
                                std = std & "INTERVAL=" & ev.GetRecurrencePattern.Interval.ToString & ";"


                                If ev.GetRecurrencePattern.NoEndDate = False Then
                                    std = std & "UNTIL=" & enu & ";"
                                End If
                                std = std & "BYDAY=" & getoutlookDaysmask(ev.GetRecurrencePattern.DayOfWeekMask)

                                If gen(Exev).Recurrence Is Nothing Then
                                    gen(Exev).Recurrence = New List(Of String)()
                                End If
                                gen(Exev).Recurrence.Add(std)

                            ElseIf ev.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthly Or ev.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursMonthNth Then
                                Dim st, en, std, enu As String
                                Dim utc_ofs As TimeSpan
                                Dim en_u As Date
                                Dim rpt As Microsoft.Office.Interop.Outlook.RecurrencePattern
                                st = ev.Start.Year.ToString
                                If ev.Start.Month < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Month.ToString
                                If ev.Start.Day < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Day.ToString
                                std = "DTSTART;VALUE=DATE:" & st & vbCrLf

                                If ev.End <> Nothing Then
                                    en = ev.End.Year.ToString
                                    If ev.End.Month < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Month.ToString
                                    If ev.End.Day < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Day.ToString
                                    std = std & "DTEND;VALUE=DATE:" & en & vbCrLf
                                End If

                                enu = ""
                                If ev.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                    enu = ev.GetRecurrencePattern.PatternEndDate.Year.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Month.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Day.ToString
                                    If ev.AllDayEvent = False Then
                                        ' For an all-day pattern ending 31 Dec 2024, enu stays
                                        ' "20241231". The time-of-day conversion runs only for
                                        ' timed events.
                                        en_u = ev.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(ev.End.Hour, ev.End.Minute, ev.End.Second)
                                        utc_ofs = ev.EndUTC - ev.End
                                        enu = (en_u + utc_ofs).ToString("yyyyMMddTHHmmssZ")
                                    End If
                                End If
                                Trace.WriteLine(std)

                                std = Nothing
                                rpt = ev.GetRecurrencePattern
                                std = std & "RRULE:FREQ=MONTHLY;"
                                std = std & "INTERVAL=" & ev.GetRecurrencePattern.Interval.ToString & ";"
                                If ev.GetRecurrencePattern.NoEndDate = False Then
                                    std = std & "UNTIL=" & enu & ";"
                                End If

                                ' An Instance of 0 compares equal to Nothing, so no BYDAY/BYSETPOS
                                ' is written. This is the case for a plain day-of-month pattern.
                                If ev.GetRecurrencePattern.Instance <> Nothing Then
                                    ' Instance 5 is written as BYSETPOS=-1, which in an RRULE
                                    ' counts from the end of the set. Instance 2 with mask 62
                                    ' gives "BYDAY=MO,TU,WE,TH,FR;BYSETPOS=2", meaning the second
                                    ' weekday of the month.
                                    If ev.GetRecurrencePattern.DayOfWeekMask = 65 Then 'weekend saturday|sunday
                                        If ev.GetRecurrencePattern.Instance <> 5 Then
                                            std = std & "BYDAY=SA,SU;BYSETPOS=" & ev.GetRecurrencePattern.Instance.ToString
                                        Else
                                            std = std & "BYDAY=SA,SU;BYSETPOS=-1"
                                        End If
                                    ElseIf ev.GetRecurrencePattern.DayOfWeekMask = 62 Then 'weekdays monday-friday
                                        If ev.GetRecurrencePattern.Instance <> 5 Then
                                            std = std & "BYDAY=MO,TU,WE,TH,FR;BYSETPOS=" & ev.GetRecurrencePattern.Instance.ToString
                                        Else
                                            std = std & "BYDAY=MO,TU,WE,TH,FR;BYSETPOS=-1"
                                        End If
                                    ElseIf ev.GetRecurrencePattern.DayOfWeekMask = 127 Then 'all week
                                        If ev.GetRecurrencePattern.Instance <> 5 Then
                                            std = std & "BYDAY=MO,TU,WE,TH,FR,SA,SU;BYSETPOS=" & ev.GetRecurrencePattern.Instance.ToString
                                        Else
                                            std = std & "BYDAY=MO,TU,WE,TH,FR,SA,SU;BYSETPOS=-1"
                                        End If
                                    Else
                                        ' For any other day set, the instance number is written in
                                        ' front of the day code. Instance 2 gives "BYDAY=2"
                                        ' followed by the code from getoutlookDaysmask.
                                        std = std & "BYDAY=" & If(ev.GetRecurrencePattern.Instance = 5, "-1", ev.GetRecurrencePattern.Instance.ToString) & getoutlookDaysmask(ev.GetRecurrencePattern.DayOfWeekMask)
                                    End If
                                End If

                                ' A DayOfMonth of 0 writes nothing. Monthly on the 15th with no
                                ' end yields "RRULE:FREQ=MONTHLY;INTERVAL=1;BYMONTHDAY=15".
                                If ev.GetRecurrencePattern.DayOfMonth <> Nothing Then
                                    std = std & "BYMONTHDAY=" & ev.GetRecurrencePattern.DayOfMonth.ToString
                                End If

                                If gen(Exev).Recurrence Is Nothing Then
                                    gen(Exev).Recurrence = New List(Of String)()
                                End If
                                gen(Exev).Recurrence.Add(std)

                            ElseIf ev.GetRecurrencePattern.RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursYearly Then
                                Dim st, en, std, enu As String
                                Dim utc_ofs As TimeSpan
                                Dim en_u As Date
                                Dim rpt As Microsoft.Office.Interop.Outlook.RecurrencePattern

                                st = ev.Start.Year.ToString
                                If ev.Start.Month < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Month.ToString
                                If ev.Start.Day < 10 Then
                                    st = st & "0"
                                End If
                                st = st & ev.Start.Day.ToString
                                std = "DTSTART;VALUE=DATE:" & st & vbCrLf

                                If ev.End <> Nothing Then
                                    en = ev.End.Year.ToString
                                    If ev.End.Month < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Month.ToString
                                    If ev.End.Day < 10 Then
                                        en = en & "0"
                                    End If
                                    en = en & ev.End.Day.ToString
                                    std = std & "DTEND;VALUE=DATE:" & en & vbCrLf
                                End If

                                enu = ""
                                If ev.GetRecurrencePattern.PatternEndDate <> Nothing Then
                                    enu = ev.GetRecurrencePattern.PatternEndDate.Year.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Month.ToString
                                    If ev.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                                        enu = enu & "0"
                                    End If
                                    enu = enu & ev.GetRecurrencePattern.PatternEndDate.Day.ToString
                                    If ev.AllDayEvent = False Then
                                        en_u = ev.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(ev.End.Hour, ev.End.Minute, ev.End.Second)
                                        utc_ofs = ev.EndUTC - ev.End
                                        enu = (en_u + utc_ofs).ToString("yyyyMMddTHHmmssZ")
                                    End If
                                End If
                                ' std is cleared before the trace call in this branch, so the
                                ' DTSTART/DTEND text built above is never written out.
                                std = Nothing
                                Trace.WriteLine(std)
                                rpt = ev.GetRecurrencePattern
                                std = "RRULE:FREQ=YEARLY;"
                                ' c is never changed by the empty Try block, so every yearly rule
                                ' carries INTERVAL=1 whatever Interval the Outlook pattern holds.
                                Dim c As Integer = 1
                                Try
                                Catch exs As SystemException
                                End Try
                                std = std & "INTERVAL=" & c.ToString
                                If ev.GetRecurrencePattern.NoEndDate = False Then
                                    ' INTERVAL here has no trailing ";", so the separator is
                                    ' placed in front of UNTIL. An example is
                                    ' "RRULE:FREQ=YEARLY;INTERVAL=1;UNTIL=20241231".
                                    std = std & ";" & "UNTIL=" & enu
                                End If
                                Trace.WriteLine(std)
                                If gen(Exev).Recurrence Is Nothing Then
                                    gen(Exev).Recurrence = New List(Of String)()
                                End If
                                gen(Exev).Recurrence.Add(std)
                            End If

                        End If
                        ' Reminders are settled on the Google event before the update request is
                        ' sent.
                        CheckReminders(gen(Exev), ev)
                        'Removing all participants from event
                        If CheckBox18.Checked = False Then
                            ' The attendee list is rebuilt from the Outlook recipients on each
                            ' update, so Google-side attendees not in Outlook are dropped. With
                            ' CheckBox18 checked, the Google list is left untouched.
                            If gen(Exev).Attendees IsNot Nothing Then gen(Exev).Attendees.Clear()
                            'Adding participants to event.
                            For Each Recipient1 As Microsoft.Office.Interop.Outlook.Recipient In ev.Recipients
                                Dim attendee As New Google.Apis.Calendar.v3.Data.EventAttendee
                                If Recipient1.Address IsNot Nothing Then
                                    ' Keeps only addresses that contain "@" and none of the
                                    ' Exchange administrative-group or recipient markers. Any
                                    ' address containing "=" is also dropped. Recipients with
                                    ' other address forms are skipped silently.
                                    If Recipient1.Address.Contains("@") And Not Recipient1.Address.ToUpper().Contains("/OU=EXCHANGEADMINISTRATIVEGROUP") And Not Recipient1.Address.ToUpper().Contains("/OU=EXCHANGE ADMINISTRATIVE GROUP") And Not Recipient1.Address.ToUpper().Contains("/CN=RECIPIENT") And Not Recipient1.Address.Contains("=") Then
                                        attendee.Email = Recipient1.Address
                                        If gen(Exev).Attendees Is Nothing Then gen(Exev).Attendees = New List(Of Google.Apis.Calendar.v3.Data.EventAttendee)()
                                        gen(Exev).Attendees.Add(attendee)
                                    End If
                                End If
                            Next
                        End If
                        Try
                            ' Fetch runs the update against calendar etry.Id, using the Google
                            ' event's own Id. cnte_ok only counts updates that return without an
                            ' exception.
                            serv1.Events.Update(gen(Exev), etry.Id, gen(Exev).Id).Fetch()
                            cnte_ok += 1
                            ' Counting down from Count keeps the remaining indices valid as each
                            ' Remove shifts the later ones. Only an earlier "Lid" is deleted;
                            ' other user properties stay.
                            For i As Integer = ev.UserProperties.Count To 1 Step -1
                                If ev.UserProperties(i).Name = "Lid" Then ev.UserProperties.Remove(i)
                            Next
                            Try
                                Dim up1 As Microsoft.Office.Interop.Outlook.UserProperty
                                ' Adds "Lid" as a text property without adding it to the folder
                                ' fields. Save then persists the Google id on the Outlook item,
                                ' where later runs can read it.
                                up1 = ev.UserProperties.Add("Lid", Microsoft.Office.Interop.Outlook.OlUserPropertyType.olText, False, 1)
                                up1.Value = gen(Exev).Id
                                ev.Save()
                            Catch ex As Runtime.InteropServices.COMException
                                ' A COMException while writing the Outlook id ends the whole run,
                                ' not just this item.
                                WriteEventErrorLog("Cant Change Outlook id " & ex.Message)
                                Exit For
                            Catch ex As ArgumentException
                                ' fgty = 1 marks that the Outlook id could not be written. This
                                ' handler also leaves the loop.
                                fgty = 1
                                Try
                                    WriteEventErrorLog("Cant Change Outlook id " & ex.Message)
                                    Exit For
                                Catch ey As InvalidOperationException
                                    WriteEventErrorLog("Cant Delete Gid " & ey.Message)
                                    Exit For
                                End Try
                            End Try
                        Catch ex As Google.GoogleApiRequestException
                            WriteEventErrorLog("Cant Sync Event " & ex.Message & " " & gen(Exev).Summary)
                        End Try
                    End If
                Else
                    'Inserting now FKOutlookEventId should be nothing
                    fgty = 0
                    InsertGEntry(ev)
                    If fgty = 1 Then
                        ToolStripStatusLabel1.Text = "Cant Update the Outlook Object id.Sychronization has stopped"
                        Exit For
                    End If
                End If

            Catch ex As Runtime.InteropServices.COMException
                ' COM and null-reference failures for one item are logged, and the loop goes on to
                ' the next Outlook item.
                WriteEventErrorLog("Cant Sync Event1a " & ex.Message)
            Catch ex As NullReferenceException
                WriteEventErrorLog("Cant Sync Event " & ex.Message)

            End Try
            Try
                ' Each appointment's COM reference is released at the end of its iteration. A
                ' COMException raised by the release is ignored.
                If ev IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(ev) Then Runtime.InteropServices.Marshal.ReleaseComObject(ev)
            Catch ex As Runtime.InteropServices.COMException
            Catch ex As NullReferenceException
                WriteEventErrorLog("Cant Sync EventN " & ex.Message)
            End Try
            ev = Nothing
        Next

    End Sub
End Class
