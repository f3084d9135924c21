' Compares a Google Calendar event with an Outlook appointment and reports whether the two differ.
' It returns True as soon as one compared property disagrees, and False only when every check
' passes. The checks run in a fixed order: subject, busy/free state, presence of recurrence, start
' and end times, location, description, reminder presence, recurrence rule text, reminder minutes,
' and attendees. Outlook values are first rebuilt in Google's shapes through WindowstoIana,
' IanatoWindows, CusDateFormat1 and getoutlookDaysmask, then compared. Along the way it sets the
' shared except flag when a time zone cannot be mapped, increments cnt_nc when nothing differs,
' and reads CheckBox18 to decide whether attendees take part.
Imports Microsoft.Win32
Imports Microsoft.Office
Imports System.Globalization
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Security.Cryptography
Imports Google
Imports Google.Apis.Authentication
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports DotNetOpenAuth.OAuth2
Imports Google.Apis.Calendar
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Util
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True when geb (the Google event) and oeb (the Outlook appointment) differ in any
    ''' checked property, and False only when all of them match. An InvalidCastException is logged
    ''' and also yields True, so an event that cannot be compared is treated as changed. Other
    ''' exceptions are not caught here and reach the caller.
    ''' </summary>
    Public Function CheckGmailEventsUpdate(ByVal geb As [Event], ByVal oeb As Outlook.AppointmentItem) As Boolean
        Try


            ' A differing subject decides the result at once, and none of the later checks run.
            If geb.Summary <> oeb.Subject Then
                Return True
            Else


                ' Outlook busy must pair with a Google event that is not "transparent". Any other
                ' Outlook status, such as free, tentative or out of office, must pair with
                ' "transparent", so a tentative appointment shown as opaque in Google counts as
                ' different.
                If oeb.BusyStatus = Outlook.OlBusyStatus.olBusy Then
                    If geb.Transparency = "transparent" Then
                        ''Event showing as free in Google calendar while it is busy in Outlook.

                        Return True
                    End If

                Else
                    If geb.Transparency <> "transparent" Then
                        ''Event showing as busy in Google calendar while it is not busy in Outlook.

                        Return True
                    End If
                End If

                ' Catches a Google recurrence on a one-off Outlook item. The reverse case is
                ' caught by the Recurrence Is Nothing checks inside each recurrence branch further
                ' down.
                If oeb.IsRecurring = False Then
                    If Not geb.Recurrence Is Nothing Then
                        Return True
                    End If
                End If
                ' All-day events must be date-only in Google. Any TimeZone or DateTime present on
                ' the Google side counts as a difference, even when the dates agree. For example,
                ' an Outlook start on day 7 of month 4 formats as yyyy-04-07, and Google's
                ' Start.Date must equal that string exactly.
                If oeb.AllDayEvent = True Then
                    Dim start, endt As Google.Apis.Calendar.v3.Data.EventDateTime

                    start = New Google.Apis.Calendar.v3.Data.EventDateTime()
                    start.Date = oeb.Start.ToString("yyyy-MM-dd")
                    If geb.Start.Date <> start.Date Or geb.Start.TimeZone IsNot Nothing Or geb.Start.DateTime IsNot Nothing Then
                        Return True
                    End If
                    endt = New Google.Apis.Calendar.v3.Data.EventDateTime()
                    ' Outlook's End for an all-day item is the midnight after the last day, so the
                    ' formatted end date is the following day, which is also the form Google
                    ' stores as an all-day end date.
                    endt.Date = oeb.End.ToString("yyyy-MM-dd")

                    If geb.End.Date <> endt.Date Or geb.End.TimeZone IsNot Nothing Or geb.End.DateTime IsNot Nothing Then
                        Return True
                    End If
                Else

                    Dim geb1 As Date
                    Dim geb2 As Date
                    Dim gstart, gend As Google.Apis.Calendar.v3.Data.EventDateTime
                    Dim oeb1 As Date
                    Dim oeb2 As Date
                    gstart = New Google.Apis.Calendar.v3.Data.EventDateTime()
                    gend = New Google.Apis.Calendar.v3.Data.EventDateTime()
                    ' Builds the Google form of Outlook's start: the IANA zone name mapped from
                    ' the Outlook zone ID, plus CusDateFormat1's text for the local start time.
                    gstart.TimeZone = WindowstoIana(oeb.StartTimeZone.ID, oeb.Subject)
                    gstart.DateTime = CusDateFormat1(oeb.Start)

                    ' A zone that cannot be mapped sets the shared except flag to 1 and reports a
                    ' difference without comparing any times.
                    If (WindowstoIana(oeb.StartTimeZone.ID, oeb.Subject) Is Nothing) Then
                        except = 1
                        Return True
                    End If
                    ' If Google has no DateTime, geb1 keeps Date's default value, so the
                    ' comparison below reports a difference for any real start.
                    If geb.Start.DateTime IsNot Nothing Then
                        geb1 = CDate(geb.Start.DateTime)
                    End If

                    If gstart.TimeZone IsNot Nothing Then
                        ' When the zone mapped back from etry.TimeZone differs from the
                        ' appointment's own zone, an explicit offset is appended to the text so
                        ' that CDate converts it using that offset instead of reading it as
                        ' unzoned local time.
                        If IanatoWindows(etry.TimeZone, oeb.Subject) <> IanatoWindows(gstart.TimeZone, oeb.Subject) Then
                            ' The local offset at the appointment's own date, such as +05:30,
                            ' as the code that writes the event appends it.
                            gstart.DateTime = CusDateFormat1(oeb.Start) + New DateTimeOffset(oeb.Start).ToString("zzz")
                        End If
                    End If
                    ' oeb1 is the Outlook start as CDate parses gstart's text. It is compared as a
                    ' value with Google's parsed start, so equal instants match even when the text
                    ' differs.
                    oeb1 = CDate(gstart.DateTime)
                    ' A Google Start.Date being set means Google holds an all-day event while
                    ' Outlook's is timed, which counts as a difference regardless of the times.
                    If geb.Start.Date IsNot Nothing Or oeb1 <> geb1 Then
                        Return True
                    Else
                        ' The same instant under a different zone name still counts as a change.
                        ' The zone is only compared when Google actually stores one.
                        If geb.Start.TimeZone IsNot Nothing Then
                            If gstart.TimeZone <> geb.Start.TimeZone Then
                                Return True
                            End If
                        End If
                    End If

                    ' The end time goes through the same steps as the start, except that the
                    ' unmappable-zone check comes after the text is built rather than before.
                    gend.TimeZone = WindowstoIana(oeb.EndTimeZone.ID, oeb.Subject)
                    gend.DateTime = CusDateFormat1(oeb.End)
                    If gend.TimeZone IsNot Nothing Then
                        If IanatoWindows(etry.TimeZone, oeb.Subject) <> IanatoWindows(gend.TimeZone, oeb.Subject) Then
                            gend.DateTime = CusDateFormat1(oeb.End) + New DateTimeOffset(oeb.End).ToString("zzz")
                        End If
                    End If


                    If (WindowstoIana(oeb.EndTimeZone.ID, oeb.Subject) Is Nothing) Then
                        except = 1
                        Return True
                    End If
                    ' oeb2 and geb2 mirror oeb1 and geb1. A Google end with no DateTime leaves
                    ' geb2 at Date's default, which forces a difference.
                    oeb2 = CDate(gend.DateTime)
                    If geb.End.DateTime IsNot Nothing Then
                        geb2 = CDate(geb.End.DateTime)
                    End If
                    If geb.End.Date IsNot Nothing Or oeb2 <> geb2 Then
                        Return True
                    Else
                        If geb.End.TimeZone IsNot Nothing Then
                            If gend.TimeZone <> geb.End.TimeZone Then
                                Return True
                            End If
                        End If
                    End If
                End If


                ' A null and a non-null value count as different in both directions, while two
                ' nulls match.
                If geb.Location IsNot Nothing And oeb.Location Is Nothing Then
                    Return True ''this will make it move to google cal - recursive loop will never end
                End If
                If oeb.Location IsNot Nothing Then
                    If geb.Location <> oeb.Location Then
                        Return True ''this will make it move to google cal
                    End If
                End If
                ' The description mirrors the location check. Google text with no Outlook body is
                ' a change, and any Outlook body must equal Google's description exactly,
                ' character for character.
                If oeb.Body Is Nothing And geb.Description IsNot Nothing Then
                    Return True
                Else
                    If oeb.Body IsNot Nothing Then
                        If geb.Description <> oeb.Body Then
                            Return True
                        End If
                    End If
                End If

                ' An Outlook item with no reminder must have no Google reminder overrides. The
                ' opposite case, an Outlook reminder that is missing or different in Google, is
                ' checked near the end of the method.
                If oeb.ReminderSet = False And geb.Reminders.Overrides IsNot Nothing Then
                    Return True
                Else
                End If

                ' Rebuilds the RRULE line that Outlook's pattern corresponds to and requires it to
                ' match one of Google's recurrence lines. Recurrence types other than daily,
                ' weekly, monthly, month-Nth and yearly skip this comparison entirely.
                If oeb.IsRecurring Then
                    Dim sta As String
                    ' sta is the year followed by the zero-padded month and day, so day 7 of month
                    ' 4 gives yyyy0407.
                    If oeb.GetRecurrencePattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursDaily Then
                        sta = oeb.Start.Year.ToString()
                        If oeb.Start.Month < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Month.ToString()
                        If oeb.Start.Day < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Day.ToString()

                        ''Manually adding start time and end time to rrule
                        Dim a As String
                        a = "DTSTART;VALUE=DATE:" + sta + vbNewLine
                        Dim ed As String
                        If oeb.End <> Date.MinValue Then

                            ed = oeb.End.Year.ToString()
                            If oeb.End.Month < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Month.ToString()
                            If oeb.End.Day < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Day.ToString()


                            a = a + "DTEND;VALUE=DATE:" + ed + vbNewLine
                        End If


                        ''******
                        ''done with adding start and time to rrule above

                        Dim eed As String
                        eed = ""
                        ' eed becomes the UNTIL value. All-day patterns use the bare yyyyMMdd date
                        ' of the pattern end. Timed patterns use the pattern end date at the
                        ' appointment's end time, converted to UTC.
                        If oeb.GetRecurrencePattern().PatternEndDate <> Date.MinValue Then
                            eed = oeb.GetRecurrencePattern().PatternEndDate.Year.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Month < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Month.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Day < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Day.ToString()
                            If oeb.AllDayEvent <> True Then
                                Dim p = oeb.GetRecurrencePattern.PatternEndDate.Date + New TimeSpan(oeb.End.Hour, oeb.End.Minute, oeb.End.Second)
                                ' q is the UTC offset negated. For a zone at UTC+05:30, EndUTC is
                                ' 5h30 earlier than End, so q is -05:30 and an end at 10:30
                                ' becomes 05:00, written as yyyyMMddT050000Z.
                                Dim q = oeb.EndUTC - oeb.End
                                Dim r = p + q
                                eed = r.ToString("yyyyMMddTHHmmssZ")
                            End If
                        End If

                        Dim r1 As String
                        r1 = Nothing
                        Dim rule As Outlook.RecurrencePattern
                        rule = oeb.GetRecurrencePattern

                        ''Creating RRULE 
                        ''Start and end date of event did not support while creating rule. so doing it manually

                        r1 = r1 + "RRULE:FREQ=DAILY"
                        ' The daily rule has no trailing semicolon. For example, every 2 days with
                        ' no end date gives "RRULE:FREQ=DAILY;INTERVAL=2".
                        r1 = r1 + ";INTERVAL=" + oeb.GetRecurrencePattern.Interval.ToString
                        ' UNTIL is added only for patterns that have an end date, after INTERVAL as
                        ' the rule is written.
                        If Not oeb.GetRecurrencePattern.NoEndDate Then
                            r1 = r1 + ";UNTIL=" + eed + ""
                        End If

                        Dim rr As New List(Of String)

                        If geb.Recurrence Is Nothing Then
                            Return True
                        End If
                        rr = New List(Of String)
                        rr.Add(r1)
                        Dim rto As Boolean = False


                        ' The daily rule must match one of Google's lines character for character.
                        ' Unlike the weekly and yearly branches, no interval or semicolon
                        ' normalisation happens here.
                        For Each r In geb.Recurrence
                            If r = r1 Then
                                rto = True
                            End If
                        Next
                        If (rto = False) Then
                            Return True
                        Else
                        End If

                        ''Checking the weekly events, ignoring a missing interval

                    ElseIf oeb.GetRecurrencePattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursWeekly Then

                        sta = oeb.Start.Year.ToString()
                        If oeb.Start.Month < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Month.ToString()
                        If oeb.Start.Day < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Day.ToString()

                        ''Manually adding start time and end time to rrule
                        Dim c As String
                        c = "DTSTART;VALUE=DATE:" + sta + vbNewLine
                        Dim ed As String
                        If oeb.End <> Date.MinValue Then

                            ed = oeb.End.Year.ToString()
                            If oeb.End.Month < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Month.ToString()
                            If oeb.End.Day < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Day.ToString()
                            c = c + "DTEND;VALUE=DATE:" + ed + vbNewLine
                        End If


                        ''******
                        ''done with adding start and time to rrule above

                        Dim eed As String
                        eed = ""
                        ' UNTIL is derived the same way as in the daily branch: a bare date for
                        ' all-day items, and a UTC time stamp otherwise.
                        If oeb.GetRecurrencePattern().PatternEndDate <> Date.MinValue Then
                            eed = oeb.GetRecurrencePattern().PatternEndDate.Year.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Month < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Month.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Day < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Day.ToString()
                            If oeb.AllDayEvent <> True Then
                                Dim p = oeb.GetRecurrencePattern().PatternEndDate.Date + New TimeSpan(oeb.End.Hour, oeb.End.Minute, oeb.End.Second)
                                Dim q = oeb.EndUTC - oeb.End
                                Dim r = p + q
                                eed = r.ToString("yyyyMMddTHHmmssZ")
                            End If

                        End If

                        Dim r1, rdb As String
                        r1 = Nothing
                        Dim rule As Outlook.RecurrencePattern
                        rule = oeb.GetRecurrencePattern

                        ''Creating RRULE 
                        ''Start and end date of event did not support while creating rule. so doing it manually

                        r1 = r1 + "RRULE:FREQ=WEEKLY;"
                        ' Each weekly segment ends with ";" and BYDAY comes last, e.g.
                        ' "RRULE:FREQ=WEEKLY;INTERVAL=1;BYDAY=" followed by getoutlookDaysmask's
                        ' text.
                        r1 = r1 + "INTERVAL=" + oeb.GetRecurrencePattern.Interval.ToString + ";"
                        If Not oeb.GetRecurrencePattern.NoEndDate Then
                            r1 = r1 + "UNTIL=" + eed + ";"
                        End If

                        r1 = r1 + "BYDAY=" + getoutlookDaysmask(oeb.GetRecurrencePattern.DayOfWeekMask)
                        ''"SU,MO,TU,WE,TH,FR,SA"

                        Dim rr As New List(Of String)
                        If geb.Recurrence Is Nothing Then
                            Return True
                        End If
                        rr = New List(Of String)
                        Dim rto As Boolean = False
                        For Each r In geb.Recurrence
                            rdb = r1
                            ' If Google's line has no INTERVAL, an interval of 0 or 1 is dropped
                            ' from the built rule before comparing. For example,
                            ' "RRULE:FREQ=WEEKLY;INTERVAL=1;BYDAY=X" becomes
                            ' "RRULE:FREQ=WEEKLY;BYDAY=X". Intervals such as 2 stay in the text,
                            ' so they cannot match a Google line without INTERVAL.
                            If Not r.ToUpper.Contains("INTERVAL=") Then

                                rdb = r1.Replace("INTERVAL=0;", "").Replace("INTERVAL=1;", "").Replace("INTERVAL=0", "").Replace("INTERVAL=1", "")
                            End If
                            ' Removes one trailing semicolon when Google's line has none. rdb is
                            ' rebuilt from r1 for each Google line, so edits made for one line do
                            ' not carry over to the next.
                            If Not r.EndsWith(";") And rdb.EndsWith(";") Then
                                rdb = rdb.Substring(0, rdb.Length - 1)
                            End If
                            If r = rdb Then
                                rto = True
                            End If
                        Next

                        If (rto = False) Then
                            Return True
                        Else
                        End If

                    ElseIf oeb.GetRecurrencePattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursMonthly Or oeb.GetRecurrencePattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursMonthNth Then
                        sta = oeb.Start.Year.ToString()

                        If oeb.Start.Month < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Month.ToString()
                        If oeb.Start.Day < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Day.ToString()

                        ''Manually adding start time and end time to rrule
                        Dim c As String
                        c = "DTSTART;VALUE=DATE:" + sta + vbNewLine
                        Dim ed As String
                        If oeb.End <> Date.MinValue Then

                            ed = oeb.End.Year.ToString()
                            If oeb.End.Month < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Month.ToString()
                            If oeb.End.Day < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Day.ToString()
                            c = c + "DTEND;VALUE=DATE:" + ed + vbNewLine
                        End If


                        ''******
                        ''done with adding start and time to rrule above

                        Dim eed As String
                        eed = ""
                        If oeb.GetRecurrencePattern().PatternEndDate <> Date.MinValue Then
                            eed = oeb.GetRecurrencePattern().PatternEndDate.Year.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Month < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Month.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Day < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Day.ToString()
                            If oeb.AllDayEvent <> True Then
                                Dim p = oeb.GetRecurrencePattern().PatternEndDate.Date + New TimeSpan(oeb.End.Hour, oeb.End.Minute, oeb.End.Second)
                                Dim q = oeb.EndUTC - oeb.End
                                Dim r = p + q
                                eed = r.ToString("yyyyMMddTHHmmssZ")
                            End If

                        End If

                        Dim r1 As String
                        r1 = Nothing
                        Dim rule As Outlook.RecurrencePattern
                        rule = oeb.GetRecurrencePattern

                        ''Creating RRULE 
                        ''Start and end date of event did not support while creating rule. so doing it manually

                        r1 = r1 + "RRULE:FREQ=MONTHLY;"

                        ' The monthly rule follows the weekly layout: FREQ, INTERVAL and optional
                        ' UNTIL, each closed with ";", then the day selector.
                        r1 = r1 + "INTERVAL=" + oeb.GetRecurrencePattern.Interval.ToString + ";"
                        If Not oeb.GetRecurrencePattern.NoEndDate Then
                            r1 = r1 + "UNTIL=" + eed + ";"
                        End If

                        ' A nonzero Instance prefixes the week ordinal to whatever
                        ' getoutlookDaysmask returns for the day mask.
                        If oeb.GetRecurrencePattern.Instance <> 0 Then
                            ' Instance 5, Outlook's last occurrence in the month, becomes -1 and
                            ' every other instance is used as its number.
                            r1 = r1 + "BYDAY=" + If(oeb.GetRecurrencePattern.Instance = 5, "-1", oeb.GetRecurrencePattern.Instance.ToString) + getoutlookDaysmask(oeb.GetRecurrencePattern.DayOfWeekMask) + ""
                        End If

                        ' For a pattern on day 15 with no end date, the result is
                        ' "RRULE:FREQ=MONTHLY;INTERVAL=1;BYMONTHDAY=15".
                        If oeb.GetRecurrencePattern.DayOfMonth <> 0 Then
                            r1 = r1 + "BYMONTHDAY=" + oeb.GetRecurrencePattern.DayOfMonth.ToString
                        End If


                        Dim rr As New List(Of String)
                        If geb.Recurrence Is Nothing Then
                            Return True
                        End If
                        rr = New List(Of String)
                        rr.Add(r1)
                        Dim rto As Boolean = False


                        ' The monthly rule must match a Google line exactly. Here neither INTERVAL
                        ' nor a trailing semicolon is normalised.
                        For Each r In geb.Recurrence
                            If r = r1 Then
                                rto = True
                            End If
                        Next
                        If (rto = False) Then
                            Return True
                        Else
                        End If
                    ElseIf (oeb.GetRecurrencePattern.RecurrenceType = Outlook.OlRecurrenceType.olRecursYearly) Then
                        sta = oeb.Start.Year.ToString()
                        If oeb.Start.Month < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Month.ToString()
                        If oeb.Start.Day < 10 Then
                            sta = sta + "0"
                        End If
                        sta = sta + oeb.Start.Day.ToString()

                        ''Manually adding start time and end time to rrule
                        Dim c As String
                        c = "DTSTART;VALUE=DATE:" + sta + vbNewLine
                        Dim ed As String
                        If oeb.End <> Date.MinValue Then
                            ed = oeb.End.Year.ToString()
                            If oeb.End.Month < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Month.ToString()
                            If oeb.End.Day < 10 Then
                                ed = ed + "0"
                            End If
                            ed = ed + oeb.End.Day.ToString()
                            c = c + "DTEND;VALUE=DATE:" + ed + vbNewLine
                        End If
                        Dim eed As String
                        eed = ""
                        If oeb.GetRecurrencePattern().PatternEndDate <> Date.MinValue Then
                            eed = oeb.GetRecurrencePattern().PatternEndDate.Year.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Month < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Month.ToString()
                            If oeb.GetRecurrencePattern().PatternEndDate.Day < 10 Then
                                eed = eed + "0"
                            End If
                            eed = eed + oeb.GetRecurrencePattern().PatternEndDate.Day.ToString()
                            If oeb.AllDayEvent <> True Then
                                Dim p = oeb.GetRecurrencePattern().PatternEndDate.Date + New TimeSpan(oeb.End.Hour, oeb.End.Minute, oeb.End.Second)
                                Dim q = oeb.EndUTC - oeb.End
                                Dim r = p + q
                                eed = r.ToString("yyyyMMddTHHmmssZ")
                            End If

                        End If
                        Dim r1 As String
                        r1 = Nothing
                        Trace.WriteLine(r1)
                        Dim rx As String
                        Dim rule As Outlook.RecurrencePattern
                        rule = oeb.GetRecurrencePattern
                        r1 = r1 + "RRULE:FREQ=YEARLY"
                        Dim yearInterval As Integer = 1
                        Try

                        Catch ex As SystemException
                        End Try
                        ' The yearly rule always carries INTERVAL=1 from yearInterval, then an
                        ' optional ";UNTIL=..." with no trailing semicolon.
                        r1 = r1 + ";INTERVAL=" + yearInterval.ToString
                        If Not oeb.GetRecurrencePattern.NoEndDate Then
                            r1 = r1 + ";UNTIL=" + eed
                        End If
                        Dim rr As New List(Of String)
                        If geb.Recurrence Is Nothing Then
                            Return True
                        End If

                        rr = New List(Of String)
                        rr.Add(r1)
                        Dim rto As Boolean = False
                        For Each r In geb.Recurrence
                            rx = r1
                            ' This uses the same normalisation as the weekly branch. Without an
                            ' end date and with no INTERVAL in Google's line,
                            ' "RRULE:FREQ=YEARLY;INTERVAL=1" becomes "RRULE:FREQ=YEARLY;", and the
                            ' trim below turns it into "RRULE:FREQ=YEARLY".
                            If Not r.ToUpper.Contains("INTERVAL=") Then
                                rx = r1.Replace("INTERVAL=0;", "").Replace("INTERVAL=1;", "").Replace("INTERVAL=0", "").Replace("INTERVAL=1", "")

                            End If
                            If Not r.EndsWith(";") And rx.EndsWith(";") Then
                                rx = rx.Substring(0, rx.Length - 1)
                            End If
                            If r = rx Then
                                rto = True
                            End If
                        Next

                        If (rto = False) Then
                            Return True
                        Else
                        End If
                    End If
                End If
                ''checking if outlook meeting event has reminders or not 
                If oeb.ReminderSet Then

                    ' The reminder is built only to carry Outlook's minutes. A match needs some
                    ' Google override that is a popup with the same minutes, so an email override
                    ' with equal minutes does not count. Further Google overrides beyond the
                    ' matching one are ignored.
                    Dim reminder As New Google.Apis.Calendar.v3.Data.EventReminder
                    reminder.Method = "popup"
                    reminder.Minutes = oeb.ReminderMinutesBeforeStart
                    Dim remd As New Google.Apis.Calendar.v3.Data.Event.RemindersData
                    Dim remds As New List(Of Google.Apis.Calendar.v3.Data.EventReminder)
                    remds.Add(reminder)
                    remd.Overrides = remds
                    remd.UseDefault = False
                    ' An Outlook reminder with no Google overrides at all, for example when Google
                    ' relies on its default reminders, counts as a difference.
                    If geb.Reminders.Overrides Is Nothing Then
                        Return True
                    End If


                    Dim ro As Boolean = False

                    If geb.Reminders.Overrides IsNot Nothing Then

                        For Each r In geb.Reminders.Overrides
                            ''Outlook popup = google popup (true &true)
                            ''Outlook popup = google email (true & false )

                            If r.Method = "popup" And reminder.Minutes = r.Minutes Then
                                ro = True
                                Exit For
                            End If
                        Next
                        If (ro = False) Then
                            Return True
                        Else
                        End If


                    End If

                End If

                ''Checking if Outlook meeting event has attendees or not
                If Not CheckBox18.Checked = True Then
                    ' Attendees are compared only when CheckBox18 is unchecked. A Google event
                    ' with attendees against an Outlook item with no recipients counts as a
                    ' change.
                    If Not geb.Attendees Is Nothing And Not oeb.Recipients.Count > 0 Then
                        Return True
                    End If

                    ' Each Outlook recipient with an SMTP-style address must appear among Google's
                    ' attendees, compared case-insensitively. Addresses without "@", or containing
                    ' "=" or Exchange directory-path markers, are skipped. Extra Google attendees
                    ' cause no difference unless Outlook has no recipients.
                    For Each r As Outlook.Recipient In oeb.Recipients
                        Dim ae As New EventAttendee
                        If r.Address IsNot Nothing Then


                            If r.Address.Contains("@") And Not r.Address.ToUpper.Contains("/OU=EXCHANGEADMINISTRATIVEGROUP") And Not r.Address.ToUpper.Contains("/OU=EXCHANGE ADMINISTRATIVE GROUP") And Not r.Address.ToUpper.Contains("/CN=RECIPIENT") And Not r.Address.Contains("=") Then
                                ae.Email = r.Address

                                If Not geb.Attendees Is Nothing Then
                                    Dim atc As Boolean = False
                                    For Each att In geb.Attendees
                                        If att.Email.ToLower = r.Address.ToLower Then
                                            atc = True
                                        End If
                                    Next

                                    If atc = False Then
                                        Return True
                                    Else
                                        Continue For
                                    End If
                                End If
                                ' Reached only when Google has no attendees at all, so any
                                ' qualifying Outlook recipient counts as a difference.
                                Return True
                            End If
                        End If

                    Next

                End If
                ' cnt_nc grows by one for each call that finds no difference.
                cnt_nc = cnt_nc + 1


                Return False
            End If
        Catch ex As System.InvalidCastException
            ' Logs the Google summary, the Outlook start and the exception message, then falls
            ' through to the final Return True.
            Me.WriteEventErrorLog("Event name : " + geb.Summary + ".oeb start : " + oeb.Start.ToString + "." + ex.Message)
        End Try


        ' Reached only after a caught InvalidCastException, since every other path returns inside
        ' the Try.
        Return True
    End Function

End Class
