' Stand-in for the Google APIs client library (Calendar v3 with its Fetch requests, the service
' initializer and the OAuth 2 sign-in client), which no package registry here serves, and for
' Google Calendar itself, which cannot be reached. The calendar part does the real work on a local
' store: one plain XML file per calendar under GOOGLE_CALENDAR_STUB_DIR (default: the user's
' application data, folder GoogleCalendarStub). The sign-in part is a plain stand-in: it approves
' every client whose id and secret are not empty, without a page to click.
Imports System.Xml.Serialization
Imports DotNetOpenAuth.Messaging
Imports DotNetOpenAuth.OAuth2
Imports Google.Apis.Authentication
Imports Google.Apis.Calendar.v3.Data

Namespace Global.Google

    ' What the service answers to a request it refuses, such as an unknown calendar or event (404).
    Public Class GoogleApiRequestException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace Global.Google.Apis.Authentication

    Public Interface IAuthenticator
        Sub ApplyAuthenticationToRequest()
    End Interface
End Namespace

Namespace Global.Google.Apis.Authentication.OAuth2

    ' Asks the program's callback for an authorization once, before the first request it authorizes.
    Public Class OAuth2Authenticator(Of TClient)
        Implements IAuthenticator

        Private ReadOnly provider As Func(Of TClient, IAuthorizationState)

        Public Sub New(ByVal client As TClient, ByVal authProvider As Func(Of TClient, IAuthorizationState))
            Me.Client = client
            provider = authProvider
        End Sub

        Public ReadOnly Property Client As TClient

        ' Nothing until the first request, or after the program drops it.
        Public Property State As IAuthorizationState

        Public Sub ApplyAuthenticationToRequest() Implements IAuthenticator.ApplyAuthenticationToRequest
            If State Is Nothing OrElse String.IsNullOrEmpty(State.AccessToken) Then State = provider(Client)
            If State Is Nothing OrElse String.IsNullOrEmpty(State.AccessToken) Then
                Throw New GoogleApiRequestException("Invalid Credentials [401]")
            End If
        End Sub
    End Class
End Namespace

