Imports System.IO
Imports Xunit

Public Class StartTests
    <Fact>
    Public Sub StartLeavesLoadLockedWritesTheProcessorStringAndSetsUpTheWindow()
        Using desk As New Desk()
            Dim form As SnP_Tool = desk.Form
            ' Both buttons stay disabled after start, and the form opens at 1600 by 700 pixels.
            Assert.False(form.Load_SnP.Enabled)
            Assert.False(form.TakeMeasurement.Enabled)
            Assert.Equal(New Drawing.Size(1600, 700), form.Size)
            ' Once the form has started, the licence file in the Desk folder must not be empty.
            Assert.NotEqual("", File.ReadAllText(Path.Combine(desk.Folder, "License.config")))
            Assert.Equal(16, form.TestParameter_Selected.Items.Count)
            Assert.Equal(0, form.Chart1.Series.Count)
            Assert.Equal(" ", form.Chart1.Titles(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ALicenceThatDoesNotMatchIsRewrittenAndKeepsTheButtonsLocked()
        Dim processors As String
        Using desk As New Desk()
            ' The text a keyless Desk writes is kept as the reference for the keyed runs below.
            ' This read uses a path relative to the working directory.
            processors = File.ReadAllText("License.config")
        End Using
        Using desk As New Desk("not the key")
            Assert.False(desk.Form.Load_SnP.Enabled)
            ' A mismatched key leaves the file equal to the reference text, so the file is
            ' rewritten, not kept.
            Assert.Equal(processors, File.ReadAllText("License.config"))
            Assert.Equal("License Error!", desk.Form.Prompt_Main.Text)
            ' With a mismatched key the parameter list is empty. The keyless and empty-key starts
            ' both list 16 items.
            Assert.Equal(0, desk.Form.TestParameter_Selected.Items.Count)
        End Using
        Using desk As New Desk("")
            Assert.False(desk.Form.Load_SnP.Enabled)
            Assert.Equal(processors, File.ReadAllText("License.config"))
            Assert.Equal(16, desk.Form.TestParameter_Selected.Items.Count)
        End Using
    End Sub
End Class
