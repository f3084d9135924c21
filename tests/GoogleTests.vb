Imports WindowsApplication1

Public Class GoogleTests
    Inherits ProgramTest

    <Test>
    Public Sub SignsInListsTheCalendarsAndKeepsTheSavedOne()
        File.WriteAllText(Path.Combine(GoogleDir, "home.xml"), "<Calendar Id=""home"" Summary=""Home"" TimeZone=""Europe/Amsterdam"" />")
        Start()
        Assert.That(Form.ComboBox3.Items.Count, [Is].EqualTo(2))
        Form.ComboBox3.SelectedIndex = Form.ComboBox3.FindStringExact("Home")
        Form.SaveSchedinfo()
        Start()
        Assert.That(Form.ComboBox3.Text, [Is].EqualTo("Home"))
        Assert.That(CType(Field("etry"), Google.Apis.Calendar.v3.Data.CalendarListEntry).Id, [Is].EqualTo("home"))
    End Sub

    <Test>
    Public Sub ReadsTheEventsOfTheNextThirtyDaysPageByPage()
        WriteGoogleCalendar(Enumerable.Range(1, 12).Select(Function(n) GoogleEvent("ev" & n, "Event " & n, Today.AddDays(n).AddHours(10))).
            Concat({GoogleEvent("late", "Too late", Today.AddDays(45))}).ToArray())
        Start()
        Form.GetAllGmailEvents()
        Assert.That(Field("GmCalcnt"), [Is].EqualTo(12))
        Assert.That(CType(Field("gev"), String()).Skip(1).Take(12), [Is].EqualTo(Enumerable.Range(1, 12).Select(Function(n) "ev" & n)))
        Assert.That(CType(Field("gev2"), String())(12), [Is].EqualTo("Event 12"))
        Assert.That(CType(Field("gen"), Google.Apis.Calendar.v3.Data.Event())(12).Id, [Is].EqualTo("ev12"))
    End Sub

    <Test>
    Public Sub AnEmptyAdvancedClientIdEndsInTheErrorPath()
        Start()
        Form.CheckBox13.Checked = True
        Form.TextBox10.Text = ""
        Form.SaveSchedinfo()
        Form.LoadSchedinfo()
        Form.GetAllGmailEvents()
        Assert.That(Field("gcf1"), [Is].True)
        Assert.That(Log(), Does.Contain("Error connecting to Google for Auth"))
    End Sub

    <Test>
    Public Sub ForgettingTheTokensMakesTheNextRequestSignInAgain()
        Start()
        Form.clearTokenSettings()
        Assert.That(ClosingTheSignInPage(AddressOf Form.GetAllGmailEvents), [Is].True)
        Assert.That(Field("gcf1"), [Is].False)
        Assert.That(WindowsApplication1.My.MySettings.Default.RefreshToken, [Is].Not.Empty.And.Not.EqualTo("kept"))
    End Sub
End Class
