Imports WindowsApplication1

Public Class TrayTests
    Inherits ProgramTest

    ''' <summary>
    ''' ComboBox8 indexes 0 and 1 write enabled="true" for defaultProxy in the running app's config
    ''' file, and index 2 writes "false". The second Start must read the same choice, address and
    ''' credential box back.
    ''' </summary>
    <TestCase(0, "", False)>
    <TestCase(1, "http://localhost:3128", True)>
    <TestCase(2, "", False)>
    Public Sub TheProxyChoiceIsWrittenAndReadBack(ByVal kind As Integer, ByVal address As String, ByVal credentials As Boolean)
        Start()
        Form.TabControl1.SelectedTab = Form.TabPage4
        Form.ComboBox8.SelectedIndex = kind
        Form.TextBox7.Text = address
        Form.CheckBox14.Checked = credentials
        Form.Button22.PerformClick()
        Dim config As New XmlDocument()
        config.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Assert.That(config.SelectSingleNode("/configuration/system.net/defaultProxy/@enabled").Value, [Is].EqualTo(If(kind = 2, "false", "true")))
        Start()
        Assert.That({Form.ComboBox8.SelectedIndex, Form.TextBox7.Text, Form.CheckBox14.Checked}, [Is].EqualTo({kind, address, credentials}))
    End Sub

    <Test>
    Public Sub StartingKeepsOneShortcutToTheProgram()
        ' Combining with "." and calling GetFullPath gives the Startup folder as a normalized full
        ' path.
        Dim folder As String = Path.GetFullPath(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Startup), "."))
        Start()
        Form.CheckStartup()
        ' After Start and CheckStartup the folder must hold exactly one shortcut. The test reads
        ' it as text and expects a TargetPath naming the running executable.
        Assert.That(Directory.GetFiles(folder, "*.lnk").Select(AddressOf Path.GetFileName), [Is].EqualTo({"Calendar Sync.lnk"}))
        Assert.That(File.ReadAllText(Path.Combine(folder, "Calendar Sync.lnk")), Does.Contain("TargetPath=" & Application.ExecutablePath))
    End Sub

    <Test>
    Public Sub AFinishedSyncShowsItsResultInANoticeThatHidesItself()
        Start()
        Form.CheckBox9.Checked = True
        Form.Button9.PerformClick()
        ' With CheckBox9 on, a finished sync shows the Baloon form with the status text. Within
        ' four seconds of pumping, the form must hide itself.
        Dim notice = WindowsApplication1.My.MyProject.Forms.Baloon
        Assert.That(notice.Visible, [Is].True)
        Assert.That(notice.Label1.Text, Does.StartWith("Synchronized : 0/0"))
        Pump(4)
        Assert.That(notice.Visible, [Is].False)
    End Sub
    <Test>
    Public Sub CommentsInTheConfigFileDoNotStopTheProxySave()
        Dim config As New XmlDocument()
        config.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        ' Comment nodes are inserted at the root and inside system.net, so the proxy save must
        ' skip nodes that are not elements and still write the address.
        config.DocumentElement.PrependChild(config.CreateComment(" settings "))
        config.SelectSingleNode("/configuration/system.net").PrependChild(config.CreateComment(" proxy "))
        config.Save(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Start()
        Form.TabControl1.SelectedTab = Form.TabPage4
        Form.ComboBox8.SelectedIndex = 1
        Form.TextBox7.Text = "http://localhost:3128"
        Form.Button22.PerformClick()
        config.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Assert.That(config.SelectSingleNode("/configuration/system.net/defaultProxy/proxy/@proxyaddress").Value, [Is].EqualTo("http://localhost:3128"))
    End Sub

End Class
