' Copies one Outlook appointment into a Google Calendar v3 event and links the two. InsertGEntry
' builds an Event from the appointment's subject, busy status, start and end, location, body,
' recurrence pattern (as one RRULE line), reminder and recipients. It inserts the event through
' serv1 into the calendar whose id is etry.Id. It then writes the returned event id back to the
' appointment as the text user property "Lid" and saves the appointment. It relies on form-level
' state (etry, serv1, CheckBox18, the counter cnte_ok and the flag fgty, which several failure
' paths set to 1) and reports errors through WriteEventErrorLog instead of throwing.
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis
Imports System.ComponentModel
Imports System.Management
Imports outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Globalization.CultureInfo
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml.Serialization
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything runs inside one outer Try, so a failure anywhere ends the method with a log
    ''' entry, and sometimes fgty = 1, rather than an exception reaching the caller.
    ''' </summary>
    Public Sub InsertGEntry(ByVal oen As Microsoft.Office.Interop.Outlook.AppointmentItem)
        Try
            ' The event is filled completely in memory first; nothing is sent to the server until
            ' the Insert call near the end.
            Dim parameter As New Google.Apis.Calendar.v3.Data.Event
            parameter.Summary = oen.Subject


            ' Free, tentative and out-of-office items all become transparent, so only busy items
            ' block time in the online calendar.
            If oen.BusyStatus = outlook.OlBusyStatus.olBusy Then
                parameter.Transparency = "opaque"
            Else
                parameter.Transparency = "transparent"
            End If


            ' All-day items use date-only values, so no time zone is attached; timed items get a
            ' date-time plus a zone name.
            If oen.AllDayEvent Then
                Dim dt1 As New EventDateTime
                ' The "yyyy-MM-dd" pattern gives four-digit year, then month and day padded to two
                ' digits, separated by hyphens.
                dt1.Date = oen.Start.ToString("yyyy-MM-dd")
                parameter.Start = dt1
                Dim dt2 As New EventDateTime
                dt2.Date = oen.End.ToString("yyyy-MM-dd")
                parameter.End = dt2
            Else
                Dim dt1 As New EventDateTime
                ' CusDateFormat1 supplies the text without an offset; an offset is appended below
                ' only in one case.
                dt1.DateTime = CusDateFormat1(oen.Start)
                dt1.TimeZone = WindowstoIana(oen.StartTimeZone.ID, oen.Subject)
                ' fxt and typ are both IanatoWindows results, one for etry.TimeZone and one for
                ' the appointment's start zone. The offset suffix is added only when they differ.
                Dim fxt As String = IanatoWindows(etry.TimeZone, oen.Subject)
                Dim typ As String = IanatoWindows(dt1.TimeZone, oen.Subject)
                ' A missing zone skips the offset step. The check a few lines below then abandons
                ' the whole insert.
                If dt1.TimeZone Is Nothing = False Then
                    If Not (fxt = typ) Then
                        ' The offset is the machine's UTC offset on the appointment's own date,
                        ' such as "+02:00" for a summer date at UTC+01:00 standard time.
                        dt1.DateTime = CusDateFormat1(oen.Start) & New DateTimeOffset(oen.Start).ToString("zzz")
                    End If
                End If
                ' When WindowstoIana gives Nothing for the start zone, fgty is set and Exit Try
                ' leaves the outer Try. Neither the end time nor anything after it is built, and
                ' no event is inserted.
                If WindowstoIana(oen.StartTimeZone.ID, oen.Subject) Is Nothing Then
                    fgty = 1
                    Exit Try
                End If
                parameter.Start = dt1

                Dim dt2 As New EventDateTime
                dt2.DateTime = CusDateFormat1(oen.End)
                ' The end uses the appointment's own end zone, which may differ from the start
                ' zone; the offset rule is the same as for the start.
                dt2.TimeZone = WindowstoIana(oen.EndTimeZone.ID, oen.Subject)
                Dim fxt2 As String = IanatoWindows(etry.TimeZone, oen.Subject)
                Dim typ2 As String = IanatoWindows(dt2.TimeZone, oen.Subject)
                If dt2.TimeZone Is Nothing = False Then
                    If Not (fxt2 = typ2) Then
                        dt2.DateTime = CusDateFormat1(oen.End) & New DateTimeOffset(oen.End).ToString("zzz")
                    End If
                End If
                ' Same abandon rule as for the start zone: fgty = 1 and no insert.
                If WindowstoIana(oen.EndTimeZone.ID, oen.Subject) Is Nothing Then
                    fgty = 1
                    Exit Try
                End If
                parameter.End = dt2

            End If

            ' Location and body are copied as they are. A non-recurring appointment goes straight
            ' from here to the reminder step.
            parameter.Location = oen.Location
            parameter.Description = oen.Body

            ' Each recurrence branch builds DTSTART/DTEND text and traces it, but only the single
            ' RRULE string is stored in parameter.Recurrence. The start and end of the event
            ' itself come from parameter.Start and parameter.End.
            If oen.IsRecurring Then

                ' Daily, weekly, monthly/month-nth and yearly patterns are handled. Any other
                ' recurrence type leaves Recurrence unset, so the event is inserted as a single
                ' occurrence.
                If oen.GetRecurrencePattern.RecurrenceType = outlook.OlRecurrenceType.olRecursDaily Then
                    Dim czc As String = ""
                    czc = oen.Start.Year.ToString
                    ' Manual zero padding yields yyyyMMdd; for example, month 3 and day 5 become
                    ' "0305".
                    If oen.Start.Month < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Month.ToString
                    If oen.Start.Day < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Day.ToString
                    Dim st As String = "DTSTART;VALUE=DATE:" & czc & vbCrLf

                    ' Comparing with Nothing compares with DateTime.MinValue, so DTEND is added
                    ' only for a real end value.
                    If oen.End.CompareTo(Nothing) <> 0 Then
                        Dim ecz As String = ""
                        ecz = oen.End.Year.ToString
                        If oen.End.Month < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Month.ToString
                        If oen.End.Day < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Day.ToString
                        st = st & "DTEND;VALUE=DATE:" & ecz & vbCrLf
                    End If
                    st = Nothing
                    Dim ecz2 As String = ""

                    ' ecz2 becomes the UNTIL value. It stays empty only when the pattern end date
                    ' is DateTime.MinValue.
                    If oen.GetRecurrencePattern.PatternEndDate.CompareTo(Nothing) <> 0 Then
                        ecz2 = oen.GetRecurrencePattern.PatternEndDate.Year.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Month.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Day.ToString

                        ' All-day series keep a plain yyyyMMdd UNTIL date. Timed series replace it
                        ' with a UTC date-time, as below.
                        If (oen.AllDayEvent = False) Then

                            ' The UNTIL moment is the pattern's last day combined with the
                            ' appointment's end time of day.
                            Dim olend1 As DateTime = oen.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(oen.End.Hour, oen.End.Minute, oen.End.Second)
                            ' EndUTC minus End is the UTC-minus-local difference of the first
                            ' occurrence, so adding it converts the local moment to UTC.
                            Dim diff_timespan2 As TimeSpan = oen.EndUTC - oen.End
                            Dim puty As DateTime = olend1 + diff_timespan2
                            Dim extendedDateTimeFormat As String = "yyyyMMddTHHmmssZ"
                            ' In this format T and Z are copied literally. For an appointment
                            ' ending at 10:30 local at UTC+02:00, the difference is -2 hours and
                            ' the time part becomes "T083000Z".
                            ecz2 = puty.ToString(extendedDateTimeFormat)
                        End If

                    End If

                    Trace.WriteLine(st)

                    Dim recurrenceObj As outlook.RecurrencePattern = oen.GetRecurrencePattern
                    st = Nothing
                    ' Starting from Nothing, the & operator treats st as an empty string, so the
                    ' rule text begins with "RRULE:".
                    st = st & "RRULE:FREQ=DAILY"

                    st = st & ";INTERVAL=" & oen.GetRecurrencePattern.Interval.ToString

                    ' NoEndDate is Boolean, and comparing it with 0 is true when it is False.
                    ' UNTIL is therefore written only for series that end. For example, every 3
                    ' days with an end gives "RRULE:FREQ=DAILY;INTERVAL=3;UNTIL=…".
                    If oen.GetRecurrencePattern.NoEndDate = 0 Then
                        st = st & ";UNTIL=" & ecz2 & ""
                    End If

                    parameter.Recurrence = New List(Of String)
                    parameter.Recurrence.Add(st)

                ElseIf oen.GetRecurrencePattern.RecurrenceType = outlook.OlRecurrenceType.olRecursWeekly Then
                    Dim czc As String = ""
                    czc = oen.Start.Year.ToString
                    If oen.Start.Month < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Month.ToString
                    If oen.Start.Day < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Day.ToString

                    Dim st As String = "DTSTART;VALUE=DATE:" & czc & vbCrLf

                    If oen.End.CompareTo(Nothing) <> 0 Then
                        Dim ecz As String = ""
                        ecz = oen.End.Year.ToString
                        If oen.End.Month < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Month.ToString
                        If oen.End.Day < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Day.ToString
                        st = st & "DTEND;VALUE=DATE:" & ecz & vbCrLf
                    End If
                    Dim ecz2 As String = ""

                    If oen.GetRecurrencePattern.PatternEndDate.CompareTo(Nothing) <> 0 Then
                        ecz2 = oen.GetRecurrencePattern.PatternEndDate.Year.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Month.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Day.ToString

                        If (oen.AllDayEvent = False) Then

                            Dim olend2 As DateTime = oen.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(oen.End.Hour, oen.End.Minute, oen.End.Second)
                            Dim diff_timespan As TimeSpan = oen.EndUTC - oen.End
                            Dim puty As DateTime = olend2 + diff_timespan
                            Dim extendedDateTimeFormat As String = "yyyyMMddTHHmmssZ"
                            ecz2 = puty.ToString(extendedDateTimeFormat)
                        End If

                    End If
                    Trace.WriteLine(st)


                    st = Nothing
                    Dim recurrenceObj2 As outlook.RecurrencePattern = oen.GetRecurrencePattern
                    ' Unlike the daily rule, each weekly part ends with ";", so BYDAY can follow
                    ' directly after INTERVAL or UNTIL.
                    st = st & "RRULE:FREQ=WEEKLY;"
                    st = st & "INTERVAL=" & oen.GetRecurrencePattern.Interval.ToString & ";"
                    If oen.GetRecurrencePattern.NoEndDate = 0 Then
                        st = st & "UNTIL=" & ecz2 & ";"
                    End If
                    ' The weekday list comes from getoutlookDaysmask applied to Outlook's
                    ' DayOfWeekMask bit set.
                    st = st & "BYDAY=" & getoutlookDaysmask(oen.GetRecurrencePattern.DayOfWeekMask)
                    Trace.WriteLine("")

                    Dim list11 As New List(Of String)
                    list11.Add(st)



                    parameter.Recurrence = (list11)
                ElseIf oen.GetRecurrencePattern.RecurrenceType = outlook.OlRecurrenceType.olRecursMonthly Or oen.GetRecurrencePattern.RecurrenceType = outlook.OlRecurrenceType.olRecursMonthNth Then
                    Trace.WriteLine(oen.GetRecurrencePattern.RecurrenceType)

                    ' olRecursMonthly and olRecursMonthNth share this branch. Instance and
                    ' DayOfMonth decide below which BY parts are added.
                    Dim czc As String = ""
                    czc = oen.Start.Year.ToString
                    If oen.Start.Month < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Month.ToString
                    If oen.Start.Day < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Day.ToString
                    Dim st As String = "DTSTART;VALUE=DATE:" & czc & vbCrLf

                    If oen.End.CompareTo(Nothing) <> 0 Then
                        Dim ecz As String = ""
                        ecz = oen.End.Year.ToString
                        If oen.End.Month < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Month.ToString
                        If oen.End.Day < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Day.ToString
                        st = st & "DTEND;VALUE=DATE:" & ecz & vbCrLf
                    End If
                    Dim ecz2 As String = ""

                    If oen.GetRecurrencePattern.PatternEndDate.CompareTo(Nothing) <> 0 Then
                        ecz2 = oen.GetRecurrencePattern.PatternEndDate.Year.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Month.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Day.ToString

                        If (oen.AllDayEvent = False) Then

                            Dim olend3 As DateTime = oen.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(oen.End.Hour, oen.End.Minute, oen.End.Second)
                            Dim diff_timespan3 As TimeSpan = oen.EndUTC - oen.End
                            Dim puty3 As DateTime = olend3 + diff_timespan3
                            Dim extendedDateTimeFormat As String = "yyyyMMddTHHmmssZ"
                            ecz2 = puty3.ToString(extendedDateTimeFormat)
                        End If

                    End If

                    Trace.WriteLine(st)


                    st = Nothing

                    Dim recurrenceObj3 As outlook.RecurrencePattern = oen.GetRecurrencePattern
                    ' Parts end with ";" as in the weekly rule, so BYDAY or BYMONTHDAY can be
                    ' appended directly.
                    st = st & "RRULE:FREQ=MONTHLY;"
                    st = st & "INTERVAL=" & oen.GetRecurrencePattern.Interval.ToString & ";"
                    If oen.GetRecurrencePattern.NoEndDate = 0 Then
                        st = st & "UNTIL=" & ecz2 & ";"
                    End If

                    ' the last instance (5) is written as BYSETPOS=-1
                    If oen.GetRecurrencePattern.Instance <> 0 Then
                        ' The three cases are the OlDaysOfWeek sums for weekend days (Sunday 1 +
                        ' Saturday 64 = 65), weekdays (2+4+8+16+32 = 62) and every day (127).
                        ' These become a day set picked by BYSETPOS. For example, "second weekday"
                        ' gives "BYDAY=MO,TU,WE,TH,FR;BYSETPOS=2".
                        Select Case oen.GetRecurrencePattern.DayOfWeekMask
                            Case 65
                                If oen.GetRecurrencePattern.Instance <> 5 Then
                                    st = st & "BYDAY=SA,SU" & ";" & "BYSETPOS=" & oen.GetRecurrencePattern.Instance.ToString
                                Else
                                    st = st & "BYDAY=SA,SU" & ";" & "BYSETPOS=" & "-1"
                                End If
                            Case 62
                                If oen.GetRecurrencePattern.Instance <> 5 Then
                                    st = st & "BYDAY=" & "MO,TU,WE,TH,FR" & ";" & "BYSETPOS=" & oen.GetRecurrencePattern.Instance.ToString
                                Else
                                    st = st & "BYDAY=" & "MO,TU,WE,TH,FR" & ";" & "BYSETPOS=" & "-1"
                                End If
                            Case 127
                                If oen.GetRecurrencePattern.Instance <> 5 Then
                                    st = st & "BYDAY=" & "MO,TU,WE,TH,FR,SA,SU" & ";" & "BYSETPOS=" & oen.GetRecurrencePattern.Instance.ToString
                                Else
                                    st = st & "BYDAY=" & "MO,TU,WE,TH,FR,SA,SU" & ";" & "BYSETPOS=" & "-1"
                                End If
                            Case Else
                                ' For any other mask, the instance number is written straight
                                ' before the text from getoutlookDaysmask, with no BYSETPOS.
                                st = st & "BYDAY=" & If(oen.GetRecurrencePattern.Instance = 5, "-1", oen.GetRecurrencePattern.Instance.ToString) & getoutlookDaysmask(oen.GetRecurrencePattern.DayOfWeekMask)
                        End Select
                    End If

                    ' A nonzero DayOfMonth adds BYMONTHDAY. For example, day 15 every 2 months
                    ' with an end gives "RRULE:FREQ=MONTHLY;INTERVAL=2;UNTIL=…;BYMONTHDAY=15".
                    If oen.GetRecurrencePattern.DayOfMonth <> 0 Then
                        st = st & "BYMONTHDAY=" & oen.GetRecurrencePattern.DayOfMonth.ToString

                    End If


                    parameter.Recurrence = New List(Of String)
                    parameter.Recurrence.Add(st)


                ElseIf oen.GetRecurrencePattern.RecurrenceType = outlook.OlRecurrenceType.olRecursYearly Then

                    Dim czc As String = ""
                    czc = oen.Start.Year.ToString
                    If oen.Start.Month < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Month.ToString
                    If oen.Start.Day < 10 Then
                        czc = czc & "0"
                    End If
                    czc = czc & oen.Start.Day.ToString

                    Dim st2 As String = "DTSTART;VALUE=DATE:" & czc & vbCrLf

                    If oen.End.CompareTo(Nothing) <> 0 Then
                        Dim ecz As String = ""
                        ecz = oen.End.Year.ToString
                        If oen.End.Month < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Month.ToString
                        If oen.End.Day < 10 Then
                            ecz = ecz & "0"
                        End If
                        ecz = ecz & oen.End.Day.ToString
                        st2 = st2 & "DTEND;VALUE=DATE:" & ecz & vbCrLf
                    End If
                    Dim ecz2 As String = ""

                    If oen.GetRecurrencePattern.PatternEndDate.CompareTo(Nothing) <> 0 Then
                        ecz2 = oen.GetRecurrencePattern.PatternEndDate.Year.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Month < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Month.ToString
                        If oen.GetRecurrencePattern.PatternEndDate.Day < 10 Then
                            ecz2 = ecz2 & "0"
                        End If
                        ecz2 = ecz2 & oen.GetRecurrencePattern.PatternEndDate.Day.ToString

                        If (oen.AllDayEvent = False) Then

                            Dim olend4 As DateTime = oen.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(oen.End.Hour, oen.End.Minute, oen.End.Second)
                            Dim diff_timespan4 As TimeSpan = oen.EndUTC - oen.End
                            Dim puty4 As DateTime = olend4 + diff_timespan4
                            Dim extendedDateTimeFormat As String = "yyyyMMddTHHmmssZ"
                            ecz2 = puty4.ToString(extendedDateTimeFormat)
                        End If

                    End If
                    Trace.WriteLine(st2)
                    Dim recurrenceObj5 As outlook.RecurrencePattern = oen.GetRecurrencePattern
                    st2 = Nothing
                    ' multip stays 1, so the yearly rule is always written with INTERVAL=1 and has
                    ' no BY parts. The repeat date follows from the event's start date.
                    Dim multip As Integer = 1
                    Try

                    Catch ex As SystemException

                    End Try

                    ' Starting from Nothing, st2 becomes "RRULE:FREQ=YEARLY;INTERVAL=1", with
                    ' ";UNTIL=" added when the series ends.
                    st2 = st2 & "RRULE:FREQ=YEARLY" & ";INTERVAL=" & multip.ToString
                    If oen.GetRecurrencePattern.NoEndDate = 0 Then
                        st2 = st2 & ";UNTIL=" & ecz2
                    End If
                    Trace.WriteLine(st2)
                    Dim list11 As New List(Of String)
                    list11.Add(st2)
                    parameter.Recurrence = (list11)
                End If
            End If


            ' The Outlook reminder becomes one popup override with the same number of minutes
            ' before the start.
            If oen.ReminderSet Then
                Dim popup As New Google.Apis.Calendar.v3.Data.EventReminder
                popup.Minutes = oen.ReminderMinutesBeforeStart
                popup.Method = "popup"
                Dim listx = New List(Of EventReminder)
                listx.Add(popup)
                Dim reminderdata As New Google.Apis.Calendar.v3.Data.Event.RemindersData
                reminderdata.UseDefault = False
                reminderdata.Overrides = listx
                Trace.WriteLine("")
                parameter.Reminders = reminderdata
            Else
                ' UseDefault = False with no overrides means the calendar's default reminders are
                ' not applied to this event.
                Dim reminderdata As New Google.Apis.Calendar.v3.Data.Event.RemindersData
                reminderdata.UseDefault = False
                parameter.Reminders = reminderdata
            End If
            ' Attendees are copied only while CheckBox18 is unchecked. Otherwise the event has no
            ' attendees.
            If CheckBox18.Checked = False Then
                For Each rec As outlook.Recipient In oen.Recipients
                    If rec.Address Is Nothing = False Then
                        Dim person As New Google.Apis.Calendar.v3.Data.EventAttendee
                        ' Only SMTP-style addresses pass. Any address without "@", or containing
                        ' "=" or an Exchange administrative-group or recipient path, is skipped.
                        ' The attendee list is created lazily on the first accepted address.
                        If rec.Address.Contains("@") And Not rec.Address.ToUpper.Contains("/OU=EXCHANGEADMINISTRATIVEGROUP") And Not rec.Address.ToUpper.Contains("/OU=EXCHANGE ADMINISTRATIVE GROUP") And Not rec.Address.ToUpper.Contains("/CN=RECIPIENT") And Not rec.Address.Contains("=") Then
                            person.Email = rec.Address
                            If parameter.Attendees Is Nothing Then
                                parameter.Attendees = New List(Of EventAttendee)
                            End If
                            parameter.Attendees.Add(person)
                        End If
                    End If
                Next
            End If
            ' This inner Try separates server-side insert failures from failures while writing the
            ' link back into Outlook.
            Try
                ' Fetch sends the insert synchronously and returns the created event, including
                ' its server-assigned id.
                Dim result As Google.Apis.Calendar.v3.Data.Event = serv1.Events.Insert(parameter, etry.Id).Fetch()
                ' The id is kept on parameter so the catch handlers below can delete the
                ' just-created event.
                parameter.Id = result.Id
                Trace.WriteLine(" inserted  in Gmail Event" & oen.Subject.ToString)
                ' cnte_ok counts successful inserts and is raised before the Outlook write-back.
                cnte_ok = cnte_ok + 1
                ' Removing any earlier Lid first keeps exactly one Lid property, so a repeated
                ' sync overwrites the link instead of adding a duplicate.
                Dim counti As Integer = oen.UserProperties.Count
                ' Only an earlier Lid is removed; other user properties stay. The loop counts
                ' down because the collection is 1-based and shifts on each Remove.
                While counti >= 1
                    If oen.UserProperties(counti).Name = "Lid" Then oen.UserProperties.Remove(counti)
                    counti = counti - 1
                End While
                ' The property is added with AddToFolderFields = False, so it is stored on this
                ' item only and not as a folder field.
                Dim userpro As outlook.UserProperty = oen.UserProperties.Add("Lid", outlook.OlUserPropertyType.olText, False, 1)
                'outlook id - stores google id
                userpro.Value = result.Id
                ' Without Save the Lid value is not persisted and the link to the online event is
                ' lost.
                oen.Save()
            Catch x As Runtime.InteropServices.COMException
                ' An Outlook failure after the insert would leave an online event with no link
                ' back. The handler deletes that event by its id and then logs.
                fgty = 1
                Try
                    ' If the delete itself throws InvalidOperationException, only the delete
                    ' failure is logged; fgty stays 1 either way.
                    serv1.Events.Delete(etry.Id, parameter.Id).Fetch()
                    WriteEventErrorLog("Cant Change Outlook id " & x.Message)
                Catch e As InvalidOperationException
                    WriteEventErrorLog("Cant Delete Gid " & e.Message)
                End Try
            Catch exc As ArgumentException
                fgty = 1
                Try
                    serv1.Events.Delete(etry.Id, parameter.Id).Fetch()
                    WriteEventErrorLog("Cant Change Outlook id " & exc.Message)
                Catch e As InvalidOperationException
                    WriteEventErrorLog("Cant Delete Gid " & e.Message)
                End Try
            Catch ex As Google.GoogleApiRequestException
                ' API request failures are only logged with the event summary. fgty is not set
                ' here and nothing needs deleting.
                WriteEventErrorLog("Cant Sync Event " & ex.Message & parameter.Summary)
            End Try
        Catch e As NullReferenceException
            ' A NullReferenceException anywhere in building the event is logged without setting
            ' fgty.
            WriteEventErrorLog("Cant Sync Event " & e.Message)
        Catch ex As Runtime.InteropServices.COMException
            ' Outlook COM failures outside the insert block set fgty like the ones inside, but no
            ' online event exists yet to delete.
            fgty = 1
            WriteEventErrorLog("Cant Change Outlook id " & ex.Message)
        End Try

    End Sub
End Class