Namespace Global.Google.Apis.Authentication.OAuth2.DotNetOpenAuth

    Public Class NativeApplicationClient
        Public Property ClientIdentifier As String
        Public Property ClientSecret As String

        ' The page where a person would approve the access; the stand-in has none to show.
        Public Function RequestUserAuthorization(ByVal state As IAuthorizationState) As Uri
            CheckClient()
            Return New Uri("about:blank")
        End Function

        ''' <summary>
        ''' authCode is never read and no server is asked. Any code gives fresh random access and
        ''' refresh tokens, unlike the library, which trades the code for tokens at Google's token
        ''' endpoint.
        ''' </summary>
        Public Function ProcessUserAuthorization(ByVal authCode As String, ByVal state As IAuthorizationState) As IAuthorizationState
            CheckClient()
            state.AccessToken = Guid.NewGuid().ToString("N")
            state.RefreshToken = Guid.NewGuid().ToString("N")
            Return state
        End Function

        ''' <summary>
        ''' A new random access token is made locally and the refresh token is kept, where the
        ''' library sends the refresh token to Google's token endpoint for a new access token.
        ''' </summary>
        Public Function RefreshAuthorization(ByVal state As IAuthorizationState) As Boolean
            CheckClient()
            If String.IsNullOrEmpty(state.RefreshToken) Then Return False
            state.AccessToken = Guid.NewGuid().ToString("N")
            Return True
        End Function

        Private Sub CheckClient()
            If String.IsNullOrEmpty(ClientIdentifier) OrElse String.IsNullOrEmpty(ClientSecret) Then
                Throw New ProtocolException("Error occurred while sending a direct message or getting the response.")
            End If
        End Sub
    End Class
End Namespace

Namespace Global.Google.Apis.Services

    Public Class BaseClientService
        Public Class Initializer
            Public Property Authenticator As IAuthenticator
        End Class
    End Class
End Namespace

Namespace Global.Google.Apis.Calendar.v3

    Public Class CalendarService
        Private ReadOnly authenticator As IAuthenticator

        Public Sub New(ByVal initializer As Services.BaseClientService.Initializer)
            authenticator = initializer.Authenticator
            CalendarList = New CalendarListResource(Me)
            Events = New EventsResource(Me)
        End Sub

        Public ReadOnly Property CalendarList As CalendarListResource
        Public ReadOnly Property Events As EventsResource

        Friend Sub Authorize()
            If authenticator Is Nothing Then Throw New GoogleApiRequestException("Login Required [401]")
            authenticator.ApplyAuthenticationToRequest()
        End Sub
    End Class

    Public Class CalendarListResource
        Private ReadOnly service As CalendarService

        Friend Sub New(ByVal service As CalendarService)
            Me.service = service
        End Sub

        Public Function List() As ListRequest
            Return New ListRequest(service)
        End Function

        Public Class ListRequest
            Private ReadOnly service As CalendarService

            Friend Sub New(ByVal service As CalendarService)
                Me.service = service
            End Sub

            Public Function Fetch() As CalendarList
                service.Authorize()
                Return New CalendarList() With {.Items = CalendarStore.All().Select(Function(c) c.Entry).ToList()}
            End Function
        End Class
    End Class

    Public Class EventsResource
        Private ReadOnly service As CalendarService

        Friend Sub New(ByVal service As CalendarService)
            Me.service = service
        End Sub

        Public Function List(ByVal calendarId As String) As ListRequest
            Return New ListRequest(service, calendarId)
        End Function

        Public Function Insert(ByVal body As [Event], ByVal calendarId As String) As InsertRequest
            Return New InsertRequest(service, body, calendarId)
        End Function

        Public Function Update(ByVal body As [Event], ByVal calendarId As String, ByVal eventId As String) As UpdateRequest
            Return New UpdateRequest(service, body, calendarId, eventId)
        End Function

        Public Function Delete(ByVal calendarId As String, ByVal eventId As String) As DeleteRequest
            Return New DeleteRequest(service, calendarId, eventId)
        End Function

        Public Class ListRequest
            ' The most events a page holds, so that a longer list comes in pages.
            Private Const PageSize As Integer = 10
            Private ReadOnly service As CalendarService
            Private ReadOnly calendarId As String

            Friend Sub New(ByVal service As CalendarService, ByVal calendarId As String)
                Me.service = service
                Me.calendarId = calendarId
            End Sub

            Public Property TimeMin As String
            Public Property TimeMax As String
            Public Property PageToken As String
            Public Property MaxResults As Integer?
            ''' <summary>
            ''' SingleEvents is never read, so a recurring event comes back once as its series. The
            ''' service, with it set to true, lists every occurrence as its own event instead.
            ''' </summary>
            Public Property SingleEvents As Boolean?

            ' The events that overlap [TimeMin, TimeMax); a series is listed once while its rule runs.
            Public Function Fetch() As Events
                service.Authorize()
                Dim cal = CalendarStore.Find(calendarId)
                Dim min As Date = If(TimeMin Is Nothing, Date.MinValue, DateTimeOffset.Parse(TimeMin).UtcDateTime)
                Dim max As Date = If(TimeMax Is Nothing, Date.MaxValue, DateTimeOffset.Parse(TimeMax).UtcDateTime)
                Dim hits = cal.Events.Where(Function(e) cal.StartUtc(e) < max AndAlso cal.SeriesEndUtc(e) > min).ToList()
                ' The page token is only the index of the page's first match written as text,
                ' where the service's tokens are opaque. For example, with 25 matches and no
                ' MaxResults, token "10" gives matches 10 to 19 and next token "20"; token "20"
                ' gives five and no next token.
                Dim first As Integer = If(PageToken Is Nothing, 0, CInt(PageToken))
                ' A page holds at most 10 events whatever MaxResults asks for. The service gives
                ' 250 by default and allows up to 2500.
                Dim size As Integer = Math.Min(PageSize, If(MaxResults, PageSize))
                Return New Events() With {.Items = hits.Skip(first).Take(size).ToList(),
                    .NextPageToken = If(first + size < hits.Count, (first + size).ToString(), Nothing)}
            End Function
        End Class

        Public Class InsertRequest
            Private ReadOnly service As CalendarService
            Private ReadOnly body As [Event]
            Private ReadOnly calendarId As String

            Friend Sub New(ByVal service As CalendarService, ByVal body As [Event], ByVal calendarId As String)
                Me.service = service
                Me.body = body
                Me.calendarId = calendarId
            End Sub

            Public Function Fetch() As [Event]
                service.Authorize()
                Dim cal = CalendarStore.Find(calendarId)
                Dim stored = CalendarStore.Copy(body)
                stored.Id = Guid.NewGuid().ToString("N")
                stored.ICalUID = stored.Id & "@google.com"
                stored.Updated = CalendarStore.Now()
                cal.Events.Add(stored)
                cal.Save()
                Return CalendarStore.Copy(stored)
            End Function
        End Class

        Public Class UpdateRequest
            Private ReadOnly service As CalendarService
            Private ReadOnly body As [Event]
            Private ReadOnly calendarId, eventId As String

            Friend Sub New(ByVal service As CalendarService, ByVal body As [Event], ByVal calendarId As String, ByVal eventId As String)
                Me.service = service
                Me.body = body
                Me.calendarId = calendarId
                Me.eventId = eventId
            End Sub

            Public Function Fetch() As [Event]
                service.Authorize()
                Dim cal = CalendarStore.Find(calendarId)
                Dim index As Integer = cal.IndexOf(eventId)
                Dim stored = CalendarStore.Copy(body)
                stored.Id = eventId
                stored.ICalUID = cal.Events(index).ICalUID
                stored.Updated = CalendarStore.Now()
                cal.Events(index) = stored
                cal.Save()
                Return CalendarStore.Copy(stored)
            End Function
        End Class

        Public Class DeleteRequest
            Private ReadOnly service As CalendarService
            Private ReadOnly calendarId, eventId As String

            Friend Sub New(ByVal service As CalendarService, ByVal calendarId As String, ByVal eventId As String)
                Me.service = service
                Me.calendarId = calendarId
                Me.eventId = eventId
            End Sub

            Public Sub Fetch()
                service.Authorize()
                Dim cal = CalendarStore.Find(calendarId)
                cal.Events.RemoveAt(cal.IndexOf(eventId))
                cal.Save()
            End Sub
        End Class
    End Class

    ' One calendar file: a Calendar element with Id, Summary and TimeZone attributes and an Event
    ' element per event.
    Friend Class CalendarStore
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType([Event]))
        Private file As String
        Friend Entry As CalendarListEntry
        Friend Events As New List(Of [Event])

        Private Shared Function Root() As String
            Dim dir As String = Environment.GetEnvironmentVariable("GOOGLE_CALENDAR_STUB_DIR")
            If String.IsNullOrEmpty(dir) Then
                dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GoogleCalendarStub")
            End If
            If Not Directory.Exists(dir) OrElse Directory.GetFiles(dir, "*.xml").Length = 0 Then
                Directory.CreateDirectory(dir)
                Dim zone As String = If(TimeZoneInfo.Local.Id.Contains("/"), TimeZoneInfo.Local.Id, "UTC")
                Dim cal As New CalendarStore() With {.file = Path.Combine(dir, "primary.xml"),
                    .Entry = New CalendarListEntry() With {.Id = "primary", .Summary = "Calendar", .TimeZone = zone}}
                cal.Save()
            End If
            Return dir
        End Function

        Friend Shared Function All() As List(Of CalendarStore)
            Return Directory.GetFiles(Root(), "*.xml").OrderBy(Function(f) f).Select(AddressOf Load).ToList()
        End Function

        Friend Shared Function Find(ByVal calendarId As String) As CalendarStore
            Dim cal = All().FirstOrDefault(Function(c) c.Entry.Id = calendarId)
            If cal Is Nothing Then Throw New GoogleApiRequestException("Not Found [404]")
            Return cal
        End Function

        Private Shared Function Load(ByVal file As String) As CalendarStore
            Dim doc As New Xml.XmlDocument()
            doc.Load(file)
            Dim root = doc.DocumentElement
            Dim cal As New CalendarStore() With {.file = file, .Entry = New CalendarListEntry() With {
                .Id = root.GetAttribute("Id"), .Summary = root.GetAttribute("Summary"), .TimeZone = root.GetAttribute("TimeZone")}}
            For Each el As Xml.XmlElement In root.SelectNodes("Event")
                Dim ev = Normalize(CType(Serializer.Deserialize(New Xml.XmlNodeReader(el)), [Event]))
                If ev.Updated Is Nothing Then ev.Updated = IO.File.GetLastWriteTimeUtc(file).ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'")
                cal.Events.Add(ev)
            Next
            Return cal
        End Function

        Friend Sub Save()
            Dim doc As New Xml.XmlDocument()
            Dim root = doc.AppendChild(doc.CreateElement("Calendar"))
            root.Attributes.Append(doc.CreateAttribute("Id")).Value = Entry.Id
            root.Attributes.Append(doc.CreateAttribute("Summary")).Value = Entry.Summary
            root.Attributes.Append(doc.CreateAttribute("TimeZone")).Value = Entry.TimeZone
            For Each ev In Events
                Dim text As New StringWriter()
                Serializer.Serialize(text, ev, New XmlSerializerNamespaces({New Xml.XmlQualifiedName("", "")}))
                Dim one As New Xml.XmlDocument()
                one.LoadXml(text.ToString())
                root.AppendChild(doc.ImportNode(one.DocumentElement, True))
            Next
            doc.Save(file)
        End Sub

        Friend Function IndexOf(ByVal eventId As String) As Integer
            Dim index As Integer = Events.FindIndex(Function(e) e.Id = eventId)
            If index = -1 Then Throw New GoogleApiRequestException("Not Found [404]")
            Return index
        End Function

        Friend Shared Function Now() As String
            Return Date.UtcNow.ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'")
        End Function

        Friend Shared Function Copy(ByVal ev As [Event]) As [Event]
            Using s As New MemoryStream()
                Serializer.Serialize(s, ev)
                s.Position = 0
                Return Normalize(CType(Serializer.Deserialize(s), [Event]))
            End Using
        End Function

        ' A list that the XML leaves empty is no list, and an event without reminders has the
        ' calendar's default ones, as the service answers.
        Private Shared Function Normalize(ByVal ev As [Event]) As [Event]
            If ev.Reminders Is Nothing Then ev.Reminders = New [Event].RemindersData() With {.UseDefault = True}
            If ev.Recurrence IsNot Nothing AndAlso ev.Recurrence.Count = 0 Then ev.Recurrence = Nothing
            If ev.Attendees IsNot Nothing AndAlso ev.Attendees.Count = 0 Then ev.Attendees = Nothing
            If ev.Reminders IsNot Nothing AndAlso ev.Reminders.Overrides IsNot Nothing AndAlso ev.Reminders.Overrides.Count = 0 Then ev.Reminders.Overrides = Nothing
            Return ev
        End Function

        ' An all-day date starts at midnight in the calendar's zone; a time without an offset is
        ' read in the event's zone, else the calendar's.
        Private Function ToUtc(ByVal t As EventDateTime) As Date
            If t Is Nothing Then Return Date.MinValue
            If t.DateTime Is Nothing Then
                Return TimeZoneInfo.ConvertTimeToUtc(Date.Parse(t.Date, Globalization.CultureInfo.InvariantCulture), Zone(Nothing))
            End If
            Dim offset As DateTimeOffset
            If Text.RegularExpressions.Regex.IsMatch(t.DateTime, "(Z|[+-]\d\d:?\d\d)$") AndAlso DateTimeOffset.TryParse(t.DateTime, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, offset) Then
                Return offset.UtcDateTime
            End If
            Dim local As Date = Date.Parse(t.DateTime, Globalization.CultureInfo.InvariantCulture)
            Return TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(local, DateTimeKind.Unspecified), Zone(t.TimeZone))
        End Function

        Private Function Zone(ByVal id As String) As TimeZoneInfo
            Return TimeZoneInfo.FindSystemTimeZoneById(If(id, Entry.TimeZone))
        End Function

        Friend Function StartUtc(ByVal ev As [Event]) As Date
            Return ToUtc(ev.Start)
        End Function

        ' The end of the event, or for a series the end of its last occurrence by UNTIL or COUNT.
        Friend Function SeriesEndUtc(ByVal ev As [Event]) As Date
            Dim endUtc As Date = ToUtc(ev.End)
            Dim rule As String = If(ev.Recurrence, New List(Of String)).FirstOrDefault(Function(r) r.ToUpper().Contains("RRULE"))
            If rule Is Nothing Then Return endUtc
            Dim parts = rule.Substring(rule.IndexOf(":"c) + 1).Split(";"c).Where(Function(p) p.Contains("=")).ToDictionary(Function(p) p.Split("="c)(0).ToUpper(), Function(p) p.Split("="c)(1))
            If parts.ContainsKey("UNTIL") Then
                Dim formats = {"yyyyMMdd'T'HHmmss'Z'", "yyyyMMdd'T'HHmmss", "yyyyMMdd"}
                Return Date.ParseExact(parts("UNTIL"), formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None).AddDays(1)
            End If
            If Not parts.ContainsKey("COUNT") Then Return Date.MaxValue
            Dim steps As Integer = (CInt(parts("COUNT")) - 1) * If(parts.ContainsKey("INTERVAL"), CInt(parts("INTERVAL")), 1)
            Select Case If(parts.ContainsKey("FREQ"), parts("FREQ"), "")
                Case "DAILY" : Return endUtc.AddDays(steps)
                Case "WEEKLY" : Return endUtc.AddDays(7 * (steps + 1))
                Case "MONTHLY" : Return endUtc.AddMonths(steps + 1)
                Case Else : Return endUtc.AddYears(steps)
            End Select
        End Function
    End Class
End Namespace

Namespace Global.Google.Apis.Calendar.v3.Data

    Public Class CalendarListEntry
        Public Property Id As String
        Public Property Summary As String
        Public Property TimeZone As String
    End Class

    Public Class CalendarList
        Public Property Items As List(Of CalendarListEntry)
    End Class

    Public Class Events
        Public Property Items As List(Of [Event])
        Public Property NextPageToken As String
    End Class

    Public Class EventDateTime
        Public Property [Date] As String
        Public Property DateTime As String
        Public Property TimeZone As String
    End Class

    Public Class EventReminder
        Public Property Method As String
        Public Property Minutes As Integer?
    End Class

    Public Class EventAttendee
        Public Property Email As String
    End Class

    Public Class [Event]
        Public Property Id As String
        Public Property ICalUID As String
        Public Property Updated As String
        Public Property Summary As String
        Public Property Description As String
        Public Property Location As String
        Public Property Transparency As String
        Public Property Start As EventDateTime
        Public Property [End] As EventDateTime
        Public Property Recurrence As List(Of String)
        Public Property Reminders As RemindersData
        Public Property Attendees As List(Of EventAttendee)

        Public Class RemindersData
            Public Property UseDefault As Boolean?
            Public Property [Overrides] As List(Of EventReminder)
        End Class
    End Class
End Namespace
