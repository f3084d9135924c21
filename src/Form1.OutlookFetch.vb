' Reads appointments from one chosen Outlook calendar folder into parallel arrays on the form. The
' folder comes from the ComboBox4 index into ofid and is resolved through the MAPI namespace. Its
' items are restricted to those overlapping a 30-day window that starts at today's midnight.
' Recurring series with a yearly-nth pattern or with no occurrence in the window are skipped, and
' items that are not appointments are logged and passed over. Each kept appointment fills oev,
' oen, oev1 and oev2 at one shared index, and except is set to 1 when the folder or filter cannot
' be reached.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports System
Imports System.Reflection
Imports System.Globalization
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Util
Imports DotNetOpenAuth.OAuth2
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Start times as text; GetAllOutlookEvents writes them at the same index as oev, oen and oev2.
    ''' It clears this array and oev2 with Array.Clear, so both must already be allocated before it
    ''' runs.
    ''' </summary>
    Dim oev1() As String
    ''' <summary>
    ''' Subjects, kept in step with oev1 by index.
    ''' </summary>
    Dim oev2() As String

    ''' <summary>
    ''' Stores value as a text user property named "afreid" on the given appointment.
    ''' </summary>
    Public Sub opadd(ByVal orn As Outlook.AppointmentItem, ByVal value As String)
        orn.UserProperties.Add("afreid", OlUserPropertyType.olText).Value = value
    End Sub
    ''' <summary>
    ''' Removes only the first user property, whatever its name, since Outlook collections are
    ''' 1-based. An item with no user properties is left unchanged.
    ''' </summary>
    Public Sub rmprop(ByVal orn As Outlook.AppointmentItem)
        If orn.UserProperties.Count > 0 Then
            orn.UserProperties.Remove(1)
        End If
    End Sub


    ''' <summary>
    ''' Shows the selected folder's name, its parent and its total item count, unrestricted by any
    ''' date window. Failures only update the status label and log, and except is left untouched.
    ''' </summary>
    Public Sub outlookfoldercount()
        Dim ofc As Integer = 0
        Dim mf As Outlook.MAPIFolder
        Dim ns As Outlook.NameSpace = ReinitializeCheckOutlook()
        Try
            ' The namespace from ReinitializeCheckOutlook is replaced here, so its return value
            ' goes unused.
            ns = app1.GetNamespace("MAPI")
            ' With no selection, the first calendar in the list is used.
            If ComboBox4.SelectedIndex = -1 Then ComboBox4.SelectedIndex = 0
            mf = ns.GetFolderFromID(ofid(ComboBox4.SelectedIndex))
            Label8.Text = "Outlook Calendar: " & mf.Name & " in " & mf.Parent.name & vbCr & "Outlook Appointments : " & mf.Items.Count.ToString
            WriteEventErrorLog("Calendar name : " & mf.Name & " in " & mf.Parent.name)
        Catch ex As NullReferenceException
            ToolStripStatusLabel1.Text = "Error in Fetching Outlook Calendar"
            WriteEventErrorLog("Outlook Calendar Error.." & "NrE" & "Error Detail :" & ex.Message)
            Refresh2()
        Catch ex As SystemException
            ToolStripStatusLabel1.Text = "Unable to connect. Restart Outlook & Calendar Sync and try"
            WriteEventErrorLog("Outlook Connect Error.." & "SYSE" & "Error Detail :" & ex.Message)
            Refresh2()
        End Try
    End Sub
    Public Sub GetAllOutlookEvents()
        totski = 0
        ToolStripStatusLabel1.Text = "Fetching all Outlook Appointments"
        Refresh2()
        ' Array.Clear keeps the lengths, so the arrays must be large enough for every kept item.
        ' An index past the end throws inside the per-item Try, gets logged, and that item is
        ' dropped.
        Array.Clear(oev, 0, oev.Length)
        Array.Clear(oev1, 0, oev1.Length)
        Array.Clear(oev2, 0, oev2.Length)
        Array.Clear(oen, 0, oen.Length)
        OuCalcnt = 0
        WriteEventErrorLog("***************************************************************************")
        WriteEventErrorLog("Fetching Outlook Events  ")
        Dim calFolder As Outlook.MAPIFolder = Nothing
        Dim a As Integer = 0
        Dim mfitems As Outlook.Items = Nothing
        Dim cnt As String
        Dim aci As Outlook.AppointmentItem
        Dim v As Integer
        Try
            Dim ns As Outlook.NameSpace = ReinitializeCheckOutlook()
            ns = app1.GetNamespace("MAPI")
            If ComboBox4.SelectedIndex = -1 Then ComboBox4.SelectedIndex = 0
            calFolder = ns.GetFolderFromID(ofid(ComboBox4.SelectedIndex))
            ' Assigns the same folder to mf, which is not declared in this method.
            mf = ns.GetFolderFromID(ofid(ComboBox4.SelectedIndex))
            Label8.Text = "Outlook Calendar : " & calFolder.Name & " in " & calFolder.Parent.name & vbCr & "Outlook Appointments : " & calFolder.Items.Count.ToString
            WriteEventErrorLog("Calendar name : " & calFolder.Name & " in " & calFolder.Parent.name)
        Catch ex As NullReferenceException
            Me.except = 1
            ToolStripStatusLabel1.Text = "Error in Fetching Outlook Calendar"
            WriteEventErrorLog("Outlook Calendar Error.." & "NrE" & "Error Detail :" & ex.Message)
            Exit Sub
        Catch ex As SystemException
            Me.except = 1
            ToolStripStatusLabel1.Text = "Unable to connect. Restart Outlook & Calendar Sync and try"
            WriteEventErrorLog("Outlook Connect Error.." & "SYSE" & "Error Detail :" & ex.Message)
            Exit Sub
        End Try
        Dim start As Date = DateTime.Now
        ' Truncates to midnight. At 14:35 the window runs from 00:00 today to 00:00 thirty days
        ' later.
        Dim start1 As Date = New Date(start.Year, start.Month, start.Day, 0, 0, 0)
        ' Overlap test: an item is kept if it ends at or after the window start and starts before
        ' the window end. For example, an appointment running from 23:00 yesterday to 01:00 today
        ' is included.
        Dim strFilter As String = "[End] >= '" & Cusformatg(start1) & "' and [Start] < '" & Cusformatg(DateAdd(DateInterval.Day, 30, start1)) & "'"
        WriteEventErrorLog("Filter : " & strFilter)
        Try
            ' A malformed filter string raises a COMException here, which ends the fetch with
            ' except set to 1.
            mfitems = calFolder.Items.Restrict(strFilter)
        Catch ex As Runtime.InteropServices.COMException
            ToolStripStatusLabel1.Text = "Error in fetching Outlook appmnts....."
            WriteEventErrorLog("Filter failed : " & ex.Message)
            Me.except = 1
            Exit Sub
        End Try
        Try
            ' When CheckBox8 is ticked, the same restriction is run again only to trace its count,
            ' and mfitems is replaced with an equivalent set.
            If CheckBox8.Checked = True Then
                mfitems = calFolder.Items.Restrict(strFilter)
                v = mfitems.Count
                Trace.WriteLine(v.ToString)
            End If
        Catch ex As NullReferenceException
            Me.except = 1
            ToolStripStatusLabel1.Text = "Error in Fetching Outlook Apptmnts.. see Log"
            WriteEventErrorLog("Error in fetching Outlook Apptmnts.." & "NRE" & "Details : " & ex.Message)
            Refresh2()
            Exit Sub
        Catch ex As SystemException
            Me.except = 1
            ToolStripStatusLabel1.Text = "Error in fetching Outlook appmnts... see log"
            WriteEventErrorLog("Error in Fetching Outlook Appmnts...SYSE" & "Details : " & ex.Message)
            Refresh2()
            Exit Sub
        End Try
        mfitems.IncludeRecurrences = True
        v = mfitems.Count
        ' cnt is the denominator in the progress text. Skipped items don't advance a, so the shown
        ' numerator can lag behind the loop position.
        cnt = v.ToString
        aci = Nothing
        Dim i As Integer
        For i = 1 To mfitems.Count

            Try
                aci = DirectCast(mfitems(i), Outlook.AppointmentItem)
                ' Yearly-nth series, such as one falling on a set weekday of a set month, are not
                ' handled and are skipped. If reading the pattern fails, the failure is only
                ' logged and the item carries on.
                If aci.IsRecurring Then
                    Trace.WriteLine("======================================================================")
                    Trace.WriteLine("======================================================================")
                    Try
                        If aci.GetRecurrencePattern.RecurrenceType = OlRecurrenceType.olRecursYearNth Then
                            If aci.Subject IsNot Nothing Then
                                WriteEventErrorLog("Appointment skipped Unsupported Recurrence,Subject : " & aci.Subject)
                            Else
                                WriteEventErrorLog("Appointment skipped Unsupported Recurrence with NoSubject")
                            End If

                            Continue For

                        End If
                    Catch comex As Runtime.InteropServices.COMException
                        WriteEventErrorLog("Fetch GetRecurrencePattern Failed...." & comex.Message)
                    End Try

                End If

                ToolStripStatusLabel1.Text = "Fetching Outlook Appointment " & (a + 1).ToString & "/" & cnt & " " & aci.Subject & ",Skipped : " & Me.totski.ToString

                Try
                    If aci.IsRecurring Then
                        ' Coarse check first: a series that ends before the window or starts after
                        ' it is dropped. CheckRecurrenceinInterval then decides for series that
                        ' straddle the window. Any COM failure here skips the item.
                        If aci.GetRecurrencePattern.PatternEndDate < start1 Or aci.GetRecurrencePattern.PatternStartDate > DateAdd(DateInterval.Day, 30, start1) Then
                            Continue For
                        End If
                        If CheckRecurrenceinInterval(aci, start1, DateAdd(DateInterval.Day, 30, start1)) = False Then
                            Continue For
                        End If
                    End If
                Catch comex As Runtime.InteropServices.COMException
                    WriteEventErrorLog("Runtime Ex1ception  " & comex.Message)
                    Continue For
                End Try

                Dim msgClass As String = mfitems(i).GetType().InvokeMember("MessageClass", Reflection.BindingFlags.GetProperty, Nothing, mfitems(i), Nothing).ToString


            Catch e1 As InvalidCastException

                ' DirectCast fails for items that are not appointments. MessageClass is read by
                ' late binding because the object can't be typed as AppointmentItem.
                Dim op As String = mfitems(i).GetType().InvokeMember("MessageClass", Reflection.BindingFlags.GetProperty, Nothing, mfitems(i), Nothing).ToString

                WriteEventErrorLog("The object is not an appointment...It is a " & op)

                Continue For

            Catch ex As Runtime.InteropServices.COMException

                WriteEventErrorLog("Runtime Exxception  " & ex.Message)

                Continue For
            End Try


            Refresh2()
            Try
                ' Counted before any field is read, so a failure below still increments OuCalcnt.
                ' It can therefore end up larger than a.
                OuCalcnt = OuCalcnt + 1

                WriteEventErrorLog("Fetching Outlook Appointment " & (a + 1).ToString & "/" & cnt & " " & aci.Subject)

                ToolStripStatusLabel1.Text = "Fetching Outlook Appointment " & (a + 1).ToString & "/" & cnt & " " & aci.Subject & ",Skipped : " & Me.totski.ToString

                Refresh2()
                ' oev defaults to empty and takes the "Lid" user property's value when one exists.
                ' oen keeps the EntryID for looking the item up later.
                oev(a) = ""
                oen(a) = aci.EntryID
                oev1(a) = aci.Start.ToString
                oev2(a) = aci.Subject
                If aci.UserProperties.Count > 0 Then
                    If aci.UserProperties.Find("Lid") IsNot Nothing Then
                        oev(a) = aci.UserProperties.Find("Lid").Value.ToString
                    End If
                    Trace.WriteLine(aci.Subject)
                    ' Traces whichever property is first, not necessarily "Lid".
                    Trace.WriteLine(aci.UserProperties.Item(1).Name & "=" & aci.UserProperties.Item(1).Value.ToString)
                End If
                Dim allday As Boolean = aci.AllDayEvent
                ' a advances only after all four arrays are written. If an item fails partway, its
                ' partial entries at a are overwritten by the next kept item.
                a = a + 1
            Catch e1 As NullReferenceException
                WriteEventErrorLog("Error Fetching Event : " & e1.Message)
            Catch ex As Runtime.InteropServices.COMException
                WriteEventErrorLog("Error Fetching Event : " & ex.Message)
            Catch ex As System.Exception
                WriteEventErrorLog("Error Fetching Event : " & ex.Message)
            End Try
        Next
        ' totski is reset to 0 at the start of the fetch and is reported only when positive.
        If Me.totski > 0 Then
            WriteEventErrorLog("Skipped Recurring Events not within 30 days : " & Me.totski.ToString)
        End If
        WriteEventErrorLog("***************************************************************************")

    End Sub


End Class
