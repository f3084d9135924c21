Imports WindowsApplication1

Public Class StartTests
    Inherits ProgramTest

    ''' <summary>
    ''' After Start, TabPage5 is gone and five pages remain, Field("flgdelw") is 0, and the status
    ''' label shows no load error.
    ''' </summary>
    <Test>
    Public Sub LoadRunsToItsEndAndDropsTheFourthTab()
        Start()
        Assert.That(Form.TabControl1.TabPages.Contains(Form.TabPage5), [Is].False)
        Assert.That(Form.TabControl1.TabPages.Count, [Is].EqualTo(5))
        Assert.That(Field("flgdelw"), [Is].EqualTo(0))
        Assert.That(Form.ToolStripStatusLabel1.Text, Does.Not.StartWith("Error Loading"))
    End Sub
End Class
