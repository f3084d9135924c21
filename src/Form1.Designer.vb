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
        DolfG = ""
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

End Class
