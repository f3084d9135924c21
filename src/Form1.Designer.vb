Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RestoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Private WithEvents button21 As System.Windows.Forms.Button
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox

    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Private components As System.ComponentModel.IContainer

    Dim Version As String
    Dim Lstsynctime, LastSyncRes, enb, SType, FoldG, offgdr, FoldO, DelGS, DelOS, DelBT, Upcmg As String
    Dim Cliid, CliSct, dCliid, dCliSct, clttyo As String
    Dim ofcnt, flgdelw, cnt_nc, cnte_mfd, mhgt, chtr, cepto, rcnt, tcnt As Integer
    Dim eventdp() As String
    Dim eventdp1() As Integer
    Dim mwid As String
    Dim gCode, gSecret, gUsername, gPassword, gScopeURL, ClientIdentifier, gClientIdentifier, Secret As String
    Dim gScope() As String
    Dim UserName, Password, Scope, ScopeURL, sinin, usr, pwd As String
    Dim tmp(), tsk() As String

    Public Sub New()
        mhgt = 635
        mwid = CStr(477)
        chtr = 0
        ofid = New String(25000) {}
        ofcnt = 0
        flgdelw = 0
        fgty = 0
        totski = 0
        LastSyncRes = ""
        gCode = ""
        gSecret = ""
        gUsername = ""
        gPassword = "?????????"
        gScopeURL = "https://www.googleapis.com/auth/tasks"
        gScope = New String() {"https://www.googleapis.com/auth/tasks"}
        ClientIdentifier = "YOUR_CLIENT_ID.apps.googleusercontent.com"
        gClientIdentifier = "YOUR_CLIENT_ID.apps.googleusercontent.com"
        Cliid = "YOUR_CLIENT_ID.apps.googleusercontent.com"
        CliSct = "YOUR_CLIENT_SECRET"
        dCliid = "YOUR_CLIENT_ID.apps.googleusercontent.com"
        dCliSct = "YOUR_CLIENT_SECRET"
        clttyo = "False"
        Secret = ""
        cepto = 0
        UserName = ""
        Password = "???????????"
        Scope = ""
        ScopeURL = ""
        except = 0
        sinin = ""
        GmCalcnt = 0
        OuCalcnt = 0
        gev = New String(25000) {}
        gev1 = New String(25000) {}
        gev2 = New String(25000) {}
        gen = New Google.Apis.Calendar.v3.Data.Event(25000) {}
        oev = New String(25000) {}
        oev1 = New String(25000) {}
        oev2 = New String(25000) {}
        oen = New String(25000) {}
        eventdp = New String(25000) {}
        eventdp1 = New Integer(25000) {}
        eventdp2 = New String(25000) {}
        cnte_ok = 0
        cnt_delo = 0
        cnt_delg = 0
        cnt_nc = 0
        cnte_mfd = 0
        gcf1 = False
        tmp = New String(10000) {}
        tsk = New String(10000) {}
        rcnt = 0
        tcnt = 0
        usr = ""
        pwd = ""
        FoldO = ""
        offgdr = ""
        FoldG = ""
        SType = ""
        DelGS = ""
        DelOS = ""
        DelBT = ""
        Upcmg = ""
        InitializeComponent()
    End Sub

    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents Button24 As System.Windows.Forms.Button
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip2 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip3 As System.Windows.Forms.StatusStrip

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.CheckBox18 = New System.Windows.Forms.CheckBox()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Button32 = New System.Windows.Forms.Button()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.ComboBox6 = New System.Windows.Forms.ComboBox()
        Me.ComboBox7 = New System.Windows.Forms.ComboBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Button33 = New System.Windows.Forms.Button()
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.ComboBox8 = New System.Windows.Forms.ComboBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.CheckBox14 = New System.Windows.Forms.CheckBox()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.GroupBox20 = New System.Windows.Forms.GroupBox()
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Button30 = New System.Windows.Forms.Button()
        Me.button21 = New System.Windows.Forms.Button()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.Button31 = New System.Windows.Forms.Button()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.StatusStrip2 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RestoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Location = New System.Drawing.Point(6, 6)
        Me.TabControl1.Size = New System.Drawing.Size(456, 500)
        Me.Controls.Add(Me.TabControl1)
        '
        'TabPage1
        '
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Sync"
        Me.TabControl1.TabPages.Add(Me.TabPage1)
        '
        'TabPage2
        '
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Calendars"
        Me.TabControl1.TabPages.Add(Me.TabPage2)
        '
        'TabPage3
        '
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Schedule"
        Me.TabControl1.TabPages.Add(Me.TabPage3)
        '
        'TabPage5
        '
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Text = "Tasks"
        Me.TabControl1.TabPages.Add(Me.TabPage5)
        '
        'TabPage4
        '
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Text = "Settings"
        Me.TabControl1.TabPages.Add(Me.TabPage4)
        '
        'TabPage6
        '
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Text = "Log"
        Me.TabControl1.TabPages.Add(Me.TabPage6)
        '
        'GroupBox12
        '
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox12.Size = New System.Drawing.Size(430, 100)
        Me.GroupBox12.Text = "Sync type"
        Me.TabPage1.Controls.Add(Me.GroupBox12)
        '
        'RadioButton4
        '
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Location = New System.Drawing.Point(12, 20)
        Me.RadioButton4.Size = New System.Drawing.Size(300, 22)
        Me.RadioButton4.Text = "Outlook to Google"
        Me.RadioButton4.Checked = True
        Me.GroupBox12.Controls.Add(Me.RadioButton4)
        '
        'RadioButton3
        '
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Location = New System.Drawing.Point(12, 44)
        Me.RadioButton3.Size = New System.Drawing.Size(300, 22)
        Me.RadioButton3.Text = "Google to Outlook"
        Me.GroupBox12.Controls.Add(Me.RadioButton3)
        '
        'RadioButton5
        '
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Location = New System.Drawing.Point(12, 68)
        Me.RadioButton5.Size = New System.Drawing.Size(300, 22)
        Me.RadioButton5.Text = "Both ways, by last change"
        Me.GroupBox12.Controls.Add(Me.RadioButton5)
        '
        'Button10
        '
        Me.Button10.Name = "Button10"
        Me.Button10.Location = New System.Drawing.Point(345, 68)
        Me.Button10.Size = New System.Drawing.Size(75, 24)
        Me.Button10.Text = "Save"
        Me.GroupBox12.Controls.Add(Me.Button10)
        '
        'GroupBox13
        '
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Location = New System.Drawing.Point(8, 110)
        Me.GroupBox13.Size = New System.Drawing.Size(430, 100)
        Me.GroupBox13.Text = "Deletions"
        Me.TabPage1.Controls.Add(Me.GroupBox13)
        '
        'CheckBox3
        '
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Location = New System.Drawing.Point(12, 20)
        Me.CheckBox3.Size = New System.Drawing.Size(330, 22)
        Me.CheckBox3.Text = "Delete in Google what Outlook no longer has"
        Me.GroupBox13.Controls.Add(Me.CheckBox3)
        '
        'CheckBox4
        '
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Location = New System.Drawing.Point(12, 44)
        Me.CheckBox4.Size = New System.Drawing.Size(330, 22)
        Me.CheckBox4.Text = "Delete in Outlook what Google no longer has"
        Me.GroupBox13.Controls.Add(Me.CheckBox4)
        '
        'CheckBox5
        '
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Location = New System.Drawing.Point(12, 68)
        Me.CheckBox5.Size = New System.Drawing.Size(330, 22)
        Me.CheckBox5.Text = "Delete both ways (both ways sync)"
        Me.GroupBox13.Controls.Add(Me.CheckBox5)
        '
        'Button11
        '
        Me.Button11.Name = "Button11"
        Me.Button11.Location = New System.Drawing.Point(345, 68)
        Me.Button11.Size = New System.Drawing.Size(75, 24)
        Me.Button11.Text = "Save"
        Me.GroupBox13.Controls.Add(Me.Button11)
        '
        'GroupBox14
        '
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Location = New System.Drawing.Point(8, 214)
        Me.GroupBox14.Size = New System.Drawing.Size(430, 100)
        Me.GroupBox14.Text = "Options"
        Me.TabPage1.Controls.Add(Me.GroupBox14)
        '
        'CheckBox8
        '
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Location = New System.Drawing.Point(12, 20)
        Me.CheckBox8.Size = New System.Drawing.Size(330, 22)
        Me.CheckBox8.Text = "Only upcoming events (from now on)"
        Me.GroupBox14.Controls.Add(Me.CheckBox8)
        '
        'CheckBox10
        '
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Location = New System.Drawing.Point(12, 44)
        Me.CheckBox10.Size = New System.Drawing.Size(330, 22)
        Me.CheckBox10.Text = "Remove duplicate events"
        Me.GroupBox14.Controls.Add(Me.CheckBox10)
        '
        'CheckBox18
        '
        Me.CheckBox18.Name = "CheckBox18"
        Me.CheckBox18.Location = New System.Drawing.Point(12, 68)
        Me.CheckBox18.Size = New System.Drawing.Size(330, 22)
        Me.CheckBox18.Text = "Leave attendees alone"
        Me.GroupBox14.Controls.Add(Me.CheckBox18)
        '
        'Button13
        '
        Me.Button13.Name = "Button13"
        Me.Button13.Location = New System.Drawing.Point(345, 68)
        Me.Button13.Size = New System.Drawing.Size(75, 24)
        Me.Button13.Text = "Save"
        Me.GroupBox14.Controls.Add(Me.Button13)
        '
        'Button9
        '
        Me.Button9.Name = "Button9"
        Me.Button9.Location = New System.Drawing.Point(8, 322)
        Me.Button9.Size = New System.Drawing.Size(430, 40)
        Me.Button9.Text = "Sync now"
        Me.TabPage1.Controls.Add(Me.Button9)
        '
        'Label5
        '
        Me.Label5.Name = "Label5"
        Me.Label5.Location = New System.Drawing.Point(8, 372)
        Me.Label5.Size = New System.Drawing.Size(90, 20)
        Me.Label5.Text = "Last sync :"
        Me.TabPage1.Controls.Add(Me.Label5)
        '
        'Label43
        '
        Me.Label43.Name = "Label43"
        Me.Label43.Location = New System.Drawing.Point(100, 372)
        Me.Label43.Size = New System.Drawing.Size(330, 20)
        Me.TabPage1.Controls.Add(Me.Label43)
        '
        'GroupBox15
        '
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox15.Size = New System.Drawing.Size(430, 180)
        Me.GroupBox15.Text = "Outlook calendar"
        Me.TabPage2.Controls.Add(Me.GroupBox15)
        '
        'ComboBox4
        '
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Location = New System.Drawing.Point(12, 22)
        Me.ComboBox4.Size = New System.Drawing.Size(300, 21)
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupBox15.Controls.Add(Me.ComboBox4)
        '
        'Button19
        '
        Me.Button19.Name = "Button19"
        Me.Button19.Location = New System.Drawing.Point(320, 20)
        Me.Button19.Size = New System.Drawing.Size(100, 24)
        Me.Button19.Text = "Reload"
        Me.GroupBox15.Controls.Add(Me.Button19)
        '
        'Button20
        '
        Me.Button20.Name = "Button20"
        Me.Button20.Location = New System.Drawing.Point(12, 50)
        Me.Button20.Size = New System.Drawing.Size(200, 24)
        Me.Button20.Text = "Show name and count"
        Me.GroupBox15.Controls.Add(Me.Button20)
        '
        'Label8
        '
        Me.Label8.Name = "Label8"
        Me.Label8.Location = New System.Drawing.Point(12, 82)
        Me.Label8.Size = New System.Drawing.Size(408, 50)
        Me.GroupBox15.Controls.Add(Me.Label8)
        '
        'ComboBox1
        '
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Location = New System.Drawing.Point(12, 140)
        Me.ComboBox1.Size = New System.Drawing.Size(100, 21)
        Me.ComboBox1.Visible = False
        Me.GroupBox15.Controls.Add(Me.ComboBox1)
        '
        'Button24
        '
        Me.Button24.Name = "Button24"
        Me.Button24.Location = New System.Drawing.Point(345, 146)
        Me.Button24.Size = New System.Drawing.Size(75, 24)
        Me.Button24.Text = "Save"
        Me.GroupBox15.Controls.Add(Me.Button24)
        '
        'GroupBox16
        '
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Location = New System.Drawing.Point(8, 192)
        Me.GroupBox16.Size = New System.Drawing.Size(430, 150)
        Me.GroupBox16.Text = "Google calendar"
        Me.TabPage2.Controls.Add(Me.GroupBox16)
        '
        'ComboBox3
        '
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Location = New System.Drawing.Point(12, 22)
        Me.ComboBox3.Size = New System.Drawing.Size(300, 21)
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.DisplayMember = "Summary"
        Me.GroupBox16.Controls.Add(Me.ComboBox3)
        '
        'Button15
        '
        Me.Button15.Name = "Button15"
        Me.Button15.Location = New System.Drawing.Point(12, 50)
        Me.Button15.Size = New System.Drawing.Size(200, 24)
        Me.Button15.Text = "Sign in and load calendars"
        Me.GroupBox16.Controls.Add(Me.Button15)
        '
        'Button18
        '
        Me.Button18.Name = "Button18"
        Me.Button18.Location = New System.Drawing.Point(220, 50)
        Me.Button18.Size = New System.Drawing.Size(120, 24)
        Me.Button18.Text = "Forget sign-in"
        Me.GroupBox16.Controls.Add(Me.Button18)
        '
        'Label22
        '
        Me.Label22.Name = "Label22"
        Me.Label22.Location = New System.Drawing.Point(12, 86)
        Me.Label22.Size = New System.Drawing.Size(110, 20)
        Me.Label22.Text = "Saved calendar :"
        Me.GroupBox16.Controls.Add(Me.Label22)
        '
        'Label27
        '
        Me.Label27.Name = "Label27"
        Me.Label27.Location = New System.Drawing.Point(125, 86)
        Me.Label27.Size = New System.Drawing.Size(295, 20)
        Me.GroupBox16.Controls.Add(Me.Label27)
        '
        'Button32
        '
        Me.Button32.Name = "Button32"
        Me.Button32.Location = New System.Drawing.Point(345, 116)
        Me.Button32.Size = New System.Drawing.Size(75, 24)
        Me.Button32.Text = "Save"
        Me.GroupBox16.Controls.Add(Me.Button32)
        '
        'GroupBox17
        '
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox17.Size = New System.Drawing.Size(430, 230)
        Me.GroupBox17.Text = "Schedule"
        Me.TabPage3.Controls.Add(Me.GroupBox17)
        '
        'CheckBox1
        '
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Location = New System.Drawing.Point(12, 20)
        Me.CheckBox1.Size = New System.Drawing.Size(300, 22)
        Me.CheckBox1.Text = "Sync on a schedule"
        Me.GroupBox17.Controls.Add(Me.CheckBox1)
        '
        'RadioButton1
        '
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Location = New System.Drawing.Point(12, 50)
        Me.RadioButton1.Size = New System.Drawing.Size(70, 22)
        Me.RadioButton1.Text = "Every"
        Me.RadioButton1.Checked = True
        Me.GroupBox17.Controls.Add(Me.RadioButton1)
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Location = New System.Drawing.Point(85, 50)
        Me.TextBox3.Size = New System.Drawing.Size(50, 20)
        Me.TextBox3.Text = "60"
        Me.GroupBox17.Controls.Add(Me.TextBox3)
        '
        'Label33
        '
        Me.Label33.Name = "Label33"
        Me.Label33.Location = New System.Drawing.Point(140, 53)
        Me.Label33.Size = New System.Drawing.Size(100, 20)
        Me.Label33.Text = "minutes"
        Me.GroupBox17.Controls.Add(Me.Label33)
        '
        'RadioButton2
        '
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Location = New System.Drawing.Point(12, 80)
        Me.RadioButton2.Size = New System.Drawing.Size(70, 22)
        Me.RadioButton2.Text = "Daily at"
        Me.GroupBox17.Controls.Add(Me.RadioButton2)
        '
        'ComboBox5
        '
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Location = New System.Drawing.Point(85, 80)
        Me.ComboBox5.Size = New System.Drawing.Size(50, 21)
        Me.ComboBox5.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12"})
        Me.ComboBox5.Text = "9"
        Me.GroupBox17.Controls.Add(Me.ComboBox5)
        '
        'ComboBox6
        '
        Me.ComboBox6.Name = "ComboBox6"
        Me.ComboBox6.Location = New System.Drawing.Point(140, 80)
        Me.ComboBox6.Size = New System.Drawing.Size(50, 21)
        Me.ComboBox6.Items.AddRange(Enumerable.Range(0, 60).Select(Function(m) CObj(m.ToString("00"))).ToArray())
        Me.ComboBox6.Text = "00"
        Me.GroupBox17.Controls.Add(Me.ComboBox6)
        '
        'ComboBox7
        '
        Me.ComboBox7.Name = "ComboBox7"
        Me.ComboBox7.Location = New System.Drawing.Point(195, 80)
        Me.ComboBox7.Size = New System.Drawing.Size(55, 21)
        Me.ComboBox7.Items.AddRange(New Object() {"AM", "PM"})
        Me.ComboBox7.Text = "AM"
        Me.GroupBox17.Controls.Add(Me.ComboBox7)
        '
        'Label34
        '
        Me.Label34.Name = "Label34"
        Me.Label34.Location = New System.Drawing.Point(12, 115)
        Me.Label34.Size = New System.Drawing.Size(100, 20)
        Me.Label34.Text = "Next sync in :"
        Me.GroupBox17.Controls.Add(Me.Label34)
        '
        'Label11
        '
        Me.Label11.Name = "Label11"
        Me.Label11.Location = New System.Drawing.Point(115, 115)
        Me.Label11.Size = New System.Drawing.Size(100, 20)
        Me.GroupBox17.Controls.Add(Me.Label11)
        '
        'Label42
        '
        Me.Label42.Name = "Label42"
        Me.Label42.Visible = False
        Me.Label42.Location = New System.Drawing.Point(12, 140)
        Me.Label42.Size = New System.Drawing.Size(100, 20)
        Me.Label42.Text = "Next sync at :"
        Me.GroupBox17.Controls.Add(Me.Label42)
        '
        'Label44
        '
        Me.Label44.Name = "Label44"
        Me.Label44.Visible = False
        Me.Label44.Location = New System.Drawing.Point(115, 140)
        Me.Label44.Size = New System.Drawing.Size(200, 20)
        Me.GroupBox17.Controls.Add(Me.Label44)
        '
        'Button33
        '
        Me.Button33.Name = "Button33"
        Me.Button33.Location = New System.Drawing.Point(345, 196)
        Me.Button33.Size = New System.Drawing.Size(75, 24)
        Me.Button33.Text = "Save"
        Me.GroupBox17.Controls.Add(Me.Button33)
        '
        'GroupBox18
        '
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox18.Size = New System.Drawing.Size(430, 130)
        Me.GroupBox18.Text = "Proxy"
        Me.TabPage4.Controls.Add(Me.GroupBox18)
        '
        'ComboBox8
        '
        Me.ComboBox8.Name = "ComboBox8"
        Me.ComboBox8.Location = New System.Drawing.Point(12, 22)
        Me.ComboBox8.Size = New System.Drawing.Size(250, 21)
        Me.ComboBox8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox8.Items.AddRange(New Object() {"Use the system proxy", "Use this proxy address", "No proxy"})
        Me.GroupBox18.Controls.Add(Me.ComboBox8)
        '
        'Label35
        '
        Me.Label35.Name = "Label35"
        Me.Label35.Location = New System.Drawing.Point(12, 54)
        Me.Label35.Size = New System.Drawing.Size(60, 20)
        Me.Label35.Text = "Address :"
        Me.GroupBox18.Controls.Add(Me.Label35)
        '
        'TextBox7
        '
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Location = New System.Drawing.Point(75, 51)
        Me.TextBox7.Size = New System.Drawing.Size(250, 20)
        Me.GroupBox18.Controls.Add(Me.TextBox7)
        '
        'CheckBox14
        '
        Me.CheckBox14.Name = "CheckBox14"
        Me.CheckBox14.Location = New System.Drawing.Point(12, 78)
        Me.CheckBox14.Size = New System.Drawing.Size(300, 22)
        Me.CheckBox14.Text = "Send default credentials"
        Me.GroupBox18.Controls.Add(Me.CheckBox14)
        '
        'Button22
        '
        Me.Button22.Name = "Button22"
        Me.Button22.Location = New System.Drawing.Point(320, 98)
        Me.Button22.Size = New System.Drawing.Size(100, 24)
        Me.Button22.Text = "Save proxy"
        Me.GroupBox18.Controls.Add(Me.Button22)
        '
        'GroupBox20
        '
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Location = New System.Drawing.Point(8, 140)
        Me.GroupBox20.Size = New System.Drawing.Size(430, 140)
        Me.GroupBox20.Text = "Advanced: own client id"
        Me.TabPage4.Controls.Add(Me.GroupBox20)
        '
        'CheckBox13
        '
        Me.CheckBox13.Name = "CheckBox13"
        Me.CheckBox13.Location = New System.Drawing.Point(12, 20)
        Me.CheckBox13.Size = New System.Drawing.Size(400, 22)
        Me.CheckBox13.Text = "Use my own client id and secret (interval from 5 minutes)"
        Me.GroupBox20.Controls.Add(Me.CheckBox13)
        '
        'Label40
        '
        Me.Label40.Name = "Label40"
        Me.Label40.Location = New System.Drawing.Point(12, 50)
        Me.Label40.Size = New System.Drawing.Size(90, 20)
        Me.Label40.Text = "Client id :"
        Me.GroupBox20.Controls.Add(Me.Label40)
        '
        'TextBox10
        '
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.ReadOnly = True
        Me.TextBox10.Location = New System.Drawing.Point(105, 47)
        Me.TextBox10.Size = New System.Drawing.Size(315, 20)
        Me.GroupBox20.Controls.Add(Me.TextBox10)
        '
        'Label41
        '
        Me.Label41.Name = "Label41"
        Me.Label41.Location = New System.Drawing.Point(12, 76)
        Me.Label41.Size = New System.Drawing.Size(90, 20)
        Me.Label41.Text = "Client secret :"
        Me.GroupBox20.Controls.Add(Me.Label41)
        '
        'TextBox11
        '
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.ReadOnly = True
        Me.TextBox11.Location = New System.Drawing.Point(105, 73)
        Me.TextBox11.Size = New System.Drawing.Size(315, 20)
        Me.GroupBox20.Controls.Add(Me.TextBox11)
        '
        'Button30
        '
        Me.Button30.Name = "Button30"
        Me.Button30.Location = New System.Drawing.Point(12, 106)
        Me.Button30.Size = New System.Drawing.Size(150, 24)
        Me.Button30.Text = "Use the built-in id"
        Me.GroupBox20.Controls.Add(Me.Button30)
        '
        'button21
        '
        Me.button21.Name = "button21"
        Me.button21.Location = New System.Drawing.Point(345, 106)
        Me.button21.Size = New System.Drawing.Size(75, 24)
        Me.button21.Text = "Save"
        Me.GroupBox20.Controls.Add(Me.button21)
        '
        'GroupBox11
        '
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Location = New System.Drawing.Point(8, 284)
        Me.GroupBox11.Size = New System.Drawing.Size(430, 60)
        Me.GroupBox11.Text = "Notification"
        Me.TabPage4.Controls.Add(Me.GroupBox11)
        '
        'CheckBox9
        '
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Location = New System.Drawing.Point(12, 24)
        Me.CheckBox9.Size = New System.Drawing.Size(300, 22)
        Me.CheckBox9.Text = "Show a notice after each sync"
        Me.GroupBox11.Controls.Add(Me.CheckBox9)
        '
        'Button31
        '
        Me.Button31.Name = "Button31"
        Me.Button31.Location = New System.Drawing.Point(345, 24)
        Me.Button31.Size = New System.Drawing.Size(75, 24)
        Me.Button31.Text = "Save"
        Me.GroupBox11.Controls.Add(Me.Button31)
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Location = New System.Drawing.Point(8, 6)
        Me.RichTextBox1.Size = New System.Drawing.Size(430, 420)
        Me.RichTextBox1.ReadOnly = True
        Me.TabPage6.Controls.Add(Me.RichTextBox1)
        '
        'Button23
        '
        Me.Button23.Name = "Button23"
        Me.Button23.Location = New System.Drawing.Point(8, 432)
        Me.Button23.Size = New System.Drawing.Size(100, 24)
        Me.Button23.Text = "Show log"
        Me.TabPage6.Controls.Add(Me.Button23)
        '
        'Label4
        '
        Me.Label4.Name = "Label4"
        Me.Label4.Location = New System.Drawing.Point(10, 512)
        Me.Label4.Size = New System.Drawing.Size(300, 20)
        Me.Label4.Text = "Outlook and Google Calendar in step"
        Me.Controls.Add(Me.Label4)
        '
        'Button6
        '
        Me.Button6.Name = "Button6"
        Me.Button6.Location = New System.Drawing.Point(382, 510)
        Me.Button6.Size = New System.Drawing.Size(75, 24)
        Me.Button6.Text = "Exit"
        Me.Controls.Add(Me.Button6)
        '
        'StatusStrip2
        '
        Me.StatusStrip2.Items.Add(Me.ToolStripStatusLabel1)
        Me.StatusStrip2.Name = "StatusStrip2"
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Controls.Add(Me.StatusStrip2)
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = System.Drawing.SystemIcons.Application
        Me.NotifyIcon1.Text = "Calendar Sync"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RestoreToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.RestoreToolStripMenuItem.Name = "RestoreToolStripMenuItem"
        Me.RestoreToolStripMenuItem.Text = "Restore"
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 1000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(468, 560)
        Me.Name = "Form1"
        Me.Text = "Calendar Sync"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
