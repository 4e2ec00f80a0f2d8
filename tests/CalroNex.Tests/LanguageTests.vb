Imports System.IO
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LanguageTests

    <Fact>
    Public Sub LanguageChosenInTheMenuIsShownAtTheNextStart()
        Directory.SetCurrentDirectory(TestFolder.Create())

        Using form As New CalroNex.Form1()
            form.Show()
            form.DeutschToolStripMenuItem.PerformClick()
        End Using

        Using form As New CalroNex.Form1()
            form.Show()
            Assert.Equal("Verbinden", form.connectButton.Text)
            Assert.Equal("Firmenname", form.companyNameLabel.Text)
            Assert.True(form.DeutschToolStripMenuItem.Checked)
            Assert.False(form.EnglishToolStripMenuItem.Checked)
        End Using
    End Sub

End Class
