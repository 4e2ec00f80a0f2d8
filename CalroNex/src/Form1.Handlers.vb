' Runs the main form's handlers for two device tabs, a server download and the interface language.
' The i-Button tab never touches the key on the click itself: runiButtonOperation packs the tab's
' values into a BackGroundWorkersData list, ibuttonBackgroundWorker_DoWork runs iButtonOperation
' on the worker thread between a Start and a Finish report, and
' ibuttonBackgroundWorker_ProgressChanged applies the returned record to the controls on the UI
' thread. The NFC/RFID tab calls rfid synchronously on the UI thread, mostly through RunCardJob.
' The GPRS download follows the same worker pattern as the i-Button tab, and both DoWork handlers
' lock the form, so their bodies never overlap. ChangeLanguage fills the shared caption fields
' (Connect, Disconnect, Connected and the rest) from texts, and the connect handlers compare
' button captions against them to tell the connection state.
Imports GarlaLix
Imports System.IO
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Runs on the UI thread for both reports of ibuttonBackgroundWorker_DoWork. Its record has
    ''' five items: operation code, ib, error byte, CSV file path and CSV text. On Start it only
    ''' locks the interface and names the operation. On Finish it applies the outcome and then
    ''' unlocks the interface.
    ''' </summary>
    Private Sub ibuttonBackgroundWorker_ProgressChanged(sender As Object, _
                                                        e As System.ComponentModel.ProgressChangedEventArgs) _
                                                            Handles ibuttonBackgroundWorker.ProgressChanged

        Dim bgwInfo As BackGroundWorkersData = CType(e.UserState, BackGroundWorkersData)

        Dim err As Byte = CByte(bgwInfo.data(0)(2))
        ' ib is set back from the record, which holds the object that iButtonOperation worked on.
        ib = bgwInfo.data(0)(1)
        Dim filepath As String = bgwInfo.data(0)(3)
        Dim csvData As String = bgwInfo.data(0)(4)


        ' The codes match the callers of runiButtonOperation. 1 is connect and 2 is disconnect. 3
        ' is read parameters, 4 is program or quick format, 5 is clear and 6 is read data to CSV.
        If bgwInfo.action = BackGroundWorkActions.Start Then
            DisableAPI()
            If bgwInfo.data(0)(0) = 1 Then
                ShowAction(Connecting + "...")
            ElseIf bgwInfo.data(0)(0) = 2 Then
                ShowAction(Disconnecting + "...")
            ElseIf bgwInfo.data(0)(0) = 3 Then
                ShowAction(Reading + "...")
            ElseIf bgwInfo.data(0)(0) = 4 Then
                ShowAction(Programming + "...")
            ElseIf bgwInfo.data(0)(0) = 5 Then
                ShowAction(Erasing + "...")
            ElseIf bgwInfo.data(0)(0) = 6 Then
                ShowAction(Readingdata + "...")
            End If
        ElseIf bgwInfo.action = BackGroundWorkActions.Finish Then
            If bgwInfo.data(0)(0) = 1 Then
                If err = 0 Then
                    ' The caption itself holds the connection state: connectButton_Click and
                    ' ChangeLanguage compare it with Disconnect to choose the next operation.
                    connectButton.Text = Disconnect
                    ToolStripStatusLabel2.Text = Connected
                    ibuttonComboBox.Items.Clear()
                    ' The key list is filled only after a successful connect. A failed connect
                    ' leaves the group box disabled, so no key can be chosen.
                    ibuttonComboBox.Items.AddRange(ib.iButtonList())
                    ibuttonGroupBox.Enabled = True
                Else
                    connectButton.Text = Connect
                    ToolStripStatusLabel2.Text = NotConnected
                    ibuttonGroupBox.Enabled = False
                    clearFields()
                End If
            ElseIf bgwInfo.data(0)(0) = 2 Then
                ' A disconnect resets the tab whatever its error byte, so the interface never
                ' stays in a connected state after asking to disconnect.
                connectButton.Text = Connect
                ToolStripStatusLabel2.Text = NotConnected
                ibuttonGroupBox.Enabled = False
                clearFields()
            ElseIf bgwInfo.data(0)(0) = 3 Then
                If err = 0 Then
                    infoLabel.Text = ib.DESCRIPTION
                    companyNameTextBox.Text = ib.COMPANY
                    companyIdTextBox.Text = ib.COMPANY_ID
                    driverIdTextBox.Text = ib.DRIVER_ID
                    driverNameTextBox.Text = ib.FULL_NAME
                    ' The extra-info box follows whether the key stores a driver name; its
                    ' CheckedChanged handler then enables or disables driverNameTextBox.
                    If driverNameTextBox.Text <> "" Then
                        addExtraInfoCheckBox.Checked = True
                    Else
                        addExtraInfoCheckBox.Checked = False
                    End If
                    closePreviousShiftCheckBox.Checked = ib.CAN_CLOSE_PREVIOUS_SHIFT
                    collectDataCheckBox.Checked = ib.COLLECT_DATA
                    ownerKeyRadioButton.Checked = ib.OWNER_KEY
                    ' Both radio buttons are set explicitly, so the pair still shows the key's
                    ' type even if the previous state matched.
                    driverKeyRadioButton.Checked = (Not ib.OWNER_KEY)
                    KeyAutoEraseCheckBox.Checked = ib.AUTO_ERASE_KEY
                    IgnoreOwnerCheckBox.Checked = ib.IGNORE_OWNER_CODE
                Else
                    clearFields()
                    MsgBox(ReadiButtonError, MsgBoxStyle.Critical)
                End If
            ElseIf bgwInfo.data(0)(0) = 4 Then
                If err = 0 Then
                    MsgBox(iButtonProgrammedsuccessfully, MsgBoxStyle.Information)
                Else
                    MsgBox(ProgramiButtonError, MsgBoxStyle.Critical)
                End If
            ElseIf bgwInfo.data(0)(0) = 5 Then
                If err = 0 Then
                    MsgBox(iButtonErasedsuccessfully, MsgBoxStyle.Information)
                Else
                    MsgBox(EraseiButtonError, MsgBoxStyle.Critical)
                End If
            ElseIf bgwInfo.data(0)(0) = 6 Then
                ' Only 255 counts as failure here. iButtonOperation sets 255 whenever the read or
                ' the CSV build fails.
                If err = 255 Then
                    MsgBox(ReadiButtondataError, MsgBoxStyle.Critical)
                Else
                    ' The CSV text was built on the worker thread; it is written here, replacing
                    ' any earlier content of the chosen file.
                    saveFile(filepath, csvData, False)
                    MsgBox(iButtonReaddatasuccessfully, MsgBoxStyle.Information)
                End If
            End If
            ' This runs after the modal message boxes above close, so the action panel and the
            ' locked interface stay until the user dismisses the message.
            HideAction()
            EnableAPI()
        End If

    End Sub


    Private Sub tpidnoTextBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles tpidnoTextBox.KeyPress
        ' TrapKey gets the character code as a string and returns True for anything but a digit or
        ' backspace; a True Handled drops the keystroke.
        e.Handled = TrapKey(CStr(Asc(e.KeyChar)))
    End Sub

    Private Sub serialNumberTextBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles serialNumberTextBox.KeyPress
        e.Handled = TrapKey(CStr(Asc(e.KeyChar)))
    End Sub

    ''' <summary>
    ''' The radio button switches between two ways of naming the vehicle: tpid plus tpidno, or a
    ''' serial number. All three boxes are cleared so no value from the other mode is sent.
    ''' </summary>
    Private Sub WithTimCardRadioButton_CheckedChanged(sender As Object, e As System.EventArgs) Handles WithTimCardRadioButton.CheckedChanged
        tpidTextBox.Enabled = WithTimCardRadioButton.Checked
        tpidnoTextBox.Enabled = WithTimCardRadioButton.Checked
        serialNumberTextBox.Enabled = (Not WithTimCardRadioButton.Checked)

        tpidTextBox.Text = ""
        tpidnoTextBox.Text = ""
        serialNumberTextBox.Text = ""
    End Sub

    ''' <summary>
    ''' Checks the fields in screen order and stops at the first problem, marking that field pink.
    ''' It then asks for a CSV path and starts gprsBackgroundWorker with ten items that
    ''' gprsBackgroundWorker_DoWork reads by index.
    ''' </summary>
    Private Sub downloadButton_Click(sender As System.Object, e As System.EventArgs) Handles downloadButton.Click

        Dim fromDate As DateTime
        Dim toDate As DateTime
        Dim filepath As String
        Dim currentDirectory As String

        ' Each check exits at the first empty field, so only one field turns pink per click.
        ' Fields after it keep whatever colour they had.
        If userNameTextBox.Text = "" Then
            userNameTextBox.BackColor = Color.Pink
            Exit Sub
        Else
            userNameTextBox.BackColor = DefaultBackColor
        End If

        If passwordTextBox.Text = "" Then
            passwordTextBox.BackColor = Color.Pink
            Exit Sub
        Else
            passwordTextBox.BackColor = DefaultBackColor
        End If

        If WithTimCardRadioButton.Checked = True Then
            If tpidTextBox.Text = "" Then
                tpidTextBox.BackColor = Color.Pink
                Exit Sub
            Else
                tpidTextBox.BackColor = DefaultBackColor
            End If
            If tpidnoTextBox.Text = "" Then
                tpidnoTextBox.BackColor = Color.Pink
                Exit Sub
            Else
                tpidnoTextBox.BackColor = DefaultBackColor
            End If
        Else
            If serialNumberTextBox.Text = "" Then
                serialNumberTextBox.BackColor = Color.Pink
                Exit Sub
            Else
                serialNumberTextBox.BackColor = DefaultBackColor
            End If
        End If

        Try
            ' Convert.ToDateTime parses with the current culture. A masked text that doesn't form
            ' a valid date throws, and the catch marks the box instead of starting the download.
            fromDate = Convert.ToDateTime(fromDateMaskedTextBox.Text)
            fromDateMaskedTextBox.BackColor = DefaultBackColor
        Catch ex As Exception
            fromDateMaskedTextBox.BackColor = Color.Pink
            Exit Sub
        End Try
        Try
            toDate = Convert.ToDateTime(toDateMaskedTextBox.Text)
            toDateMaskedTextBox.BackColor = DefaultBackColor
        Catch ex As Exception
            toDateMaskedTextBox.BackColor = Color.Pink
            Exit Sub
        End Try

        filepath = ""
        currentDirectory = Directory.GetCurrentDirectory()
        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.InitialDirectory = currentDirectory
        saveFileDialog1.Filter = "csv files (*.csv)|*.csv|All files (*.*)|*.*"
        saveFileDialog1.FilterIndex = 1
        If (saveFileDialog1.ShowDialog() = DialogResult.OK) Then
            filepath = saveFileDialog1.FileName()
            ' The dialog can change the process's current directory. gprs.txt and settings.ini are
            ' written relative to it, so it is put back.
            Directory.SetCurrentDirectory(currentDirectory)
            ' If a download is still running, the click ends here after the dialog, without a
            ' message.
            If Not gprsBackgroundWorker.IsBusy() Then
                ' The item order is the index contract of gprsBackgroundWorker_DoWork. 0 is the
                ' user name and 1 the password. 2 is the mode flag, 3 tpid, 4 tpidno and 5 the
                ' serial number. 6 and 7 are the dates, 8 the CSV path and 9 the text-export flag.
                Dim bgwInfo As New BackGroundWorkersData()
                bgwInfo.data.Add(userNameTextBox.Text)
                bgwInfo.data.Add(passwordTextBox.Text)
                bgwInfo.data.Add(WithTimCardRadioButton.Checked)
                bgwInfo.data.Add(tpidTextBox.Text)
                bgwInfo.data.Add(tpidnoTextBox.Text)
                bgwInfo.data.Add(serialNumberTextBox.Text)
                bgwInfo.data.Add(fromDate)
                bgwInfo.data.Add(toDate)
                bgwInfo.data.Add(filepath)
                bgwInfo.data.Add(createTxtCheckBox.Checked)
                gprsBackgroundWorker.RunWorkerAsync(bgwInfo)
            End If
        End If

    End Sub

    Private Sub gprsBackgroundWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles gprsBackgroundWorker.DoWork

        ' ibuttonBackgroundWorker_DoWork locks the same form, so a download and a key operation
        ' run one after the other, never together.
        SyncLock Me
            Dim bgwInfo As BackGroundWorkersData = CType(e.Argument, BackGroundWorkersData)
            Dim gprsCom As ComGPRS = New ComGPRS()
            Dim err As Byte

            ' This report and the one at the end frame the download;
            ' gprsBackgroundWorker_ProgressChanged shows or hides the action panel according to
            ' their action.
            gprsBackgroundWorker.ReportProgress(1, New BackGroundWorkersData(0, ""))

            gprsCom.setCredentials(bgwInfo.data(0), bgwInfo.data(1))

            ' Index 2 is the radio button's state. True sends the two identifiers and False sends
            ' the serial number alone.
            If bgwInfo.data(2) = True Then
                gprsCom.setTaxiIdentifiers(bgwInfo.data(3), bgwInfo.data(4))
            Else
                gprsCom.setTaxiIdentifiers(bgwInfo.data(5))
            End If

            ' Both dates go to the server as eight digits, year then month then day, whatever the
            ' culture used to parse them.
            err = gprsCom.downloadDataFromServer(Convert.ToDateTime(bgwInfo.data(6)).ToString("yyyyMMdd"), Convert.ToDateTime(bgwInfo.data(7)).ToString("yyyyMMdd"))

            If err = 0 Then
                ' rewind puts the read position of gprsCom back to the start before the downloaded
                ' data is saved to the path at index 8 and read again below.
                gprsCom.rewind()
                gprsCom.saveDataToFile(bgwInfo.data(8), False)
                If bgwInfo.data(9) = True Then
                    ' Writing an empty text without append empties gprs.txt first. Each record is
                    ' then appended, so the file holds only this download.
                    saveFile(Directory.GetCurrentDirectory() + "\gprs.txt", "", False)
                    Do
                        Dim record As Object = gprsCom.readNext

                        Try
                            ' readNext signals the end with the number 100. When a record can't be
                            ' compared with a number, the comparison throws; the empty catch
                            ' swallows it and the record is still written.
                            If record = 100 Then
                                Exit Do
                            End If
                        Catch ex As Exception
                        End Try

                        saveFile(Directory.GetCurrentDirectory() + "\gprs.txt", record.ToString, True)
                    Loop While 1
                End If
            Else
                MsgBox("Error: " + CStr(err), MsgBoxStyle.Critical, "Error!")
            End If

            gprsBackgroundWorker.ReportProgress(1, New BackGroundWorkersData(1, ""))

        End SyncLock

    End Sub

    ''' <summary>
    ''' Only switches the interface between busy and ready; the download reports no other progress.
    ''' </summary>
    Private Sub gprsBackgroundWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles gprsBackgroundWorker.ProgressChanged

        Dim bgwInfo As BackGroundWorkersData = CType(e.UserState, BackGroundWorkersData)

        If bgwInfo.action = BackGroundWorkActions.Start Then
            DisableAPI()
            ShowAction("Downloading data...")
        ElseIf bgwInfo.action = BackGroundWorkActions.Finish Then
            HideAction()
            EnableAPI()
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 on success and 255 on any exception. For an existing file, its attributes are
    ''' reset to Normal first so that a read-only file can still be opened. append then chooses
    ''' between adding to the end and replacing the content. A new file comes from File.CreateText,
    ''' which writes UTF-8 without a byte-order mark. Encoding.UTF8 writes a mark when it starts at
    ''' the beginning of a file, so overwriting an existing file adds one.
    ''' </summary>
    Friend Function saveFile(path As String, data As String, append As Boolean) As Byte

        Dim objWriter As StreamWriter

        Try

            If File.Exists(path) Then
                File.SetAttributes(path, FileAttributes.Normal)
                objWriter = New StreamWriter(path, append, Encoding.UTF8)
            Else
                objWriter = File.CreateText(path)
                File.SetAttributes(path, FileAttributes.Normal)
            End If

            objWriter.Write(data)
            objWriter.Close()
            objWriter.Dispose()

        Catch Ex As Exception

            Return 255

        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns the whole file decoded as UTF-8, or "" on any exception, so a missing file and an
    ''' empty one give the same result.
    ''' </summary>
    Friend Function loadFile(path As String) As String

        Dim objReader As StreamReader

        Try

            objReader = New StreamReader(path, Encoding.UTF8)
            loadFile = objReader.ReadToEnd()
            objReader.Close()
            objReader.Dispose()

        Catch Ex As Exception

            loadFile = ""

        End Try

    End Function

    ''' <summary>
    ''' KCode is a number in a string, and the comparisons with numbers convert it to a value. For
    ''' example, "53" for the character 5 lies in 48..57 and returns False, so the key is kept. "8"
    ''' is backspace and is also kept.
    ''' </summary>
    Function TrapKey(KCode As String) As Boolean
        If (KCode >= 48 And KCode <= 57) Or (KCode = 8) Then
            TrapKey = False
        Else
            TrapKey = True
        End If
    End Function

    ''' <summary>
    ''' Allows digits, a to f (97..102), A to F (65..70) and backspace. For example, g is 103 and
    ''' returns True, so the key is dropped.
    ''' </summary>
    Friend Function TrapKeyHEX(KCode As String) As Boolean
        If (KCode >= 48 And KCode <= 57) Or (KCode = 8) Or (KCode >= 97 And KCode <= 102) Or (KCode >= 65 And KCode <= 70) Then
            TrapKeyHEX = False
        Else
            TrapKeyHEX = True
        End If
    End Function

    ''' <summary>
    ''' Shared by the driver ID boxes of both tabs, so they accept the same characters.
    ''' </summary>
    Private Sub driverIdTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles driverIdTextBox.KeyPress, RFID_DriverIdTextBox.KeyPress
        e.Handled = DriverTrapKey(CStr(Asc(e.KeyChar)))
    End Sub


    ''' <summary>
    ''' Allows codes 33..126, which is printable ASCII without the space, plus backspace. Any
    ''' character whose Asc code falls outside that range, such as a space, is dropped.
    ''' </summary>
    Private Function DriverTrapKey(KCode As String) As Boolean
        If (KCode >= 33 And KCode <= 126) Or (KCode = 8) Then
            DriverTrapKey = False
        Else
            DriverTrapKey = True
        End If
    End Function

    Private Sub ApiTabControl_TabIndexChanged(sender As Object, e As EventArgs) Handles ApiTabControl.TabIndexChanged
        ShowExtraControls()
    End Sub

    Private Sub EnglishToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnglishToolStripMenuItem.Click
        ' ChangeLanguage runs first; then the other language's menu mark is removed, so only one
        ' of the two stays checked.
        ChangeLanguage(0)
        DeutschToolStripMenuItem.Checked = False
    End Sub

    Private Sub DeutschToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeutschToolStripMenuItem.Click
        ChangeLanguage(1)
        EnglishToolStripMenuItem.Checked = False
    End Sub

    ''' <summary>
    ''' texts holds each string twice in a row: English at the even index and Deutsch at the next
    ''' one. value 0 or 1 is therefore added to an even base; for example, the connection group box
    ''' gets texts(0) in English and texts(1) in Deutsch.
    ''' </summary>
    Private Sub ChangeLanguage(value As Integer)

        Dim settings As String

        languageValue = value
        If value > 1 Then value = 0

        connectionGroupBox.Text = texts(0 + value)
        selectAdapterLabel.Text = texts(2 + value)
        selectPortLabel.Text = texts(4 + value)
        ' A connected adapter keeps its Disconnect caption, which connectButton_Click reads.
        connectButton.Text = texts(If(connectButton.Text = Disconnect, 66, 6) + value)

        selectiButtonLabel.Text = texts(8 + value)
        ibuttonInfoLabel.Text = texts(10 + value)
        companyNameLabel.Text = texts(12 + value)
        companyIdLabel.Text = texts(14 + value)
        driverIdLabel.Text = texts(16 + value)
        addextrainfoLabel.Text = texts(18 + value)
        driverNameLabel.Text = texts(20 + value)
        keyTypeLabel.Text = texts(22 + value)
        ownerKeyRadioButton.Text = texts(24 + value)
        driverKeyRadioButton.Text = texts(26 + value)
        closePreviousShiftLabel.Text = texts(28 + value)
        collectDataLabel.Text = texts(30 + value)
        KeyAutoEraseLabel.Text = texts(32 + value)
        IgnoreOwnerLabel.Text = texts(34 + value)
        programButton.Text = texts(36 + value)
        quickFormatButton.Text = texts(38 + value)

        ToolStripStatusLabel1.Text = texts(40 + value)
        ' The comparisons on this line and on the connect button's line must read Connected and
        ' Disconnect before those fields are reassigned below. Otherwise a connected state would
        ' be compared with the new language's word and shown as not connected.
        ToolStripStatusLabel2.Text = texts(If(ToolStripStatusLabel2.Text = Connected, 52, 42) + value)

        ToolTip1.SetToolTip(readiButtonButton, texts(44 + value))
        ToolTip1.SetToolTip(SaveBinDataButton, texts(46 + value))
        ToolTip1.SetToolTip(cleariButtonButton, texts(48 + value))
        ToolTip1.SetToolTip(WriteBinDataButton, texts(50 + value))

        ' These fields are the captions that ibuttonBackgroundWorker_ProgressChanged,
        ' connectButton_Click and the i-Button handlers show or compare.
        Connected = texts(52 + value)
        Connecting = texts(54 + value)
        Disconnecting = texts(56 + value)
        Reading = texts(58 + value)
        Programming = texts(60 + value)
        Erasing = texts(62 + value)
        Readingdata = texts(64 + value)

        Disconnect = texts(66 + value)
        Connect = texts(68 + value)
        NotConnected = texts(70 + value)

        ReadiButtonError = texts(72 + value)
        iButtonProgrammedsuccessfully = texts(74 + value)
        ProgramiButtonError = texts(76 + value)
        iButtonErasedsuccessfully = texts(78 + value)
        EraseiButtonError = texts(80 + value)
        ReadiButtondataError = texts(82 + value)
        iButtonReaddatasuccessfully = texts(84 + value)

        ' The card tab reuses the i-Button tab's strings for the fields they share (bases 0 and 12
        ' to 36), so both tabs name them alike.
        RFID_GroupBox1.Text = texts(0 + value)
        ' A connected reader keeps its Disconnect caption (texts 66 or 67), which NFC_RFID_ConnectButton_Click reads.
        NFC_RFID_ConnectButton.Text = texts(If(NFC_RFID_ConnectButton.Text = texts(66) OrElse NFC_RFID_ConnectButton.Text = texts(67), 66, 68) + value)
        RFID_DeviceNameLabel.Text = texts(86 + value)
        RFID_DeviceVersionLabel.Text = texts(88 + value)
        RFID_Card_SerialLabel.Text = texts(90 + value)
        RFID_CompanyNameLabel.Text = texts(12 + value)
        RFID_OwnerIdLabel.Text = texts(14 + value)
        RFID_DriverIdLabel.Text = texts(16 + value)
        RFID_ExtraInfoLabel.Text = texts(18 + value)
        RFID_DriverNameLabel.Text = texts(20 + value)
        RFID_KeyTypeLabel.Text = texts(22 + value)
        RFID_OwnerRadioButton.Text = texts(24 + value)
        RFID_DriverRadioButton.Text = texts(26 + value)
        RFID_CanClosePreviousLabel.Text = texts(28 + value)
        RFID_CollectDataLabel.Text = texts(30 + value)
        RFID_AutoEraseLabel.Text = texts(32 + value)
        RFID_IgnoreOwnerCodeLabel.Text = texts(34 + value)
        RFID_FormatButton.Text = texts(36 + value)

        ToolTip1.SetToolTip(RFID_Card_ReadButton, texts(122 + value))
        ToolTip1.SetToolTip(RFID_SaveButton, texts(92 + value))
        ToolTip1.SetToolTip(RFID_EraseButton, texts(94 + value))
        ToolTip1.SetToolTip(RFID_ExportButton, texts(96 + value))
        ToolTip1.SetToolTip(RFID_ImportButton, texts(98 + value))

        ' settings.ini gets a [Language] line and then the clamped value, replacing the earlier
        ' file in the current directory.
        settings = "[Language]" & vbNewLine & CStr(value) & vbNewLine

        saveFile(Directory.GetCurrentDirectory() + "\settings.ini", settings, False)

    End Sub


    ''' <summary>
    ''' The caption is the connection state. When it equals the Connect text for the current
    ''' language, the reader is disconnected and a click connects it; any other caption disconnects.
    ''' </summary>
    Private Sub NFC_RFID_ConnectButton_Click(sender As Object, e As EventArgs) Handles NFC_RFID_ConnectButton.Click

        If NFC_RFID_ConnectButton.Text = texts(68 + languageValue) Then

            Dim ret As UInt16 = rfid.RFID_Adaptor_Connect()
            If ret <> 0 Then

                RFID_GroupBox2.Enabled = False
                MsgBox(texts(100 + languageValue), MsgBoxStyle.Critical)

            Else
                ' Only a successful connect changes the caption and enables RFID_GroupBox2. A
                ' failed one leaves the caption as it was and keeps the group disabled.
                NFC_RFID_ConnectButton.Text = texts(66 + languageValue)
                RFID_DeviceNameLabel2.Text = rfid.Device_Name
                RFID_DeviceVersionLabel2.Text = rfid.Device_Version
                RFID_GroupBox2.Enabled = True
                ' texts 52 and 70 are the same strings ChangeLanguage stores in Connected and
                ' NotConnected, so a later language change keeps this status.
                ToolStripStatusLabel2.Text = texts(52 + languageValue)
            End If
        Else
            Dim ret As UInt16 = rfid.RFID_Adaptor_Disconnect()
            If ret <> 0 Then
                ' A failed disconnect disables the card controls but keeps the Disconnect caption,
                ' so the next click tries to disconnect again.
                RFID_GroupBox2.Enabled = False
                MsgBox(texts(100 + languageValue), MsgBoxStyle.Critical)
            Else
                NFC_RFID_ConnectButton.Text = texts(68 + languageValue)
                RFID_DeviceNameLabel2.Text = "-"
                RFID_DeviceVersionLabel2.Text = "-"
                RFID_GroupBox2.Enabled = False
                ToolStripStatusLabel2.Text = texts(70 + languageValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the card's header synchronously on the UI thread. On failure it shows rfid.Card_Model
    ''' in red and resets every field to a blank driver key. On success it fills the tab from rfid.
    ''' The interface is unlocked before the error message appears.
    ''' </summary>
    Private Sub RFID_Card_ReadButton_Click(sender As Object, e As EventArgs) Handles RFID_Card_ReadButton.Click

        DisableAPI()
        ShowAction(Reading + "...")

        Dim ret As UInt16 = rfid.RFID_Card_Info()

        ' error reading card
        If ret <> 0 Then
            RFID_Card_SerialLabel2.ForeColor = Color.Red
            RFID_Card_SerialLabel2.Text = rfid.Card_Model

            RFID_CompanyNameTextBox.Text = ""
            RFID_OwnerIdTextBox.Text = ""
            RFID_DriverIdTextBox.Text = ""
            RFID_DriverNameTextBox.Text = ""
            RFID_ExtraInfoCheckBox.Checked = False
            RFID_OwnerRadioButton.Checked = False
            RFID_DriverRadioButton.Checked = True
            RFID_CollectDataCheckBox.Checked = False
            RFID_CanClosePreviousCheckBox.Checked = False
            RFID_IgnoreOwnerCodeCheckBox.Checked = False
            RFID_AutoEraseCheckBox.Checked = False

            HideAction()
            EnableAPI()
            MsgBox(texts(102 + languageValue), MsgBoxStyle.Critical)
        Else
            ' card found
            RFID_Card_SerialLabel2.ForeColor = Color.Black
            RFID_Card_SerialLabel2.Text = rfid.Card_Serial & " - " & rfid.Card_Size
            RFID_CompanyNameTextBox.Text = rfid.COMPANY
            RFID_OwnerIdTextBox.Text = rfid.COMPANY_ID
            RFID_DriverIdTextBox.Text = rfid.DRIVER_ID
            RFID_DriverNameTextBox.Text = rfid.FULL_NAME
            ' Extra info is checked only when the card holds a driver name, which in turn enables
            ' the name box.
            RFID_ExtraInfoCheckBox.Checked = False
            If rfid.FULL_NAME.Length > 0 Then
                RFID_ExtraInfoCheckBox.Checked = True
            End If
            RFID_OwnerRadioButton.Checked = rfid.OWNER_KEY
            RFID_DriverRadioButton.Checked = Not rfid.OWNER_KEY
            RFID_CollectDataCheckBox.Checked = rfid.COLLECT_DATA
            RFID_CanClosePreviousCheckBox.Checked = rfid.CAN_CLOSE_PREVIOUS_SHIFT
            RFID_IgnoreOwnerCodeCheckBox.Checked = rfid.IGNORE_OWNER_CODE
            RFID_AutoEraseCheckBox.Checked = rfid.AUTO_ERASE_KEY

            HideAction()
            EnableAPI()

        End If

    End Sub

    ''' <summary>
    ''' Formats the card with the values on the tab. DisableAPI comes before the length check, so
    ''' the early return must unlock the interface again.
    ''' </summary>
    Private Sub RFID_FormatButton_Click(sender As Object, e As EventArgs) Handles RFID_FormatButton.Click

        Dim driver_full_name As String

        DisableAPI()

        driver_full_name = RFID_DriverNameTextBox.Text.Replace(vbCr, "")
        ' The name is measured after carriage returns are removed. For example, a 65-character
        ' name is refused before the card is touched.
        If (driver_full_name.Length > 64) Then
            MsgBox("The driver name is too long. Please enter a smaller driver name.", MsgBoxStyle.Critical)
            EnableAPI()
            Return
        End If
        ShowAction(Erasing + "...")
        ' The info read refreshes the serial and size label; its return value doesn't stop the
        ' format.
        rfid.RFID_Card_Info()

        RFID_Card_SerialLabel2.ForeColor = Color.Black
        RFID_Card_SerialLabel2.Text = rfid.Card_Serial & " - " & rfid.Card_Size


        ' The owner ID is upper-cased, matching the hex characters that its KeyPress filter lets
        ' through in either case.
        Dim result As UInt16 = rfid.RFID_Card_Format(RFID_OwnerIdTextBox.Text.ToUpper(), RFID_CompanyNameTextBox.Text, RFID_DriverIdTextBox.Text, _
            ConfigurationFlags(RFID_CanClosePreviousCheckBox.Checked, RFID_OwnerRadioButton.Checked, RFID_CollectDataCheckBox.Checked, _
                               RFID_ExtraInfoCheckBox.Checked, RFID_IgnoreOwnerCodeCheckBox.Checked, RFID_AutoEraseCheckBox.Checked), _
            driver_full_name)

        HideAction()
        EnableAPI()

        If result <> 0 Then
            MsgBox(texts(118 + languageValue), MsgBoxStyle.Critical)
        Else
            MsgBox(texts(120 + languageValue), MsgBoxStyle.Information)
        End If

    End Sub

    ''' <summary>
    ''' The configuration flag byte of a key or card, built from the boxes of its tab.
    ''' </summary>
    Friend Function ConfigurationFlags(canClosePrevious As Boolean, ownerKey As Boolean, collectData As Boolean, _
                                       extraInfo As Boolean, ignoreOwnerCode As Boolean, autoErase As Boolean) As Byte
        ' CInt(True) is -1, with all bits set, and CInt(False) is 0, so each And keeps one bit.
        ' The bits are 1 close previous shift, 2 owner key, 4 when data is not collected, 8 extra
        ' info, 16 ignore owner code and 32 auto erase. For example, an owner key that collects
        ' data and has extra info gives 2 + 0 + 8 = 10. The largest sum, 63, fits in a Byte.
        Return CByte((CInt(canClosePrevious) And 1) + _
            (CInt(ownerKey) And 2) + _
            (CInt(Not collectData) And 4) + _
            (CInt(extraInfo) And 8) + _
            (CInt(ignoreOwnerCode) And 16) + _
            (CInt(autoErase) And 32))
    End Function

    Private Sub RFID_ExtraInfoCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles RFID_ExtraInfoCheckBox.CheckedChanged
        RFID_DriverNameTextBox.Enabled = RFID_ExtraInfoCheckBox.Checked
    End Sub

    ''' <summary>
    ''' The language of a CSV header, after the Language menu.
    ''' </summary>
    Private Function CsvLanguage() As String
        ' Only languageValue 1 gives Deutsch; any other value gives English.
        Return If(languageValue = 1, "Deutsch", "English")
    End Function

    ''' <summary>
    ''' The GoBD CSV text of a key or card (ComiButton or ComRFID) from where its readNext stands: its
    ''' GoBD_CSV(lang) header, then one line a shift or trip; Nothing when readNext fails (a Byte).
    ''' </summary>
    Private Function GoBD_CSVText(reader As Object, lang As String) As String
        ' Calls on reader are late-bound, so it works with any object that has GoBD_CSV and
        ' readNext. The header and every appended line end with a newline.
        Dim csvData As New StringBuilder(CStr(reader.GoBD_CSV(lang)) & vbNewLine)
        Do
            Dim record As Object = reader.readNext()
            ' Nothing from readNext marks the end of the data. A Byte marks an error, and the
            ' partial text is discarded. Records other than shifts and trips are skipped.
            If record Is Nothing Then Return csvData.ToString
            If TypeOf record Is Byte Then Return Nothing
            If TypeOf record Is ComShift OrElse TypeOf record Is ComTrip Then csvData.Append(record.GoBD_CSV() & vbNewLine)
        Loop
    End Function

#Region "i-Button tab"

    ''' <summary>
    ''' Runs one operation of ibuttonBackgroundWorker with what the i-Button tab holds. A click while an
    ''' operation runs does nothing.
    ''' </summary>
    Private Sub runiButtonOperation(operation As Integer, Optional quick As Boolean = False, Optional filepath As String = "")
        ' The busy check means a second click is ignored rather than queued.
        If ibuttonBackgroundWorker.IsBusy() Then Exit Sub
        Dim bgwInfo As New BackGroundWorkersData()
        ' The order of these items sets the indexes iButtonOperation reads: 0 operation, 1 adapter,
        ' 2 port, 3 key, 4 company ID, 5 company, 6 driver ID, 7 flags, 8 driver name, 9 quick
        ' format, 10 CSV path, 11 CSV header language.
        bgwInfo.data.Add(operation)
        bgwInfo.data.Add(adapterComboBox.Text)
        bgwInfo.data.Add(portTextBox.Text)
        bgwInfo.data.Add(ibuttonComboBox.Text)
        bgwInfo.data.Add(companyIdTextBox.Text.ToUpper())
        bgwInfo.data.Add(companyNameTextBox.Text)
        bgwInfo.data.Add(driverIdTextBox.Text)
        bgwInfo.data.Add(ConfigurationFlags(closePreviousShiftCheckBox.Checked, ownerKeyRadioButton.Checked, collectDataCheckBox.Checked, _
                                            addExtraInfoCheckBox.Checked, IgnoreOwnerCheckBox.Checked, KeyAutoEraseCheckBox.Checked))
        ' Carriage returns are removed from the multiline name so that a line break is stored as a
        ' line feed alone; the card tab and RFID_Card_Erase apply the same rule.
        bgwInfo.data.Add(driverNameTextBox.Text.Replace(vbCr, ""))
        bgwInfo.data.Add(quick)
        bgwInfo.data.Add(filepath)
        ' The language is taken here on the UI thread, so the CSV header uses the language chosen
        ' at click time.
        bgwInfo.data.Add(CsvLanguage())
        ibuttonBackgroundWorker.RunWorkerAsync(bgwInfo)
    End Sub

    ''' <summary>
    ''' The Start report carries the operation code with error 0 and no CSV text, in the same
    ''' five-item shape as the result, so ProgressChanged reads both with the same indexes. The
    ''' Finish report is sent only after iButtonOperation returns on the worker thread.
    ''' </summary>
    Private Sub ibuttonBackgroundWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles ibuttonBackgroundWorker.DoWork
        SyncLock Me
            Dim bgwInfo As BackGroundWorkersData = CType(e.Argument, BackGroundWorkersData)
            ibuttonBackgroundWorker.ReportProgress(1, New BackGroundWorkersData(BackGroundWorkActions.Start, New Object() {bgwInfo.data(0), ib, 0, bgwInfo.data(10), ""}))
            ibuttonBackgroundWorker.ReportProgress(1, New BackGroundWorkersData(BackGroundWorkActions.Finish, iButtonOperation(bgwInfo.data)))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs one operation on ib and returns the record that ibuttonBackgroundWorker_ProgressChanged
    ''' reads: operation code, ib, error byte, CSV file path and CSV text. An exception gives 255.
    ''' </summary>
    Friend Function iButtonOperation(args As List(Of Object)) As Object()
        Dim err As Byte = 0
        Dim csvData As String = Nothing

        Try
            ' Erase keeps the key and the sizes that its read found.
            If args(0) = 3 OrElse args(0) = 4 OrElse args(0) = 6 Then ib.setID(args(3))
            Select Case args(0)
                Case 1
                    err = ib.adapterConnect(args(1), args(2))
                Case 2
                    err = ib.adapterDisconnect()
                Case 3
                    err = ib.ReadParameters()
                Case 4
                    ' Index 9 is True only when the call came from quickFormatButton.
                    If args(9) Then
                        err = ib.QuickFormatKey(args(4), args(5), args(6), args(7), args(8))
                    Else
                        err = ib.FormatKey(args(4), args(5), args(6), args(7), args(8))
                    End If
                Case 5
                    err = ib.ClearAllData()
                Case 6
                    ' ProgressChanged takes only 255 as a failure of this operation.
                    If ib.ReadParameters() = 0 AndAlso ib.readAllData() = 0 Then csvData = GoBD_CSVText(ib, args(11))
                    If csvData Is Nothing Then err = Byte.MaxValue
            End Select
        Catch ex As Exception
            err = Byte.MaxValue
        End Try

        ' If(csvData, "") makes sure ProgressChanged always receives a string for the CSV text.
        Return New Object() {args(0), ib, err, args(10), If(csvData, "")}
    End Function

    Private Sub connectButton_Click(sender As Object, e As EventArgs) Handles connectButton.Click
        ' The caption decides the operation: Disconnect means connected, so the click disconnects;
        ' any other caption connects.
        runiButtonOperation(If(connectButton.Text = Disconnect, 2, 1))
    End Sub

    ''' <summary>
    ''' Reads the key that the user chooses. A click on the box itself comes before the choice.
    ''' </summary>
    Private Sub ibuttonComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ibuttonComboBox.SelectionChangeCommitted
        runiButtonOperation(3)
    End Sub

    Private Sub programButton_Click(sender As Object, e As EventArgs) Handles programButton.Click
        runiButtonOperation(4)
    End Sub

    Private Sub quickFormatButton_Click(sender As Object, e As EventArgs) Handles quickFormatButton.Click
        runiButtonOperation(4, True)
    End Sub

    Private Sub cleariButtonButton_Click(sender As Object, e As EventArgs) Handles cleariButtonButton.Click
        runiButtonOperation(5)
    End Sub

    Private Sub readiButtonButton_Click(sender As Object, e As EventArgs) Handles readiButtonButton.Click
        ' The path is asked for before the worker starts; a cancelled dialog gives "" and nothing
        ' runs.
        Dim filepath As String = askFilePath(New SaveFileDialog(), "csv files (*.csv)|*.csv|All files (*.*)|*.*")
        If filepath <> "" Then runiButtonOperation(6, False, filepath)
    End Sub

    Private Sub SaveBinDataButton_Click(sender As Object, e As EventArgs) Handles SaveBinDataButton.Click
        Dim filepath As String = askFilePath(New SaveFileDialog(), "bin files (*.bin)|*.bin|All files (*.*)|*.*")
        If filepath = "" Then Exit Sub
        ' The export runs synchronously on the UI thread, outside the worker and its lock.
        Dim data As String = ib.exportData()
        ' exportData gives the memory as hex digits, or a short error code.
        If data.Length < 2 * 64 Then
            MsgBox(ReadiButtonError, MsgBoxStyle.Critical)
        Else
            writeToBinFile(data, filepath)
        End If
    End Sub

    Private Sub WriteBinDataButton_Click(sender As Object, e As EventArgs) Handles WriteBinDataButton.Click
        Dim filepath As String = askFilePath(New OpenFileDialog(), "bin files (*.bin)|*.bin|All files (*.*)|*.*")
        If filepath = "" Then Exit Sub
        ' The bytes are read from the file and written straight to the key; importData's 0 means
        ' success.
        If ib.importData(readFromBinFile(filepath)) = 0 Then
            MsgBox(iButtonProgrammedsuccessfully, MsgBoxStyle.Information)
        Else
            MsgBox(ProgramiButtonError, MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub BinToTextButton_Click(sender As Object, e As EventArgs) Handles BinToTextButton.Click
        Dim binpath As String = askFilePath(New OpenFileDialog(), "bin files (*.bin)|*.bin|All files (*.*)|*.*")
        If binpath = "" Then Exit Sub
        Dim text As String = ib.BinToText(readFromBinFile(binpath))
        ' The text is converted before the second dialog, so cancelling it discards the result
        ' without writing a file.
        Dim textpath As String = askFilePath(New SaveFileDialog(), "txt files (*.txt)|*.txt|All files (*.*)|*.*")
        If textpath <> "" Then saveFile(textpath, text, False)
    End Sub

    ''' <summary>
    ''' Asks for a file in a dialog that starts in the current directory and gives it back, "" when the
    ''' dialog is cancelled. The current directory is restored, as settings.ini is written there.
    ''' </summary>
    Private Function askFilePath(dialog As FileDialog, filter As String) As String
        Dim currentDirectory As String = Directory.GetCurrentDirectory()
        dialog.InitialDirectory = currentDirectory
        dialog.Filter = filter
        dialog.FilterIndex = 1
        askFilePath = If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName(), "")
        ' The directory is put back whether the dialog was accepted or cancelled.
        Directory.SetCurrentDirectory(currentDirectory)
    End Function

    Private Sub addExtraInfoCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles addExtraInfoCheckBox.CheckedChanged
        driverNameTextBox.Enabled = addExtraInfoCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Both owner ID boxes share the hex filter; their text is upper-cased only when it is sent to
    ''' the key or card.
    ''' </summary>
    Private Sub companyIdTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles companyIdTextBox.KeyPress, RFID_OwnerIdTextBox.KeyPress
        e.Handled = TrapKeyHEX(CStr(Asc(e.KeyChar)))
    End Sub

#End Region

#Region "NFC/RFID tab"

    ''' <summary>
    ''' The card's shift and trip data as a GoBD CSV text; Nothing when the card can't be read.
    ''' </summary>
    Friend Function RFID_Card_CSV() As String
        ' OrElse skips the shift read when the header read fails. rewind then moves the read
        ' position to the start, because GoBD_CSVText begins wherever readNext stands.
        If rfid.RFID_Card_Info() <> 0 OrElse rfid.RFID_Card_Shift_Data() <> 0 Then Return Nothing
        rfid.rewind()
        Return GoBD_CSVText(rfid, CsvLanguage())
    End Function

    ''' <summary>
    ''' ComRFID has no erase of its own: the card is formatted again with the parameters read from it,
    ''' so its header stays and its shift and trip data are gone.
    ''' </summary>
    Friend Function RFID_Card_Erase() As Integer
        ' A failed info read returns its own code unchanged. The extra-info bit is set from
        ' whether the card holds a name, the same rule the read button uses for its check box.
        Dim ret As Integer = rfid.RFID_Card_Info()
        If ret <> 0 Then Return ret
        Return rfid.RFID_Card_Format(rfid.COMPANY_ID, rfid.COMPANY, rfid.DRIVER_ID, _
            ConfigurationFlags(rfid.CAN_CLOSE_PREVIOUS_SHIFT, rfid.OWNER_KEY, rfid.COLLECT_DATA, rfid.FULL_NAME <> "", _
                               rfid.IGNORE_OWNER_CODE, rfid.AUTO_ERASE_KEY), _
            rfid.FULL_NAME.Replace(vbCr, ""))
    End Function

    ''' <summary>
    ''' Runs a job on the card with the action panel shown and the tabs out of use, then tells its
    ''' outcome: the text at index failed when the job gives non-zero, else the one at succeeded.
    ''' </summary>
    Private Sub RunCardJob(action As String, job As Func(Of Integer), failed As Integer, succeeded As Integer)
        ' The job runs synchronously on the UI thread between these steps. The interface is
        ' unlocked before the message box opens.
        DisableAPI()
        ShowAction(action + "...")
        Dim ret As Integer = job()
        HideAction()
        EnableAPI()

        If ret <> 0 Then
            MsgBox(texts(failed + languageValue), MsgBoxStyle.Critical)
        Else
            MsgBox(texts(succeeded + languageValue), MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub RFID_SaveButton_Click(sender As Object, e As EventArgs) Handles RFID_SaveButton.Click
        Dim filepath As String = askFilePath(New SaveFileDialog(), "csv files (*.csv)|*.csv|All files (*.*)|*.*")
        If filepath = "" Then Exit Sub
        ' The job returns 1 when the card can't be read and otherwise saveFile's result (0, or 255
        ' on a write failure). Any non-zero result shows text 102.
        RunCardJob(Readingdata, Function()
                                    Dim csvData As String = RFID_Card_CSV()
                                    Return If(csvData Is Nothing, 1, saveFile(filepath, csvData, False))
                                End Function, 102, 106)
    End Sub

    Private Sub RFID_EraseButton_Click(sender As Object, e As EventArgs) Handles RFID_EraseButton.Click
        ' RFID_Card_Erase gives the card's own error code or the format result; non-zero shows
        ' text 108, zero shows text 110.
        RunCardJob(Erasing, AddressOf RFID_Card_Erase, 108, 110)
    End Sub

    Private Sub RFID_ExportButton_Click(sender As Object, e As EventArgs) Handles RFID_ExportButton.Click
        Dim filepath As String = askFilePath(New SaveFileDialog(), "bin files (*.bin)|*.bin|All files (*.*)|*.*")
        If filepath = "" Then Exit Sub
        ' Export reads the header first; a failed read or an empty export returns 1 and shows text
        ' 104, and success shows text 112.
        RunCardJob(Reading, Function()
                                If rfid.RFID_Card_Info() <> 0 Then Return 1
                                ' ExportCardData gives "" when the card can't be read.
                                Dim data As String = rfid.ExportCardData()
                                If data = "" Then Return 1
                                writeToBinFile(data, filepath)
                                Return 0
                            End Function, 104, 112)
    End Sub

    Private Sub RFID_ImportButton_Click(sender As Object, e As EventArgs) Handles RFID_ImportButton.Click
        Dim filepath As String = askFilePath(New OpenFileDialog(), "bin files (*.bin)|*.bin|All files (*.*)|*.*")
        If filepath = "" Then Exit Sub
        ' The file is read and written to the card only after the header read succeeds. Here the
        ' failure text (116) comes before the success text (114).
        RunCardJob(Programming, Function() If(rfid.RFID_Card_Info() <> 0, 1, rfid.ImportCardData(readFromBinFile(filepath))), 116, 114)
    End Sub

#End Region

End Class
