' Reconciles deletions between a Google calendar and an Outlook calendar, and reads single values
' out of iCalendar recurrence text. CheckforDelG and CheckforDelO compare the event ID arrays gev
' and oev held in class fields. An ID missing from the other side's array causes that event to be
' deleted on the current side, and the matching counter is incremented. The arrays, counts, etry,
' serv1 and ns must all be filled before either check runs. Each GetRecurrence function splits the
' text at vbCrLf, picks the RRULE, DTSTART or DTEND line, splits it again and converts one part.
' tzs1 resolves an Outlook time zone from a cached collection.
Imports System
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Net.Mail
Imports System.Globalization
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Outlook time zone collection, filled the first time tzs1 runs and reused on later calls.
    ''' </summary>
    Dim tzs As Microsoft.Office.Interop.Outlook.TimeZones
    ''' <summary>
    ''' GmCalcnt is the last index scanned in gev and gen, which are read from index 1 upward.
    ''' OuCalcnt is the number of entries in oev and oen, which are read from index 0.
    ''' </summary>
    Dim GmCalcnt, OuCalcnt As Integer
    ''' <summary>
    ''' Google event IDs, passed as the event ID to Events.Delete and compared against oev. The
    ''' entry at the same index in gen is the matching event.
    ''' </summary>
    Dim gev() As String
    Dim gen() As Google.Apis.Calendar.v3.Data.Event
    ''' <summary>
    ''' Event IDs on the Outlook side, in the same ID space as gev so that Array.IndexOf can compare
    ''' them directly.
    ''' </summary>
    Dim oev() As String
    ''' <summary>
    ''' Outlook entry IDs parallel to oev, resolved to items with ns.GetItemFromID.
    ''' </summary>
    Dim oen() As String
    ''' <summary>
    ''' Its Id selects the Google calendar that CheckforDelG deletes from.
    ''' </summary>
    Dim etry As Google.Apis.Calendar.v3.Data.CalendarListEntry
    ''' <summary>
    ''' Deletion counters. They are only incremented here and never reset in this file.
    ''' </summary>
    Dim cnt_delo, cnt_delg As Integer
    Dim serv1 As Google.Apis.Calendar.v3.CalendarService
    Dim OutlookApplication As Object
    Dim ns As Outlook.NameSpace
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel

    ''' <summary>
    ''' Deletes from Google every event whose ID in gev has no match in oev, logging each removal
    ''' and showing progress in the status bar.
    ''' </summary>
    Sub CheckforDelG()
        Dim i, a_events As Integer
        Dim dont_del As String
        For i = 1 To GmCalcnt
            Try
                dont_del = gen(i).Summary
                ' loops through to check if event was deleted in Outlook...
                a_events = Array.IndexOf(oev, gev(i)) 'if  event is in newly populated array, return index num, else return -1
                ' Array.IndexOf returns -1 when the ID is absent from oev. For example, with
                ' gev(3) = "abc" and oev lacking "abc", event 3 is deleted.
                If a_events = -1 Then
                    'Delete the event from second calendar by its unique ID
                    serv1.Events.Delete(etry.Id, gev(i)).Fetch()
                    'If there is no exception found...
                    WriteEventErrorLog("The Event """ & dont_del & """ has been deleted in Google Calendar.")
                    ' Reached only when Delete and Fetch returned without throwing, so the count
                    ' reflects confirmed deletions.
                    cnt_delg += 1
                End If
                ' Shows the 1-based position, so the last of 20 events reads 20/20.
                ToolStripStatusLabel1.Text = "Checking for Deletion " & i.ToString & "/" & GmCalcnt.ToString
                Me.Refresh2()
                ' loops through Google Cal to see which were deleted from Outlook...
            Catch ex1 As Google.GoogleApiRequestException
                ' An API error for one event is logged and the loop moves on to the next index.
                WriteEventErrorLog(ex1.Message)
            Catch ex As System.SystemException
                ' Code to handle any exception that may occur.
                Trace.WriteLine("Exception in CheckforDelG")
                WriteEventErrorLog(ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Deletes from Outlook every appointment whose ID in oev has no match in gev. It mirrors
    ''' CheckforDelG in the opposite direction.
    ''' </summary>
    Sub CheckforDelO()
        Dim a_events As Integer
        Dim apptItem As Outlook.AppointmentItem
        Dim dont_del As String
        For i = 0 To OuCalcnt - 1
            Try
                ' Resolves the stored entry ID to a live item. The subject is read before deletion
                ' so it can still be logged afterwards.
                apptItem = ns.GetItemFromID(oen(i))
                dont_del = apptItem.Subject
                ' loops through to check if event was deleted in Google Calendar...
                a_events = Array.IndexOf(gev, oev(i)) 'if  event is in newly populated array, return index num, else return -1
                If a_events = -1 Then
                    apptItem.Delete()
                    WriteEventErrorLog("The Event """ & dont_del & """ has been deleted in Outlook.")
                    ' Reached only when Delete did not throw.
                    cnt_delo += 1
                End If
                ' The loop index is 0-based, so for 10 items the display runs from 0/9 to 9/9.
                ToolStripStatusLabel1.Text = "Checking for Deletion " & i.ToString & "/" & (OuCalcnt - 1).ToString
                Me.Refresh2()
                ' loops through Outlook to see which were deleted from Google Cal...
                If apptItem IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(apptItem) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(apptItem)
                apptItem = Nothing
            Catch ex As System.SystemException
                ' Code to handle any exception that may occur.
                Trace.WriteLine("Exception in CheckforDelO")
                WriteEventErrorLog(ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Returns the text after INTERVAL= from the RRULE line. "RRULE:FREQ=WEEKLY;INTERVAL=2" gives
    ''' "2", and a rule without INTERVAL gives Nothing. The text must contain an RRULE line, or
    ''' interval is still Nothing at the second split.
    ''' </summary>
    Function GetRecurrenceInterval(ByVal rec As String) As String
        Dim lines() As String
        Dim freq As String = Nothing
        Dim interval As String = Nothing

        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            ' Upper-casing both sides makes the line match case-insensitive, but the Replace below
            ' only strips an upper-case "RRULE:".
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                interval = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = interval.Split(";")
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("INTERVAL".ToUpper) Then
                interval = lines(i).Replace("INTERVAL=", "")
                freq = interval
                Exit For
            End If
        Next
        Return freq
    End Function
    ''' <summary>
    ''' Returns the FREQ value, such as "MONTHLY" from "FREQ=MONTHLY;BYMONTHDAY=15". It returns "NO
    ''' FREQ" when no upper-case RRULE appears anywhere in the text.
    ''' </summary>
    Function GetRecurrenceFreq(ByVal rec As String) As String
        Dim lines() As String
        Dim freq As String = Nothing
        Dim interval As String = Nothing

        ' "rrule".ToUpper is "RRULE" and Contains is case-sensitive, so a lower-case rrule line
        ' also yields "NO FREQ".
        If Not rec.Contains("rrule".ToUpper) Then
            Return "NO FREQ"
        End If

        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                interval = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = interval.Split(";")
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("FREQ".ToUpper) Then
                interval = lines(i).Replace("FREQ=", "")
                freq = interval
                Exit For
            End If
        Next
        Return freq
    End Function
    ''' <summary>
    ''' Returns the COUNT value as text, for example "10" from "FREQ=DAILY;COUNT=10", or Nothing
    ''' when no part contains COUNT.
    ''' </summary>
    Function GetRecurrenceCount(ByVal rec As String) As String
        Dim lines() As String
        Dim count As String = Nothing
        Dim interval As String = Nothing

        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                interval = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = interval.Split(";")
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("COUNT".ToUpper) Then
                interval = lines(i).Replace("COUNT=", "")
                count = interval
                Exit For
            End If
        Next
        Return count
    End Function
    ''' <summary>
    ''' Returns the BYMONTHDAY value as text, for example "15" from "FREQ=MONTHLY;BYMONTHDAY=15", or
    ''' Nothing when absent.
    ''' </summary>
    Function GetRecurrenceDOM(ByVal rec As String) As String
        Dim lines() As String
        Dim dom As String = Nothing
        Dim bymonthday As String = Nothing

        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                bymonthday = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = bymonthday.Split(";")
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("BYMONTHDAY".ToUpper) Then
                bymonthday = lines(i).Replace("BYMONTHDAY=", "")
                dom = bymonthday
                Exit For
            End If
        Next
        Return dom
    End Function
    ''' <summary>
    ''' Builds a day bitmask from BYDAY with Sunday=1, Monday=2 and so on up to Saturday=64,
    ''' matching Outlook's OlDaysOfWeek values. "BYDAY=MO,WE,FR" gives 2 Or 8 Or 32 = 42.
    ''' </summary>
    Function GetRecurrenceDOW(ByVal rec As String) As Integer
        Dim lines() As String
        Dim dow As Integer = 0
        Dim bydayofweek As String = Nothing
        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                bydayofweek = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = bydayofweek.Split(";")
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("BYDAY".ToUpper) Then
                bydayofweek = lines(i).Replace("BYDAY=", "")

                ' dow is still 0 here, so adding 1 has the same effect as Or 1.
                If bydayofweek.Contains("SU") Then dow += 1
                If bydayofweek.Contains("MO") Then dow = dow Or 2
                ' Any position prefix is ignored, so "BYDAY=2TU" still sets only the Tuesday bit,
                ' giving 4.
                If bydayofweek.Contains("TU") Then dow = dow Or 4
                If bydayofweek.Contains("WE") Then dow = dow Or 8
                If bydayofweek.Contains("TH") Then dow = dow Or 16
                If bydayofweek.Contains("FR") Then dow = dow Or 32
                If bydayofweek.Contains("SA") Then dow = dow Or 64
                Exit For
            End If
        Next
        Return dow
    End Function
    ''' <summary>
    ''' Returns the week-of-month position for monthly or yearly rules, with -1 (last) mapped to 5.
    ''' </summary>
    Function GetRecurrenceDOW2(ByVal rec As String) As Integer
        Dim lines() As String
        Dim dow As Integer = 0
        Dim bydayofweek As String = Nothing
        Dim WeekNumberofMonth As String = Nothing

        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                bydayofweek = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = bydayofweek.Split(";")
        ' The check is case-sensitive and looks at the whole rule, not only one part.
        If Not bydayofweek.Contains("BYSETPOS") Then
            For i = 0 To lines.Length - 1
                If lines(i).ToUpper.Contains("BYDAY".ToUpper) Then
                    ' For a single prefixed day such as "2TU", stripping the day code leaves "2",
                    ' which converts implicitly to the Integer 2.
                    bydayofweek = lines(i).Replace("BYDAY=", "")

                    If bydayofweek.Contains("SU") Then dow = bydayofweek.Replace("SU", "")
                    If bydayofweek.Contains("MO") Then dow = bydayofweek.Replace("MO", "")
                    If bydayofweek.Contains("TU") Then dow = bydayofweek.Replace("TU", "")
                    If bydayofweek.Contains("WE") Then dow = bydayofweek.Replace("WE", "")
                    If bydayofweek.Contains("TH") Then dow = bydayofweek.Replace("TH", "")
                    If bydayofweek.Contains("FR") Then dow = bydayofweek.Replace("FR", "")
                    ' Each matching day code overwrites dow, so only single-day values such as
                    ' "-1FR" convert cleanly. That example gives -1, which then becomes 5.
                    If bydayofweek.Contains("SA") Then dow = bydayofweek.Replace("SA", "")
                    Exit For
                End If
            Next
        Else
            For i = 0 To lines.Length - 1
                If lines(i).ToUpper.Contains("BYSETPOS".ToUpper) Then
                    WeekNumberofMonth = lines(i).Replace("BYSETPOS=", "")
                    WeekNumberofMonth = WeekNumberofMonth.Replace(";", "")
                    ' The BYSETPOS text converts implicitly to an Integer. There is no Exit For,
                    ' so the last BYSETPOS part wins.
                    dow = WeekNumberofMonth
                    If dow = -1 Then dow = 5
                End If
            Next
        End If
        If dow = -1 Then dow = 5
        Return dow
    End Function
    ''' <summary>
    ''' Returns DTSTART as a DateTime, or DateTime.MinValue when the text has no upper-case DTSTART.
    ''' </summary>
    Function GetRecurrenceStart(ByVal rec As String) As DateTime
        ' Retrieves the start date/time
        Dim GetRecurrenceStartT As DateTime
        If Not rec.Contains("DTSTART") Then
            Return DateTime.MinValue
        End If
        Dim lines() As String
        ' tstr is a String, so each parsed DateTime passes through an implicit string conversion
        ' before it is returned as a DateTime.
        Dim tstr As String = Nothing
        Dim start As String = Nothing
        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("dtstart;".ToUpper) = True Or lines(i).ToUpper.Contains("dtstart:".ToUpper) = True Then
                ' For "DTSTART;TZID=X:yyyyMMddTHHmmss", removing "DTSTART;" and splitting on ":"
                ' puts the timestamp in lines(1). The plain "DTSTART:value" form splits the same
                ' way.
                start = lines(i).Replace("DTSTART;", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = start.Split(":")
        ' Length 15 is a date and time without a zone suffix, and it is parsed as written.
        If lines(1).Length = 15 Then
            tstr = DateTime.ParseExact(lines(1), "yyyyMMddTHHmmss", System.Globalization.CultureInfo.InvariantCulture)
            Return tstr
        End If
        If lines(1).Length = 16 Then
            ' The format's T and Z are literal characters, not specifiers. AssumeUniversal reads
            ' the trailing-Z time as UTC and gives it back as local time.
            tstr = DateTime.ParseExact(lines(1), "yyyyMMddTHHmmssZ", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeUniversal)
            Return tstr
        End If

        ' Length 8 is a date-only value, which parses to midnight of that day.
        If lines(1).Length = 8 Then
            tstr = DateTime.ParseExact(lines(1), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            Return tstr
        End If
        ' Any other length returns the default DateTime, which equals DateTime.MinValue.
        Return GetRecurrenceStartT
    End Function
    ''' <summary>
    ''' Returns the day of month of DTSTART. The Return Nothing in this Integer function yields 0
    ''' when DTSTART is absent.
    ''' </summary>
    Function GetRecurrenceStartDate(ByVal rec As String) As Integer
        ' Retrieves just the start date.
        Dim sdate As DateTime
        Dim GetRecurrenceStartDateT As Integer
        If Not rec.Contains("DTSTART") Then
            Return Nothing
        End If
        Dim lines() As String
        Dim start As String = Nothing
        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            ' Both the "DTSTART;" form with parameters and the plain "DTSTART:" form are matched.
            If lines(i).ToUpper.Contains("dtstart;".ToUpper) Or lines(i).ToUpper.Contains("dtstart:".ToUpper) Then
                start = lines(i).Replace("DTSTART;", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = start.Split(":")

        ' Only the 15- and 8-character forms are handled. A 16-character value ending in Z falls
        ' through and returns 0.
        If lines(1).Length = 15 Then
            sdate = DateTime.ParseExact(lines(1), "yyyyMMddTHHmmss", System.Globalization.CultureInfo.InvariantCulture)
            Return sdate.Day
        End If

        If lines(1).Length = 8 Then
            sdate = DateTime.ParseExact(lines(1), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            Return sdate.Day
        End If
        Return GetRecurrenceStartDateT
    End Function
    ''' <summary>
    ''' Returns the month (1 to 12) of DTSTART, or 0 when DTSTART is absent or has an unhandled
    ''' length such as the Z form.
    ''' </summary>
    Function GetRecurrenceStartMonth(ByVal rec As String) As Integer
        ' Retrieves just the start month.
        Dim sdate As DateTime
        Dim GetRecurrenceStartMonthT As Integer
        If Not rec.Contains("DTSTART") Then
            Return Nothing
        End If
        Dim lines() As String
        Dim start As String = Nothing
        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("dtstart;".ToUpper) Or lines(i).ToUpper.Contains("dtstart:".ToUpper) Then
                start = lines(i).Replace("DTSTART;", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = start.Split(":")

        If lines(1).Length = 15 Then
            sdate = DateTime.ParseExact(lines(1), "yyyyMMddTHHmmss", System.Globalization.CultureInfo.InvariantCulture)
            Return sdate.Month
        End If

        If lines(1).Length = 8 Then
            sdate = DateTime.ParseExact(lines(1), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            Return sdate.Month
        End If

        Return GetRecurrenceStartMonthT
    End Function
    ''' <summary>
    ''' Mirrors GetRecurrenceStart for DTEND, with the same three lengths and the same MinValue
    ''' results.
    ''' </summary>
    Function GetRecurrenceEnd(ByVal rec As String) As DateTime
        ' Retrieves the end date/time
        Dim GetRecurrenceEndT As DateTime
        If Not rec.Contains("DTEND") Then
            Return DateTime.MinValue
        End If
        Dim lines() As String
        Dim tstr As String = Nothing
        Dim ends As String = Nothing
        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("dtend;".ToUpper) = True Or lines(i).ToUpper.Contains("dtend:".ToUpper) = True Then
                ends = lines(i).Replace("DTEND;", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = ends.Split(":")

        If lines(1).Length = 15 Then
            tstr = DateTime.ParseExact(lines(1), "yyyyMMddTHHmmss", System.Globalization.CultureInfo.InvariantCulture)
            Return tstr
        End If
        If lines(1).Length = 16 Then
            tstr = DateTime.ParseExact(lines(1), "yyyyMMddTHHmmssZ", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeUniversal)
            Return tstr
        End If

        If lines(1).Length = 8 Then
            tstr = DateTime.ParseExact(lines(1), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            Return tstr
        End If

        Return GetRecurrenceEndT

    End Function
    ''' <summary>
    ''' Returns the RRULE UNTIL value as a DateTime. For example, "UNTIL=" followed by 8 digits
    ''' parses as a date at midnight.
    ''' </summary>
    Function GetRecurrenceUntil(ByVal rec As String) As DateTime
        ' Returns which Date the recurrence period ends
        Dim lines() As String
        Dim uts As String = Nothing
        Dim until As String = Nothing
        lines = rec.Split(vbCrLf)
        For i = 0 To lines.Length - 1
            If lines(i).ToUpper.Contains("rrule".ToUpper) Then
                until = lines(i).Replace("RRULE:", "")
                Exit For
            End If
        Next
        Array.Clear(lines, 0, lines.Length)
        lines = until.Split(";")
        For i = 0 To lines.Length - 1
            ' The first part containing UNTIL is used.
            If lines(i).ToUpper.Contains("UNTIL".ToUpper) Then
                until = lines(i).Replace("UNTIL=", "")
                uts = until
                Exit For
            End If
        Next
        ' It stays the default DateTime when UNTIL is absent or its length is neither 16 nor 8.
        Dim GetRecurrenceUntilT As DateTime = New DateTime()
        If Not uts Is Nothing Then
            If uts.Length = 16 Then
                ' No AssumeUniversal style is passed here, unlike GetRecurrenceStart, so a
                ' trailing-Z time is kept as written instead of being converted to local time.
                GetRecurrenceUntilT = DateTime.ParseExact(uts, "yyyyMMddTHHmmssZ", System.Globalization.CultureInfo.InvariantCulture)
            ElseIf uts.Length = 8 Then
                GetRecurrenceUntilT = DateTime.ParseExact(uts, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            End If
        End If
        Return GetRecurrenceUntilT
    End Function
    ''' <summary>
    ''' Returns the Outlook TimeZone whose ID equals timz exactly, or Nothing after logging when no
    ''' zone matches.
    ''' </summary>
    Function tzs1(ByVal timz As String) As Outlook.TimeZone
        If tzs Is Nothing Then
            Try
                ' OutlookApplication is late-bound, so the property is resolved at run time. Only
                ' a NullReferenceException is caught here.
                tzs = OutlookApplication.TimeZones
            Catch ex As NullReferenceException
                WriteEventErrorLog("Cant init outlook..." & ex.Message)
            End Try
        End If
        For Each tz As Outlook.TimeZone In tzs
            If tz.ID = timz Then
                Return tz
            End If
        Next
        WriteEventErrorLog("Unknown Time Zone : " & timz & ".")
        ' Callers receive Nothing for an unresolved zone and must check for it before use.
        Return Nothing ' should never happen but exceptions occurred when a TZ was not resolved...
    End Function
End Class
