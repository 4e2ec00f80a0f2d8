' Defines the main form's shared state and setup: the i-Button and NFC/RFID device objects, a
' bilingual text table, English status strings, and the load handler. On load, the handler reads
' the saved language and applies it through ChangeLanguage. It then fills the adapter list and
' shows or hides the extra controls according to a command-line switch. Small helpers support each
' device job: DisableAPI and ShowAction lock the tabs and show progress, and HideAction and
' EnableAPI undo them. clearFields resets the key fields before or after a read.
Imports System.IO.Ports
Imports System.IO
Imports GarlaLix
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Cryptography
Partial Public Class Form1

    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend ib As New GarlaLix.ComiButton
    ''' <summary>
    ''' Second device object alongside ib; both live as long as the form, so every tab shares one
    ''' connection each.
    ''' </summary>
    Friend rfid As New GarlaLix.ComRFID
    ''' <summary>
    ''' Set only in Form1_Load from the -extra switch and read by ShowExtraControls; the False
    ''' default keeps the extra buttons hidden until that check runs.
    ''' </summary>
    Dim VisibleExtraControls As Boolean = False
    Friend languageValue As Integer = 0
    ''' <summary>
    ''' Entries come in pairs, with the English text at an even index and its German counterpart
    ''' right after it. Inserting or removing a single string shifts every later pair. The list ends
    ''' with a pair of empty strings.
    ''' </summary>
    Friend texts() As String = {"Connection", "Verbindung", _
                                               "Select Adapter:", "Adapter auswählen:", _
                                               "Select Port:", "Anschluss auswählen:", _
                                               "Connect", "Verbinden", _
                                               "Select i-Button:", "i-Button auswählen", _
                                               "i-Button info:", "i-Button Info", _
                                               "Company Name:", "Firmenname", _
                                               "Company ID (owner code):", "Firmen-ID (Unternehmer Code)", _
                                               "Driver ID:", "Fahrer-ID", _
                                               "Add Extra Info:", "Extra Info hinzufügen", _
                                               "Driver Name:", "Fahrername", _
                                               "Key Type:", "Key-Typ", _
                                               "Owner Key", "Unternehmer-Key", _
                                               "Driver Key", "Fahrer-Key", _
                                               "Close Previous Shift:", "Schließen vorheriger Schicht", _
                                               "Collect Data", "Daten sammeln", _
                                               "Key Auto Erase on Full:", "Key Automatisches löschen wenn voll", _
                                               "Ignore Owner Code:", "Unternehmer Code ignorieren", _
                                               "Format", "Format", _
                                               "Quick Format", "Schnellformatierung", _
                                               "Status:", "Status", _
                                               "Not Connected", "Nicht verbunden", _
                                               "Save data from i-Button to file.", "Daten von i-Button auf Datei speichern", _
                                               "Save binary data.", "Binäre Daten speichern", _
                                               "Erase shift and trip data from i-Button", "Löschen der Schicht und Fahrtdaten vom i-Button", _
                                               "Write binary data.", "Binäre Daten schreiben" & ControlChars.Tab, _
                                               "Connected", "Verbunden", _
                                               "Connecting", "Verbinden", _
                                               "Disconnecting", "Trennen", _
                                               "Reading", "Lesen", _
                                               "Programming", "Programmierung", _
                                               "Erasing", "Löschen", _
                                               "Reading data", "Lesen der Daten", _
                                               "Disconnect", "Trennen", _
                                               "Connect", "Verbinden", _
                                               "Not Connected", "Nicht verbunden ", _
                                               "Read i-Button Error!", "Lesen i-Button Fehler", _
                                               "i-Button Programmed successfully!", "i-Button erfolgreich programmiert", _
                                               "Program i-Button Error!", "i-Button Programmierfehler ", _
                                               "i-Button Erased successfully!", "i-Button erfolgreich gelöscht", _
                                               "Erase i-Button Error!", "Löschen i-Button Fehler", _
                                               "Read i-Button data Error!", "Lesen i-Button Datenfehler", _
                                               "i-Button Read data successfully!", "i-Button Daten erfolgreich gelesen", _
                                               "Device Name:", "Gerätename:", _
                                               "Device Model:", "Gerätemodell:", _
                                               "NFC/RFID Card Serial:", "NFC/RFID-Karte Seriell:", _
                                               "Save data from NFC/RFID To file.", "Speichern von Daten aus NFC/RFID auf Datei.", _
                                               "Erase shift and trip data from NFC/RFID", "Löschen von Schicht- und Fahrtdaten aus NFC/RFID", _
                                               "Export binary data.", "Binärdaten exportieren", _
                                               "Import binary data.", "Binärdaten importieren", _
                                               "Error! Unable to connect to NFC/RFID adaptor.", "Fehler! Kann keine Verbindung zum NFC/RFID-Adapter herstellen.", _
                                               "Error! Unable to read NFC/RFID card.", "Fehler! Kann NFC/RFID-Karte nicht lesen.", _
                                               "Error! Unable to export data from NFC/RFID card.", "Fehler! Kann keine Daten aus NFC/RFID-Karte exportieren.", _
                                               "Reading completed successfully!!!", "Lesen erfolgreich abgeschlossen !!!", _
                                               "Error! Unable to erase NFC/RFID card.", "Fehler! Kann NFC/RFID-Karte nicht löschen.", _
                                               "Erase completed successfully!!!", "Löschen erfolgreich abgeschlossen !!!", _
                                               "Export completed successfully!!!", "Export erfolgreich abgeschlossen !!!", _
                                               "Import completed successfully!!!", "Import erfolgreich abgeschlossen !!!", _
                                               "Error! Unable to write data to NFC/RFID card.", "Fehler! Kann keine Daten auf NFC/RFID-Karte schreiben.", _
                                                "Error! Unable to format NFC/RFID card.", "Fehler! Kann NFC/RFID-Karte nicht formatieren.", _
                                                "Format completed successfully!!!", "Format erfolgreich abgeschlossen !!!", _
                                                "Read NFC/RFID card info.", "Lesen NFC/RFID-Karte Infos.", "", ""}
    ''' <summary>
    ''' These status and message strings start out as English text matching the English entries in
    ''' texts. A German start therefore depends on ChangeLanguage giving them other values.
    ''' </summary>
    Friend Connected As String = "Connected"
    Friend Connecting As String = "Connecting"
    Friend Disconnecting As String = "Disconnecting"
    Friend Reading As String = "Reading"
    Friend Programming As String = "Programming"
    Friend Erasing As String = "Erasing"
    Friend Readingdata As String = "Reading data"
    Friend Disconnect As String = "Disconnect"
    Friend Connect As String = "Connect"
    Friend NotConnected As String = "Not Connected"
    Friend ReadiButtonError As String = "Read i-Button Error!"
    Friend iButtonProgrammedsuccessfully As String = "i-Button Programmed successfully!"
    Friend ProgramiButtonError As String = "Program i-Button Error!"
    Friend iButtonErasedsuccessfully As String = "i-Button Erased successfully!"
    Friend EraseiButtonError As String = "Erase i-Button Error!"
    Friend ReadiButtondataError As String = "Read i-Button data Error!"
    Friend iButtonReaddatasuccessfully As String = "i-Button Read data successfully!"

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing True), never on
            ' the finalizer path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the language that ChangeLanguage saved in settings.ini (English where none is saved), fills the adapter list and shows the
    ''' extra controls when the program is started with -extra.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The ini contents are split on full CR+LF line breaks, keeping empty lines so that line
        ' positions stay fixed.
        Dim settings() As String = loadFile(Directory.GetCurrentDirectory() + "\settings.ini").Split(New String() {vbNewLine}, StringSplitOptions.None)
        ' German is chosen only when line one is exactly "[Language]" and line two is exactly "1".
        ' For example, "[Language]", "1" gives 1, while "[Language]", "2" or a one-line file gives
        ' 0. The Length check comes first so that settings(1) is never read past the end.
        Dim language As Integer = If(settings.Length > 1 AndAlso settings(0) = "[Language]" AndAlso settings(1) = "1", 1, 0)
        ChangeLanguage(language)
        ' The menu check marks are set from the same value passed to ChangeLanguage, so exactly
        ' one language item is shown as checked.
        EnglishToolStripMenuItem.Checked = (language = 0)
        DeutschToolStripMenuItem.Checked = (language = 1)

        ' The adapter names from the i-Button object are added once here; this handler never
        ' re-queries them, so an adapter plugged in later does not appear.
        adapterComboBox.Items.AddRange(ib.getAdapterList())
        ' Guarded because setting SelectedIndex to 0 on an empty list throws
        ' ArgumentOutOfRangeException.
        If adapterComboBox.Items.Count > 0 Then adapterComboBox.SelectedIndex = 0

        ' The match is exact and case-sensitive against each argument, so "-Extra" or "/extra"
        ' leaves the extra controls hidden.
        VisibleExtraControls = Environment.GetCommandLineArgs().Contains("-extra")
        ' Must follow the flag assignment above, or the controls would be shown or hidden using
        ' the default False.
        ShowExtraControls()
    End Sub

    ''' <summary>
    ''' The tabs take no input while a job runs.
    ''' </summary>
    Private Sub DisableAPI()
        ApiTabControl.Enabled = False
    End Sub

    ''' <summary>
    ''' Counterpart of DisableAPI; each job that disables the tabs has to call this afterwards,
    ''' including on failure, or the tabs stay locked.
    ''' </summary>
    Private Sub EnableAPI()
        ApiTabControl.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows the action panel with its marquee bar in front of the form, painted at once since the NFC/RFID
    ''' jobs run on the UI thread.
    ''' </summary>
    Private Sub ShowAction(text As String)
        ActionLabel.Text = text
        actionPanel.BringToFront()
        actionPanel.Visible = True
        actionPanel.Refresh()
    End Sub

    ''' <summary>
    ''' Only hides the panel and leaves the tabs' enabled state alone, so EnableAPI must still be
    ''' called separately.
    ''' </summary>
    Private Sub HideAction()
        actionPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Empties what a read of a key fills, the key type back to Driver Key.
    ''' </summary>
    Private Sub clearFields()
        infoLabel.Text = ""
        companyNameTextBox.Text = ""
        companyIdTextBox.Text = ""
        driverIdTextBox.Text = ""
        driverNameTextBox.Text = ""
        addExtraInfoCheckBox.Checked = False
        closePreviousShiftCheckBox.Checked = False
        collectDataCheckBox.Checked = False
        KeyAutoEraseCheckBox.Checked = False
        IgnoreOwnerCheckBox.Checked = False
        ' The owner option is cleared before the driver option is set, so the key type always ends
        ' up as Driver Key.
        ownerKeyRadioButton.Checked = False
        driverKeyRadioButton.Checked = True
    End Sub

    ''' <summary>
    ''' One flag toggles these six controls together, so they are either all shown or all hidden.
    ''' </summary>
    Private Sub ShowExtraControls()
        quickFormatButton.Visible = VisibleExtraControls
        SaveBinDataButton.Visible = VisibleExtraControls
        WriteBinDataButton.Visible = VisibleExtraControls
        RFID_ExportButton.Visible = VisibleExtraControls
        RFID_ImportButton.Visible = VisibleExtraControls
        createTxtCheckBox.Visible = VisibleExtraControls
    End Sub

End Class
