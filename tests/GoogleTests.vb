Imports WindowsApplication1

Public Class GoogleTests
    Inherits ProgramTest

    <Test>
    Public Sub SignsInListsTheCalendarsAndKeepsTheSavedOne()
        ' A second calendar file sits beside the work.xml written in setup, so the combo box
        ' should offer two calendars.
        File.WriteAllText(Path.Combine(GoogleDir, "home.xml"), "<Calendar Id=""home"" Summary=""Home"" TimeZone=""Europe/Amsterdam"" />")
        Start()
        Assert.That(Form.ComboBox3.Items.Count, [Is].EqualTo(2))
        Form.ComboBox3.SelectedIndex = Form.ComboBox3.FindStringExact("Home")
        ' Saving and then calling Start again builds a new Form1, so the checks below show the
        ' choice survives into a fresh form.
        Form.SaveSchedinfo()
        Start()
        Assert.That(Form.ComboBox3.Text, [Is].EqualTo("Home"))
        Assert.That(CType(Field("etry"), Google.Apis.Calendar.v3.Data.CalendarListEntry).Id, [Is].EqualTo("home"))
    End Sub

    <Test>
    Public Sub ReadsTheEventsOfTheNextThirtyDaysPageByPage()
        ' Twelve events fall at 10:00 on each of the next twelve days, plus one 45 days out that
        ' the thirty-day read must leave out, so the count is 12.
        WriteGoogleCalendar(Enumerable.Range(1, 12).Select(Function(n) GoogleEvent("ev" & n, "Event " & n, Today.AddDays(n).AddHours(10))).
            Concat({GoogleEvent("late", "Too late", Today.AddDays(45))}).ToArray())
        Start()
        Form.GetAllGmailEvents()
        Assert.That(Field("GmCalcnt"), [Is].EqualTo(12))
        ' The id and summary arrays are checked from index 1, so slot 0 is not part of the
        ' expected result.
        Assert.That(CType(Field("gev"), String()).Skip(1).Take(12), [Is].EqualTo(Enumerable.Range(1, 12).Select(Function(n) "ev" & n)))
        Assert.That(CType(Field("gev2"), String())(12), [Is].EqualTo("Event 12"))
        Assert.That(CType(Field("gen"), Google.Apis.Calendar.v3.Data.Event())(12).Id, [Is].EqualTo("ev12"))
    End Sub

    <Test>
    Public Sub AnEmptyAdvancedClientIdEndsInTheErrorPath()
        Start()
        Form.CheckBox13.Checked = True
        ' The request runs after a save and reload with the box checked and the text empty; the
        ' test expects gcf1 set and the auth error text in EventErrors.Log.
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
        ' Sign-in must appear once the tokens are cleared, and RefreshToken must then differ from
        ' the "kept" marker set in setup, so a new token was stored.
        Assert.That(ClosingTheSignInPage(AddressOf Form.GetAllGmailEvents), [Is].True)
        Assert.That(Field("gcf1"), [Is].False)
        Assert.That(WindowsApplication1.My.MySettings.Default.RefreshToken, [Is].Not.Empty.And.Not.EqualTo("kept"))
    End Sub
    <Test>
    Public Sub RecurrenceTextIsReadInEachForm()
        Start()
        ' Expected times are one hour after the UTC text, which holds only where local time in
        ' January is UTC+1.
        Assert.That(Form.GetRecurrenceStart("DTSTART:20270112T090000Z"), [Is].EqualTo(New Date(2027, 1, 12, 10, 0, 0)))
        Assert.That(Form.GetRecurrenceEnd("DTEND:20270112T100000Z"), [Is].EqualTo(New Date(2027, 1, 12, 11, 0, 0)))
        Assert.That({Form.GetRecurrenceStartDate("DTSTART:20270312"), Form.GetRecurrenceStartMonth("DTSTART:20270312")}, [Is].EqualTo({12, 3}))
    End Sub

    <Test>
    Public Sub TheInstanceCheckUsesTheChosenCalendarAndTimedInstances()
        ' The event's 10:00 end, one hour after its 9:00 start, is rewritten to 12:00, which gives
        ' a three-hour timed instance.
        WriteGoogleCalendar(GoogleEvent("s_1", "Instance", Today.AddDays(1).AddHours(9)).Replace(Today.AddDays(1).AddHours(10).ToString("yyyy-MM-dd'T'HH:mm:ss"), Today.AddDays(1).AddHours(12).ToString("yyyy-MM-dd'T'HH:mm:ss")))
        Start()
        Assert.That(AnswerMessageBoxes(AddressOf Form.GetAllGmlEvents), [Is].EqualTo(2))
        Assert.That(CType(Field("etry"), Google.Apis.Calendar.v3.Data.CalendarListEntry).Id, [Is].EqualTo("work"))
    End Sub

End Class
