' Works out daylight-saving-adjusted start times for recurring Outlook appointments and formats
' dates without seconds. CheckDst builds two throwaway appointments through app1 in the same time
' zone, one at the series start and one at a candidate date. It moves the candidate's time of day
' by the gap between their reported start times. CheckRecurrenceinInterval steps through 30 days,
' runs each day's time through CheckDst, and asks the recurrence pattern for an occurrence at that
' exact moment. It adds to totski when none is found.
Imports System
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports Google.Apis.Calendar
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Authentication
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports DotNetOpenAuth
Imports DotNetOpenAuth.OAuth2
Imports Google
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Incremented by CheckRecurrenceinInterval each time a 30-day scan finds no occurrence.
    ''' </summary>
    Dim totski As Integer
    Dim int As String

    Function CheckDst(ByVal sDt As DateTime, ByVal cDt As DateTime, ByVal tz As Microsoft.Office.Interop.Outlook.TimeZone) As Date

        ' Holds the last step reached, so the error logs below can say where a failure happened.
        Dim x As String = ""
        Try

            Dim app As AppointmentItem = app1.CreateItem(OlItemType.olAppointmentItem)
            x = "start"
            ' Converting through the default string form drops any fraction of a second.
            Dim sDt1 As Date = sDt.ToString()
            x = "ddf"
            app.Start = sDt1
            x = "timewe"
            app.StartTimeZone = tz
            app.EndTimeZone = tz
            x = "tz"
            Dim app2 As AppointmentItem = app1.CreateItem(OlItemType.olAppointmentItem)
            x = "start1"
            Dim cDt1 As Date = cDt.ToString()

            x = "ddf4"

            app2.Start = cDt1
            x = "timewe1"
            app2.StartTimeZone = tz
            app2.EndTimeZone = tz
            x = "tz1"

            ' Compares the two appointments' times of day as Outlook reports them once the zone is
            ' set; for example, 09:00 and 10:00 give a one-hour diffspan.
            Dim os As New TimeSpan(app2.Start.Hour, app2.Start.Minute, app2.Start.Second)
            Dim ss As New TimeSpan(app.Start.Hour, app.Start.Minute, app.Start.Second)
            Dim diffspan As TimeSpan = os - ss
            x = "diffspan"
            Dim ctspan As New TimeSpan(cDt.Hour, cDt.Minute, cDt.Second)
            ctspan = ctspan + diffspan
            x = "ctspan"
            ' Adding to the date can roll over, so a time of 23:30 plus one hour gives 00:30 on
            ' the next day.
            cDt1 = cDt.Date + ctspan
            x = "cdt1"

            Return cDt1
        Catch nullex As NullReferenceException
            ' Every failure path returns the series start sDt rather than the candidate date.
            WriteEventErrorLog("Error in module Dst : " + x)
            Return sDt

        Catch comEx As System.Runtime.InteropServices.COMException
            WriteEventErrorLog("Error accessing appointment : " + x)
            Return sDt

        Catch sysEx As System.SystemException
            WriteEventErrorLog("System Error reading appointment : " + x)
            Return sDt

        End Try

    End Function
    Function CheckRecurrenceinInterval(ByVal itn As AppointmentItem, ByVal d1 As Date, ByVal d2 As Date) As Boolean

        Dim mdate As DateTime = d1.Date
        Dim cmdate As DateTime = mdate

        ' All-day items start the scan at midnight; timed items use d1's date with the series'
        ' start time.
        If (Not itn.AllDayEvent) Then
            mdate = (d1.Date) + New TimeSpan(itn.Start.Hour, itn.Start.Minute, itn.Start.Second)
            cmdate = CheckDst(itn.Start, mdate, itn.StartTimeZone)
        End If
        ' Covers 30 consecutive days, starting with d1 itself.
        For i As Integer = 0 To 29
            ' check reccurence for next one month from current date
            Try
                ' check if occurence present by current date
                Dim occurence As AppointmentItem
                ' GetOccurrence throws when there is no occurrence at exactly cmdate, so the catch
                ' below just moves on to the next day.
                occurence = itn.GetRecurrencePattern().GetOccurrence(cmdate)
                Return True
            Catch sysEx As System.SystemException
            End Try
            mdate = DateAdd(DateInterval.Day, 1, mdate)
            ' From the second day onward the time goes through CheckDst even for all-day items.
            cmdate = CheckDst(itn.Start, mdate, itn.StartTimeZone)
        Next
        totski = totski + 1

        Return False

    End Function

    Function Cusformatg(ByVal dt As Date) As String
        Dim dtstring As String = ""
        Dim datee As String
        Dim month As String
        Dim year As String
        Dim hr As String
        Dim min As String
        Dim sec As String
        Dim ap As String
        Dim ab As String = dt.ToString()
        Dim dateArray() As String = ab.Split(New Char() {" "c})
        Dim seperator As String = ""

        ' Uses the first non-digit character in the time part as the separator, for example ':' in
        ' "9:07:05".
        For Each s As Char In (dateArray(1)).ToCharArray()


            If Asc(s) < 48 Or Asc(s) > 57 Then
                'Take this one as seperator
                seperator = s
                Exit For
            End If
        Next


        ' Cuts the time at the last separator, so "9:07:05" becomes "9:07".
        Dim dateString As String = dateArray(1).Substring(0, dateArray(1).LastIndexOf(seperator))

        year = dt.ToString("yyyy")
        month = dt.ToString("MM")
        datee = dt.ToString("dd")
        hr = dt.ToString("hh")
        min = dt.ToString("mm")
        sec = dt.ToString("ss")
        ap = dt.ToString("tt")

        If (dateArray.Length = 3) Then
            dtstring = dateArray(0) & " " & (dateString) & " " & (dateArray(2))
        ElseIf dateArray.Length = 2 Then

            dtstring = dateArray(0) + " " + dateString


        End If
        ' If the split gave neither two nor three parts, falls back to removing the last ':' and
        ' the two characters after it.
        If ((dtstring Is Nothing) Or dtstring = "") Then

            If dt.ToString().LastIndexOf(":") <> dt.ToString().IndexOf(":") Then
                Return dt.ToString().Remove(dt.ToString().LastIndexOf(":"), 3)
            Else
                Return dt.ToString()
            End If

        Else
            Return dtstring
        End If
    End Function
End Class
