''' <summary>
''' Lets the user pick a firmware image file and writes it to a controller through frmCom, reporting
''' progress in a read-only text box. The constructor builds every control in code, and only the
''' text box's size follows the window afterwards. The update button asks for confirmation, checks
''' the file, finds the controller, erases its boot sector unless it is already in boot mode, erases
''' flash and then streams the file's records one acknowledged packet at a time. A reboot follows
''' only if all of that succeeds, and the chosen file name is shared through
''' frmGlobal.firmwareUpdateFileName and read from disk again at upload time.
''' </summary>
Public Class frmLoad

    ''' <summary>
    ''' Stays True until setupWindow has created and placed infoText, so moveForm ignores any resize
    ''' that arrives before then.
    ''' </summary>
    Dim setupFlag As Boolean = True

    Sub New()

        'This call is required by the designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        setupWindow()

    End Sub

    Private Sub setupWindow()

        'necessary for splash screen.
        Me.Text = "Update Firmware"


        Me.MinimizeBox = False
        Me.MaximizeBox = False

        Me.DoubleBuffered = True

        'define controls and menu
        infoText = New System.Windows.Forms.TextBox()
        Me.Controls.Add(infoText)

        With infoText
            .Multiline = True
            .ReadOnly = True
            .ScrollBars = System.Windows.Forms.ScrollBars.Vertical

        End With

        fileNameText = New System.Windows.Forms.TextBox()
        Me.Controls.Add(fileNameText)

        With fileNameText
            .Text = frmGlobal.firmwareUpdateFileName
            .Width = 200
        End With

        loadButton = New System.Windows.Forms.Button()
        Me.Controls.Add(loadButton)

        With loadButton
            .Text = "Update Firmware"
            .AutoSize = True
        End With

        ' The controls are created at run time, so their handlers are attached here rather than
        ' with Handles.
        AddHandler loadButton.Click, AddressOf loadButton_click

        ' The button's state is set once, from the driver flag as it stands when the form is
        ' constructed.
        If frmGlobal.usbDriverLoadedFlag = False Then
            loadButton.Enabled = False
        Else
            loadButton.Enabled = True
        End If

        browseButton = New System.Windows.Forms.Button()
        Me.Controls.Add(browseButton)

        With browseButton
            .Text = "Browse"
            .AutoSize = True

        End With

        AddHandler browseButton.Click, AddressOf browseButton_click

        myOpenFileDialog = New System.Windows.Forms.OpenFileDialog()

        With myOpenFileDialog

        End With


        'position buttons
        With loadButton
            .Location = New Point(10, 10)
        End With

        With browseButton
            .Location = New Point(loadButton.Left, loadButton.Bottom + 10)

        End With

        ' Offset that centres the text box vertically beside the Browse button, e.g. a 23-pixel
        ' button and a 20-pixel box give 1.5, rounded when the Point is built.
        Dim vCenter As Single = (browseButton.Height - fileNameText.Height) / 2

        With fileNameText
            .Location = New Point(browseButton.Right + 10, browseButton.Top + vCenter)

        End With

        With infoText
            .Location = New Point(browseButton.Left, browseButton.Bottom + 10)

        End With


        ' The flag is cleared before the call so this first moveForm sizes infoText now that its
        ' position is known.
        setupFlag = False
        moveForm()


    End Sub

    Private Sub moveForm()


        If setupFlag = False Then

            ' infoText starts at x 10 because browseButton is aligned with loadButton at 10, so
            ' subtracting 20 leaves equal 10-pixel margins on both sides, and a 20-pixel gap is
            ' left below.
            infoText.Width = ClientSize.Width - 20
            infoText.Height = ClientSize.Height - infoText.Top - 20

        End If


    End Sub

    Private Sub browseButton_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Starts the dialog at the current name, and the text box is refreshed even on Cancel,
        ' when the name is unchanged.
        myOpenFileDialog.FileName = frmGlobal.firmwareUpdateFileName
        myOpenFileDialog.Filter = "nxb (*.nxb)|*.nxb| All Files (*.*)|*.*"

        If myOpenFileDialog.ShowDialog() = DialogResult.OK Then
            frmGlobal.firmwareUpdateFileName = myOpenFileDialog.FileName
        End If

        fileNameText.Text = frmGlobal.firmwareUpdateFileName


    End Sub

    Private Sub frmLoad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        frmMain.closeAllWindows()
        Dim myLeft As Integer
        Dim myTop As Integer


        With Me
            ' Setting the client size raises Resize, which makes moveForm stretch infoText to the
            ' new 500 by 600 area.
            .ClientSize = New Point(500, 600)
            ' Centres the form horizontally on frmMain, e.g. Left 100, Width 800 and a 516-pixel
            ' form give 100 + 142 = 242.
            myLeft = frmMain.Left + (frmMain.Width - Me.Width) / 2
            ' frmMain.Height minus its client height is its frame height (title bar and borders),
            ' so the form opens about 50 pixels below frmMain's title bar.
            myTop = frmMain.Top + (frmMain.Height - frmMain.ClientRectangle.Height) + 50
            .Location = New Point(myLeft, myTop)
        End With

    End Sub

    Private Sub frmLoad_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        moveForm()

    End Sub

    Private Sub loadButton_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim myData As Boolean

        Dim retVal As myMsgBoxAnswer = frmMain.myMsgBox("All tuning data will be erased! Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Update?", myMsgBoxType.YesNo)


        If retVal = myMsgBoxAnswer.Yes Then

            ' No second update can start while this one pumps messages.
            loadButton.Enabled = False

            Dim goodFile As Boolean
            Try
                ' Any read failure, including a missing or empty file name, counts as a bad file
                ' instead of raising an error.
                goodFile = checkBinaryFile(My.Computer.FileSystem.ReadAllBytes(frmGlobal.firmwareUpdateFileName))
            Catch ex As Exception
                goodFile = False
            End Try

            ' A blank or whitespace-only name stops here, before the controller is contacted, and
            ' so does a file that can't be read or lacks the signature, before anything is erased.
            If Trim(frmGlobal.firmwareUpdateFileName) = "" Then
                frmMain.myMsgBox("Please select a file?", myMsgBoxType.Ok)
            ElseIf Not goodFile Then
                updateInfoText("Binary File Error", True)
            Else

                frmMain.Cursor = Cursors.WaitCursor

                frmCom.checkForEcu()

                updateInfoText("Start", True)

                ' The flags tested here are read only after checkForEcu has run, and a search is
                ' made only when the controller is neither in boot mode nor already found.
                If frmGlobal.ecuInBootModeFlag = True Then
                    updateInfoText("BootLoad Mode")
                Else
                    If frmGlobal.ecuFoundFlag = False Then
                        updateInfoText("Searching for Controller")
                        frmCom.findTheEcu(True)
                    End If
                End If

                If frmGlobal.ecuFoundFlag = True Then

                    ' Cleared once the controller's tuning data is about to be erased.
                    frmGlobal.dataChangedFlag = False

                    'if uc is not in boot mode then erase the boot sector
                    If frmGlobal.ecuInBootModeFlag = False Then
                        frmCom.eraseBootSector()
                        updateInfoText("Wait")
                        ' DoEvents lets the "Wait" line paint before the 10-unit delay blocks the
                        ' handler.
                        Application.DoEvents()
                        frmMain.Delay(10)
                    End If

                    myData = UpLoadCode()

                    ' Rebooting happens only when UpLoadCode reports that the terminating record
                    ' was reached.
                    If myData = True Then
                        frmCom.reBoot()
                    End If

                End If
            End If
        End If

        ' These two lines run on every path, including a declined confirmation or a failure, so
        ' the cursor and the button always come back.
        frmMain.Cursor = Cursors.Default
        loadButton.Enabled = True


    End Sub

    Private Sub updateInfoText(ByVal tmpstr As String, Optional ByVal clearScreen As Boolean = False)

        ' With clearScreen the box is emptied first, and each message is appended on its own line.
        If clearScreen Then
            infoText.Text = ""
        End If

        infoText.AppendText(tmpstr & vbCrLf)

    End Sub

    ''' <summary>
    ''' Each step runs only if the one before it succeeded, so the first failure ends the chain with
    ''' False; a failing writeFlashSetup adds no message of its own.
    ''' </summary>
    Private Function UpLoadCode() As Boolean

        Dim myData As Boolean = frmCom.eraseFlash()
        If myData Then
            updateInfoText("Erase Flash: OK")
        Else
            updateInfoText("Erase Flash: Error")
        End If
        If myData Then
            myData = frmCom.writeFlashSetup()
        End If
        If myData Then

            myData = ReadBinaryFile()

            If myData = False Then
                updateInfoText(vbCrLf & "Upload Failed! ")
            Else
                updateInfoText(vbCrLf & vbCrLf & "Upload Success!")
            End If

        End If

        Return myData

    End Function

    ''' <summary>
    ''' Records begin at offset 100, each a 6-byte header (16-bit little-endian address, 16-bit word
    ''' count, one more 16-bit field) followed by count × 2 data bytes. Each record is sent whole as
    ''' one packet and must be answered by byte 128. A record with address or count 0 ends the file.
    ''' errorCounter is set to -1 only at that terminator, so the function returns True only when
    ''' every record before it was acknowledged.
    ''' </summary>
    Public Function ReadBinaryFile() As Boolean

        Dim fileAddress, fileLenData, fileLenData2 As Integer
        Dim packetData(100) As Byte
        Dim packetLength As UShort
        Dim myReturn As Boolean
        Dim sentAllFlag As Boolean
        Dim FileName As String
        Dim fi As System.IO.FileInfo
        Dim packetCounter As Byte = 0
        Dim index As Integer
        Dim bytesToRead As Integer
        Dim tmpByte(10) As Byte
        Dim errorCounter As Integer
        Dim writeSuccess As Boolean
        Dim oneByte(0) As Byte

        errorCounter = 0

        FileName = frmGlobal.firmwareUpdateFileName
        fi = New System.IO.FileInfo(FileName)

        'get data into a byte array
        Dim myArray As Byte()
        Try
            Using myBinaryReader = New System.IO.BinaryReader(fi.OpenRead)
                myArray = myBinaryReader.ReadBytes(fi.Length)
            End Using
        Catch ex As Exception
            MsgBox("File Error!" & vbCrLf & vbCrLf & ex.Message)
            ' A 2-element array makes checkBinaryFile fail, so an unreadable file ends up as
            ' "Binary File Error".
            ReDim myArray(1)
            myArray(1) = 0
        End Try

        myReturn = checkBinaryFile(myArray)

        updateInfoText("Sending File")

        'clear usb buffer
        frmCom.flushUsbBuffer()

        If myReturn = True Then

            errorCounter = 0

            'skip to 100 since that is where the text buffer begins (hopefully after the boot loader header)
            index = 100

            sentAllFlag = False

            Do Until sentAllFlag = True

                ' All six header bytes, index through index + 5, must lie inside the file.
                If index + 5 > UBound(myArray) Then
                    updateInfoText(vbCrLf & "Binary File Error")
                    errorCounter = 0
                    Exit Do
                End If

                ' Little-endian, e.g. bytes 0x00 and 0x10 give 0x1000 = 4096.
                fileAddress = myArray(index) + (myArray(index + 1) * 256)

                fileLenData = myArray(index + 2) + (myArray(index + 3) * 256)

                fileLenData2 = myArray(index + 4) + (myArray(index + 5) * 256)

                fileLenData2 = 127

                packetData(0) = myArray(index)
                packetData(1) = myArray(index + 1)
                packetData(2) = myArray(index + 2)
                packetData(3) = myArray(index + 3)
                packetData(4) = myArray(index + 4)
                packetData(5) = myArray(index + 5)

                bytesToRead = (fileLenData * 2) + 6

                ' packetData has upper bound 100, so a count of 44 words (94 bytes, 94 + 5 = 99)
                ' is accepted and 45 words (96 bytes) is rejected; the record must also end inside
                ' the file.
                If bytesToRead + 5 > UBound(packetData) Or index + bytesToRead - 1 > UBound(myArray) Then
                    updateInfoText(vbCrLf & "Binary File Error")
                    errorCounter = 0
                    Exit Do
                End If

                For i As Integer = 0 To (fileLenData * 2) - 1
                    packetData(6 + i) = myArray((i + index + 6))
                Next

                ' index moves past the record before the terminator test, so the terminator's
                ' length is still known for the zero packet below.
                index += bytesToRead

                If fileAddress = 0 Or fileLenData = 0 Then

                    sentAllFlag = True
                    errorCounter = -1

                End If

                If sentAllFlag = False Then

                    ' A dot is added every six packets on top of the dot for each acknowledged
                    ' packet, the first extra one coming at the seventh packet.
                    If packetCounter = 6 Then
                        packetCounter = 0
                        infoText.AppendText(".")
                    End If
                    packetCounter += 1
                    Application.DoEvents()

                    packetLength = bytesToRead
                    frmCom.sendEcuData(packetData, packetLength)

                    writeSuccess = frmCom.getEcuByte(tmpByte)

                    If writeSuccess = False Then
                        updateInfoText("Write Flash: No Response")
                        sentAllFlag = True
                    Else
                        ' Any reply other than 128 (0x80) is shown in hex and stops the upload.
                        If tmpByte(0) <> 128 Then
                            updateInfoText("Write Flash: Error " & Hex(tmpByte(0)))
                            sentAllFlag = True
                            errorCounter = 0
                        Else
                            infoText.AppendText(".")
                        End If

                    End If
                Else

                    'empty the write buffer
                    'it probably doesn't matter if the usb write buffer is not cleared at end of file upload,
                    'since it isn't done for the erase flash or crc check...

                    For i As Integer = 0 To bytesToRead - 1
                        packetData(i) = 0
                    Next
                    ' The zero packet has the terminator record's length, e.g. six bytes when its
                    ' count is 0.
                    frmCom.sendEcuData(packetData, bytesToRead)

                End If
            Loop

            ' On every failure path errorCounter is 0, so the last header parsed is shown to help
            ' locate the problem.
            If errorCounter = 0 Then
                updateInfoText("Address " & Hex(fileAddress))
                updateInfoText("Length " & Hex(fileLenData))
            End If

        Else
            updateInfoText(vbCrLf & "Binary File Error")
            errorCounter = 0
        End If

        Return (errorCounter <> 0)

    End Function

    ''' <summary>
    ''' Needs at least 101 bytes (upper bound 100 or more) and a first three bytes of "P", "E" and a
    ''' space; an empty array has upper bound -1 and fails.
    ''' </summary>
    Public Function checkBinaryFile(ByVal x() As Byte) As Boolean

        checkBinaryFile = False

        If UBound(x) < 100 Then
            checkBinaryFile = False
        Else

            If x(0) = Asc("P") And x(1) = Asc("E") And x(2) = Asc(" ") Then
                checkBinaryFile = True
            Else
                checkBinaryFile = False
            End If


        End If

    End Function

    ''' <summary>
    ''' Keeps the low 8 bits, e.g. &amp;H1234 gives &amp;H34.
    ''' </summary>
    Private Function LowByte(ByVal data As UShort) As Byte
        Return data And 255
    End Function

    ''' <summary>
    ''' Integer division by 256 keeps the high byte, e.g. &amp;H1234 gives &amp;H12.
    ''' </summary>
    Private Function HighByte(ByVal data As UShort) As Byte
        Return data \ &H100
    End Function

End Class
