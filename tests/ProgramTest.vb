Imports System.Reflection
Imports System.Xml.Serialization
Imports WindowsApplication1
Imports Google.Apis.Calendar.v3.Data
Imports Outlook = Microsoft.Office.Interop.Outlook

<Assembly: Apartment(Threading.ApartmentState.STA)>

' What every test shares: fresh stand-in stores and program files, and Form1 started as the
' program starts it (its default instance, shown, so that Form1_Load runs).
Public MustInherit Class ProgramTest
    ''' <summary>
    ''' The config is read once when the class loads and written back before and after each test, so
    ''' settings saved by one test never reach the next.
    ''' </summary>
    Private Shared ReadOnly ConfigText As String = File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
    Protected StoreDir, GoogleDir As String
    Protected Form As Form1

    <SetUp>
    Public Sub FreshStores()
        ' A GUID-named folder per test keeps every test's Outlook and Google files apart; the two
        ' environment variables name subfolders of it.
        StoreDir = Path.Combine(Path.GetTempPath(), "calendar-sync-" & Guid.NewGuid().ToString("N"))
        GoogleDir = Path.Combine(StoreDir, "google")
        Environment.SetEnvironmentVariable("OUTLOOK_STUB_DIR", Path.Combine(StoreDir, "outlook"))
        Environment.SetEnvironmentVariable("GOOGLE_CALENDAR_STUB_DIR", GoogleDir)
        ' Settings, sync time and error log from earlier runs are removed, so each test starts the
        ' program without them.
        For Each name In {"SchedInfo.xml", "LastSyncTime", "EventErrors.Log"}
            File.Delete(Path.Combine(Application.UserAppDataPath, name))
        Next
        File.WriteAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, ConfigText)
        ' This marker value is what the token-clearing test checks has been replaced.
        WindowsApplication1.My.MySettings.Default.RefreshToken = "kept"
        ' With no events, this leaves the single Work calendar that every test starts from.
        WriteGoogleCalendar()
    End Sub

    <TearDown>
    Public Sub CloseProgram()
        ' Dropping the default instance makes the next My.Forms access build a new Form1.
        WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
        File.WriteAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, ConfigText)
        Directory.Delete(StoreDir, True)
    End Sub

    ''' <summary>
    ''' Calling Start a second time in a test gives a fresh Form1 on the same files, as a program
    ''' restart would.
    ''' </summary>
    Protected Function Start() As Form1
        WindowsApplication1.My.MyProject.Forms.Form1 = Nothing
        Form = WindowsApplication1.My.MyProject.Forms.Form1
        Form.Show()
        Return Form
    End Function

    Protected Function Field(ByVal name As String) As Object
        ' The private instance field is read by reflection; a misspelled name makes GetField
        ' return Nothing, and the call then fails with a NullReferenceException.
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    Protected Function Log() As String
        Dim file As String = Path.Combine(Application.UserAppDataPath, "EventErrors.Log")
        ' An empty string is returned when nothing has been logged yet.
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    ' Lets the program's timers run for a while, as its message loop would.
    Protected Shared Sub Pump(ByVal seconds As Double)
        Dim until As Date = Now.AddSeconds(seconds)
        ' Events are handled every 20 ms until the deadline, so the wait can run past it by one
        ' sleep plus the time the handlers take.
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Closes the program's message boxes as a person would; returns how many were shown.
    Protected Shared Function AnswerMessageBoxes(ByVal action As Action) As Integer
        Dim shown As Integer = 0
        ' A WinForms Timer ticks on the UI thread, so it fires only while action keeps pumping
        ' messages, as a modal dialog's loop does; each box found is closed at once and counted.
        Dim answer As New Timer() With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                        shown += 1
                                        box.Close()
                                    Next
                                End Sub
        answer.Start()
        action()
        answer.Stop()
        Return shown
    End Function

    ' Closes the Google sign-in page as a person would; returns whether it was shown.
    Protected Shared Function ClosingTheSignInPage(ByVal action As Action) As Boolean
        Dim shown As Boolean = False
        ' Every 300 ms on the UI thread this looks for a visible GmailAuth default instance and
        ' closes it; shown stays True once it has been seen.
        Dim person As New Timer() With {.Interval = 300}
        AddHandler person.Tick, Sub()
                                    If WindowsApplication1.My.MyProject.Forms.GmailAuth.Visible Then
                                        shown = True
                                        WindowsApplication1.My.MyProject.Forms.GmailAuth.Close()
                                    End If
                                End Sub
        person.Start()
        action()
        person.Stop()
        Return shown
    End Function

    ' The Outlook stand-in's calendar folder, as a person sees it in Outlook.
    Protected Shared Function OutlookCalendar() As Outlook.MAPIFolder
        ' Each call opens a new Outlook Application and looks the folder up by an ID that reads as
        ' a path.
        Return New Outlook.Application().GetNamespace("MAPI").GetFolderFromID("Personal Folders/Calendar")
    End Function

    Protected Shared Function OutlookItems() As List(Of Outlook.AppointmentItem)
        Dim items = OutlookCalendar().Items
        ' Outlook item collections are indexed from 1, hence the range starting at 1.
        Return Enumerable.Range(1, items.Count).Select(Function(i) CType(items(i), Outlook.AppointmentItem)).ToList()
    End Function

    Protected Shared Function AddAppointment(ByVal subject As String, ByVal start As Date, ByVal length As TimeSpan) As Outlook.AppointmentItem
        ' The item is returned unsaved, so the caller can set recurrence or all-day fields before
        ' calling Save.
        Dim item = OutlookCalendar().Items.Add()
        item.Subject = subject
        item.Start = start
        item.End = start + length
        item.StartZoneID = "W. Europe Standard Time"
        item.EndZoneID = "W. Europe Standard Time"
        Return item
    End Function

    ' The Google stand-in's store: one calendar "Work" in Europe/Amsterdam, events as XML.
    Protected Sub WriteGoogleCalendar(ParamArray events() As String)
        Directory.CreateDirectory(GoogleDir)
        ' Each call overwrites work.xml; event text is joined without escaping, so ids and
        ' summaries must not contain XML special characters.
        File.WriteAllText(Path.Combine(GoogleDir, "work.xml"), "<Calendar Id=""work"" Summary=""Work"" TimeZone=""Europe/Amsterdam"">" & String.Join("", events) & "</Calendar>")
    End Sub

    Protected Shared Function GoogleEvent(ByVal id As String, ByVal summary As String, ByVal start As Date, Optional ByVal more As String = "") As String
        ' Updated is one hour ago in UTC; start and end are written as local times without an
        ' offset, tagged Europe/Amsterdam and one hour apart, and more is appended inside the
        ' Event element.
        Return "<Event><Id>" & id & "</Id><Updated>" & Date.UtcNow.AddHours(-1).ToString("yyyy-MM-dd'T'HH:mm:ss'Z'") & "</Updated><Summary>" & summary &
            "</Summary><Start><DateTime>" & start.ToString("yyyy-MM-dd'T'HH:mm:ss") & "</DateTime><TimeZone>Europe/Amsterdam</TimeZone></Start><End><DateTime>" &
            start.AddHours(1).ToString("yyyy-MM-dd'T'HH:mm:ss") & "</DateTime><TimeZone>Europe/Amsterdam</TimeZone></End>" & more & "</Event>"
    End Function

    Protected Function GoogleEvents() As List(Of [Event])
        Dim doc As New XmlDocument()
        doc.Load(Path.Combine(GoogleDir, "work.xml"))
        Dim reader As New XmlSerializer(GetType([Event]))
        ' Each Event element is deserialized on its own with the same serializer.
        Return doc.DocumentElement.SelectNodes("Event").Cast(Of XmlNode)().Select(Function(n) CType(reader.Deserialize(New XmlNodeReader(n)), [Event])).ToList()
    End Function

    Protected Shared Function Lid(ByVal item As Outlook.AppointmentItem) As String
        ' The result is the first user property's value, or Nothing when the item has none.
        Return If(item.UserProperties.Count > 0, item.UserProperties(1).Value, Nothing)
    End Function
End Class
