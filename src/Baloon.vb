' Notification form that hides itself when clicked, or when its timer counts the public mnn value
' below 0.75.
Imports WindowsApplication1.Form1

Public Class Baloon
    Public mnn As Double
    Private Sub Baloon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Me.Hide()
    End Sub

    Private Sub Baloon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Opacity = 100
        Timer1.Start()

    End Sub

    Private Sub Baloon_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

    End Sub


    Private Sub GroupBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Click
        Me.Hide()
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Each tick lowers mnn by 0.01 only while it is at most 1, so a value above 1 keeps the form
    ''' shown. From 0.8, about six ticks snap it to 0, which hides the form and stops the timer, and
    ''' the default 0 hides it on the first tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Application.DoEvents()

        If mnn <= 1 Then

            Trace.WriteLine(mnn)
            mnn = mnn - 0.01

        End If

        If mnn < 0.75 Then
            mnn = 0

        End If

        If mnn = 0 Then
            Me.Hide()
            Timer1.Stop()
        End If


    End Sub
End Class
