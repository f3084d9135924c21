' Stand-in for Microsoft.Office.Interop.Outlook. Outlook is a host program that cannot run here
' (no COM, no Outlook), so this is a small working Outlook written from the program's calls: it
' keeps mail stores and their calendar folders as folders under OUTLOOK_STUB_DIR (default: the
' user's application data, folder OutlookStub), one plain XML file per appointment, so that a
' person can add, change and remove appointments by hand.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Namespace Global.Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olAppointmentItem = 1
    End Enum

    Public Enum OlBusyStatus
        olFree = 0
        olTentative = 1
        olBusy = 2
        olOutOfOffice = 3
    End Enum

    Public Enum OlRecurrenceType
        olRecursDaily = 0
        olRecursWeekly = 1
        olRecursMonthly = 2
        olRecursMonthNth = 3
        olRecursYearly = 5
        olRecursYearNth = 6
    End Enum

    <Flags>
    Public Enum OlDaysOfWeek
        olSunday = 1
        olMonday = 2
        olTuesday = 4
        olWednesday = 8
        olThursday = 16
        olFriday = 32
        olSaturday = 64
    End Enum

    Public Enum OlUserPropertyType
        olText = 1
    End Enum

    Friend Module Store
        ' The Windows zone ids this stand-in knows, each with the IANA zone it converts with.
        Friend ReadOnly Zones As String(,) = {
            {"UTC", "Etc/UTC"}, {"GMT Standard Time", "Europe/London"},
            {"W. Europe Standard Time", "Europe/Amsterdam"}, {"Romance Standard Time", "Europe/Paris"},
            {"Central Europe Standard Time", "Europe/Budapest"}, {"E. Europe Standard Time", "Europe/Chisinau"},
            {"Russian Standard Time", "Europe/Moscow"}, {"India Standard Time", "Asia/Kolkata"},
            {"China Standard Time", "Asia/Shanghai"}, {"Tokyo Standard Time", "Asia/Tokyo"},
            {"AUS Eastern Standard Time", "Australia/Sydney"}, {"Eastern Standard Time", "America/New_York"},
            {"Central Standard Time", "America/Chicago"}, {"Mountain Standard Time", "America/Denver"},
            {"Pacific Standard Time", "America/Los_Angeles"}, {"SA Western Standard Time", "America/La_Paz"}}

        Friend Function Root() As String
            Dim dir As String = Environment.GetEnvironmentVariable("OUTLOOK_STUB_DIR")
            If String.IsNullOrEmpty(dir) Then
                dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OutlookStub")
            End If
            If Not Directory.Exists(dir) OrElse Directory.GetDirectories(dir).Length = 0 Then
                Directory.CreateDirectory(Path.Combine(dir, "Personal Folders", "Calendar"))
            End If
            Return dir
        End Function

        Friend Function FullPath(ByVal id As String) As String
            Return Path.Combine(Root(), id)
        End Function

        Friend Function NotFound() As COMException
            Return New COMException("The operation failed. An object could not be found.")
        End Function
    End Module

    Public Class Application
        ''' <summary>
        ''' The type argument is ignored, so any text gives a namespace, unlike Outlook, which
        ''' accepts only "MAPI".
        ''' </summary>
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return New [NameSpace]()
        End Function

        ''' <summary>
        ''' Always gives an appointment whatever type is asked for, unlike Outlook, which makes an
        ''' item of the requested kind.
        ''' </summary>
        Public Function CreateItem(ByVal type As OlItemType) As AppointmentItem
            Return New AppointmentItem()
        End Function

        Public ReadOnly Property TimeZones As TimeZones
            Get
                Return TimeZone.All
            End Get
        End Property
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class TimeZone
        Friend ReadOnly Info As TimeZoneInfo

        Friend Sub New(ByVal id As String, ByVal info As TimeZoneInfo)
            Me.ID = id
            Me.Info = info
        End Sub

        Public ReadOnly Property ID As String

        ' The zones are read once; every item and Application shares them.
        Friend Shared ReadOnly All As TimeZones = ReadZones()
        Friend Shared ReadOnly LocalID As String = FindLocalID()

        ''' <summary>
        ''' Only the 16 Windows ids listed in Zones exist here, so Find throws for any other id. In
        ''' Outlook, TimeZones holds every zone that Windows knows.
        ''' </summary>
        Private Shared Function ReadZones() As TimeZones
            Dim list As New TimeZones()
            For i = 0 To Zones.GetLength(0) - 1
                list.Add(New TimeZone(Zones(i, 0), TimeZoneInfo.FindSystemTimeZoneById(Zones(i, 1))))
            Next
            Return list
        End Function

        Friend Shared Function Find(ByVal id As String) As TimeZone
            Dim zone = All.FirstOrDefault(Function(z) z.ID = id)
            If zone Is Nothing Then Throw New COMException("Unknown time zone : " & id)
            Return zone
        End Function

        ' The Windows id of the machine's zone: the entry with the same IANA id, else the same rules.
        Private Shared Function FindLocalID() As String
            Dim zone = If(All.FirstOrDefault(Function(z) z.Info.Id = TimeZoneInfo.Local.Id),
                          All.FirstOrDefault(Function(z) z.Info.HasSameRules(TimeZoneInfo.Local)))
            Return If(zone Is Nothing, "UTC", zone.ID)
        End Function
    End Class

    Public Class TimeZones
        Inherits List(Of TimeZone)
    End Class

    Public Class [NameSpace]
        ' The mail stores, each a folder under the root.
        Public ReadOnly Property Folders As List(Of MAPIFolder)
            Get
                Return Directory.GetDirectories(Root()).OrderBy(Function(d) d).Select(Function(d) New MAPIFolder(Path.GetFileName(d))).ToList()
            End Get
        End Property

        Public Function GetFolderFromID(ByVal id As String) As MAPIFolder
            If String.IsNullOrEmpty(id) OrElse Not Directory.Exists(FullPath(id)) Then Throw NotFound()
            Return New MAPIFolder(id)
        End Function

        Public Function GetItemFromID(ByVal id As String) As AppointmentItem
            Return AppointmentItem.Load(id)
        End Function
    End Class

    ' A folder's EntryID is its path below the root, such as "Personal Folders/Calendar".
    Public Class MAPIFolder
        Friend Sub New(ByVal id As String)
            EntryID = id
        End Sub

        Public ReadOnly Property EntryID As String

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(EntryID)
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Dim up As String = Path.GetDirectoryName(EntryID)
                ' A top-level store folder gives Nothing here, where in Outlook its Parent is the
                ' NameSpace.
                Return If(up = "", Nothing, New MAPIFolder(up))
            End Get
        End Property

        ''' <summary>
        ''' Every folder reports appointments, where Outlook gives each folder its own kind, such as
        ''' mail for an inbox.
        ''' </summary>
        Public ReadOnly Property DefaultItemType As OlItemType = OlItemType.olAppointmentItem

        Public ReadOnly Property Folders As List(Of MAPIFolder)
            Get
                Return Directory.GetDirectories(FullPath(EntryID)).OrderBy(Function(d) d).Select(Function(d) New MAPIFolder(EntryID & "/" & Path.GetFileName(d))).ToList()
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Dim files = Directory.GetFiles(FullPath(EntryID), "*.xml").OrderBy(Function(f) File.GetCreationTimeUtc(f)).ThenBy(Function(f) f)
                Return New Items(EntryID, files.Select(Function(f) AppointmentItem.Load(EntryID & "/" & Path.GetFileNameWithoutExtension(f))).ToList())
            End Get
        End Property
    End Class

    Public Class Items
        Private ReadOnly folderID As String
        Private ReadOnly list As List(Of AppointmentItem)

        Friend Sub New(ByVal folderID As String, ByVal list As List(Of AppointmentItem))
            Me.folderID = folderID
            Me.list = list
        End Sub

        ''' <summary>
        ''' IncludeRecurrences is stored but never read, so Restrict keeps one item per series. In
        ''' Outlook, with it set, each occurrence in the range comes back as its own item.
        ''' </summary>
        Public Property IncludeRecurrences As Boolean

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ' 1-based, as in Outlook.
        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return list(index - 1)
            End Get
        End Property

        Public Function Add() As AppointmentItem
            Return New AppointmentItem() With {.FolderID = folderID}
        End Function

        ' Keeps the items that meet every "[Start|End] op 'date'" condition joined by "and"; the
        ' dates are read in the current culture. A series counts from its first start to its end.
        Public Function Restrict(ByVal filter As String) As Items
            Dim kept As IEnumerable(Of AppointmentItem) = list
            For Each part In Regex.Split(filter, "\s+and\s+", RegexOptions.IgnoreCase)
                Dim m = Regex.Match(part.Trim(), "^\[(Start|End)\]\s*(>=|<=|<>|=|>|<)\s*'([^']*)'$", RegexOptions.IgnoreCase)
                ' Only [Start] and [End] compared with a quoted date are understood, joined only
                ' by "and". Any other property, an "or" or a "not" throws here, where Outlook's
                ' filter accepts them.
                If Not m.Success Then Throw New COMException("Cannot parse condition. Error at """ & part & """.")
                Dim value As Date = Date.Parse(m.Groups(3).Value)
                Dim field As String = m.Groups(1).Value.ToLower()
                Dim op As String = m.Groups(2).Value
                kept = kept.Where(Function(it) Compare(it.FilterValue(field), value, op)).ToList()
            Next
            Return New Items(folderID, kept.ToList())
        End Function

        Private Shared Function Compare(ByVal a As Date, ByVal b As Date, ByVal op As String) As Boolean
            Select Case op
                Case ">=" : Return a >= b
                Case "<=" : Return a <= b
                Case ">" : Return a > b
                Case "<" : Return a < b
                Case "=" : Return a = b
                Case Else : Return a <> b
            End Select
        End Function
    End Class

    <XmlRoot("Appointment")>
    Public Class AppointmentItem
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(AppointmentItem))
        Private startValue, endValue As Date

        <XmlIgnore> Public Property EntryID As String
        <XmlIgnore> Friend FolderID As String = "Personal Folders/Calendar"
        <XmlIgnore> Public Property LastModificationTime As Date

        Public Property Subject As String

        ' Start and End are wall-clock times in the item's own zones.
        Public Property Start As Date
            Get
                Return startValue
            End Get
            Set(ByVal value As Date)
                startValue = DateTime.SpecifyKind(value, DateTimeKind.Unspecified)
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return endValue
            End Get
            Set(ByVal value As Date)
                endValue = DateTime.SpecifyKind(value, DateTimeKind.Unspecified)
            End Set
        End Property

        <XmlElement("StartTimeZone")> Public Property StartZoneID As String = TimeZone.LocalID
        <XmlElement("EndTimeZone")> Public Property EndZoneID As String = TimeZone.LocalID
        Public Property AllDayEvent As Boolean
        Public Property Location As String
        Public Property Body As String
        Public Property BusyStatus As OlBusyStatus = OlBusyStatus.olBusy
        Public Property ReminderSet As Boolean
        Public Property ReminderMinutesBeforeStart As Integer = 15
        <XmlElement("Recurrence")> Public Property Pattern As RecurrencePattern
        <XmlArray("UserProperties"), XmlArrayItem("UserProperty")> Public Property PropertyList As New List(Of UserProperty)
        <XmlArray("Recipients"), XmlArrayItem("Address")> Public Property AddressList As New List(Of String)

        <XmlIgnore> Public Property StartTimeZone As TimeZone
            Get
                Return TimeZone.Find(StartZoneID)
            End Get
            Set(ByVal value As TimeZone)
                StartZoneID = value.ID
            End Set
        End Property

        <XmlIgnore> Public Property EndTimeZone As TimeZone
            Get
                Return TimeZone.Find(EndZoneID)
            End Get
            Set(ByVal value As TimeZone)
                EndZoneID = value.ID
            End Set
        End Property

        <XmlIgnore> Public ReadOnly Property StartUTC As Date
            Get
                Return TimeZoneInfo.ConvertTimeToUtc(Start, StartTimeZone.Info)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property EndUTC As Date
            Get
                Return TimeZoneInfo.ConvertTimeToUtc([End], EndTimeZone.Info)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property MessageClass As String = "IPM.Appointment"

        <XmlIgnore> Public ReadOnly Property IsRecurring As Boolean
            Get
                Return Pattern IsNot Nothing
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property UserProperties As UserProperties
            Get
                Return New UserProperties(PropertyList)
            End Get
        End Property

        <XmlIgnore> Public ReadOnly Property Recipients As Recipients
            Get
                Return New Recipients(AddressList)
            End Get
        End Property

        ' As in Outlook, asking for the pattern makes the item recurring: weekly on its start day.
        Public Function GetRecurrencePattern() As RecurrencePattern
            If Pattern Is Nothing Then
                Pattern = New RecurrencePattern()
            End If
            Pattern.Item = Me
            Return Pattern
        End Function

        Public Sub ClearRecurrencePattern()
            Pattern = Nothing
        End Sub

        Public Sub Save()
            If EntryID Is Nothing Then EntryID = FolderID & "/" & Guid.NewGuid().ToString("N")
            Using w As New StreamWriter(FullPath(EntryID) & ".xml")
                Serializer.Serialize(w, Me)
            End Using
            LastModificationTime = File.GetLastWriteTime(FullPath(EntryID) & ".xml")
        End Sub

        Public Sub Delete()
            If EntryID Is Nothing OrElse Not File.Exists(FullPath(EntryID) & ".xml") Then Throw NotFound()
            File.Delete(FullPath(EntryID) & ".xml")
        End Sub

        Friend Shared Function Load(ByVal id As String) As AppointmentItem
            Dim file As String = If(id Is Nothing, "", FullPath(id) & ".xml")
            If Not IO.File.Exists(file) Then Throw NotFound()
            Dim item As AppointmentItem
            Using r As New StreamReader(file)
                item = CType(Serializer.Deserialize(r), AppointmentItem)
            End Using
            item.EntryID = id
            item.FolderID = Path.GetDirectoryName(id)
            item.LastModificationTime = IO.File.GetLastWriteTime(file)
            If item.Pattern IsNot Nothing Then item.Pattern.Item = item
            Return item
        End Function

        ' What Restrict compares: a series runs from its first start to the end of its last day.
        Friend Function FilterValue(ByVal field As String) As Date
            If field = "start" Then Return Start
            If Not IsRecurring Then Return [End]
            If Pattern.NoEndDate Then Return Date.MaxValue
            Return Pattern.PatternEndDate.Date.AddDays(1)
        End Function
    End Class

    Public Class UserProperty
        <XmlAttribute> Public Property Name As String
        <XmlText> Public Property Value As String
    End Class

    Public Class UserProperties
        Private ReadOnly list As List(Of UserProperty)

        Friend Sub New(ByVal list As List(Of UserProperty))
            Me.list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UserProperty
            Get
                Return list(index - 1)
            End Get
        End Property

        ''' <summary>
        ''' type, addToFolderFields and displayFormat are ignored, so every property holds plain
        ''' text. Outlook makes a property of the requested type and can add it to the folder's
        ''' fields.
        ''' </summary>
        Public Function Add(ByVal name As String, ByVal type As OlUserPropertyType, Optional ByVal addToFolderFields As Boolean = True, Optional ByVal displayFormat As Object = Nothing) As UserProperty
            Dim prop As New UserProperty() With {.Name = name}
            list.Add(prop)
            Return prop
        End Function

        Public Sub Remove(ByVal index As Integer)
            list.RemoveAt(index - 1)
        End Sub

        ' The property with that name, or Nothing.
        Public Function Find(ByVal name As String) As UserProperty
            Return list.FirstOrDefault(Function(p) p.Name = name)
        End Function
    End Class

    Public Class Recipient
        Public Property Address As String
    End Class

    Public Class Recipients
        Implements IEnumerable

        Private ReadOnly list As List(Of String)

        Friend Sub New(ByVal list As List(Of String))
            Me.list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Function Add(ByVal address As String) As Recipient
            list.Add(address)
            Return New Recipient() With {.Address = address}
        End Function

        Public Sub Remove(ByVal index As Integer)
            list.RemoveAt(index - 1)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.Select(Function(a) New Recipient() With {.Address = a}).GetEnumerator()
        End Function
    End Class

    Public Class RecurrencePattern
        Private endDate As Date
        Private count As Integer
        Private Shared ReadOnly NoEnd As New Date(4501, 12, 31)

        <XmlIgnore> Friend Item As AppointmentItem

        Public Property RecurrenceType As OlRecurrenceType = OlRecurrenceType.olRecursWeekly
        Public Property Interval As Integer = 1
        Private mask As OlDaysOfWeek

        ' A weekly pattern with no days recurs on its start day.
        Public Property DayOfWeekMask As OlDaysOfWeek
            Get
                If mask = 0 AndAlso RecurrenceType = OlRecurrenceType.olRecursWeekly AndAlso Item IsNot Nothing Then Return CType(1 << Item.Start.DayOfWeek, OlDaysOfWeek)
                Return mask
            End Get
            Set(ByVal value As OlDaysOfWeek)
                mask = value
            End Set
        End Property
        Public Property DayOfMonth As Integer
        Public Property MonthOfYear As Integer
        Public Property Instance As Integer
        Public Property NoEndDate As Boolean = True

        Public Property Occurrences As Integer
            Get
                Return count
            End Get
            Set(ByVal value As Integer)
                count = value
                If value > 0 Then NoEndDate = False
            End Set
        End Property

        ' With a count of occurrences, the end is the day of the last one; with no end, Outlook's
        ' far date 4501-12-31.
        Public Property PatternEndDate As Date
            Get
                If count = 0 AndAlso NoEndDate Then Return NoEnd
                If count = 0 OrElse Item Is Nothing Then Return endDate
                Dim d As Date = Item.Start.Date
                Dim seen As Integer = 0
                Do While d < Date.MaxValue.AddYears(-1)
                    If Matches(d) Then seen += 1
                    If seen = count Then Return d
                    d = d.AddDays(1)
                Loop
                Return endDate
            End Get
            Set(ByVal value As Date)
                endDate = value.Date
                If value <> Date.MinValue AndAlso value <> NoEnd Then NoEndDate = False
            End Set
        End Property

        ''' <summary>
        ''' This is read-only here and always the item's start day, whereas in Outlook
        ''' PatternStartDate can also be set.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property PatternStartDate As Date
            Get
                Return Item.Start.Date
            End Get
        End Property

        ' The occurrence that starts at exactly that time; Outlook throws when there is none.
        Public Function GetOccurrence(ByVal start As Date) As AppointmentItem
            If start.TimeOfDay <> Item.Start.TimeOfDay OrElse Not OccursOn(start.Date) Then
                Throw New COMException("You changed one of the recurrences of this item, and this instance no longer exists.")
            End If
            ' The occurrence is a new, unsaved item linked to nothing. Saving it writes a separate
            ' appointment into the default "Personal Folders/Calendar" folder, where in Outlook it
            ' would become an exception of the series. Reminder settings, recipients and user
            ' properties are not carried over.
            Return New AppointmentItem() With {.Subject = Item.Subject, .Start = start, .End = start + (Item.End - Item.Start),
                .StartZoneID = Item.StartZoneID, .EndZoneID = Item.EndZoneID, .AllDayEvent = Item.AllDayEvent,
                .Location = Item.Location, .Body = Item.Body, .BusyStatus = Item.BusyStatus}
        End Function

        Private Function OccursOn(ByVal d As Date) As Boolean
            If Not Matches(d) Then Return False
            If count > 0 Then Return d <= PatternEndDate
            Return NoEndDate OrElse d <= endDate
        End Function

        ' Whether the rule, without its end, puts an occurrence on day d.
        Private Function Matches(ByVal d As Date) As Boolean
            Dim first As Date = Item.Start.Date
            If d < first Then Return False
            Dim every As Integer = Math.Max(Interval, 1)
            Dim months As Integer = (d.Year - first.Year) * 12 + d.Month - first.Month
            Dim dayOfMonthWanted As Integer = Math.Min(If(DayOfMonth = 0, first.Day, DayOfMonth), Date.DaysInMonth(d.Year, d.Month))
            Select Case RecurrenceType
                Case OlRecurrenceType.olRecursDaily
                    Return (d - first).Days Mod every = 0
                Case OlRecurrenceType.olRecursWeekly
                    Dim weeks As Integer = (d.AddDays(-d.DayOfWeek) - first.AddDays(-first.DayOfWeek)).Days \ 7
                    Return weeks Mod every = 0 AndAlso OnWeekday(d, first)
                Case OlRecurrenceType.olRecursMonthly
                    Return months Mod every = 0 AndAlso d.Day = dayOfMonthWanted
                Case OlRecurrenceType.olRecursMonthNth
                    Return months Mod every = 0 AndAlso IsNth(d, first)
                Case OlRecurrenceType.olRecursYearly
                    Return (d.Year - first.Year) Mod every = 0 AndAlso d.Month = If(MonthOfYear = 0, first.Month, MonthOfYear) AndAlso d.Day = dayOfMonthWanted
                Case Else
                    Return d.Month = If(MonthOfYear = 0, first.Month, MonthOfYear) AndAlso IsNth(d, first)
            End Select
        End Function

        Private Function OnWeekday(ByVal d As Date, ByVal first As Date) As Boolean
            Dim days As Integer = If(DayOfWeekMask = 0, 1 << first.DayOfWeek, CInt(DayOfWeekMask))
            Return (days And (1 << d.DayOfWeek)) <> 0
        End Function

        ' Day d is the Instance-th day of its month that the mask allows (Instance 5: the last one).
        Private Function IsNth(ByVal d As Date, ByVal first As Date) As Boolean
            If Not OnWeekday(d, first) Then Return False
            Dim monthStart As New Date(d.Year, d.Month, 1)
            Dim days = Enumerable.Range(0, Date.DaysInMonth(d.Year, d.Month)).Select(Function(n) monthStart.AddDays(n)).Where(Function(x) OnWeekday(x, first)).ToList()
            Dim position As Integer = days.IndexOf(d) + 1
            Return If(Instance >= 5, position = days.Count, position = Math.Max(Instance, 1))
        End Function
    End Class
End Namespace
