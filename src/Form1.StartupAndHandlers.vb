Imports System.IO
Imports System.Xml
Imports DotNetOpenAuth.OAuth2
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Services
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' The day of the last daily scheduled sync, so that it runs once in its minute.
    Dim dailyRun As Date

    ''' <summary>
    ''' Keeps a shortcut to the program in the user's Startup folder, so that it starts at logon.
    ''' </summary>
    Public Sub CheckStartup()
        Dim shell As New IWshRuntimeLibrary.WshShell()
        Dim link As IWshRuntimeLibrary.IWshShortcut = shell.CreateShortcut(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Startup), "Calendar Sync.lnk"))
        link.TargetPath = System.Windows.Forms.Application.ExecutablePath
        link.Save()
    End Sub

    ''' <summary>
    ''' Shows the proxy that the .exe.config holds, as AppConfigFileSettings.UpdateAppSettings wrote it.
    ''' </summary>
    Public Sub LoadProxyInfo()
        Dim doc As New XmlDocument()
        doc.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Dim defaultProxy As XmlElement = doc.SelectSingleNode("/configuration/system.net/defaultProxy")
        Dim proxy As XmlElement = doc.SelectSingleNode("/configuration/system.net/defaultProxy/proxy")
        CheckBox14.Checked = defaultProxy.GetAttribute("useDefaultCredentials") = "true"
        TextBox7.Text = proxy.GetAttribute("proxyaddress")
        If defaultProxy.GetAttribute("enabled") = "false" Then
            ComboBox8.SelectedIndex = 2
        ElseIf TextBox7.Text <> "" Then
            ComboBox8.SelectedIndex = 1
        Else
            ComboBox8.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Signs in to Google and lists its calendars into ComboBox3, choosing the one saved in the
    ''' settings (FoldG); etry follows the choice.
    ''' </summary>
    Public Sub LoadGmailInfo()
        Try
            Dim client As New NativeApplicationClient() With {.ClientIdentifier = Cliid, .ClientSecret = CliSct}
            authf = New OAuth2Authenticator(Of NativeApplicationClient)(client, AddressOf GetAuthorization)
            Dim inif As New BaseClientService.Initializer
            inif.Authenticator = authf
            serv1 = New CalendarService(inif)
            Dim calendarList As Google.Apis.Calendar.v3.Data.CalendarList = serv1.CalendarList.List.Fetch()
            ComboBox3.Items.Clear()
            ComboBox3.Items.AddRange(calendarList.Items.ToArray())
            ComboBox3.SelectedIndex = Math.Max(ComboBox3.FindStringExact(FoldG), 0)
        Catch ex As Exception
            ToolStripStatusLabel1.Text = "Cannot load Google Calendars. See Log for details"
            WriteEventErrorLog("Error connecting to Google for Auth : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The sign-in that authf asks for before its first request: the refresh token kept in the
    ''' settings when there is one, else the authorization page in GmailAuth, waiting while that
    ''' window is open for its title to carry the code ("Success code=…").
    ''' </summary>
    Private Function GetAuthorization(ByVal client As NativeApplicationClient) As IAuthorizationState
        client.ClientIdentifier = Cliid
        client.ClientSecret = CliSct
        Dim state As IAuthorizationState = New AuthorizationState({"https://www.googleapis.com/auth/calendar"})
        If My.Settings.RefreshToken <> "" Then
            state.RefreshToken = My.Settings.RefreshToken
            If client.RefreshAuthorization(state) Then Return state
        End If
        My.Forms.GmailAuth.WebBrowser1.Navigate(client.RequestUserAuthorization(state))
        My.Forms.GmailAuth.Show()
        Dim title As String = ""
        Do While My.Forms.GmailAuth.Visible AndAlso Not title.StartsWith("Success code=")
            Application.DoEvents()
            Threading.Thread.Sleep(100)
            title = If(My.Forms.GmailAuth.WebBrowser1.DocumentTitle, "")
        Loop
        My.Forms.GmailAuth.Hide()
        state = client.ProcessUserAuthorization(title.Replace("Success code=", ""), state)
        My.Settings.RefreshToken = state.RefreshToken
        My.Settings.Save()
        Return state
    End Function

    ''' <summary>
    ''' Drops the kept tokens, so that the next Google request signs in again.
    ''' </summary>
    Public Sub clearTokenSettings()
        My.Settings.RefreshToken = ""
        My.Settings.Save()
        If authf IsNot Nothing Then authf.State = Nothing
    End Sub

    ''' <summary>
    ''' The client id and secret can be edited only while the advanced option is on.
    ''' </summary>
    Public Sub ChkAdvSettings()
        TextBox10.ReadOnly = Not CheckBox13.Checked
        TextBox11.ReadOnly = Not CheckBox13.Checked
    End Sub

    ''' <summary>
    ''' Lists the calendar folders of every store into ComboBox4, with their EntryIDs in ofid at
    ''' the same indexes, keeps the saved folder (offgdr) chosen and shows its details.
    ''' </summary>
    Public Sub InitializeOutlook()
        Try
            ns = ReinitializeCheckOutlook()
            ComboBox4.Items.Clear()
            Array.Clear(ofid, 0, ofid.Length)
            ofcnt = 0
            For Each store As Outlook.MAPIFolder In ns.Folders
                For Each folder As Outlook.MAPIFolder In store.Folders
                    If folder.DefaultItemType = Outlook.OlItemType.olAppointmentItem Then
                        ComboBox4.Items.Add(folder.Name & " - " & store.Name)
                        ofid(ofcnt) = folder.EntryID
                        ofcnt += 1
                    End If
                Next
            Next
            If ofcnt > 0 Then
                ComboBox4.SelectedIndex = Math.Max(ComboBox4.Items.IndexOf(offgdr), 0)
                outlookfoldercount()
            End If
        Catch ex As SystemException
            ToolStripStatusLabel1.Text = "Cant init outlook..."
            WriteEventErrorLog("Cant init outlook..." & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Google events of the last fetch that repeat another one (same start in gev1 and
    ''' summary in gev2), keeping one; an event that an Outlook item links to is kept first.
    ''' </summary>
    Public Sub DeleteDuplicatesGoogle()
        Dim seen As New HashSet(Of String)
        Dim order = Enumerable.Range(1, GmCalcnt).Where(Function(i) gen(i) IsNot Nothing).OrderBy(Function(i) If(Array.IndexOf(oev, gev(i)) = -1, 1, 0))
        For Each i In order.ToList()
            If Not seen.Add(gev1(i) & vbTab & gev2(i)) Then DeleteGEntry(gen(i))
        Next
    End Sub

    ''' <summary>
    ''' Deletes the Outlook items of the last fetch that repeat another one (same start in oev1 and
    ''' subject in oev2), keeping one; an item linked to a Google event is kept first.
    ''' </summary>
    Public Sub DeleteDuplicatesOutlook()
        Dim seen As New HashSet(Of String)
        Dim order = Enumerable.Range(0, OuCalcnt).OrderBy(Function(i) If(oev(i) <> "" AndAlso Array.IndexOf(gev, oev(i)) <> -1, 0, 1))
        For Each i In order.ToList()
            If Not seen.Add(oev1(i) & vbTab & oev2(i)) Then DeleteOEntry(ReinitializeCheckOutlook().GetItemFromID(oen(i)))
        Next
    End Sub

    ''' <summary>
    ''' Shows the result of the last sync in the notice window, which hides itself.
    ''' </summary>
    Public Sub ShowSyncNotice()
        Baloon.Label1.Text = LastSyncRes
        Baloon.mnn = 1
        Baloon.Location = New Point(Screen.PrimaryScreen.WorkingArea.Right - Baloon.Width, Screen.PrimaryScreen.WorkingArea.Bottom - Baloon.Height)
        Baloon.Show()
        Baloon.Timer1.Start()
    End Sub

    ''' <summary>
    ''' The schedule: with CheckBox1 on, every TextBox3 minutes counted down in Label11 (type 1),
    ''' or once a day at the hour, minute and AM/PM of ComboBox5/6/7 (type 2).
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer2.Tick
        If Not CheckBox1.Checked Then Exit Sub
        If RadioButton1.Checked AndAlso Label11.Text <> "" Then
            ChangeTime()
            If Label11.Text = "00:00" Then
                SyncEvents()
                Label11.Text = TextBox3.Text & ":00"
            End If
        ElseIf RadioButton2.Checked AndAlso dailyRun <> Today AndAlso Now.ToString("h:mm tt", Globalization.CultureInfo.InvariantCulture) = ComboBox5.Text & ":" & ComboBox6.Text & " " & ComboBox7.Text Then
            dailyRun = Today
            SyncEvents()
        End If
    End Sub

    Private Sub Button9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button9.Click
        SyncEvents()
    End Sub

    Private Sub SaveButtons_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button10.Click, Button11.Click, Button13.Click, Button24.Click, Button31.Click, Button32.Click, Button33.Click, button21.Click
        SaveSchedinfo()
        LoadSchedinfo()
        InitializeOutlook()
    End Sub

    Private Sub Button15_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button15.Click
        LoadGmailInfo()
    End Sub

    Private Sub Button18_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button18.Click
        clearTokenSettings()
    End Sub

    Private Sub Button19_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button19.Click
        InitializeOutlook()
    End Sub

    Private Sub Button20_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button20.Click
        outlookfoldercount()
    End Sub

    Private Sub Button22_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button22.Click
        AppConfigFileSettings.UpdateAppSettings(TextBox7.Text, TextBox7.Text, {"1", "0", "3"}(Math.Max(ComboBox8.SelectedIndex, 0)))
        ToolStripStatusLabel1.Text = "Proxy settings saved. They apply from the next start."
    End Sub

    Private Sub Button23_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button23.Click
        Dim log As String = Application.UserAppDataPath & "\\EventErrors.Log"
        RichTextBox1.Text = If(File.Exists(log), File.ReadAllText(log), "")
    End Sub

    Private Sub Button30_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button30.Click
        TextBox10.Text = dCliid
        TextBox11.Text = dCliSct
    End Sub

    Private Sub CheckBox13_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox13.CheckedChanged
        ChkAdvSettings()
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox3.SelectedIndexChanged
        etry = ComboBox3.SelectedItem
    End Sub

    Private Sub Restore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RestoreToolStripMenuItem.Click, NotifyIcon1.Click
        Show()
        WindowState = FormWindowState.Normal
        Activate()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        End
    End Sub
End Class
