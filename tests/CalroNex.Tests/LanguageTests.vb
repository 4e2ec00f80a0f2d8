Imports System.IO
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LanguageTests

    <Fact>
    Public Sub LanguageChosenInTheMenuIsShownAtTheNextStart()
        ' Each test sets a new empty folder as the current folder, so it starts with no
        ' settings.ini left over from an earlier test.
        Directory.SetCurrentDirectory(TestFolder.Create())

        ' No settings.ini: English, with the NFC/RFID read button's own tooltip.
        Using form As New CalroNex.Form1()
            form.Show()
            Assert.Equal("Read NFC/RFID card info.", form.ToolTip1.GetToolTip(form.RFID_Card_ReadButton))
            Assert.True(form.EnglishToolStripMenuItem.Checked)
            ' The next Form1 is a new instance, so it can show German only if this click saved the
            ' choice.
            form.DeutschToolStripMenuItem.PerformClick()
        End Using

        Using form As New CalroNex.Form1()
            form.Show()
            Assert.Equal("Verbinden", form.connectButton.Text)
            Assert.Equal("Firmenname", form.companyNameLabel.Text)
            Assert.True(form.DeutschToolStripMenuItem.Checked)
            ' Only one language item may stay checked after a restart.
            Assert.False(form.EnglishToolStripMenuItem.Checked)
            ' Switching back here lets the third start check the round trip from German to
            ' English.
            form.EnglishToolStripMenuItem.PerformClick()
        End Using

        Using form As New CalroNex.Form1()
            form.Show()
            Assert.Equal("Connect", form.connectButton.Text)
            Assert.Equal("Read NFC/RFID card info.", form.ToolTip1.GetToolTip(form.RFID_Card_ReadButton))
            Assert.False(form.DeutschToolStripMenuItem.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub AConnectedReaderStaysConnectedAcrossALanguageChange()
        Directory.SetCurrentDirectory(TestFolder.Create())
        Using form As New CalroNex.Form1()
            form.Show()
            form.ApiTabControl.SelectedTab = form.NFC_RFID_TabPage
            ' The reader is connected before the language changes, so the German texts below must
            ' follow the connected state rather than fall back to the disconnected ones.
            form.NFC_RFID_ConnectButton.PerformClick()
            form.DeutschToolStripMenuItem.PerformClick()
            Assert.Equal("Trennen", form.NFC_RFID_ConnectButton.Text)
            Assert.Equal("Verbunden", form.ToolStripStatusLabel2.Text)

            ' A second click disconnects; the button text returns to the disconnected label and
            ' RFID_GroupBox2 is disabled, so that group's state follows the connection.
            form.NFC_RFID_ConnectButton.PerformClick()
            Assert.False(form.RFID_GroupBox2.Enabled)
            Assert.Equal("Verbinden", form.NFC_RFID_ConnectButton.Text)
        End Using
    End Sub

End Class
