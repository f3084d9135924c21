' Keeps a desktop window that synchronises Outlook appointments with Google Calendar. Form1_Load
' sizes the window, creates the Outlook COM objects and then loads proxy, schedule and Google
' settings before initialising Outlook. The flgdelw flag is 1 while that start-up runs. The two
' delete helpers remove a single event on one side, log it, and bump a per-side counter. Closing
' the window by ordinary means only minimises it.
Imports Google.Apis.Calendar.v3

Imports System.Xml.Serialization
Imports System.Math
Imports Microsoft.Office.Interop.Outlook
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Authentication.OAuth2
Imports Google.Apis.Authentication.OAuth2.DotNetOpenAuth
Imports Google.Apis.Util
Imports System.Globalization
Imports System.Xml.Schema
Imports System.Resources
Imports IWshRuntimeLibrary
Imports System.Reflection
Imports System.Security.Cryptography
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer-created controls, declared WithEvents so that event handlers elsewhere in the
    ''' partial class can attach to them through Handles clauses.
    ''' </summary>
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents Button25 As System.Windows.Forms.Button
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents Button26 As System.Windows.Forms.Button
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents Button27 As System.Windows.Forms.Button
    Friend WithEvents Button28 As System.Windows.Forms.Button
    Friend WithEvents ComboBox9 As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents GroupBox19 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox10 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox11 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox12 As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton7 As System.Windows.Forms.RadioButton
    Friend WithEvents Button29 As System.Windows.Forms.Button
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox20 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents Button31 As System.Windows.Forms.Button
    Friend WithEvents Button30 As System.Windows.Forms.Button
    Friend WithEvents GroupBox22 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox16 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox17 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox18 As System.Windows.Forms.CheckBox
    Friend WithEvents Button33 As System.Windows.Forms.Button
    Friend WithEvents Button32 As System.Windows.Forms.Button
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a Windows shutdown or a Task Manager kill really closes the form. A click on the
        ' close box (UserClosing) or an ApplicationExitCall minimises the window and cancels the
        ' close, so the program keeps running.
        If Not (e.CloseReason = System.Windows.Forms.CloseReason.WindowsShutDown) And Not (e.CloseReason = System.Windows.Forms.CloseReason.TaskManagerClosing) Then
            WindowState = System.Windows.Forms.FormWindowState.Minimized
            e.Cancel = True
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim asm As System.Reflection.Assembly
        Dim versionInfo As System.Diagnostics.FileVersionInfo
        Dim screenRect As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.Bounds
        ' Leaves a 50-pixel margin. On a 768-pixel screen, a 740-pixel form gives 768 < 790, so
        ' the height becomes 718. A 700-pixel form gives 768 < 750, which is false, so it is left
        ' alone.
        If screenRect.Height < Me.Height + 50 Then
            With Me
                .Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - 50
            End With
        End If
        Try
            ' Drops the fourth tab page. With fewer than four pages this throws
            ' ArgumentOutOfRangeException. The outer Catch handles it, and every start-up step
            ' below is skipped.
            TabControl1.TabPages.RemoveAt(3)
            asm = System.Reflection.Assembly.GetExecutingAssembly()
            versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(asm.Location)
            Version = versionInfo.FileVersion
            CheckStartup()
            Try
                ' Each Outlook application object is created only if it is still Nothing, so
                ' running Load again reuses the existing instances.
                If app1 Is Nothing Then
                    app1 = New Microsoft.Office.Interop.Outlook.ApplicationClass()
                End If
                If OutlookApplication Is Nothing Then
                    OutlookApplication = New Microsoft.Office.Interop.Outlook.ApplicationClass()
                End If
            Catch ex As SystemException
                WriteEventErrorLog("Cant init outlook..." & ex.Message)
                ToolStripStatusLabel1.Text = "Cant init outlook..."
                Refresh2()
            End Try
            ' Set to 1 for the rest of start-up and reset to 0 only when every step completes. An
            ' exception that reaches the outer Catch leaves it at 1.
            flgdelw = 1
            Try
                ' If Outlook could not be created, OutlookApplication is Nothing, so this throws
                ' NullReferenceException. It is logged, and tzs keeps its previous value.
                tzs = OutlookApplication.TimeZones
            Catch ex As NullReferenceException
                WriteEventErrorLog("Cant init outlook..." & ex.Message)
            End Try
            ' Referencing My.Forms.GmailAuth creates its default instance if needed, and puts
            ' placeholder text in its browser until sign-in replaces it.
            My.Forms.GmailAuth.WebBrowser1.DocumentText = "Signing into Google... please wait"
            LoadProxyInfo()
            Try
                ' A failure to load the schedule is logged but does not stop the Google and
                ' Outlook initialisation that follows.
                LoadSchedinfo()
            Catch ex As SystemException
                WriteEventErrorLog("Cant Load Scheduled info..." & ex.Message)
            End Try
            LoadGmailInfo()
            InitializeOutlook()
            flgdelw = 0
        Catch ex As SystemException
            WriteEventErrorLog("Exception : " & ex.Message)
            ToolStripStatusLabel1.Text = "Error Loading Calendar Sync. See Log for details"
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one Google Calendar event, addressed by etry.Id plus the event's own Id. The log
    ''' line is written before the request, so it appears even when Delete throws. cnt_delg is
    ''' incremented only when Fetch returns without an exception. API and other system errors are
    ''' logged and not rethrown, so a caller looping over events continues with the next one.
    ''' </summary>
    Public Sub DeleteGEntry(ByVal gen As Google.Apis.Calendar.v3.Data.Event)
        Try
            WriteEventErrorLog("The Event """ & gen.Summary & """ has been deleted in Google Calendar.")
            serv1.Events.Delete(etry.Id, gen.Id).Fetch()
            cnt_delg += 1
        Catch ex As Google.GoogleApiRequestException
            WriteEventErrorLog(ex.Message)
        Catch ex As SystemException
            WriteEventErrorLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one Outlook appointment through COM and counts it in cnt_delo only when Delete
    ''' succeeds. The message is logged first. A Nothing argument makes the Subject access throw
    ''' NullReferenceException, which is logged like the cast, COM and other system errors, and
    ''' nothing is rethrown.
    ''' </summary>
    Public Sub DeleteOEntry(ByVal oen As Microsoft.Office.Interop.Outlook.AppointmentItem)
        Try
            WriteEventErrorLog("The Event """ & oen.Subject & """ has been deleted in Outlook.")
            oen.Delete()
            cnt_delo += 1
        Catch ex As InvalidCastException
            WriteEventErrorLog("Error in Deleting outlook Event" & ex.Message)
        Catch ex As NullReferenceException
            WriteEventErrorLog("Error in Deleting outlook Event" & ex.Message)
        Catch ex As System.Runtime.InteropServices.COMException
            WriteEventErrorLog("Error in Deleting outlook Event" & ex.Message)
        Catch ex As SystemException
            WriteEventErrorLog("Error in Deleting outlook Event" & ex.Message)
        End Try
    End Sub
End Class
