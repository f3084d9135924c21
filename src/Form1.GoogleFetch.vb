' Reads events from the Google calendar chosen in ComboBox3 into form-level arrays.
' GetAllGmlEvents lists events in the GmailAuth browser and writes back the first instance of each
' id containing an underscore. Helpers build date strings, append to a log, recover the Outlook
' namespace and copy an Outlook reminder onto a Google event. GetAllGmailEvents relies on serv1
' and etry, which InitializeAuthEvents builds from authf and the calendar list. It pages through
' events, fills gen, gev, gev1 and gev2 from index 1 with GmCalcnt as the count, and sets gcf1
' when fetching fails.
Imports System.Net
Imports System.IO
Imports System.Threading.Timer
Imports Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Services
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports System.Security.Cryptography.X509Certificates
Imports System.Globalization
Imports System.Configuration
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Start of each stored event as text, either Start.Date or Start.DateTime, at the same index
    ''' as the event in gen and its id in gev.
    ''' </summary>
    Dim gev1() As String
    ''' <summary>
    ''' Summary of each stored event, at the same index as gev; the slot stays Nothing when the
    ''' event has no summary.
    ''' </summary>
    Dim gev2() As String
    ''' <summary>
    ''' Set True on every failure path in GetAllGmailEvents; nothing in this code sets it back to
    ''' False.
    ''' </summary>
    Dim gcf1 As Boolean
    ''' <summary>
    ''' Authenticator handed to each CalendarService built here, so every request runs under the
    ''' same authorization.
    ''' </summary>
    Dim authf As OAuth2Authenticator(Of NativeApplicationClient)

    ''' <summary>
    ''' Builds an RFC 3339 timestamp with the local offset; for example, 09:05:07 on the 3rd of a
    ''' month at offset +05:30 gives yyyy-MM-03T09:05:07+05:30.
    ''' </summary>
    Function CusDateFormat(ByVal dt As DateTime) As String
        Dim yr, mn, dt1, hr, min, sec As String
        Dim mydtFilter As String = ""
        yr = dt.ToString("yyyy")
        mn = dt.ToString("MM")
        dt1 = dt.ToString("dd")
        hr = dt.ToString("HH")
        min = dt.ToString("mm")
        sec = dt.ToString("ss")
        Dim npoint As String = dt.ToString("zzz")
        mydtFilter = yr & "-" & mn & "-" & dt1 & "T" & hr & ":" & min & ":" & sec & npoint
        Return mydtFilter
    End Function
    ''' <summary>
    ''' Same text as CusDateFormat but with no offset, so the result is a local wall-clock time with
    ''' no zone attached.
    ''' </summary>
    Function CusDateFormat1(ByVal dt As DateTime) As String
        Dim yr, mn, dt1, hr, min, sec As String
        Dim mydtFilter As String = ""
        yr = dt.ToString("yyyy")
        mn = dt.ToString("MM")
        dt1 = dt.ToString("dd")
        hr = dt.ToString("HH")
        min = dt.ToString("mm")
        sec = dt.ToString("ss")
        Dim npoint As String = dt.ToString("zzz")
        mydtFilter = yr & "-" & mn & "-" & dt1 & "T" & hr & ":" & min & ":" & sec
        Return mydtFilter
    End Function

    Public Sub GetAllGmailEvents()
        Dim CurFld = "start"
        Try
            ToolStripStatusLabel1.Text = "Fetching all Gmail Events"
            Refresh2()
            ' Array.Clear sets entries to Nothing but keeps the lengths, so these arrays must
            ' already be allocated and their size limits how many events can be stored.
            Array.Clear(gev, 0, gev.Length)
            Array.Clear(gev1, 0, gev1.Length)
            Array.Clear(gev2, 0, gev2.Length)
            Array.Clear(gen, 0, gen.Length)
            GmCalcnt = 0
            Dim gmcnt As Integer = 0
            Dim elr As EventsResource.ListRequest = serv1.Events.List(etry.Id)
            CurFld = "elr"
            Dim dtfil As Date = Date.Now
            ' Midnight today in local time, which is the start of the query window.
            Dim SdtFil As System.DateTime = New System.DateTime(dtfil.Year, dtfil.Month, dtfil.Day, 0, 0, 0)
            ' The zzz offset makes Google read this bound as local midnight rather than UTC.
            elr.TimeMin = SdtFil.ToString("yyyy-MM-dd'T'HH:mm:sszzz")

            ' The window covers 30 days from local midnight today.
            Dim EdtFil As System.DateTime = DateAdd(DateInterval.Day, 30, SdtFil)
            elr.TimeMax = EdtFil.ToString("yyyy-MM-dd'T'HH:mm:sszzz")

            ' With CheckBox8 ticked, the lower bound moves from midnight to the current moment.
            If CheckBox8.Checked = True Then
                elr.TimeMin = CusDateFormat(Now())
            End If
            CurFld = "time-min"
            Dim events As Google.Apis.Calendar.v3.Data.Events
            Try
                ' This fetch surfaces errors before paging starts; the loop fetches the same first
                ' page again because PageToken is still unset.
                events = elr.Fetch()
                CurFld = "elr-fetch"
            Catch ex As Google.GoogleApiRequestException
                ' The quota error is detected only by its message text; like the other early
                ' exits, it returns before the separator line is logged.
                If ex.Message.Contains("Daily Limit Exceeded") Then
                    gcf1 = True
                    WriteEventErrorLog("Error Loading calendar list..Try after some time")
                    WriteEventErrorLog("Field : " & CurFld)
                    ToolStripStatusLabel1.Text = "Error Loading calendar list..Try after some time"
                    Exit Sub
                End If
                gcf1 = True
                WriteEventErrorLog("check proxy settings and network connection." & ex.Message)
                WriteEventErrorLog("Calendar : " & etry.Summary)
                If ex.InnerException IsNot Nothing Then
                    WriteEventErrorLog("inner exo :" & ex.InnerException.Message)
                End If
                WriteEventErrorLog("Field : " & CurFld)
                ToolStripStatusLabel1.Text = "check proxy settings and network connection"
                Exit Sub
            Catch ex As ConfigurationErrorsException
                gcf1 = True
                WriteEventErrorLog("Configuration exception : " & ex.Message)
                WriteEventErrorLog("Field : " & CurFld)
                ToolStripStatusLabel1.Text = "Check values in Proxy settings"
                Exit Sub
            End Try
            Dim int As String = ""
            Dim elstCnt As Integer = 1
            ' Each pass fetches one page, stores its events and follows NextPageToken until Google
            ' returns none.
            Do
                Try
                    events = elr.Fetch()
                    CurFld = "elr-fetch-inside1"
                Catch ex As Google.GoogleApiRequestException
                    If ex.Message.Contains("Daily Limit Exceeded") Then
                        gcf1 = True
                        WriteEventErrorLog("Error Loading calendar list..Try after some time")
                        WriteEventErrorLog("Field : " & CurFld)
                        ToolStripStatusLabel1.Text = "Error Loading calendar list..Try after some time"
                        Exit Sub
                    End If
                    gcf1 = True
                    WriteEventErrorLog("check proxy settings and network connection")
                    WriteEventErrorLog("Field : " & CurFld)
                    ToolStripStatusLabel1.Text = "check proxy settings and network connection"
                    Exit Sub
                Catch ex As ConfigurationErrorsException
                    gcf1 = True
                    WriteEventErrorLog("Configuration Exception1  : " & ex.Message)
                    WriteEventErrorLog("Field : " & CurFld)
                    ToolStripStatusLabel1.Text = "Check Proxy settings"
                    Exit Sub
                Catch ex As SystemException
                    gcf1 = True
                    WriteEventErrorLog("Check Error Msg in Gmail fetch. " & ex.Message)
                    WriteEventErrorLog("Field : " & CurFld)
                    Exit Sub
                End Try

                If events.Items IsNot Nothing Then
                    ' gmcnt grows page by page, so the total shown in the progress text rises as
                    ' later pages arrive.
                    gmcnt = gmcnt + events.Items.Count
                    CurFld = "tocnt"
                    For Each eventItem In events.Items
                        Try
                            CurFld = "_deleted-Event-Check"
                            ' Ids containing an underscore are skipped when they have no Start;
                            ' any exception during this check, such as a Nothing Id, also skips
                            ' the item.
                            If eventItem.Id.Contains("_") = True Then
                                If eventItem.Start IsNot Nothing Then
                                    Trace.WriteLine(eventItem.Start.Date)
                                Else
                                    Continue For
                                End If
                            End If

                        Catch ex As SystemException
                            Continue For
                        End Try
                        ' A non-recurring all-day event whose end date equals today's date is
                        ' skipped; timed events have Start.Date Nothing and pass this test.
                        If eventItem.Recurrence Is Nothing Then
                            If eventItem.Start IsNot Nothing Then
                                If eventItem.Start.Date IsNot Nothing Then
                                    If eventItem.End.Date = SdtFil.Date Then
                                        Continue For
                                    End If
                                End If
                            End If
                        End If


                        ' GmCalcnt counts the events that got past the filters and is the first
                        ' number in the progress text.
                        GmCalcnt = GmCalcnt + 1
                        ' Slots are filled from index 1 because elstCnt starts at 1, so index 0 of
                        ' each array stays empty.
                        gen(elstCnt) = eventItem
                        CurFld = "Eventt"
                        gev(elstCnt) = eventItem.Id
                        CurFld = "Eventt-id"
                        If eventItem.Start IsNot Nothing Then
                            CurFld = "e-start-check"
                            If eventItem.Start.Date IsNot Nothing Then
                                gev1(elstCnt) = eventItem.Start.Date

                            End If
                            CurFld = "Ev-Start-Date"
                            If eventItem.Start.DateTime IsNot Nothing Then
                                ' When both fields are set, the date-time overwrites the date
                                ' stored just above.
                                gev1(elstCnt) = eventItem.Start.DateTime

                            End If
                            CurFld = "Ev-Start-Datetime"
                            If eventItem.Summary IsNot Nothing Then
                                gev2(elstCnt) = eventItem.Summary
                            End If
                            CurFld = "Ev-Summary"

                            Try

                            Catch e As SystemException

                            End Try
                            Try
                                ToolStripStatusLabel1.Text = "Fetching  Gmail Event " & GmCalcnt.ToString & "/" & gmcnt.ToString
                                WriteEventErrorLog("Fetching  Gmail Event " & GmCalcnt.ToString & "/" & gmcnt.ToString & " , " & eventItem.Id)
                                Refresh2()
                            Catch e As SystemException
                                WriteEventErrorLog("error at gmailcnt ")
                            End Try

                            ' elstCnt advances only when Start is present, so an event without a
                            ' start keeps its slot, and the next stored event overwrites it even
                            ' though GmCalcnt counted both.
                            elstCnt += 1
                        End If
                    Next
                End If

                ' A missing NextPageToken marks the last page; otherwise the token is copied into
                ' the same request and the loop fetches again.
                If events.NextPageToken Is Nothing Then Exit Do
                CurFld = "Bfr-nextpage-token"
                elr.PageToken = events.NextPageToken
                CurFld = "Afr-nextpage-token"
            Loop
            Refresh2()
        Catch NRR As NullReferenceException
            gcf1 = True
            WriteEventErrorLog("NRRException : " & NRR.Message)
            WriteEventErrorLog("Field : " & CurFld)
        Catch ex As WebException
            gcf1 = True
            WriteEventErrorLog("webexcepTIon : " & ex.Message)
            WriteEventErrorLog("Field : " & CurFld)
        Catch ex As DotNetOpenAuth.Messaging.ProtocolException
            gcf1 = True
            WriteEventErrorLog("Error connecting to Google for Auth : " & ex.Message)
            WriteEventErrorLog("Field : " & CurFld)
        End Try
        ' Reached only on normal completion or through the outer catches; the Exit Sub paths above
        ' skip it.
        WriteEventErrorLog("---------------------------------------------------------------------------")
    End Sub
    ''' <summary>
    ''' Opens, appends to and closes EventErrors.Log under the user's application data folder on
    ''' each call, stamping each line with the time; an empty message writes a blank line with no
    ''' timestamp.
    ''' </summary>
    Public Sub WriteEventErrorLog(ByVal Err As String)
        Dim file As New System.IO.StreamWriter(System.Windows.Forms.Application.UserAppDataPath & "\\EventErrors.Log", True)
        If Err <> "" Then
            file.WriteLine(Now.ToString & "  " & Err)
        Else
            file.WriteLine("")
        End If
        file.Close()
    End Sub
    Public Sub InitializeAuthEvents()
        Dim inif As New BaseClientService.Initializer
        inif.Authenticator = authf
        ' A new service is built on each call, so a changed authf takes effect here.
        serv1 = New CalendarService(inif)

        Dim calplist As Google.Apis.Calendar.v3.CalendarListResource.ListRequest = serv1.CalendarList.List

        ' Math.Max turns SelectedIndex -1 (nothing selected) into 0, so the first calendar is used
        ' when no choice is made.
        Dim calendarList As Google.Apis.Calendar.v3.Data.CalendarList = calplist.Fetch()

        ' Uses the calendar chosen in ComboBox3, which lists the calendars in the same order.
        etry = calendarList.Items(Math.Max(ComboBox3.SelectedIndex, 0))

    End Sub
    ''' <summary>
    ''' Rebuilds the service and calendar choice the same way as InitializeAuthEvents, then walks
    ''' one page of events, listing their summaries and updating one instance per id containing an
    ''' underscore.
    ''' </summary>
    Public Sub GetAllGmlEvents()
        Dim inif As New BaseClientService.Initializer
        inif.Authenticator = authf
        serv1 = New CalendarService(inif)

        Dim calplist As Google.Apis.Calendar.v3.CalendarListResource.ListRequest = serv1.CalendarList.List

        Dim calendarList As Google.Apis.Calendar.v3.Data.CalendarList = calplist.Fetch()

        etry = calendarList.Items(Math.Max(ComboBox3.SelectedIndex, 0))
        MsgBox("Etry ID" & etry.Id)
        Dim elr As EventsResource.ListRequest = serv1.Events.List(etry.Id)
        ' Only one request is made and NextPageToken is never followed, so only the first page
        ' returned is processed.
        elr.MaxResults = 10000
        If CheckBox8.Checked = True Then
            elr.TimeMin = Now().ToString("yyyy-MM-dd'T'HH:mm:sszzz")
        End If

        Dim events As Google.Apis.Calendar.v3.Data.Events = elr.Fetch()
        Dim int As String = ""
        Dim elstCnt As Integer = 0
        If events.Items IsNot Nothing Then
            For Each eventItem In events.Items

                My.Forms.GmailAuth.WebBrowser1.ScriptErrorsSuppressed = True
                ' The whole list is rebuilt and reassigned on every item, so the browser redraws
                ' it each time; numbering starts at 0 and HtmlEncode stops summaries being read as
                ' markup.
                int = int & elstCnt.ToString() & "." & WebUtility.HtmlEncode(eventItem.Summary) & vbNewLine
                My.Forms.GmailAuth.WebBrowser1.DocumentText = int

                ' For each id containing "_", instances are expanded between its start and end
                ' (the date, or the date-time of a timed event) and the first one is written back
                ' unchanged; an empty result throws at Items(0).
                If eventItem.Id.Contains("_") Then
                    If eventItem.Start IsNot Nothing Then
                        Dim elrnew As EventsResource.ListRequest = serv1.Events.List(etry.Id)
                        elrnew.SingleEvents = True
                        elrnew.MaxResults = 10000
                        elrnew.TimeMin = Convert.ToDateTime(If(eventItem.Start.Date, eventItem.Start.DateTime)).ToString("yyyy-MM-dd'T'HH:mm:ss.fffZ")
                        elrnew.TimeMax = Convert.ToDateTime(If(eventItem.End.Date, eventItem.End.DateTime)).ToString("yyyy-MM-dd'T'HH:mm:ss.fffZ")

                        Dim Neventss As Google.Apis.Calendar.v3.Data.Events = elrnew.Fetch()

                        Dim NeventItem = Neventss.Items(0)

                        ' The instance goes back through Events.Update with the fields it was
                        ' fetched with.
                        serv1.Events.Update(NeventItem, etry.Id, NeventItem.Id).Fetch()
                    End If
                End If
                elstCnt += 1
                My.Forms.GmailAuth.WebBrowser1.Update()

            Next
        End If
        MsgBox("finished")
    End Sub
    ''' <summary>
    ''' Returns the Outlook MAPI namespace, recreating app1 when the existing Outlook connection no
    ''' longer responds.
    ''' </summary>
    Function ReinitializeCheckOutlook() As Microsoft.Office.Interop.Outlook.NameSpace
        Dim oNs As Microsoft.Office.Interop.Outlook.NameSpace = Nothing
        Dim rsf
        Try
            oNs = app1.getnamespace("MAPI")
            ' Reading Folders forces a real COM call, so a stale app1 throws here instead of later
            ' in the caller.
            rsf = oNs.Folders
        Catch ex As SystemException
            Try
                ' app1 is replaced, so later users of app1 also get the new Outlook instance.
                app1 = New Microsoft.Office.Interop.Outlook.Application
                oNs = app1.getnamespace("MAPI")
            Catch ex1 As SystemException
                WriteEventErrorLog("Cant initialize Outlook Namesspace...." & ex1.Message)

            End Try
        End Try
        ' Nothing when both attempts fail; the failure is only logged.
        Return oNs
    End Function
    ''' <summary>
    ''' Copies the Outlook reminder state onto the Google event in memory, without sending it to
    ''' Google. Existing popup overrides are removed and other methods kept; for example, overrides
    ''' of email 30 and popup 10 with a 15-minute Outlook reminder become email 30 and popup 15.
    ''' </summary>
    Public Sub CheckReminders(ByVal gen As Google.Apis.Calendar.v3.Data.Event, ByVal oenn3 As Microsoft.Office.Interop.Outlook.AppointmentItem)
        Dim ereminders As Google.Apis.Calendar.v3.Data.Event.RemindersData
        Dim elist As List(Of Google.Apis.Calendar.v3.Data.EventReminder)
        If oenn3.ReminderSet = True Then
            Dim ert As New Google.Apis.Calendar.v3.Data.EventReminder
            ert.Method = "popup"
            ert.Minutes = oenn3.ReminderMinutesBeforeStart

            If gen.Reminders IsNot Nothing Then
                ereminders = gen.Reminders
                elist = ereminders.Overrides
                If elist IsNot Nothing Then
                    ' The list is walked backwards so that removing an item does not shift items
                    ' not yet checked.
                    For i = elist.Count - 1 To 0 Step -1
                        Dim nTask As Google.Apis.Calendar.v3.Data.EventReminder = elist(i)
                        If nTask.Method = "popup" Then
                            elist.Remove(nTask)
                        End If
                    Next
                Else
                    ereminders = New Google.Apis.Calendar.v3.Data.Event.RemindersData
                    elist = New List(Of Google.Apis.Calendar.v3.Data.EventReminder)
                End If
            Else
                ereminders = New Google.Apis.Calendar.v3.Data.Event.RemindersData
                elist = New List(Of Google.Apis.Calendar.v3.Data.EventReminder)
            End If

            elist.Add(ert)
            ' UseDefault False makes Google apply only these overrides instead of the calendar's
            ' default reminders.
            ereminders.Overrides = elist
            ereminders.UseDefault = False
            gen.Reminders = ereminders


        Else
            If gen.Reminders IsNot Nothing Then
                ereminders = gen.Reminders
                elist = ereminders.Overrides
                If elist IsNot Nothing Then
                    ' With no Outlook reminder, only popups are removed; email and other methods
                    ' stay in place.
                    For i = elist.Count - 1 To 0 Step -1
                        Dim nTask As Google.Apis.Calendar.v3.Data.EventReminder = elist(i)
                        If nTask.Method = "popup" Then
                            elist.Remove(nTask)
                        End If
                    Next
                Else
                    ereminders = New Google.Apis.Calendar.v3.Data.Event.RemindersData
                    elist = New List(Of Google.Apis.Calendar.v3.Data.EventReminder)
                End If
                ereminders.Overrides = elist
                ereminders.UseDefault = False
                gen.Reminders = ereminders

            Else
                ' The event had no reminders, so Overrides stays Nothing and UseDefault False
                ' turns off the calendar's default reminders for it.
                ereminders = New Google.Apis.Calendar.v3.Data.Event.RemindersData
                ereminders.UseDefault = False
                gen.Reminders = ereminders
            End If
        End If


    End Sub
End Class
