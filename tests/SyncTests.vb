Imports WindowsApplication1
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Each test seeds Outlook with AddAppointment and Google with WriteGoogleCalendar or work.xml
''' under GoogleDir, then runs a sync through Button9. With no radio button set the copy goes
''' Outlook to Google; RadioButton3 makes it Google to Outlook and RadioButton5 makes it both ways.
''' </summary>
Public Class SyncTests
    Inherits ProgramTest

    ''' <summary>
    ''' Builds four appointments: a free all-day event, a timed one with a location, a weekly series
    ''' on Monday and Friday that began two weeks ago, and one with a 10-minute reminder and one
    ''' recipient.
    ''' </summary>
    Private Sub AddFourAppointments()
        Dim allDay = AddAppointment("Holiday", Today.AddDays(2), TimeSpan.FromDays(1))
        allDay.AllDayEvent = True
        allDay.BusyStatus = Outlook.OlBusyStatus.olFree
        allDay.Save()
        Dim timed = AddAppointment("Meeting", Today.AddDays(3).AddHours(10), TimeSpan.FromHours(1))
        timed.Location = "Room 1"
        timed.Save()
        Dim weekly = AddAppointment("Review", Today.AddDays(-14).AddHours(15), TimeSpan.FromMinutes(30))
        weekly.GetRecurrencePattern().DayOfWeekMask = Outlook.OlDaysOfWeek.olMonday Or Outlook.OlDaysOfWeek.olFriday
        weekly.Save()
        Dim call1 = AddAppointment("Call", Today.AddDays(4).AddHours(9), TimeSpan.FromMinutes(15))
        call1.ReminderSet = True
        call1.ReminderMinutesBeforeStart = 10
        call1.Recipients.Add("ann@example.com")
        call1.Save()
    End Sub

    ''' <summary>
    ''' Single throws when there are zero or several matches, so this helper and the one below also
    ''' assert that the name is unique.
    ''' </summary>
    Private Function GoogleNamed(ByVal summary As String) As Google.Apis.Calendar.v3.Data.Event
        Return GoogleEvents().Single(Function(e) e.Summary = summary)
    End Function

    Private Function OutlookNamed(ByVal subject As String) As Outlook.AppointmentItem
        Return OutlookItems().Single(Function(i) i.Subject = subject)
    End Function

    <Test>
    Public Sub OutlookToGoogleCopiesEachKindOfItem()
        AddFourAppointments()
        Start()
        Form.Button9.PerformClick()
        ' The status text is "Synchronized : done/total  Failed : failed/total" with two spaces
        ' between the parts, so four new items give 4/4 and 0/4.
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Synchronized : 4/4  Failed : 0/4"))
        Dim holiday = GoogleNamed("Holiday")
        ' Google's all-day end date is the day after the last day. A holiday on today+2 ends on
        ' today+3, and the free busy status becomes "transparent".
        Assert.That({holiday.Start.Date, holiday.End.Date, holiday.Transparency}, [Is].EqualTo({Today.AddDays(2).ToString("yyyy-MM-dd"), Today.AddDays(3).ToString("yyyy-MM-dd"), "transparent"}))
        Dim meeting = GoogleNamed("Meeting")
        ' The timed event is written as local wall-clock time, 10:00 with no offset, tagged with
        ' the Europe/Amsterdam zone.
        Assert.That({meeting.Start.DateTime, meeting.Start.TimeZone, meeting.Location}, [Is].EqualTo({Today.AddDays(3).ToString("yyyy-MM-dd'T'10:00:00"), "Europe/Amsterdam", "Room 1"}))
        Assert.That(GoogleNamed("Review").Recurrence, [Is].EqualTo({"RRULE:FREQ=WEEKLY;INTERVAL=1;BYDAY=MO,FR"}))
        Dim call1 = GoogleNamed("Call")
        Assert.That(call1.Reminders.Overrides.Single().Minutes, [Is].EqualTo(10))
        Assert.That(call1.Attendees.Single().Email, [Is].EqualTo("ann@example.com"))
        ' After the copy, each Outlook item's Lid equals the Id of a Google event, and the two
        ' sets match one to one.
        Assert.That(OutlookItems().Select(AddressOf Lid), [Is].EquivalentTo(GoogleEvents().Select(Function(e) e.Id)))
    End Sub

    ''' <summary>
    ''' The same four kinds of event are copied Google to Outlook. The holiday is written as raw XML
    ''' because it uses Date instead of DateTime, while GoogleEvent builds timed events with extra
    ''' XML appended.
    ''' </summary>
    <Test>
    Public Sub GoogleToOutlookCopiesEachKindOfEvent()
        Dim day As String = Today.AddDays(2).ToString("yyyy-MM-dd")
        WriteGoogleCalendar(
            "<Event><Id>holiday</Id><Summary>Holiday</Summary><Transparency>transparent</Transparency><Start><Date>" & day & "</Date></Start><End><Date>" & Today.AddDays(3).ToString("yyyy-MM-dd") & "</Date></End></Event>",
            GoogleEvent("meeting", "Meeting", Today.AddDays(3).AddHours(10), "<Location>Room 1</Location>"),
            GoogleEvent("review", "Review", Today.AddDays(-14).AddHours(15), "<Recurrence><string>RRULE:FREQ=WEEKLY;INTERVAL=1;BYDAY=MO,FR</string></Recurrence>"),
            GoogleEvent("call", "Call", Today.AddDays(4).AddHours(9), "<Reminders><UseDefault>false</UseDefault><Overrides><EventReminder><Method>popup</Method><Minutes>10</Minutes></EventReminder></Overrides></Reminders><Attendees><EventAttendee><Email>ann@example.com</Email></EventAttendee></Attendees>"))
        Start()
        Form.RadioButton3.Checked = True
        Form.Button9.PerformClick()
        Assert.That(OutlookItems().Count, [Is].EqualTo(4))
        Dim holiday = OutlookNamed("Holiday")
        Assert.That({holiday.AllDayEvent, holiday.Start = Today.AddDays(2), holiday.End = Today.AddDays(3), holiday.BusyStatus = Outlook.OlBusyStatus.olFree}, [Is].All.True)
        Dim meeting = OutlookNamed("Meeting")
        ' The Google zone Europe/Amsterdam must arrive in Outlook as the Windows zone "W. Europe
        ' Standard Time".
        Assert.That({meeting.Start = Today.AddDays(3).AddHours(10), meeting.StartTimeZone.ID = "W. Europe Standard Time", meeting.Location = "Room 1"}, [Is].All.True)
        Dim review = OutlookNamed("Review").GetRecurrencePattern()
        Assert.That({review.RecurrenceType = Outlook.OlRecurrenceType.olRecursWeekly, review.DayOfWeekMask = (Outlook.OlDaysOfWeek.olMonday Or Outlook.OlDaysOfWeek.olFriday)}, [Is].All.True)
        Dim call1 = OutlookNamed("Call")
        Assert.That({call1.ReminderSet, call1.ReminderMinutesBeforeStart = 10, call1.Recipients.Count = 1}, [Is].All.True)
        ' Items created from Google take the Google Id as their Lid, which is what links the two
        ' sides on later runs.
        Assert.That(OutlookItems().Select(AddressOf Lid), [Is].EquivalentTo({"holiday", "meeting", "review", "call"}))
    End Sub

    <Test>
    Public Sub BothWaysCopiesWhatEachSideLacks()
        AddAppointment("From Outlook", Today.AddDays(1).AddHours(9), TimeSpan.FromHours(1)).Save()
        WriteGoogleCalendar(GoogleEvent("g1", "From Google", Today.AddDays(2).AddHours(9)))
        Start()
        Form.RadioButton5.Checked = True
        Form.Button9.PerformClick()
        Assert.That(GoogleEvents().Select(Function(e) e.Summary), [Is].EquivalentTo({"From Google", "From Outlook"}))
        Assert.That(OutlookItems().Select(Function(i) i.Subject), [Is].EquivalentTo({"From Outlook", "From Google"}))
    End Sub

    ''' <summary>
    ''' A second run with nothing changed counts 0/4 synchronized and 4/4 not updated. It must leave
    ''' work.xml byte for byte the same, yet still write LastSyncTime and fill Label43.
    ''' </summary>
    <Test>
    Public Sub ASecondRunWithNoChangeUpdatesNothing()
        AddFourAppointments()
        Start()
        Form.Button9.PerformClick()
        Dim stored As String = File.ReadAllText(Path.Combine(GoogleDir, "work.xml"))
        Form.Button9.PerformClick()
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Synchronized : 0/4  Failed : 0/4 NotUpdated:4/4"))
        Assert.That(File.ReadAllText(Path.Combine(GoogleDir, "work.xml")), [Is].EqualTo(stored))
        Assert.That(File.ReadAllText(Path.Combine(Application.UserAppDataPath, "LastSyncTime")), [Is].Not.Empty)
        Assert.That(Form.Label43.Text, [Is].Not.Empty)
    End Sub

    <Test>
    Public Sub AnEventChangedOnOneSideIsCarriedOverByTheNextRun()
        AddAppointment("Meeting", Today.AddDays(3).AddHours(10), TimeSpan.FromHours(1)).Save()
        Start()
        Form.RadioButton5.Checked = True
        Form.Button9.PerformClick()
        ' The pause makes sure the Updated stamp written below is later than the one the first run
        ' left behind.
        Threading.Thread.Sleep(1100)
        Dim text As String = File.ReadAllText(Path.Combine(GoogleDir, "work.xml"))
        Dim updated As String = GoogleEvents().Single().Updated
        ' Google's copy is edited in place by renaming the event and replacing its Updated stamp
        ' with the current UTC time in the same format. This makes the Google side the newer one
        ' for the next both-ways run.
        File.WriteAllText(Path.Combine(GoogleDir, "work.xml"), text.Replace(">Meeting<", ">Moved meeting<").Replace(updated, Date.UtcNow.ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'")))
        Form.Button9.PerformClick()
        Assert.That(OutlookItems().Single().Subject, [Is].EqualTo("Moved meeting"))
        Threading.Thread.Sleep(1100)
        Dim item = OutlookItems().Single()
        ' The same item is then changed on the Outlook side, and the next run must carry the
        ' change back to Google.
        item.Location = "Room 2"
        item.Save()
        Form.Button9.PerformClick()
        Assert.That(GoogleEvents().Single().Location, [Is].EqualTo("Room 2"))
    End Sub

    <Test>
    Public Sub DeletingInOutlookDeletesInGoogle()
        AddAppointment("Stays", Today.AddDays(1).AddHours(9), TimeSpan.FromHours(1)).Save()
        AddAppointment("Goes", Today.AddDays(2).AddHours(9), TimeSpan.FromHours(1)).Save()
        Start()
        ' With CheckBox3 on, an item deleted in Outlook is removed from Google on the next run,
        ' and the status ends with the deletion count.
        Form.CheckBox3.Checked = True
        Form.Button9.PerformClick()
        OutlookNamed("Goes").Delete()
        Form.Button9.PerformClick()
        Assert.That(GoogleEvents().Select(Function(e) e.Summary), [Is].EqualTo({"Stays"}))
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.EndWith("Deleted(Google) : 1"))
    End Sub

    <Test>
    Public Sub DeletingInGoogleDeletesInOutlook()
        WriteGoogleCalendar(GoogleEvent("stays", "Stays", Today.AddDays(1).AddHours(9)), GoogleEvent("goes", "Goes", Today.AddDays(2).AddHours(9)))
        Start()
        Form.RadioButton3.Checked = True
        ' For the Google to Outlook direction, CheckBox4 is the switch that carries deletions
        ' across.
        Form.CheckBox4.Checked = True
        Form.Button9.PerformClick()
        ' Rewriting the calendar with only "stays" is how the Google-side deletion is made.
        WriteGoogleCalendar(GoogleEvent("stays", "Stays", Today.AddDays(1).AddHours(9)))
        Form.Button9.PerformClick()
        Assert.That(OutlookItems().Select(Function(i) i.Subject), [Is].EqualTo({"Stays"}))
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.EndWith("Deleted(Outlook) : 1"))
    End Sub

    <Test>
    Public Sub DeletingBothWaysFollowsEachSide()
        AddAppointment("Outlook goes", Today.AddDays(1).AddHours(9), TimeSpan.FromHours(1)).Save()
        WriteGoogleCalendar(GoogleEvent("g1", "Google goes", Today.AddDays(2).AddHours(9)), GoogleEvent("g2", "Stays", Today.AddDays(3).AddHours(9)))
        Start()
        Form.RadioButton5.Checked = True
        Form.Button9.PerformClick()
        ' CheckBox5 is turned on only after the first both-ways run has copied each side's event
        ' across. The second run then removes each side's deletion from the other side, leaving
        ' only "Stays".
        Form.CheckBox5.Checked = True
        Threading.Thread.Sleep(1100)
        OutlookNamed("Outlook goes").Delete()
        Dim text As String = File.ReadAllText(Path.Combine(GoogleDir, "work.xml"))
        Dim doc As New XmlDocument()
        doc.LoadXml(text)
        ' The Google event is deleted by taking its node out of work.xml, found by its Summary.
        Dim gone As XmlNode = doc.SelectSingleNode("/Calendar/Event[Summary='Google goes']")
        gone.ParentNode.RemoveChild(gone)
        doc.Save(Path.Combine(GoogleDir, "work.xml"))
        Form.Button9.PerformClick()
        Assert.That(GoogleEvents().Select(Function(e) e.Summary), [Is].EqualTo({"Stays"}))
        Assert.That(OutlookItems().Select(Function(i) i.Subject), [Is].EqualTo({"Stays"}))
    End Sub

    ''' <summary>
    ''' Each side starts with two identical events. With CheckBox10 and CheckBox18 on, an Outlook to
    ''' Google run leaves one "Twice" in Google and a Google to Outlook run leaves one "Copy" in
    ''' Outlook, and both deletions are logged.
    ''' </summary>
    <Test>
    Public Sub DuplicatesAreRemovedKeepingOne()
        WriteGoogleCalendar(GoogleEvent("d1", "Twice", Today.AddDays(1).AddHours(9)), GoogleEvent("d2", "Twice", Today.AddDays(1).AddHours(9)))
        AddAppointment("Copy", Today.AddDays(2).AddHours(9), TimeSpan.FromHours(1)).Save()
        AddAppointment("Copy", Today.AddDays(2).AddHours(9), TimeSpan.FromHours(1)).Save()
        Start()
        Form.CheckBox10.Checked = True
        Form.CheckBox18.Checked = True
        Form.Button9.PerformClick()
        Assert.That(GoogleEvents().Where(Function(e) e.Summary = "Twice").Count(), [Is].EqualTo(1))
        Form.RadioButton3.Checked = True
        Form.Button9.PerformClick()
        Assert.That(OutlookItems().Where(Function(i) i.Subject = "Copy").Count(), [Is].EqualTo(1))
        Assert.That(Log(), Does.Contain("The Event ""Twice"" has been deleted in Google Calendar.").And.Contain("The Event ""Copy"" has been deleted in Outlook."))
    End Sub

    <Test>
    Public Sub NoGoogleCalendarChosenGivesTheProgramsMessage()
        Start()
        ' SelectedIndex -1 clears the Google calendar choice, so the sync stops with the program's
        ' own message.
        Form.ComboBox3.SelectedIndex = -1
        Form.Button9.PerformClick()
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Google Calendar is not selected"))
    End Sub
    ' Changes the item's location a second later, so that both ways the Outlook side is the newer one.
    Private Sub MoveAndSync(ByVal subject As String, ByVal room As String)
        ' The item is looked up again by subject so that the change is saved on the current
        ' Outlook copy.
        Threading.Thread.Sleep(1100)
        Dim item = OutlookNamed(subject)
        item.Location = room
        item.Save()
        Form.Button9.PerformClick()
    End Sub

    ''' <summary>
    ''' A daily series starts at 00:15 tomorrow, lasts 30 minutes and ends on today+5. UNTIL is the
    ''' last meeting's end, 00:45 local, given in UTC. In a zone at UTC+1 that becomes 23:45Z on
    ''' today+4, so the UNTIL day differs from the local day.
    ''' </summary>
    <Test>
    Public Sub ASeriesEndingAfterMidnightUtcKeepsItsUntilDay()
        Dim late = AddAppointment("Late", Today.AddDays(1).AddMinutes(15), TimeSpan.FromMinutes(30))
        late.GetRecurrencePattern().RecurrenceType = Outlook.OlRecurrenceType.olRecursDaily
        late.GetRecurrencePattern().PatternEndDate = Today.AddDays(5)
        late.Save()
        Dim until As String = Today.AddDays(5).AddMinutes(45).ToUniversalTime().ToString("yyyyMMdd'T'HHmmss'Z'")
        Dim rule As String = "RRULE:FREQ=DAILY;INTERVAL=1;UNTIL=" & until
        Start()
        Form.Button9.PerformClick()
        Assert.That(GoogleNamed("Late").Recurrence, [Is].EqualTo({rule}))
        Form.Button9.PerformClick()
        ' The rule must survive a run with no change (not updated 1/1), a one-way update and a
        ' both-ways update.
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Synchronized : 0/1  Failed : 0/1 NotUpdated:1/1"))
        MoveAndSync("Late", "Room 2")
        Assert.That(GoogleNamed("Late").Recurrence, [Is].EqualTo({rule}))
        Form.RadioButton5.Checked = True
        MoveAndSync("Late", "Room 3")
        Assert.That({GoogleNamed("Late").Location, GoogleNamed("Late").Recurrence.Single()}, [Is].EqualTo({"Room 3", rule}))
    End Sub

    <Test>
    Public Sub AnEventInAnotherZoneThanTheCalendarKeepsItsTimeAcrossDaylightSaving()
        ' The Google calendar's own zone is set to Europe/London while the appointment is kept in
        ' Amsterdam time.
        File.WriteAllText(Path.Combine(GoogleDir, "work.xml"), "<Calendar Id=""work"" Summary=""Work"" TimeZone=""Europe/London"" />")
        Dim amsterdam = TimeZoneInfo.FindSystemTimeZoneById("Europe/Amsterdam")
        ' The first meeting is put a year back in the daylight-saving season opposite to today's
        ' in Amsterdam: January 5 if today is summer time, otherwise July 6.
        Dim first As Date = If(amsterdam.IsDaylightSavingTime(Today), New Date(Today.Year - 1, 1, 5, 10, 0, 0), New Date(Today.Year - 1, 7, 6, 10, 0, 0))
        Dim weekly = AddAppointment("Weekly", first, TimeSpan.FromHours(1))
        weekly.GetRecurrencePattern().RecurrenceType = Outlook.OlRecurrenceType.olRecursWeekly
        weekly.Save()
        ' The expected start in UTC. January 5 10:00 at UTC+1 gives 09:00Z, and July 6 10:00 at
        ' UTC+2 gives 08:00Z.
        Dim utc As Date = TimeZoneInfo.ConvertTimeToUtc(first, amsterdam)
        ' Parsing with DateTimeOffset and taking UtcDateTime compares the instant itself, whatever
        ' offset Google's start text carries.
        Dim startUtc As Func(Of Date) = Function() DateTimeOffset.Parse(GoogleNamed("Weekly").Start.DateTime).UtcDateTime
        Start()
        Form.Button9.PerformClick()
        Assert.That(startUtc(), [Is].EqualTo(utc))
        Form.Button9.PerformClick()
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Synchronized : 0/1  Failed : 0/1 NotUpdated:1/1"))
        MoveAndSync("Weekly", "Room 2")
        Assert.That(startUtc(), [Is].EqualTo(utc))
        Form.RadioButton5.Checked = True
        MoveAndSync("Weekly", "Room 3")
        Assert.That({startUtc(), GoogleNamed("Weekly").Location}, [Is].EqualTo({utc, "Room 3"}))
    End Sub

    <Test>
    Public Sub OtherUserPropertiesOfAnAppointmentStay()
        Dim item = AddAppointment("Meeting", Today.AddDays(3).AddHours(10), TimeSpan.FromHours(1))
        ' A user property of the tester's own is added. After all the syncs the item must have
        ' exactly two: Colour with its value kept, and Lid holding the Google Id.
        item.UserProperties.Add("Colour", Outlook.OlUserPropertyType.olText).Value = "red"
        item.Save()
        Start()
        Form.Button9.PerformClick()
        Form.Button9.PerformClick()
        MoveAndSync("Meeting", "Room 2")
        Form.RadioButton5.Checked = True
        MoveAndSync("Meeting", "Room 3")
        Dim props = OutlookNamed("Meeting").UserProperties
        Assert.That(GoogleEvents().Select(Function(e) e.Location), [Is].EqualTo({"Room 3"}))
        Assert.That({props.Count, props.Find("Colour").Value, props.Find("Lid").Value}, [Is].EqualTo({2, "red", GoogleEvents().Single().Id}))
    End Sub

    <Test>
    Public Sub AMonthlySeriesOnTheLastWeekdayAsksForTheLastOne()
        ' monthEnd is the last day of the month that contains tomorrow; for example, tomorrow
        ' March 10 gives March 31. When that lies more than 29 days ahead, two days earlier is
        ' taken. Either way the day falls within the last week of its month, so its weekday occurs
        ' there for the last time.
        Dim monthEnd As Date = New Date(Today.AddDays(1).Year, Today.AddDays(1).Month, 1).AddMonths(1).AddDays(-1)
        Dim day As Date = If(monthEnd > Today.AddDays(29), monthEnd.AddDays(-2), monthEnd)
        Dim monthly = AddAppointment("Last one", day.AddHours(10), TimeSpan.FromHours(1))
        monthly.GetRecurrencePattern().RecurrenceType = Outlook.OlRecurrenceType.olRecursMonthNth
        ' Shifting 1 by DayOfWeek gives the Outlook day flag; Wednesday (3) gives 8, which is
        ' olWednesday. Instance 5 marks the last such weekday of the month.
        monthly.GetRecurrencePattern().DayOfWeekMask = CType(1 << day.DayOfWeek, Outlook.OlDaysOfWeek)
        monthly.GetRecurrencePattern().Instance = 5
        monthly.Save()
        Start()
        Form.Button9.PerformClick()
        ' The expected rule ends in BYDAY=-1 plus the two-letter day, taken from an array indexed
        ' Sunday=0 in the same order as DayOfWeek.
        Assert.That(GoogleNamed("Last one").Recurrence, [Is].EqualTo({"RRULE:FREQ=MONTHLY;INTERVAL=1;BYDAY=-1" & {"SU", "MO", "TU", "WE", "TH", "FR", "SA"}(day.DayOfWeek)}))
        Form.Button9.PerformClick()
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.StartWith("Synchronized : 0/1  Failed : 0/1 NotUpdated:1/1"))
    End Sub

    <Test>
    Public Sub AGoogleStartWithOnlyAnOffsetMovesTheAppointment()
        WriteGoogleCalendar(GoogleEvent("g1", "Talk", Today.AddDays(2).AddHours(9)))
        Start()
        Form.RadioButton3.Checked = True
        Form.Button9.PerformClick()
        ' The new start and end carry only a numeric offset, such as +01:00, and no TimeZone
        ' element. The Outlook item must still move to 11:00–12:00 local.
        Dim moved As String = "<Event><Id>g1</Id><Summary>Talk</Summary><Start><DateTime>" & New DateTimeOffset(Today.AddDays(2).AddHours(11)).ToString("yyyy-MM-dd'T'HH:mm:sszzz") &
            "</DateTime></Start><End><DateTime>" & New DateTimeOffset(Today.AddDays(2).AddHours(12)).ToString("yyyy-MM-dd'T'HH:mm:sszzz") & "</DateTime></End></Event>"
        WriteGoogleCalendar(moved)
        Form.Button9.PerformClick()
        Dim talk = OutlookNamed("Talk")
        Assert.That({talk.Start, talk.End}, [Is].EqualTo({Today.AddDays(2).AddHours(11), Today.AddDays(2).AddHours(12)}))
    End Sub

End Class
