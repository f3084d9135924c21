' Saves the form's scheduling and sync options to an XML file in the user app-data folder,
' restores them, and runs one synchronization pass between Outlook and Google Calendar.
' SaveSchedinfo writes twenty child elements under Schedinfo in a fixed order, and LoadSchedinfo
' reads them back by position, so the two must change together. LoadSchedinfo also records the
' advanced-mode flag and the client values in effect, which SaveSchedinfo later compares against
' to decide whether to clear stored tokens. SyncEvents fetches both calendars, optionally deletes
' events, runs one of three sync directions chosen by radio button, and reports counts to the
' status bar, the log and a notification. It then stamps the LastSyncTime file, which
' LoadSchedinfo also reads, while ChangeTime counts the Label11 text down and getoutlookDaysmask
' turns a day bitmask into day codes.
Imports System.Security.Permissions
Imports System.IO
Imports System.Configuration
Imports System.Globalization
Imports System.Xml

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports IWshRuntimeLibrary
Imports Google.Apis
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports DotNetOpenAuth.OAuth2
Imports Google.Apis.Calendar.v3

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the settings document straight from the controls and overwrites SchedInfo.xml. The
    ''' AppendChild sequence fixes the layout LoadSchedinfo expects, from EnableSchedule at child 0
    ''' to SkipAttendee at child 19. Besides writing the file it may show message boxes and call
    ''' clearTokenSettings.
    ''' </summary>
    Public Sub SaveSchedinfo()

        Dim doc As New XmlDocument
        Dim nodenw As XmlNode = doc.CreateNode(XmlNodeType.XmlDeclaration, "", "")
        doc.AppendChild(nodenw)

        Dim node, nodeen, nodeint, nodeofdr, nodegdr, nodestt, nododg, nododo, nododb, nodeupm, nodenty, nodenho, nodenw1 As XmlElement
        Dim nodescht, nodescman, nodeofdrid, nodestmaM, nodeclintid, nodeclintsct, nodeskipatt As XmlElement
        node = doc.CreateElement("", "Schedinfo", "")

        nodeen = doc.CreateElement("", "EnableSchedule", "")
        nodeint = doc.CreateElement("", "Interval", "")
        nodeofdr = doc.CreateElement("", "OutlookFolder", "")
        nodegdr = doc.CreateElement("", "GmailFolder", "")
        nodestt = doc.CreateElement("", "SyncType", "")
        nododg = doc.CreateElement("", "DeleteGml", "")
        nododo = doc.CreateElement("", "DeleteOuk", "")
        nododb = doc.CreateElement("", "DeleteBot", "")
        nodeupm = doc.CreateElement("", "Upcoming", "")
        nodenty = doc.CreateElement("", "SchedType", "")
        nodescht = doc.CreateElement("", "ScTypeHr", "")
        nodescman = doc.CreateElement("", "ScTypeMn", "")
        nodestmaM = doc.CreateElement("", "ScTypeFG", "")
        nodenw1 = doc.CreateElement("", "SlAdvType", "")
        nodeclintid = doc.CreateElement("", "SlAdvTypeid", "")
        nodeclintsct = doc.CreateElement("", "SlAdvTypeSecret", "")
        nodeskipatt = doc.CreateElement("", "SkipAttendee", "")

        ' clttyo holds the advanced flag as LoadSchedinfo last set it; comparing it with the
        ' checkbox text ("True" or "False") detects a toggle since that load, and any toggle
        ' discards stored tokens.
        If CheckBox13.Checked.ToString <> clttyo Then
            clearTokenSettings()
        End If

        Dim nodestent As XmlText = doc.CreateTextNode(CheckBox13.Checked.ToString)

        Dim nodestenid As XmlText = doc.CreateTextNode(CheckBox18.Checked.ToString)
        Dim nodeyoidt As XmlText = doc.CreateTextNode(TextBox10.Text)
        Dim nodeyocsct As XmlText = doc.CreateTextNode(TextBox11.Text)

        ' In advanced mode, a client id or secret that differs from the values in effect (Cliid,
        ' CliSct) also clears tokens; when both differ, clearTokenSettings runs twice.
        If CheckBox13.Checked Then
            If Cliid <> TextBox10.Text Then
                clearTokenSettings()
            End If
            If CliSct <> TextBox11.Text Then
                clearTokenSettings()
            End If
        End If

        ' Interval validation decides whether the schedule is kept: without advanced mode the
        ' value must exceed 59, with it the value must exceed 4. Example: "30" without advanced
        ' mode shows the 59-minute message and saves EnableSchedule False with an empty Interval,
        ' while "30" with advanced mode saves CheckBox1's state and "30". An empty interval skips
        ' validation and is saved as is.
        Dim nodeent, nodeenthr As XmlText
        If TextBox3.Text <> "" And TextBox3.Text IsNot Nothing Then
            If IsNumeric(TextBox3.Text) Then
                If CInt(TextBox3.Text) > 59 And CheckBox13.Checked = False Then
                    nodeent = doc.CreateTextNode(CheckBox1.Checked.ToString)
                    nodeenthr = doc.CreateTextNode(TextBox3.Text)
                ElseIf CheckBox13.Checked And CInt(TextBox3.Text) > 4 Then
                    nodeent = doc.CreateTextNode(CheckBox1.Checked.ToString)
                    nodeenthr = doc.CreateTextNode(TextBox3.Text)
                ElseIf CheckBox13.Checked And CInt(TextBox3.Text) < 5 Then
                    MessageBox.Show("Interval value must be greater than 5 mins.. scheduled setting will not be saved..")
                    nodeent = doc.CreateTextNode("False")
                    nodeenthr = doc.CreateTextNode("")
                Else
                    MessageBox.Show("Interval value must be greater than 59 mins.. scheduled setting will not be saved..")
                    nodeent = doc.CreateTextNode("False")
                    nodeenthr = doc.CreateTextNode("")
                End If
            Else
                MessageBox.Show("Interval value must be a number.. scheduled setting will not be saved.." + vbNewLine + "(Interval value must be greater than  59 mins )")
                nodeent = doc.CreateTextNode("False")
                nodeenthr = doc.CreateTextNode("")
            End If
        Else
            nodeent = doc.CreateTextNode(CheckBox1.Checked.ToString)
            nodeenthr = doc.CreateTextNode(TextBox3.Text)
        End If

        Dim nodeofdtr As XmlText = doc.CreateTextNode(ComboBox1.Text)

        ' An empty Google calendar box falls back to FoldG, the value last loaded from the file,
        ' so saving without a selection keeps the earlier calendar.
        Dim nodegdrt As XmlText
        If ComboBox3.Text IsNot Nothing And ComboBox3.Text <> "" Then
            nodegdrt = doc.CreateTextNode(ComboBox3.Text)
        Else
            nodegdrt = doc.CreateTextNode(FoldG)
        End If

        ' Both type nodes start empty so that, with no radio button selected, the element is still
        ' written and later child positions stay in place for LoadSchedinfo.
        Dim nodesttr As XmlText = doc.CreateTextNode("")
        Dim nodeenttr As XmlText = doc.CreateTextNode("")

        Dim nodescht1 As XmlText = doc.CreateTextNode(ComboBox5.Text)
        Dim nodescman1 As XmlText = doc.CreateTextNode(ComboBox6.Text)
        Dim nodestmaM1 As XmlText = doc.CreateTextNode(ComboBox7.Text)

        ' SyncType maps RadioButton4, 3 and 5 to Type1, Type2 and Type3; SyncEvents chooses its
        ' direction from the same three buttons.
        If RadioButton4.Checked Then
            nodesttr = doc.CreateTextNode("Type1")
        ElseIf RadioButton3.Checked Then
            nodesttr = doc.CreateTextNode("Type2")
        ElseIf RadioButton5.Checked Then
            nodesttr = doc.CreateTextNode("Type3")
        End If

        ' SchedType is Type1 or Type2; LoadSchedinfo starts the Label11 countdown only for Type1.
        If RadioButton1.Checked Then
            nodeenttr = doc.CreateTextNode("Type1")
        End If
        If RadioButton2.Checked Then
            nodeenttr = doc.CreateTextNode("Type2")
        End If

        ' The Boolean Checked values are converted implicitly to "True" or "False", the exact text
        ' LoadSchedinfo compares against.
        Dim nododgt As XmlText = doc.CreateTextNode(CheckBox3.Checked)
        Dim nododot As XmlText = doc.CreateTextNode(CheckBox4.Checked)
        Dim nododbt As XmlText = doc.CreateTextNode(CheckBox5.Checked)
        Dim nodeupmt As XmlText = doc.CreateTextNode(CheckBox8.Checked)
        nodenw = doc.CreateElement("", "Notification", "")
        nodenho = doc.CreateElement("", "Ok_fldr", "")
        nodeofdrid = doc.CreateElement("", "ok_id", "")

        Dim nodenwt As XmlText = doc.CreateTextNode(CheckBox9.Checked)
        ' Selecting index 0 when nothing is selected keeps the SelectedIndex used below from being
        ' -1 while items exist.
        If (ComboBox4.SelectedIndex = -1) AndAlso (ComboBox4.Items.Count > 0) Then
            ComboBox4.SelectedIndex = 0
        End If
        Dim nodeoft, nodeofid As XmlText
        ' ComboBox4 items and the ofid array are parallel: the item at an index names the folder
        ' and ofid at the same index holds its id, so both are written from the same
        ' SelectedIndex.
        If ComboBox4.Items.Count > 0 Then
            nodeoft = doc.CreateTextNode(ComboBox4.Items.Item(ComboBox4.SelectedIndex))
            nodeofid = doc.CreateTextNode(ofid(ComboBox4.SelectedIndex))
        Else
            nodeoft = doc.CreateTextNode("")
            nodeofid = doc.CreateTextNode("")
        End If
        ' The append order sets each element's child index; inserting or reordering here shifts
        ' every index LoadSchedinfo reads.
        node.AppendChild(nodeen)
        nodeen.AppendChild(nodeent)
        node.AppendChild(nodeint)
        nodeint.AppendChild(nodeenthr)
        node.AppendChild(nodeofdr)
        nodeofdr.AppendChild(nodeofdtr)
        node.AppendChild(nodegdr)
        nodegdr.AppendChild(nodegdrt)
        node.AppendChild(nodestt)
        nodestt.AppendChild(nodesttr)
        node.AppendChild(nododg)
        nododg.AppendChild(nododgt)
        node.AppendChild(nododo)
        nododo.AppendChild(nododot)
        node.AppendChild(nododb)
        nododb.AppendChild(nododbt)
        node.AppendChild(nodeupm)
        nodeupm.AppendChild(nodeupmt)
        node.AppendChild(nodenw)
        nodenw.AppendChild(nodenwt)
        node.AppendChild(nodenho)
        nodenho.AppendChild(nodeoft)
        node.AppendChild(nodeofdrid)
        nodeofdrid.AppendChild(nodeofid)
        node.AppendChild(nodenty)
        nodenty.AppendChild(nodeenttr)
        node.AppendChild(nodescht)
        nodescht.AppendChild(nodescht1)
        node.AppendChild(nodescman)
        nodescman.AppendChild(nodescman1)
        node.AppendChild(nodestmaM)
        nodestmaM.AppendChild(nodestmaM1)
        node.AppendChild(nodenw1)
        nodenw1.AppendChild(nodestent)
        node.AppendChild(nodeclintid)
        nodeclintid.AppendChild(nodeyoidt)
        node.AppendChild(nodeclintsct)
        nodeclintsct.AppendChild(nodeyocsct)
        node.AppendChild(nodeskipatt)
        nodeskipatt.AppendChild(nodestenid)

        doc.AppendChild(node)

        doc.Save(Application.UserAppDataPath + "\\SchedInfo.xml")

    End Sub

    ''' <summary>
    ''' Restores controls and shared fields from SchedInfo.xml by child position, then reads the
    ''' last sync time. When the file is missing, the controls keep their current state and only
    ''' Label11 and Label43 change.
    ''' </summary>
    Public Sub LoadSchedinfo()

        Label11.Text = ""
        Dim advon, cliidon, cliscton, scfgon, entyon, scthron, scmnon, skipatton As String
        Dim noton, ofidon As String
        If File.Exists(Application.UserAppDataPath + "\\SchedInfo.xml") Then
            Dim doc As New XmlDocument
            doc.Load(Application.UserAppDataPath + "\\SchedInfo.xml")
            Dim xnList As XmlNodeList = doc.GetElementsByTagName("Schedinfo")

            ' Indexes 0 to 8 match the first nine elements SaveSchedinfo writes; the raw strings
            ' go into fields such as enb, int and FoldG that SaveSchedinfo and other routines
            ' reuse.
            enb = xnList(0).ChildNodes(0).InnerText()
            int = xnList(0).ChildNodes(1).InnerText()
            FoldO = xnList(0).ChildNodes(2).InnerText()
            FoldG = xnList(0).ChildNodes(3).InnerText()
            SType = xnList(0).ChildNodes(4).InnerText()
            DelGS = xnList(0).ChildNodes(5).InnerText()
            DelOS = xnList(0).ChildNodes(6).InnerText()
            DelBT = xnList(0).ChildNodes(7).InnerText()
            Upcmg = xnList(0).ChildNodes(8).InnerText()

            Label27.Text = FoldG

            ' An empty saved calendar shows a placeholder instead of a blank label.
            If Label27.Text Is Nothing Or Label27.Text = "" Then
                Label27.Text = "Calendar not Saved."
            End If
            noton = ""

            If enb = "True" Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If

            If Upcmg = "True" Then
                CheckBox8.Checked = True
            Else
                CheckBox8.Checked = False

            End If

            entyon = xnList(0).ChildNodes(12).InnerText
            scthron = xnList(0).ChildNodes(13).InnerText
            scmnon = xnList(0).ChildNodes(14).InnerText
            scfgon = xnList(0).ChildNodes(15).InnerText

            advon = xnList(0).ChildNodes(16).InnerText
            cliidon = xnList(0).ChildNodes(17).InnerText
            cliscton = xnList(0).ChildNodes(18).InnerText

            ' ChkAdvSettings runs after CheckBox13 takes the loaded value, so it sees the saved
            ' mode.
            If advon = "True" Then
                CheckBox13.Checked = True
            Else
                CheckBox13.Checked = False
            End If
            ChkAdvSettings()
            TextBox10.Text = cliidon
            TextBox11.Text = cliscton

            ' The loaded mode becomes the baseline SaveSchedinfo uses to detect a toggle.
            clttyo = CheckBox13.Checked

            ' Client values from the file apply only in advanced mode; otherwise dCliid and
            ' dCliSct are put in effect, and SaveSchedinfo compares against whichever pair is set
            ' here.
            If CheckBox13.Checked Then
                Cliid = cliidon
                CliSct = cliscton
            Else
                Cliid = dCliid
                CliSct = dCliSct
            End If
            If CheckBox1.Checked = True Then
            End If

            TextBox3.Text = int
            ' With the schedule on and SchedType Type1, the countdown starts at the interval plus
            ' ":00", so "60" becomes "60:00", the form ChangeTime parses.
            If CheckBox1.Checked = True Then
                Timer1.Enabled = True
                If entyon = "Type1" Then
                    Label11.Text = int + ":00"
                End If
            Else
                Timer1.Enabled = False
                Label11.Text = ""
            End If
            noton = xnList(0).ChildNodes(9).InnerText()
            offgdr = xnList(0).ChildNodes(10).InnerText()
            ofidon = xnList(0).ChildNodes(11).InnerText()
            ' SkipAttendee is child 19, the last element; for a file written without it the read
            ' fails, the exception is swallowed and CheckBox18 keeps its state.
            Try
                skipatton = xnList(0).ChildNodes(19).InnerText()
                If skipatton = "True" Then
                    CheckBox18.Checked = True
                Else
                    CheckBox18.Checked = False
                End If
            Catch e As SystemException

            End Try

            If noton = "True" Then
                CheckBox9.Checked = True
            Else
                CheckBox9.Checked = False
            End If

            ' The folder list is reset to the single saved entry and ofid to its id, with ofcnt at
            ' 1, restoring the parallel item and id layout SaveSchedinfo relies on.
            ComboBox4.Items.Clear()
            ComboBox4.Items.Add(offgdr)
            ComboBox4.SelectedIndex = 0

            Array.Clear(ofid, 0, ofid.Length)
            ofcnt = 0
            ofid(ofcnt) = ofidon
            ofcnt += 1

            If SType = "Type1" Then
                RadioButton4.Checked = True
            ElseIf SType = "Type2" Then
                RadioButton3.Checked = True
            ElseIf SType = "Type3" Then
                RadioButton5.Checked = True
            End If

            If enb = "True" Then
                Label42.Visible = True
                Label44.Visible = True
            Else
                Label42.Visible = False
                Label44.Visible = False
            End If

            If entyon = "Type1" Then
                RadioButton1.Checked = True
            ElseIf entyon = "Type2" Then
                RadioButton2.Checked = True
            End If

            ' Saved schedule values are applied only when they exist among the box items;
            ' otherwise the box keeps its current text.
            If ComboBox5.Items.IndexOf((scthron)) <> -1 Then
                ComboBox5.Text = scthron
            End If
            If ComboBox6.Items.IndexOf((scmnon)) <> -1 Then
                ComboBox6.Text = scmnon
            End If
            If ComboBox7.Items.IndexOf((scfgon)) <> -1 Then
                ComboBox7.Text = scfgon
            End If

            If DelGS = "True" Then
                CheckBox3.Checked = True
            Else
                CheckBox3.Checked = False
            End If
            If DelOS = "True" Then
                CheckBox4.Checked = True
            Else
                CheckBox4.Checked = False
            End If
            If DelBT = "True" Then
                CheckBox5.Checked = True
            Else
                CheckBox5.Checked = False
            End If
        End If

        ' A file that vanishes between the check and the open is ignored, and Lstsynctime keeps
        ' its earlier value.
        If System.IO.File.Exists(Application.UserAppDataPath + "\\LastSyncTime") Then
            Dim sr4 As StreamReader
            Try
                sr4 = New StreamReader(Application.UserAppDataPath + "\\LastSyncTime")
                Lstsynctime = sr4.ReadLine
                sr4.Close()
            Catch e As FileNotFoundException
            End Try
        End If
        Label43.Text = Lstsynctime
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

    ''' <summary>
    ''' Counts Label11 down by one minute; the text must hold a colon with numbers on both sides, or
    ''' the split or conversion fails. Example: "01:00" gives hra 0, mn 59 and "00:59", and "60:00"
    ''' gives "59:59". Parts below 10 get a leading zero, so "00:05" becomes "00:04". Label44 gets
    ''' the current time plus hra minutes and mn seconds.
    ''' </summary>
    Public Sub ChangeTime()

        Dim currenthr As String
        Dim arrtime() As String
        Dim hra As Integer
        Dim mn As Integer
        currenthr = Label11.Text
        arrtime = currenthr.Split(":")

        hra = arrtime(0)
        mn = arrtime(1)
        If mn = 0 Then
            mn = 59
            hra = hra - 1
        Else
            mn = mn - 1
        End If
        Dim td1 As DateTime
        td1 = Now

        td1 = DateAdd(DateInterval.Minute, hra, td1)
        td1 = DateAdd(DateInterval.Second, mn, td1)
        Label44.Text = td1.ToString
        Dim string1 As String
        string1 = hra.ToString
        If hra < 10 Then
            string1 = "0" + string1
        End If
        string1 = string1 + ":"
        If mn < 10 Then
            string1 = string1 + "0"
        End If

        string1 = string1 + mn.ToString

        Label11.Text = string1
    End Sub

    ''' <summary>
    ''' End stops the application at once, without running the form's closing events.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        End
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetAllOutlookEvents()
    End Sub

    ''' <summary>
    ''' Repaints the form and processes pending messages so status changes show while long sync work
    ''' runs; with notifications on, it also shows the status text as a balloon.
    ''' </summary>
    Public Sub Refresh2()
        Me.Refresh()
        Me.Update()
        Try
            If CheckBox9.Checked Then
                ' IndexOf finds the first colon, so a status whose only colon is third from the
                ' end, such as "Time 10:45", gets no balloon, while "Synchronized : 7/10 ..."
                ' does. Any exception from the label or the balloon is swallowed.
                If (ToolStripStatusLabel1.Text.IndexOf(":") <> ToolStripStatusLabel1.Text.Length - 3) AndAlso ((ToolStripStatusLabel1.Text IsNot Nothing) And (ToolStripStatusLabel1.Text <> "")) Then
                    NotifyIcon1.BalloonTipText = ToolStripStatusLabel1.Text
                    NotifyIcon1.ShowBalloonTip(1)
                End If
            End If
        Catch ex As Exception

        End Try
        Application.DoEvents()
        Label4.Update()
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Tests the bits from 64 (SA) down to 1 (SU) and prepends each match, so the result runs
    ''' Sunday first. Example: 42 = 32+8+2 gives "FR", then "WE,FR", then "MO,WE,FR". A mask of 0
    ''' returns an empty string.
    ''' </summary>
    Public Function getoutlookDaysmask(ByVal mask As Integer) As String
        Dim daystr As String = ""
        If mask >= 64 Then
            mask = mask - 64
            If daystr <> "" Then
                daystr = "SA," + daystr
            Else
                daystr = "SA"
            End If
        End If
        If mask >= 32 Then
            mask = mask - 32
            If daystr <> "" Then
                daystr = "FR," + daystr
            Else
                daystr = "FR"
            End If
        End If
        If mask >= 16 Then
            mask = mask - 16
            If daystr <> "" Then
                daystr = "TH," + daystr
            Else
                daystr = "TH"
            End If
        End If
        If mask >= 8 Then
            mask = mask - 8
            If daystr <> "" Then
                daystr = "WE," + daystr
            Else
                daystr = "WE"
            End If
        End If
        If mask >= 4 Then
            mask = mask - 4
            If daystr <> "" Then
                daystr = "TU," + daystr
            Else
                daystr = "TU"
            End If
        End If
        If mask >= 2 Then
            mask = mask - 2
            If daystr <> "" Then
                daystr = "MO," + daystr
            Else
                daystr = "MO"
            End If
        End If
        If mask >= 1 Then
            mask = mask - 1
            If daystr <> "" Then
                daystr = "SU," + daystr
            Else
                daystr = "SU"
            End If
        End If
        Return daystr
    End Function

    ''' <summary>
    ''' Runs one full sync pass and requires a calendar chosen in ComboBox3. The order is: fetch
    ''' Google events, fetch Outlook events, optional deletions, one sync direction, optional
    ''' duplicate removal, then the summary. LastSyncTime is written only when the pass reaches the
    ''' end.
    ''' </summary>
    Public Sub SyncEvents()
        WriteEventErrorLog("")
        WriteEventErrorLog("Version : " + Version)
        ' except and gcf1 are reset before fetching, so a flag left from an earlier run cannot end
        ' this one early.
        except = 0
        If (ComboBox3.Text Is Nothing) Or (ComboBox3.Text = "") Then
            ToolStripStatusLabel1.Text = "Google Calendar is not selected...Select a Google Calendar and Save Calendar "
            Refresh2()
            WriteEventErrorLog("Cannot Load Google Calendar..")
            Exit Sub
        End If

        Dim sr4 As StreamReader
        ' With no LastSyncTime file yet, the current time is shown instead.
        Try
            sr4 = New StreamReader(Application.UserAppDataPath + "\\LastSyncTime")
            Lstsynctime = sr4.ReadLine
            sr4.Close()
        Catch e As FileNotFoundException
            Lstsynctime = Now.ToString
        End Try
        Label43.Text = Lstsynctime

        ' Counters reset per run; the summaries below are built only from them and the per-side
        ' totals.
        cnt_nc = 0
        cnt_delo = 0
        cnt_delg = 0
        ' The scheduler is paused for the whole run. Every way out of it starts Timer2 again.
        Timer2.Stop()

        gcf1 = False

        GetAllGmailEvents()

        ' gcf1 True after the Google fetch ends the run before Outlook is read.
        If (gcf1 = True) Then
            ToolStripStatusLabel1.Text = "Cant fetch Gmail events..."
            Refresh2()
            Timer2.Start()
            Exit Sub
        End If
        GetAllOutlookEvents()

        ' except equal to 1 after the Outlook fetch ends the run before any deletion or copying.
        If except = 1 Then
            Timer2.Start()
            Exit Sub
        End If

        ' Deletion checks run only when the box is both checked and enabled, after both fetches
        ' and before the copy step.
        If CheckBox3.Checked = True And CheckBox3.Enabled = True Then
            CheckforDelG()
        End If

        If CheckBox4.Checked = True And CheckBox4.Enabled = True Then
            CheckforDelO()
        End If


        ' Failed is the total minus synchronized minus not updated. Example: OuCalcnt 10, cnte_ok
        ' 7 and cnt_nc 2 give "Failed : 1/10". The same text goes to the status bar, the log and
        ' LastSyncRes.
        If RadioButton4.Checked Then
            cnte_ok = 0
            SyncGmailEvents()
            If CheckBox10.Checked Then
                DeleteDuplicatesGoogle()
            End If
            ToolStripStatusLabel1.Text = "Synchronized : " + cnte_ok.ToString + "/" + OuCalcnt.ToString + "  Failed : " + (OuCalcnt - cnt_nc - cnte_ok).ToString + "/" + OuCalcnt.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + OuCalcnt.ToString  'Outlook to Google
            WriteEventErrorLog("Synchronized : " + cnte_ok.ToString + "/" + OuCalcnt.ToString + "  Failed : " + (OuCalcnt - cnt_nc - cnte_ok).ToString + "/" + OuCalcnt.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + OuCalcnt.ToString) 'Outlook to Google
            LastSyncRes = "Synchronized : " + cnte_ok.ToString + "/" + OuCalcnt.ToString + "  Failed : " + (OuCalcnt - cnt_nc - cnte_ok).ToString + "/" + OuCalcnt.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + OuCalcnt.ToString  'Outlook to Google
            If CheckBox3.Checked = True Then
                ToolStripStatusLabel1.Text = ToolStripStatusLabel1.Text + " Deleted(Google) : " + cnt_delg.ToString
                LastSyncRes = LastSyncRes + " Deleted(Google) : " + cnt_delg.ToString
            End If
            Refresh2()
        ElseIf RadioButton3.Checked Then
            ' This direction counts against GmCalcnt and appends the Outlook deletion count only
            ' when CheckBox4 is checked.
            cnte_ok = 0
            SyncOutlookEvents()
            If CheckBox10.Checked Then
                DeleteDuplicatesOutlook()
            End If
            ToolStripStatusLabel1.Text = "Synchronized : " + cnte_ok.ToString + "/" + GmCalcnt.ToString + "  Failed : " + (GmCalcnt - cnt_nc - cnte_ok).ToString + "/" + GmCalcnt.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + GmCalcnt.ToString ' Google to Outlook
            WriteEventErrorLog("Synchronized : " + cnte_ok.ToString + "/" + GmCalcnt.ToString + "  Failed : " + (GmCalcnt - cnt_nc - cnte_ok).ToString + "/" + GmCalcnt.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + GmCalcnt.ToString) ' Google to Outlook
            LastSyncRes = "Synchronized : " + cnte_ok.ToString + "/" + GmCalcnt.ToString + "  Failed : " + (GmCalcnt - cnt_nc - cnte_ok).ToString + "/" + GmCalcnt.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + GmCalcnt.ToString  ' Google to Outlook
            If CheckBox4.Checked = True Then
                ToolStripStatusLabel1.Text = ToolStripStatusLabel1.Text + " Deleted(Outlook) : " + cnt_delo.ToString
                LastSyncRes = LastSyncRes + " Deleted(Outlook) : " + cnt_delo.ToString
            End If
            Refresh2()
        Else
            ' The remaining choice counts against cnte_mfd, removes duplicates on both sides, and
            ' appends both deletion counts when CheckBox5 is checked.
            cnte_ok = 0
            SyncLstMdfd()
            If CheckBox10.Checked Then
                DeleteDuplicatesGoogle()
                DeleteDuplicatesOutlook()
            End If
            ToolStripStatusLabel1.Text = "Synchronized : " + cnte_ok.ToString + "/" + cnte_mfd.ToString + "  Failed : " + (cnte_mfd - cnt_nc - cnte_ok).ToString + "/" + cnte_mfd.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + cnte_mfd.ToString
            LastSyncRes = "Synchronized : " + cnte_ok.ToString + "/" + cnte_mfd.ToString + "  Failed : " + (cnte_mfd - cnt_nc - cnte_ok).ToString + "/" + cnte_mfd.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + cnte_mfd.ToString
            WriteEventErrorLog("Synchronized : " + cnte_ok.ToString + "/" + cnte_mfd.ToString + "  Failed : " + (cnte_mfd - cnt_nc - cnte_ok).ToString + "/" + cnte_mfd.ToString + " NotUpdated:" + cnt_nc.ToString + "/" + cnte_mfd.ToString)
            If CheckBox5.Checked = True Then
                ToolStripStatusLabel1.Text = ToolStripStatusLabel1.Text + vbCr + " Deleted(Google) : " + cnt_delg.ToString + " Deleted(Outlook) : " + cnt_delo.ToString
                LastSyncRes = LastSyncRes + vbCr + " Deleted(Google) : " + cnt_delg.ToString + " Deleted(Outlook) : " + cnt_delo.ToString
            End If

            Refresh2()
        End If

        ' This is reached only when no early exit happened, so a failed fetch leaves the earlier
        ' sync time in place.
        Dim sr3 As StreamWriter = New StreamWriter(Application.UserAppDataPath + "\\LastSyncTime")
        sr3.WriteLine(Now.ToString)
        sr3.Close()
        If CheckBox9.Checked Then ShowSyncNotice()
        Timer2.Start()
    End Sub

End Class
