Imports WindowsApplication1

''' <summary>
''' Each test calls the inherited Start, sets the form's controls directly, and then checks labels,
''' the log, the Timer2 state or files under the user data path.
''' </summary>
Public Class ScheduleTests
    Inherits ProgramTest

    <Test>
    Public Sub SavedSettingsComeBackAfterAStart()
        ' Settings are changed after Start and saved with SaveSchedinfo. A second Start then shows
        ' whether they are read back in.
        Start()
        Form.RadioButton5.Checked = True
        Form.CheckBox3.Checked = True
        Form.CheckBox5.Checked = True
        Form.CheckBox8.Checked = True
        Form.CheckBox9.Checked = True
        Form.CheckBox18.Checked = True
        Form.CheckBox13.Checked = True
        Form.TextBox10.Text = "own-id"
        Form.TextBox11.Text = "own-secret"
        Form.CheckBox1.Checked = True
        Form.TextBox3.Text = "15"
        Form.RadioButton2.Checked = True
        Form.ComboBox5.Text = "7"
        Form.ComboBox6.Text = "45"
        Form.ComboBox7.Text = "PM"
        Form.SaveSchedinfo()
        ' The restart runs inside ClosingTheSignInPage, which must report True. This test expects
        ' the sign-in page to come up on the second start.
        Assert.That(ClosingTheSignInPage(AddressOf Start), [Is].True)
        ' CheckBox4 is never set, so it must still be off after the reload while the boxes that
        ' were set come back checked.
        Assert.That({Form.RadioButton5.Checked, Form.CheckBox3.Checked, Not Form.CheckBox4.Checked, Form.CheckBox5.Checked, Form.CheckBox8.Checked,
                     Form.CheckBox9.Checked, Form.CheckBox18.Checked, Form.CheckBox13.Checked, Form.CheckBox1.Checked, Form.RadioButton2.Checked}, [Is].All.True)
        ' Field("Cliid") must hold the id typed into TextBox10, so the reload carries the saved id
        ' into that field as well as into the box.
        Assert.That({Form.TextBox10.Text, Form.TextBox11.Text, Field("Cliid"), Form.TextBox3.Text, Form.ComboBox5.Text, Form.ComboBox6.Text, Form.ComboBox7.Text, Form.Label27.Text},
                    [Is].EqualTo({"own-id", "own-secret", "own-id", "15", "7", "45", "PM", "Work"}))
        Assert.That(Form.TextBox10.ReadOnly, [Is].False)
    End Sub

    ''' <summary>
    ''' One case is not a number at all and the other is a number the test treats as too short.
    ''' </summary>
    <TestCase("soon")>
    <TestCase("30")>
    Public Sub AnIntervalThatIsNoNumberOrTooShortSavesTheScheduleOff(ByVal interval As String)
        Start()
        Form.CheckBox1.Checked = True
        Form.TextBox3.Text = interval
        ' AnswerMessageBoxes must return 1 while SaveSchedinfo runs. The save must then store the
        ' schedule as off, which the reload below checks.
        Assert.That(AnswerMessageBoxes(AddressOf Form.SaveSchedinfo), [Is].EqualTo(1))
        Form.LoadSchedinfo()
        ' A rejected interval turns CheckBox1 off and blanks both TextBox3 and the countdown label
        ' Label11.
        Assert.That({Form.CheckBox1.Checked, Form.TextBox3.Text, Form.Label11.Text}, [Is].EqualTo({False, "", ""}))
    End Sub

    <Test>
    Public Sub TheCountdownStepsAndSyncsAtZero()
        Start()
        Form.TabControl1.SelectedTab = Form.TabPage4
        Form.CheckBox13.Checked = True
        Form.Button30.PerformClick()
        Form.TextBox3.Text = "5"
        Form.CheckBox1.Checked = True
        Form.SaveSchedinfo()
        Form.LoadSchedinfo()
        ' An interval of "5" shows as "5:00" straight after loading. After the first tick of
        ' Pump(1.5) the label reads the zero-padded "04:59", so the format changes once counting
        ' starts.
        Assert.That(Form.Label11.Text, [Is].EqualTo("5:00"))
        Form.TabControl1.SelectedTab = Form.TabPage3
        Pump(1.5)
        Assert.That(Form.Label11.Text, [Is].EqualTo("04:59"))
        Assert.That(Form.Label42.Visible AndAlso Form.Label44.Text <> "", [Is].True)
        ' Setting the label to "00:02" by hand lets the countdown reach zero inside the Pump(3)
        ' below. That starts a sync, which must open the sign-in page.
        Form.Label11.Text = "00:02"
        Assert.That(ClosingTheSignInPage(Sub() Pump(3)), [Is].True)
        Assert.That(Log(), Does.Contain("Synchronized : "))
        Assert.That(File.Exists(Path.Combine(Application.UserAppDataPath, "LastSyncTime")), [Is].True)
        ' After the sync the countdown starts again from the interval and may already have ticked
        ' once, so either prefix is accepted.
        Assert.That(Form.Label11.Text, Does.StartWith("5:00").Or.StartWith("04:5"))
    End Sub

    <Test>
    Public Sub TheDailyScheduleSyncsAtItsTime()
        Start()
        ' Waiting past second 55 keeps the minute from rolling over between filling the time boxes
        ' and the 2-second pump. Without it the chosen time could already be over.
        Do While Now.Second > 55
            Pump(0.5)
        Loop
        Form.CheckBox1.Checked = True
        Form.RadioButton2.Checked = True
        ' "%h" gives the 12-hour hour with no leading zero, for example 7 rather than 07. "tt"
        ' with the invariant culture gives AM or PM, the values the combo boxes hold.
        Form.ComboBox5.Text = Now.ToString("%h")
        Form.ComboBox6.Text = Now.ToString("mm")
        Form.ComboBox7.Text = Now.ToString("tt", Globalization.CultureInfo.InvariantCulture)
        Pump(2)
        Assert.That(Log(), Does.Contain("Synchronized : "))
    End Sub
    <Test>
    Public Sub AFailedFetchLeavesTheScheduleRunning()
        Start()
        ' Deleting the Outlook calendar folder under StoreDir makes the fetch fail with "Unable to
        ' connect", yet Timer2 must stay enabled.
        Directory.Delete(Path.Combine(StoreDir, "outlook", "Personal Folders", "Calendar"), True)
        Form.Button9.PerformClick()
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Unable to connect"))
        Assert.That(Form.Timer2.Enabled, [Is].True)
        ' Removing the Google calendar file makes the second failure come from the Google side.
        ' Timer2 still keeps running.
        File.Delete(Path.Combine(GoogleDir, "work.xml"))
        Form.Button9.PerformClick()
        Assert.That(Form.ToolStripStatusLabel1.Text, [Is].EqualTo("Cant fetch Gmail events..."))
        Assert.That(Form.Timer2.Enabled, [Is].True)
    End Sub

End Class
