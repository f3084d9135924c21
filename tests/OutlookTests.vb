Imports WindowsApplication1

Public Class OutlookTests
    Inherits ProgramTest

    <Test>
    Public Sub ListsTheCalendarFoldersAndShowsTheChosenOnesCount()
        AddAppointment("One", Today.AddDays(1).AddHours(9), TimeSpan.FromHours(1)).Save()
        AddAppointment("Two", Today.AddDays(2).AddHours(9), TimeSpan.FromHours(1)).Save()
        ' An empty Holidays folder under Archive in the Outlook store directory gives a second
        ' calendar folder, listed as folder name then parent name.
        Directory.CreateDirectory(Path.Combine(StoreDir, "outlook", "Archive", "Holidays"))
        Start()
        Assert.That(Form.ComboBox4.Items.Cast(Of String)(), [Is].EqualTo({"Holidays - Archive", "Calendar - Personal Folders"}))
        ' Only the two saved appointments are counted, and the combo starts on the first listed
        ' folder.
        Assert.That(Field("ofcnt"), [Is].EqualTo(2))
        Assert.That(Form.ComboBox4.SelectedIndex, [Is].EqualTo(0))
        Form.TabControl1.SelectedTab = Form.TabPage2
        Form.ComboBox4.SelectedIndex = 1
        Form.Button20.PerformClick()
        ' Picking index 1 on TabPage2 and clicking Button20 should report the Personal Folders
        ' calendar and its two appointments.
        Assert.That(Form.Label8.Text, Does.Contain("Calendar in Personal Folders").And.Contain("Outlook Appointments : 2"))
    End Sub

    <Test>
    Public Sub ReadsTheAppointmentsOfTheNextThirtyDays()
        AddAppointment("Single", Today.AddDays(3).AddHours(14), TimeSpan.FromMinutes(30)).Save()
        Dim allDay = AddAppointment("Day off", Today.AddDays(5), TimeSpan.FromDays(1))
        allDay.AllDayEvent = True
        allDay.Save()
        Dim weekly = AddAppointment("Weekly", Today.AddDays(-20).AddHours(8), TimeSpan.FromHours(1))
        weekly.GetRecurrencePattern().RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursWeekly
        weekly.Save()
        Dim ended = AddAppointment("Ended series", Today.AddDays(-3).AddHours(9), TimeSpan.FromHours(1))
        ' This series started three days ago and its pattern ends in two days; the test expects it
        ' to be the one skipped recurring event.
        ended.GetRecurrencePattern().PatternEndDate = Today.AddDays(2)
        ended.Save()
        ' This one is forty days out, beyond the thirty-day window, and not recurring, so it is
        ' neither counted nor in the skipped count.
        AddAppointment("Later", Today.AddDays(40).AddHours(9), TimeSpan.FromHours(1)).Save()
        Start()
        Form.GetAllOutlookEvents()
        Assert.That(Field("OuCalcnt"), [Is].EqualTo(3))
        Dim subjects = CType(Field("oev2"), String()).Take(3)
        ' Order is not checked, only which three subjects were read.
        Assert.That(subjects, [Is].EquivalentTo({"Single", "Day off", "Weekly"}))
        Assert.That(CType(Field("oen"), String()).Take(3), Has.All.StartWith("Personal Folders/Calendar/"))
        Assert.That(Log(), Does.Contain("Skipped Recurring Events not within 30 days : 1"))
    End Sub
    <Test>
    Public Sub AnAllDaySeriesIsFoundFromAStartWithATimeOfDay()
        Dim daily = AddAppointment("Daily day", Today.AddDays(-3), TimeSpan.FromDays(1))
        daily.AllDayEvent = True
        daily.GetRecurrencePattern().RecurrenceType = Microsoft.Office.Interop.Outlook.OlRecurrenceType.olRecursDaily
        daily.Save()
        Start()
        ' The series' occurrences start at midnight, before the 09:00 start of the interval, yet
        ' the check must still report an occurrence.
        Assert.That(Form.CheckRecurrenceinInterval(OutlookItems().Single(), Today.AddHours(9), Today.AddDays(30)), [Is].True)
    End Sub

    <Test>
    Public Sub EachWindowsZoneGivesAZoneWithItsOwnRules()
        Start()
        Dim zones = {"Middle East Standard Time", "AUS Central Standard Time", "Canada Central Standard Time", "Tonga Standard Time", "Central Asia Standard Time", "Fiji Standard Time"}
        ' Each zone is passed with an empty second argument and must map to its own IANA zone
        ' rather than to one shared by zones with the same offset.
        Assert.That(zones.Select(Function(z) Form.WindowstoIana(z, "")),
                    [Is].EqualTo({"Asia/Beirut", "Australia/Darwin", "America/Regina", "Pacific/Tongatapu", "Asia/Almaty", "Pacific/Fiji"}))
    End Sub

End Class
