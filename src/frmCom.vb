''' <summary>
''' Talks to the controller over one FTD2XX_NET USB device handle. OpenUsbPort finds and configures
''' the port, findTheEcu sends a hello and sets the global found, online and boot-mode flags, and
''' the read and write routines then move fixed-length frames between the unit and the engineData
''' and realTimeData structures. Most exchanges go through sendReceiveEcuData, which writes a
''' command and polls until the whole reply is queued, clearing ecuOnline on timeout so callers can
''' test ecuOnline afterwards. Received blocks must start with "P","E" and end with "E","P" (checked
''' by checkSync); block writes are two-step: a command byte, an INPUT_COMMAND_OK byte back, then a
''' frame that starts with SYNC_1, SYNC_2 and ends with "E","P". Every exchange uses the module's
''' two shared 512-byte buffers, so only one exchange may be in progress at a time.
''' </summary>
Module frmCom

#Region "VARIABLES"

    ''' <summary>
    ''' The device handle that every routine here reads and writes through; OpenUsbPort closes it
    ''' before reopening, so each connect starts from a closed handle.
    ''' </summary>
    Public ftDevice As New FTD2XX_NET.FTDI
    Public ftStatus As FTD2XX_NET.FTDI.FT_STATUS
    Public ftList() As FTD2XX_NET.FTDI.FT_DEVICE_INFO_NODE

    ''' <summary>
    ''' Shared reply buffer for every exchange. writeStage, writeExtra and writeConfig also reuse it
    ''' as their outgoing frame, so a reply read just before one of those is overwritten. At 512
    ''' bytes it covers the largest frame used here, 260 bytes.
    ''' </summary>
    Private inputData(511) As Byte
    ''' <summary>
    ''' Shared command buffer. Byte 0 holds the command code; writeDiagnosticMode and
    ''' readDataAcqPage also put frame or page bytes after it.
    ''' </summary>
    Private outputData(511) As Byte
    ''' <summary>
    ''' Location ID passed to OpenByLocation; it stays 0 when no listed device has the expected
    ''' description.
    ''' </summary>
    Public deviceId As Integer
#End Region

    ''' <summary>
    ''' Sends the hello command and reads the 16-byte reply without interpreting it. Only the side
    ''' effects of sendReceiveEcuData remain, such as clearing ecuOnline and showing a message on
    ''' timeout.
    ''' </summary>
    Public Sub checkForEcu()

        outputData(0) = commands.INPUT_COMMAND_HELLO
        sendReceiveEcuData(outputData, 1, inputData, 16)

    End Sub

    ''' <summary>
    ''' Opens the port, exchanges the hello, sets ecuFoundFlag, ecuOnline and ecuInBootModeFlag from
    ''' the reply, then refreshes the status bar. displayMesssageFlag only controls the message
    ''' boxes shown by decodeHello.
    ''' </summary>
    Public Sub findTheEcu(Optional ByVal displayMesssageFlag As Boolean = True)
        Dim ftRet As Boolean = False

        ' Cleared first so that any path that never reaches a good hello leaves the tool marked
        ' not found and offline.
        ecuFoundFlag = False
        ecuOnline = False

        If usbDriverLoadedFlag Then

            ftRet = OpenUsbPort()

            If ftRet Then          'is the usb port open

                ' Set before the hello so that sendReceiveEcuData can clear it again on timeout;
                ' the ecuOnline test below then sees the timeout and skips the reply.
                ecuOnline = True
                outputData(0) = commands.INPUT_COMMAND_HELLO
                sendReceiveEcuData(outputData, 1, inputData, 16)
            Else
                If usbDriverLoadedFlag Then
                    frmMain.myMsgBox("Controller Not Found!", myMsgBoxType.Critical)
                End If
            End If

            If ecuOnline Then
                ' A reply starting "P","E" means a controller answered. Byte 2 gives the mode: "E"
                ' means normal firmware, whose version and build date decodeHello checks. Anything
                ' else means boot mode, where that check is skipped and ecuOnline stays True. If
                ' the first two bytes differ, ecuFoundFlag stays False even though ecuOnline
                ' remains True.
                If inputData(0) = Asc("P") And inputData(1) = Asc("E") Then
                    ecuFoundFlag = True
                    If inputData(2) = Asc("E") Then
                        ecuInBootModeFlag = False
                        decodeHello(inputData, displayMesssageFlag)
                    Else
                        ecuInBootModeFlag = True
                    End If
                End If
            End If
        Else
            ecuOnline = False
        End If
        ' Runs on every path, including when the driver is not loaded, so the status bar always
        ' shows the flags left above.
        frmMain.updateStatusBar()
    End Sub

    ''' <summary>
    ''' Takes the version from bytes 3 to 5 and the build date from bytes 6 to 8 of the 16-byte
    ''' hello reply. The date is stored in buildDate whether or not the version matches.
    ''' </summary>
    Public Sub decodeHello(ByVal data() As Byte, ByVal displayMessageFlag As Boolean)
        Dim strTemp As String

        buildDate(0) = data(6)
        buildDate(1) = data(7)
        buildDate(2) = data(8)

        Debug.Print("Build Date " & CStr(buildDate(0)) & "-" & CStr(buildDate(1)) & "-" & CStr(buildDate(2)))

        ' Only firmware of this program's own version keeps ecuOnline. Any other version leaves
        ' ecuFoundFlag set but takes the tool offline.
        If data(3) = versionMajor And data(4) = versionMinor And data(5) = versionBuild Then
            If displayMessageFlag Then
                frmMain.myMsgBox("Controller Found!", myMsgBoxType.Ok)
            End If
        Else
            If displayMessageFlag Then
                System.Media.SystemSounds.Asterisk.Play()
                strTemp = "Controller Found!" & vbCrLf & vbCrLf
                strTemp = strTemp & "Incorrect Firmware Version!" & vbCrLf & vbCrLf & "Expecting V"
                strTemp = strTemp & versionString
                ' The found version is shown as major.minor.build, with minor and build passed
                ' through padZeros at width 2.
                strTemp = strTemp & vbCrLf & "Found: V" & CStr(data(3)) & "." & padZeros(data(4), 2) & "." & padZeros(data(5), 2)
                frmMain.myMsgBox(strTemp, myMsgBoxType.Ok)
            End If
            ecuOnline = False
        End If
    End Sub

    ''' <summary>
    ''' Enumerates the devices, picks the one with the expected description, opens it by location ID
    ''' and configures it. Each setting step runs only if every earlier step returned FT_OK, and the
    ''' function returns True only when all of them did. When a later step fails, the handle stays
    ''' open with the settings applied so far.
    ''' </summary>
    Public Function OpenUsbPort() As Boolean
        Dim number As UInteger
        Dim i As UInteger

        OpenUsbPort = False

        ' Closing first lets findTheEcu call this again to reconnect from a clean state.
        If ftDevice.IsOpen Then
            ftStatus = ftDevice.Close
        End If

        ftStatus = ftDevice.GetNumberOfDevices(number)

        If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then

            ' ftList is sized to the reported device count before GetDeviceList fills it.
            ReDim ftList(number - 1)

            ftStatus = ftDevice.GetDeviceList(ftList)

            If number <> 0 Then
                deviceId = 0

                For i = 0 To UBound(ftList)

                    Debug.Print(ftList(i).Description)

                    ' When several devices match, the last one in the list wins, because deviceId
                    ' is overwritten on each match.
                    If (ftList(i).Description = "Maximizer 4") Then
                        deviceId = CInt(ftList(i).LocId)
                    End If
                Next
            End If

            ' If no description matched, deviceId is still 0 and location 0 is tried.
            ftStatus = ftDevice.OpenByLocation(CUInt(deviceId))

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ' A 5 ms latency timer keeps short replies from waiting in the chip's buffer
                ' longer than that before the driver sees them.
                ftStatus = ftDevice.SetLatency(5)
            End If

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ' 1000 ms read and write timeouts. saveData raises the read timeout to 10 s for
                ' its slow reply and then sets these values back.
                ftStatus = ftDevice.SetTimeouts(1000, 1000)
            End If

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ' No handshake lines are used; the link relies on the baud rate and the 8-bit,
                ' one-stop-bit, no-parity frame set next.
                ftStatus = ftDevice.SetFlowControl(FTD2XX_NET.FTDI.FT_FLOW_CONTROL.FT_FLOW_NONE, 0, 0)
            End If

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ftStatus = ftDevice.SetBaudRate(115200)
            End If

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ftStatus = ftDevice.SetDataCharacteristics(FTD2XX_NET.FTDI.FT_DATA_BITS.FT_BITS_8, FTD2XX_NET.FTDI.FT_STOP_BITS.FT_STOP_BITS_1, FTD2XX_NET.FTDI.FT_PARITY.FT_PARITY_NONE)
            End If

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                OpenUsbPort = True
            End If
        End If
    End Function


    ''' <summary>
    ''' Writes outDataLength bytes, then waits up to timeOut seconds, about 2 s unless given, for
    ''' inDataLength bytes. inData must hold at least inDataLength bytes.
    ''' </summary>
    Public Function sendReceiveEcuData(ByVal outData() As Byte, ByVal outDataLength As UInteger, ByRef inData() As Byte, ByVal inDataLength As UInteger, Optional ByVal timeOut As Double = 2.0) As Boolean
        Dim numBytesWritten As UInteger
        Dim numBytesRead As UInteger
        Dim ftStatus As FTD2XX_NET.FTDI.FT_STATUS
        Dim tStart As Double
        Dim t As Double
        Dim tOut As Boolean

        ' The result starts as the write status and is forced to False on timeout. The status of
        ' the final Read is not folded in, so True means the command went out and enough bytes
        ' arrived in time.
        sendReceiveEcuData = False
        tOut = False
        ftStatus = ftDevice.Write(outData, outDataLength, numBytesWritten)

        If (ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK) Then
            'successful write
            sendReceiveEcuData = True
        End If

        numBytesRead = 0
        ' DateAndTime.Timer gives seconds since midnight as a Double. With the default 2.0, a wait
        ' started at tStart = 100.5 times out at the first poll that reads above 102.5.
        tStart = DateAndTime.Timer

        'check for receive data OR timeout
        Do While (numBytesRead < (inDataLength) And Not tOut)
            ' The loop ends once the driver's receive queue holds at least inDataLength bytes. It
            ' polls without sleeping or yielding, so the UI does not repaint during the wait.
            ftDevice.GetRxBytesAvailable(numBytesRead)
            t = DateAndTime.Timer
            ' Timer counts seconds since midnight and wraps to zero. A reading under 2 is
            ' therefore treated as a timeout, because a wait started just before midnight would
            ' otherwise never pass tStart + timeOut.
            If t > tStart + timeOut Or t < 2 Then
                tOut = True
            End If
        Loop

        ' A timeout marks the link offline and tells the user. Callers test ecuOnline afterwards
        ' to tell a lost link apart from a reply with bad contents.
        If tOut Then
            'timeout
            sendReceiveEcuData = False
            ecuOnline = False
            frmMain.updateStatusBar()
            frmMain.myMsgBox("Communication Lost!", myMsgBoxType.Critical)
        Else
            ' Reads exactly inDataLength bytes; any extra bytes already queued stay in the driver
            ' buffer for the next read.
            ftStatus = ftDevice.Read(inData, inDataLength, numBytesRead)
        End If
    End Function

    ''' <summary>
    ''' Writes a frame and waits for no reply. It returns False without touching the device when
    ''' usbDriverLoadedFlag is clear. The block writes use it for their second step, after the
    ''' controller has acknowledged the command byte.
    ''' </summary>
    Public Function sendEcuData(ByVal data() As Byte, ByVal length As UInteger) As Boolean

        Dim numBytesWritten As UInteger
        Dim ftStatus As FTD2XX_NET.FTDI.FT_STATUS

        If usbDriverLoadedFlag Then
            sendEcuData = False

            ftStatus = ftDevice.Write(data, length, numBytesWritten)

            If (ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK) Then
                ' Successful write
                sendEcuData = True
            End If
        Else
            sendEcuData = False
        End If
    End Function

    ''' <summary>
    ''' Works like sendEcuData, but first spins on Application.DoEvents while waitForBytesFlag is
    ''' set, so the write is held back while a waitForBytes poll is in progress. Unlike sendEcuData,
    ''' it does not check usbDriverLoadedFlag.
    ''' </summary>
    Public Function sendEcuDataWaitDEL(ByVal data() As Byte, ByVal length As UInteger) As Boolean

        Dim numBytesWritten As UInteger
        Dim ftStatus As FTD2XX_NET.FTDI.FT_STATUS

        sendEcuDataWaitDEL = False

        If waitForBytesFlag Then
            Debug.Print("Wait")
            Do While waitForBytesFlag
                Application.DoEvents()
            Loop
            Debug.Print("Wait End")
        End If

        ftStatus = ftDevice.Write(data, length, numBytesWritten)
        If (ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK) Then
            ' Successful write
            sendEcuDataWaitDEL = True
        End If
    End Function

    ''' <summary>
    ''' Polls the receive queue up to 50 times, with frmMain.DelayMs(1) between polls, and returns
    ''' True as soon as at least length bytes are queued. waitForBytesFlag is raised for the whole
    ''' wait and lowered afterwards on both outcomes; sendEcuDataWaitDEL waits on it.
    ''' </summary>
    Public Function waitForBytes(ByVal length As UInteger) As Boolean
        Dim numBytesAvailable As UInteger
        Dim x As Integer
        Dim flag1 As Boolean

        waitForBytes = False
        flag1 = False
        x = 0
        waitForBytesFlag = True

        Do While Not flag1 And x < 50
            ftDevice.GetRxBytesAvailable(numBytesAvailable)

            If numBytesAvailable >= length Then
                flag1 = True
                waitForBytes = True
            Else
                x = x + 1
                frmMain.DelayMs(1)
            End If
        Loop

        waitForBytesFlag = False
    End Function

    ''' <summary>
    ''' Waits for length bytes with waitForBytes, then reads them into data. It returns True only
    ''' when the read delivered exactly length bytes. data is passed ByVal, but as an array its
    ''' elements are still filled for the caller.
    ''' </summary>
    Public Function getEcuData(ByVal data() As Byte, ByVal length As UInteger) As Boolean
        Dim numBytesRead As UInteger
        Dim ftStatus As FTD2XX_NET.FTDI.FT_STATUS
        Dim live As Boolean

        getEcuData = False

        ' Timer3's earlier state is saved and restored rather than forced back on, so a caller
        ' that had it off keeps it off.
        live = frmMain.Timer3.Enabled         ' don't let the real time timer mess up the data
        frmMain.Timer3.Enabled = False

        getEcuData = waitForBytes(length)

        If getEcuData Then
            ftStatus = ftDevice.Read(data, length, numBytesRead)

            If (numBytesRead = length) Then
                ' Successful read
                getEcuData = True
            Else
                getEcuData = False
                Debug.Print("NumBytesRead " & CStr(numBytesRead) & "  expected " & CStr(length))
            End If
        Else
            Debug.Print("Fail")
        End If
        frmMain.Timer3.Enabled = live
    End Function

    ''' <summary>
    ''' Reads a single byte with no prior wait, so the Read returns when a byte arrives or when the
    ''' read timeout set in OpenUsbPort expires. The result reflects only the driver status.
    ''' </summary>
    Public Function getEcuByte(ByVal data() As Byte) As Boolean

        Dim ftStatus As FTD2XX_NET.FTDI.FT_STATUS

        Dim length, numBytesRead As UInteger

        length = 1
        ftStatus = ftDevice.Read(data, length, numBytesRead)


        If (ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK) Then
            ' Successful read
            getEcuByte = True
        Else
            getEcuByte = False
        End If

    End Function

    ''' <summary>
    ''' Only sent while the unit runs normal firmware. After the erase and a delay, findTheEcu runs
    ''' again so the boot-mode, found and online flags match how the unit now answers.
    ''' </summary>
    Public Sub eraseBootSector()
        If ecuInBootModeFlag = False Then
            outputData(0) = commands.INPUT_COMMAND_ERASE_BOOT_SECTOR
            sendEcuData(outputData, 1)
            frmMain.Delay(20)
            findTheEcu()

        End If
    End Sub

    ''' <summary>
    ''' Sends the reboot command and reads no reply, so ecuOnline and the other flags keep their
    ''' values until findTheEcu runs again.
    ''' </summary>
    Public Sub reBoot()
        outputData(0) = commands.INPUT_COMMAND_REBOOT
        sendEcuData(outputData, 1)
    End Sub

    ''' <summary>
    ''' Sends the erase command, waits with frmMain.Delay(10), then needs one reply byte. Its value
    ''' is not compared, so success means the write went out and one byte arrived within the
    ''' waitForBytes window.
    ''' </summary>
    Public Function eraseFlash() As Boolean
        eraseFlash = False

        outputData(0) = commands.INPUT_COMMAND_ERASE_FLASH

        eraseFlash = sendEcuData(outputData, 1)

        frmMain.Delay(10)

        If eraseFlash Then
            'get response
            eraseFlash = getEcuData(inputData, 1)
        End If
    End Function

    ''' <summary>
    ''' Uses the same send, delay and one-byte-reply handshake as eraseFlash, with the write-setup
    ''' command.
    ''' </summary>
    Public Function writeFlashSetup() As Boolean

        writeFlashSetup = False

        outputData(0) = commands.INPUT_COMMAND_WRITE_FLASH_SETUP

        writeFlashSetup = sendEcuData(outputData, 1)

        frmMain.Delay(10)

        If writeFlashSetup Then
            'get response
            writeFlashSetup = getEcuData(inputData, 1)
        End If
    End Function

    ''' <summary>
    ''' Discards whatever is queued in both directions, so leftover bytes are not taken as the next
    ''' reply.
    ''' </summary>
    Public Sub flushUsbBuffer()
        ftDevice.Purge(FTD2XX_NET.FTDI.FT_PURGE.FT_PURGE_RX)
        ftDevice.Purge(FTD2XX_NET.FTDI.FT_PURGE.FT_PURGE_TX)
    End Sub

    ''' <summary>
    ''' Sends the over-current reset command and waits for a one-byte reply, which is not examined.
    ''' </summary>
    Public Function resetOverCurrent() As Boolean
        resetOverCurrent = False

        outputData(0) = commands.INPUT_COMMAND_RESET_OVER_CURRENT
        sendReceiveEcuData(outputData, 1, inputData, 1)
    End Function

    ''' <summary>
    ''' Fetches one stage's settings (index 0 to 2) as a 124-byte frame and unpacks it into
    ''' engineData.stage(index). The result is offline when the link was down at the start, timeout
    ''' when the exchange cleared ecuOnline, wrongSync when checkSync rejects the frame, and ok
    ''' otherwise.
    ''' </summary>
    Public Function readStage(ByVal index As Byte) As comStatus
        Dim x, k As Integer
        Dim flag1 As Boolean
        Dim i As Integer

        readStage = comStatus.ok

        If ecuOnline Then
            ' Each stage has its own read command. An index outside 0 to 2 sends the stage 1
            ' command after showing a message box.
            Select Case index
                Case 0
                    outputData(0) = commands.INPUT_COMMAND_READ_STAGE_1
                Case 1
                    outputData(0) = commands.INPUT_COMMAND_READ_STAGE_2
                Case 2
                    outputData(0) = commands.INPUT_COMMAND_READ_STAGE_3
                Case Else
                    outputData(0) = commands.INPUT_COMMAND_READ_STAGE_1
                    MsgBox("readStage Error")
            End Select

            flag1 = sendReceiveEcuData(outputData, 1, inputData, 124)

            ' ecuOnline is checked rather than flag1 because sendReceiveEcuData clears it on
            ' timeout.
            If ecuOnline Then
                'check sync

                flag1 = checkSync(124, inputData)

                If Not flag1 Then
                    readStage = comStatus.wrongSync
                Else

                    i = index
                    ' The trailing numbers are payload offsets, i.e. the frame index minus the two
                    ' sync bytes. Byte 7 is a pad and is skipped. Two-byte fields pass the
                    ' lower-index byte first to SignedIntConversion, matching the
                    ' HighByteSI-then-LowbyteSI order that writeStage uses.
                    engineData.stage(i).enable = inputData(2) '0      1
                    engineData.stage(i).armType = inputData(3) '1     1
                    engineData.stage(i).rampType = inputData(4) '2     1
                    engineData.stage(i).firstGearEnable = inputData(5) '3
                    engineData.stage(i).solenoidFreqType = inputData(6) '4
                    engineData.stage(i).digitalOutputPercent = SignedIntConversion(inputData(8), inputData(9)) '6
                    engineData.stage(i).firstGearRpm = SignedIntConversion(inputData(10), inputData(11)) '8
                    engineData.stage(i).firstGearRpmDrop = SignedIntConversion(inputData(12), inputData(13)) '10
                    engineData.stage(i).percentStart = SignedIntConversion(inputData(14), inputData(15)) '12
                    engineData.stage(i).percentEnd = SignedIntConversion(inputData(16), inputData(17)) '14
                    engineData.stage(i).rampStart = SignedIntConversion(inputData(18), inputData(19)) '16
                    engineData.stage(i).rampEnd = SignedIntConversion(inputData(20), inputData(21)) '18
                    engineData.stage(i).closedLoopEnable = inputData(22) '20
                    engineData.stage(i).closedLoopSetPoint = SignedIntConversion(inputData(23), inputData(24)) '21
                    engineData.stage(i).closedLoopGain = inputData(25) '23

                    'percent array
                    k = 26
                    ' Percent values start at frame index 26 and ramp values follow straight
                    ' after, two bytes each; k carries on from one loop to the next. The fixed
                    ' indexes 110 to 112 below assume the two arrays together fill 84 bytes (42
                    ' values), so a change in either array's size must move those indexes, both
                    ' here and in writeStage.
                    For x = 0 To UBound(engineData.stage(i).percentArray)
                        engineData.stage(i).percentArray(x) = SignedIntConversion(inputData(k), inputData(k + 1))
                        k = k + 2
                    Next
                    'ramp array
                    For x = 0 To UBound(engineData.stage(i).rampArray)
                        engineData.stage(i).rampArray(x) = SignedIntConversion(inputData(k), inputData(k + 1))
                        k = k + 2
                    Next

                    'can fit a few more bytes

                    engineData.stage(i).firstGearResetType = inputData(110)

                    ' Bytes 113 to 121 are not read; 122 and 123 hold the closing "E","P" that
                    ' checkSync already checked.
                    engineData.stage(i).timeResetType = inputData(111)
                    engineData.stage(i).rampTimeType = inputData(112)


                End If
            Else
                readStage = comStatus.timeout
            End If
        Else
            readStage = comStatus.offline
        End If
    End Function

    ''' <summary>
    ''' Sends one stage's settings in two steps: the stage's write command, a one-byte reply that
    ''' must equal INPUT_COMMAND_OK, then a 120-byte frame built in inputData. The result is the
    ''' write status of that frame; no acknowledgement of the frame itself is read. dataChangedFlag
    ''' is raised as soon as the link is up, before anything is sent; saveData lowers it after a
    ''' successful save.
    ''' </summary>
    Public Function writeStage(ByVal index As Byte) As Boolean

        Dim x As Integer
        Dim i, ii As Integer

        writeStage = False

        If ecuOnline Then
            dataChangedFlag = True

            Select Case index
                Case 0
                    outputData(0) = commands.INPUT_COMMAND_WRITE_STAGE_1
                Case 1
                    outputData(0) = commands.INPUT_COMMAND_WRITE_STAGE_2
                Case 2
                    outputData(0) = commands.INPUT_COMMAND_WRITE_STAGE_3
                Case Else
                    outputData(0) = commands.INPUT_COMMAND_WRITE_STAGE_1
                    MsgBox("writeStage Error")
            End Select

            writeStage = sendReceiveEcuData(outputData, 1, inputData, 1)

            Debug.Print("writeStage: command " & CStr(index) & " " & CStr(engineData.stage(index).enable))

            If writeStage And inputData(0) = commands.INPUT_COMMAND_OK Then
                i = index
                ' The reply buffer is reused as the outgoing frame: SYNC_1 and SYNC_2 at 0 and 1,
                ' the payload at 2 to 117 in the layout readStage unpacks, then "E","P" at 118 and
                ' 119.
                inputData(0) = commands.INPUT_COMMAND_SYNC_1
                inputData(1) = commands.INPUT_COMMAND_SYNC_2

                inputData(2) = engineData.stage(i).enable
                inputData(3) = engineData.stage(i).armType
                inputData(4) = engineData.stage(i).rampType
                inputData(5) = engineData.stage(i).firstGearEnable
                inputData(6) = engineData.stage(i).solenoidFreqType
                ' Pad byte at the index readStage skips.
                inputData(7) = 0

                inputData(8) = HighByteSI(engineData.stage(i).digitalOutputPercent)
                inputData(9) = LowbyteSI(engineData.stage(i).digitalOutputPercent)
                inputData(10) = HighByteSI(engineData.stage(i).firstGearRpm)
                inputData(11) = LowbyteSI(engineData.stage(i).firstGearRpm)
                inputData(12) = HighByteSI(engineData.stage(i).firstGearRpmDrop)
                inputData(13) = LowbyteSI(engineData.stage(i).firstGearRpmDrop)
                inputData(14) = HighByteSI(engineData.stage(i).percentStart)
                inputData(15) = LowbyteSI(engineData.stage(i).percentStart)
                inputData(16) = HighByteSI(engineData.stage(i).percentEnd)
                inputData(17) = LowbyteSI(engineData.stage(i).percentEnd)
                inputData(18) = HighByteSI(engineData.stage(i).rampStart)
                inputData(19) = LowbyteSI(engineData.stage(i).rampStart)
                inputData(20) = HighByteSI(engineData.stage(i).rampEnd)
                inputData(21) = LowbyteSI(engineData.stage(i).rampEnd)
                inputData(22) = engineData.stage(i).closedLoopEnable
                inputData(23) = HighByteSI(engineData.stage(i).closedLoopSetPoint)
                inputData(24) = LowbyteSI(engineData.stage(i).closedLoopSetPoint)
                inputData(25) = engineData.stage(i).closedLoopGain

                'percent array
                ii = 26
                ' The arrays are packed from index 26 in the same order and width that readStage
                ' reads them, so ii reaches 110 only when they hold 42 values in total.
                For x = 0 To UBound(engineData.stage(i).percentArray)
                    inputData(ii) = HighByteSI(engineData.stage(i).percentArray(x))
                    inputData(ii + 1) = LowbyteSI(engineData.stage(i).percentArray(x))
                    ii = ii + 2
                Next
                'ramp array
                For x = 0 To UBound(engineData.stage(i).rampArray)
                    inputData(ii) = HighByteSI(engineData.stage(i).rampArray(x))
                    inputData(ii + 1) = LowbyteSI(engineData.stage(i).rampArray(x))
                    ii = ii + 2
                Next


                ' The same fixed indexes 110 to 112 that readStage reads; 113 to 117 are sent as
                ' zero.
                inputData(110) = engineData.stage(i).firstGearResetType
                inputData(111) = engineData.stage(i).timeResetType
                inputData(112) = engineData.stage(i).rampTimeType

                inputData(113) = 0
                inputData(114) = 0
                inputData(115) = 0
                inputData(116) = 0
                inputData(117) = 0
                inputData(118) = Asc("E")
                inputData(119) = Asc("P")
                writeStage = sendEcuData(inputData, 120)
            Else
                writeStage = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the five siExtraS values as a 14-byte frame: sync at 0 and 1, five two-byte values at
    ''' 2 to 11, and at 12 and 13 the closing "E","P" that checkSync requires. The status results
    ''' follow the same rules as readStage.
    ''' </summary>
    Public Function readExtra() As comStatus
        Dim flag1 As Boolean

        readExtra = comStatus.ok

        If ecuOnline Then
            outputData(0) = commands.INPUT_COMMAND_READ_EXTRA

            ' The Boolean result is not used; the ecuOnline test below catches a timeout.
            sendReceiveEcuData(outputData, 1, inputData, 14)

            If ecuOnline Then
                'check sync

                flag1 = checkSync(14, inputData)

                If Not flag1 Then
                    readExtra = comStatus.wrongSync
                Else
                    '2 to 14

                    engineData.siExtraS(0) = SignedIntConversion(inputData(2), inputData(3))                '2
                    engineData.siExtraS(1) = SignedIntConversion(inputData(4), inputData(5))                '4
                    engineData.siExtraS(2) = SignedIntConversion(inputData(6), inputData(7))                '6
                    engineData.siExtraS(3) = SignedIntConversion(inputData(8), inputData(9))               '8
                    engineData.siExtraS(4) = SignedIntConversion(inputData(10), inputData(11))               '10
                    'unused 12 and 13
                End If
            Else
                readExtra = comStatus.timeout
            End If

        Else
            readExtra = comStatus.offline
        End If
    End Function

    ''' <summary>
    ''' Uses the same two-step handshake as writeStage to send the five siExtraS values in a 14-byte
    ''' frame, with "E","P" at 12 and 13.
    ''' </summary>
    Public Function writeExtra() As Boolean

        writeExtra = False

        If ecuOnline Then
            dataChangedFlag = True

            outputData(0) = commands.INPUT_COMMAND_WRITE_EXTRA
            writeExtra = sendReceiveEcuData(outputData, 1, inputData, 1)

            If writeExtra And inputData(0) = commands.INPUT_COMMAND_OK Then

                inputData(0) = commands.INPUT_COMMAND_SYNC_1
                inputData(1) = commands.INPUT_COMMAND_SYNC_2

                inputData(2) = HighByteSI(engineData.siExtraS(0))
                inputData(3) = LowbyteSI(engineData.siExtraS(0))
                inputData(4) = HighByteSI(engineData.siExtraS(1))
                inputData(5) = LowbyteSI(engineData.siExtraS(1))
                inputData(6) = HighByteSI(engineData.siExtraS(2))
                inputData(7) = LowbyteSI(engineData.siExtraS(2))
                inputData(8) = HighByteSI(engineData.siExtraS(3))
                inputData(9) = LowbyteSI(engineData.siExtraS(3))
                inputData(10) = HighByteSI(engineData.siExtraS(4))
                inputData(11) = LowbyteSI(engineData.siExtraS(4))

                inputData(12) = Asc("E")
                inputData(13) = Asc("P")

                writeExtra = sendEcuData(inputData, 14)
            Else
                writeExtra = False
            End If
        End If
    End Function


    ''' <summary>
    ''' Uses the same two-step handshake as writeStage for the global configuration. The 80-byte
    ''' frame uses the indexes readConfig unpacks: one-byte enable and unit codes at 2 to 12,
    ''' two-byte values at 13 to 58, the EGT fields at 59 to 70, zero padding at 71 to 77 and
    ''' "E","P" at 78 and 79.
    ''' </summary>
    Public Function writeConfig() As Boolean

        writeConfig = False

        If ecuOnline Then
            dataChangedFlag = True

            outputData(0) = commands.INPUT_COMMAND_WRITE_CONFIG
            writeConfig = sendReceiveEcuData(outputData, 1, inputData, 1)

            If writeConfig And inputData(0) = commands.INPUT_COMMAND_OK Then

                inputData(0) = commands.INPUT_COMMAND_SYNC_1
                inputData(1) = commands.INPUT_COMMAND_SYNC_2
                inputData(2) = engineData.controllerType
                Debug.Print("writeConfig type " & CStr(engineData.controllerType))
                inputData(3) = engineData.rpmEnable
                inputData(4) = engineData.speedEnable
                inputData(5) = engineData.speedUnits
                inputData(6) = engineData.tpsEnable
                inputData(7) = engineData.mapEnable
                inputData(8) = engineData.mapType
                inputData(9) = engineData.mapUnits
                inputData(10) = engineData.lambdaEnable
                inputData(11) = engineData.lambdaUnits
                inputData(12) = engineData.lambdaFuelType
                inputData(13) = HighByteSI(engineData.rpmMin)
                inputData(14) = LowbyteSI(engineData.rpmMin)
                inputData(15) = HighByteSI(engineData.rpmMax)
                inputData(16) = LowbyteSI(engineData.rpmMax)
                inputData(17) = HighByteSI(engineData.rpmTimeOut)
                inputData(18) = LowbyteSI(engineData.rpmTimeOut)
                inputData(19) = HighByteSI(engineData.rpmMult)
                inputData(20) = LowbyteSI(engineData.rpmMult)
                inputData(21) = HighByteSI(engineData.speedPulsesPerMile)
                inputData(22) = LowbyteSI(engineData.speedPulsesPerMile)
                inputData(23) = HighByteSI(engineData.speedMin)
                inputData(24) = LowbyteSI(engineData.speedMin)
                inputData(25) = HighByteSI(engineData.speedMax)
                inputData(26) = LowbyteSI(engineData.speedMax)
                inputData(27) = HighByteSI(engineData.speedTimeOut)
                inputData(28) = LowbyteSI(engineData.speedTimeOut)
                inputData(29) = HighByteSI(engineData.tpsOpenVoltage)
                inputData(30) = LowbyteSI(engineData.tpsOpenVoltage)
                inputData(31) = HighByteSI(engineData.tpsClosedVoltage)
                inputData(32) = LowbyteSI(engineData.tpsClosedVoltage)
                inputData(33) = HighByteSI(engineData.tpsTimeOut)
                inputData(34) = LowbyteSI(engineData.tpsTimeOut)
                inputData(35) = HighByteSI(engineData.tpsArmPercent)
                inputData(36) = LowbyteSI(engineData.tpsArmPercent)
                inputData(37) = HighByteSI(engineData.mapCalLow)
                inputData(38) = LowbyteSI(engineData.mapCalLow)
                inputData(39) = HighByteSI(engineData.mapCalHigh)
                inputData(40) = LowbyteSI(engineData.mapCalHigh)
                inputData(41) = HighByteSI(engineData.mapRangeLow)
                inputData(42) = LowbyteSI(engineData.mapRangeLow)
                inputData(43) = HighByteSI(engineData.mapRangeHigh)
                inputData(44) = LowbyteSI(engineData.mapRangeHigh)
                inputData(45) = HighByteSI(engineData.mapTimeOut)
                inputData(46) = LowbyteSI(engineData.mapTimeOut)
                inputData(47) = HighByteSI(engineData.lambdaCal_5V)
                inputData(48) = LowbyteSI(engineData.lambdaCal_5V)
                inputData(49) = HighByteSI(engineData.lambdaCal_0V)
                inputData(50) = LowbyteSI(engineData.lambdaCal_0V)
                inputData(51) = HighByteSI(engineData.lambdaRangeLow)
                inputData(52) = LowbyteSI(engineData.lambdaRangeLow)
                inputData(53) = HighByteSI(engineData.lambdaRangeHigh)
                inputData(54) = LowbyteSI(engineData.lambdaRangeHigh)
                inputData(55) = HighByteSI(engineData.lambdaTimeOut)
                inputData(56) = LowbyteSI(engineData.lambdaTimeOut)
                inputData(57) = HighByteSI(engineData.lambdaStochRatio)
                inputData(58) = LowbyteSI(engineData.lambdaStochRatio)
                inputData(59) = engineData.useEgtSensorFlag
                inputData(60) = engineData.egtUnits
                inputData(61) = HighByteSI(engineData.egtCal_5V)
                inputData(62) = LowbyteSI(engineData.egtCal_5V)
                inputData(63) = HighByteSI(engineData.egtCal_0V)
                inputData(64) = LowbyteSI(engineData.egtCal_0V)
                inputData(65) = HighByteSI(engineData.egtRangeHigh)
                inputData(66) = LowbyteSI(engineData.egtRangeHigh)
                inputData(67) = HighByteSI(engineData.egtRangeLow)
                inputData(68) = LowbyteSI(engineData.egtRangeLow)
                inputData(69) = HighByteSI(engineData.egtTimeOut)
                inputData(70) = LowbyteSI(engineData.egtTimeOut)

                inputData(71) = 0
                inputData(72) = 0
                inputData(73) = 0
                inputData(74) = 0
                inputData(75) = 0
                inputData(76) = 0
                inputData(77) = 0
                inputData(78) = Asc("E")
                inputData(79) = Asc("P")

                writeConfig = sendEcuData(inputData, 80)
            Else
                writeConfig = False
            End If
        End If
    End Function

    ''' <summary>
    ''' num is the frame length, so the closing pair sits at num - 2 and num - 1; for example, num =
    ''' 80 checks bytes 0, 1, 78 and 79. data must hold at least num bytes. A failed check shows its
    ''' own message box, so callers only set their status.
    ''' </summary>
    Private Function checkSync(ByVal num As Integer, ByVal data() As Byte) As Boolean
        If data(0) = Asc("P") And data(1) = Asc("E") And data(num - 2) = Asc("E") And data(num - 1) = Asc("P") Then
            checkSync = True
        Else
            frmMain.myMsgBox("Invalid Sync:", myMsgBoxType.Critical)
            checkSync = False
        End If
    End Function

    ''' <summary>
    ''' Polls the live values as a 64-byte frame. The result is True only when the exchange finished
    ''' in time and checkSync passed, and only then does calRealTimeData convert the raw values. It
    ''' returns False without sending anything when offline.
    ''' </summary>
    Public Function readRealTime() As Boolean

        readRealTime = False

        If ecuOnline Then

            outputData(0) = commands.INPUT_COMMAND_READ_REALTIME

            readRealTime = sendReceiveEcuData(outputData, 1, inputData, 64)
            If readRealTime Then
                readRealTime = checkSync(64, inputData)

                realTimeData.rpm.raw = unSignedIntConversion(inputData(2), inputData(3))                                'frequency HZ
                realTimeData.tps.raw = SignedIntConversion(inputData(4), inputData(5))                                  'percent
                realTimeData.map.raw = SignedIntConversion(inputData(6), inputData(7))
                realTimeData.speed.raw = unSignedIntConversion(inputData(8), inputData(9))                                'mph*10
                realTimeData.lambda.raw = SignedIntConversion(inputData(10), inputData(11))
                realTimeData.solenoidPercent(0).raw = SignedIntConversion(inputData(12), inputData(13))
                ' Channel 2 is given channel 0's percent; no separate field is read for it.
                realTimeData.solenoidPercent(2).raw = realTimeData.solenoidPercent(0).raw
                realTimeData.solenoidOverCurrentCounter(0) = inputData(14)
                realTimeData.solenoidStatus(0) = inputData(15)

                realTimeData.solenoidPercent(1).raw = SignedIntConversion(inputData(16), inputData(17))
                realTimeData.solenoidOverCurrentCounter(1) = inputData(18)
                realTimeData.solenoidStatus(1) = inputData(19)
                realTimeData.solenoidStatus(2) = inputData(20)

                ' Bytes 21 to 26 carry the sensor inputs in controller units, which
                ' ecuUnitsToVolts converts to volts.
                realTimeData.tps.volts = ecuUnitsToVolts(SignedIntConversion(inputData(21), inputData(22)))
                realTimeData.map.volts = ecuUnitsToVolts(SignedIntConversion(inputData(23), inputData(24)))
                realTimeData.lambda.volts = ecuUnitsToVolts(SignedIntConversion(inputData(25), inputData(26)))

                realTimeData.map.validFlag = inputData(27)        'true or false
                realTimeData.tps.validFlag = inputData(28)
                realTimeData.lambda.validFlag = inputData(29)
                realTimeData.rpm.validFlag = inputData(30)
                realTimeData.speed.validFlag = inputData(31)

                realTimeData.batteryVoltage.raw = SignedIntConversion(inputData(32), inputData(33))
                ' Divided by 64 to drop the six fraction bits, so a combined value of 1600 becomes
                ' 25; calRealTimeData copies the result as is.
                realTimeData.systemTemperature.raw = unSignedIntConversion(inputData(34), inputData(35)) / 64  '.2 sign 7 int bits.6 fraction
                ' Times arrive in hundredths, so 1234 becomes 12.34. Channel 2's time is at bytes
                ' 42 and 43, after the speed counter at 40 and 41.
                realTimeData.solenoidTime(0) = unSignedIntConversion(inputData(36), inputData(37)) / 100
                realTimeData.solenoidTime(1) = unSignedIntConversion(inputData(38), inputData(39)) / 100
                realTimeData.solenoidTime(2) = unSignedIntConversion(inputData(42), inputData(43)) / 100
                realTimeData.speedCounter = unSignedIntConversion(inputData(40), inputData(41))

                realTimeData.solenoidValue(0) = SignedIntConversion(inputData(44), inputData(45))
                realTimeData.solenoidValue(1) = SignedIntConversion(inputData(46), inputData(47))
                realTimeData.solenoidValue(2) = SignedIntConversion(inputData(48), inputData(49))

                realTimeData.systemLockOut = inputData(50)
                realTimeData.dataAcqEvent = inputData(51)

                ' EGT volts arrive in hundredths, so 250 becomes 2.5. The temperature at bytes 55
                ' and 56 is converted separately by ecuUnitsToTemperature.
                realTimeData.egt.volts = SignedIntConversion(inputData(52), inputData(53)) / 100
                realTimeData.egt.validFlag = inputData(54)
                realTimeData.egt.cal = ecuUnitsToTemperature(SignedIntConversion(inputData(55), inputData(56)))

            End If
        End If

        If readRealTime Then
            calRealTimeData()
        End If
    End Function

    ''' <summary>
    ''' Turns the raw values just read into display values for the three solenoid channels and the
    ''' sensors. Each channel's status byte sets its arm, first-gear, over-current and
    ''' digital-output states.
    ''' </summary>
    Private Sub calRealTimeData()
        Dim x As Byte
        Dim i As Integer

        For i = 0 To 2
            realTimeData.solenoidPercent(i).cal = ecuUnitsToPercent(CShort(realTimeData.solenoidPercent(i).raw))

            ' Bits are tested with And on the status byte, so any nonzero masked result counts as
            ' set.
            If realTimeData.solenoidStatus(i) And ARM_BIT Then
                realTimeData.solenoidArm(i).cal = 1
            Else
                realTimeData.solenoidArm(i).cal = 0
            End If
            If realTimeData.solenoidStatus(i) And FIRST_GEAR_BIT Then
                realTimeData.solenoidGear(i).cal = 1
            Else
                realTimeData.solenoidGear(i).cal = 0
            End If
            If realTimeData.solenoidStatus(i) And OVER_CURRENT_BIT Then
                realTimeData.solenoidPercent(i).errorFlag = True
            Else
                realTimeData.solenoidPercent(i).errorFlag = False
            End If

            If realTimeData.solenoidStatus(i) And DIGITAL_OUTPUT_BIT Then
                x = 1
            Else
                x = 0
            End If

            ' solenoidDigitalOut is rewritten, and frmData.updateDigital called, only when the bit
            ' changes, so a steady output does not refresh the form on every poll.
            If (x <> realTimeData.solenoidDigitalOut(i)) Then           'toggle
                realTimeData.solenoidDigitalOut(i) = x
                If frmData.Visible Then
                    frmData.updateDigital()
                End If
            End If
        Next

        realTimeData.tps.cal = ecuUnitsToPercent(CShort(realTimeData.tps.raw))

        ' The conversion uses the mapType and mapUnits currently held in engineData.
        realTimeData.map.cal = ecuUnitsToPressure(CShort(realTimeData.map.raw), engineData.mapType, engineData.mapUnits)

        realTimeData.rpm.cal = realTimeData.rpm.raw

        ' Speed arrives in tenths, so 655 gives 65.5.
        realTimeData.speed.cal = realTimeData.speed.raw / 10
        realTimeData.lambda.cal = ecuUnitsToLambda(CShort(realTimeData.lambda.raw), False)
        ' The raw value was divided by 64 when the frame was read.
        realTimeData.systemTemperature.cal = realTimeData.systemTemperature.raw
        ' Battery voltage arrives in hundredths, so 1380 gives 13.8.
        realTimeData.batteryVoltage.cal = realTimeData.batteryVoltage.raw / 100
    End Sub


    ''' <summary>
    ''' Reads the 80-byte configuration frame into engineData, from the same indexes that
    ''' writeConfig fills. The status results follow the same rules as readStage.
    ''' </summary>
    Public Function readConfig() As comStatus
        Dim flag1 As Boolean

        readConfig = comStatus.ok

        If ecuOnline Then
            outputData(0) = commands.INPUT_COMMAND_READ_CONFIG

            ' The Boolean result is not used; a timeout shows up as ecuOnline being cleared.
            sendReceiveEcuData(outputData, 1, inputData, 80)

            If ecuOnline Then
                'check sync

                flag1 = checkSync(80, inputData)

                If Not flag1 Then
                    readConfig = comStatus.wrongSync
                Else

                    engineData.controllerType = inputData(2) ' 0
                    Debug.Print("readConfig type " & CStr(engineData.controllerType))
                    engineData.rpmEnable = inputData(3)               '1
                    engineData.speedEnable = inputData(4)
                    engineData.speedUnits = inputData(5)
                    engineData.tpsEnable = inputData(6)
                    engineData.mapEnable = inputData(7)               '5
                    engineData.mapType = inputData(8) 'defunk loc 19              '6
                    engineData.mapUnits = inputData(9)
                    engineData.lambdaEnable = inputData(10)
                    engineData.lambdaUnits = inputData(11) 'defunk loc 18
                    engineData.lambdaFuelType = inputData(12)
                    engineData.rpmMin = SignedIntConversion(inputData(13), inputData(14))
                    engineData.rpmMax = SignedIntConversion(inputData(15), inputData(16))
                    engineData.rpmTimeOut = SignedIntConversion(inputData(17), inputData(18))
                    engineData.rpmMult = SignedIntConversion(inputData(19), inputData(20))
                    engineData.speedPulsesPerMile = SignedIntConversion(inputData(21), inputData(22))
                    engineData.speedMin = SignedIntConversion(inputData(23), inputData(24))
                    engineData.speedMax = SignedIntConversion(inputData(25), inputData(26))
                    engineData.speedTimeOut = SignedIntConversion(inputData(27), inputData(28))
                    engineData.tpsOpenVoltage = SignedIntConversion(inputData(29), inputData(30))
                    engineData.tpsClosedVoltage = SignedIntConversion(inputData(31), inputData(32))
                    engineData.tpsTimeOut = SignedIntConversion(inputData(33), inputData(34))
                    engineData.tpsArmPercent = SignedIntConversion(inputData(35), inputData(36))
                    engineData.mapCalLow = SignedIntConversion(inputData(37), inputData(38))
                    engineData.mapCalHigh = SignedIntConversion(inputData(39), inputData(40))
                    engineData.mapRangeLow = SignedIntConversion(inputData(41), inputData(42))
                    engineData.mapRangeHigh = SignedIntConversion(inputData(43), inputData(44))
                    engineData.mapTimeOut = SignedIntConversion(inputData(45), inputData(46))
                    engineData.lambdaCal_5V = SignedIntConversion(inputData(47), inputData(48))
                    engineData.lambdaCal_0V = SignedIntConversion(inputData(49), inputData(50))
                    engineData.lambdaRangeLow = SignedIntConversion(inputData(51), inputData(52))
                    engineData.lambdaRangeHigh = SignedIntConversion(inputData(53), inputData(54))
                    engineData.lambdaTimeOut = SignedIntConversion(inputData(55), inputData(56))
                    engineData.lambdaStochRatio = SignedIntConversion(inputData(57), inputData(58))
                    engineData.useEgtSensorFlag = inputData(59)
                    engineData.egtUnits = inputData(60)
                    engineData.egtCal_5V = SignedIntConversion(inputData(61), inputData(62))
                    engineData.egtCal_0V = SignedIntConversion(inputData(63), inputData(64))
                    engineData.egtRangeHigh = SignedIntConversion(inputData(65), inputData(66))
                    engineData.egtRangeLow = SignedIntConversion(inputData(67), inputData(68))
                    engineData.egtTimeOut = SignedIntConversion(inputData(69), inputData(70))
                End If

            Else
                readConfig = comStatus.timeout
            End If
        Else
            readConfig = comStatus.offline
        End If
    End Function

    ''' <summary>
    ''' Asks the controller to save its data and reads a 6-byte reply: sync at 0 and 1, a count at 2
    ''' and 3 that is shown to the user, and the closing sync at 4 and 5. dataChangedFlag is cleared
    ''' only on ok. The wait cursor set here is reset on every path, including offline.
    ''' </summary>
    Public Function saveData() As comStatus
        Dim flag1 As Boolean
        Dim temp As UShort

        saveData = comStatus.ok

        If ecuOnline = True Then

            frmMain.Cursor = Cursors.WaitCursor
            ' The read timeout and the wait for the reply are raised to 10 s while the unit writes
            ' its memory. The read timeout is restored to 1 s right after, whatever the outcome.
            ftStatus = ftDevice.SetTimeouts(10000, 1000)
            outputData(0) = commands.INPUT_COMMAND_SAVE_DATA
            ' The 10.0 s wait passed here matches the raised driver read timeout.
            sendReceiveEcuData(outputData, 1, inputData, 6, 10.0)

            ftStatus = ftDevice.SetTimeouts(1000, 1000)
            If ecuOnline Then

                'check sync

                flag1 = checkSync(6, inputData)

                If Not flag1 Then
                    saveData = comStatus.wrongSync
                Else
                    temp = unSignedIntConversion(inputData(2), inputData(3))
                    frmMain.myMsgBox("Data Saved: " & CStr(temp), myMsgBoxType.Ok)
                End If
            Else
                saveData = comStatus.timeout
                frmMain.myMsgBox("Data Save Timeout!", myMsgBoxType.Critical)
                ' On timeout, this message is shown in addition to the Communication Lost box from
                ' sendReceiveEcuData.
                ecuOnline = False
            End If
            If saveData = comStatus.ok Then
                dataChangedFlag = False
            End If
        Else
            saveData = comStatus.offline
        End If
        frmMain.Cursor = Cursors.Default
    End Function

    ''' <summary>
    ''' Two-step like writeStage, but the 7-byte frame (SYNC_1, SYNC_2, command, state1, state2,
    ''' "E", "P") is built in outputData. There is no ecuOnline check, so the exchange is attempted
    ''' even while offline.
    ''' </summary>
    Public Function writeDiagnosticMode(ByVal command As Byte, ByVal state1 As Byte, ByVal state2 As Byte) As Boolean
        writeDiagnosticMode = False
        outputData(0) = commands.INPUT_COMMAND_DIAGNOSTIC_MODE

        writeDiagnosticMode = sendReceiveEcuData(outputData, 1, inputData, 1)

        If writeDiagnosticMode And inputData(0) = commands.INPUT_COMMAND_OK Then

            outputData(0) = commands.INPUT_COMMAND_SYNC_1
            outputData(1) = commands.INPUT_COMMAND_SYNC_2
            outputData(2) = command
            outputData(3) = state1
            outputData(4) = state2
            outputData(5) = Asc("E")
            outputData(6) = Asc("P")

            writeDiagnosticMode = sendEcuData(outputData, 7)
        Else
            writeDiagnosticMode = False
        End If
    End Function

    ''' <summary>
    ''' Reads the 256-byte directory in a 260-byte frame with two sync bytes at each end.
    ''' dataAcqDirectory is changed only when both the exchange and checkSync succeed.
    ''' </summary>
    Public Function readDataAcqDirectory() As Boolean
        Dim x As Integer

        readDataAcqDirectory = False

        If ecuOnline Then
            outputData(0) = commands.INPUT_COMMAND_READ_DATA_ACQ_DIRECTORY

            readDataAcqDirectory = sendReceiveEcuData(outputData, 1, inputData, 260)

            If readDataAcqDirectory Then
                readDataAcqDirectory = checkSync(260, inputData)

                If readDataAcqDirectory Then

                    ' Frame indexes 2 to 257 map to directory entries 0 to 255.
                    For x = 0 To 255
                        dataAcqDirectory(x) = inputData(x + 2)
                    Next
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Takes three steps: the page command, a one-byte reply that must equal INPUT_COMMAND_OK, then
    ''' the two page-number bytes, which get a 260-byte reply laid out like the directory.
    ''' dataAcqPage is changed only when every step and checkSync succeed.
    ''' </summary>
    Public Function readDataAcqPage(ByVal page As UShort) As Boolean
        Dim x As Integer

        readDataAcqPage = False

        If ecuOnline Then

            outputData(0) = commands.INPUT_COMMAND_READ_DATA_ACQ_PAGE

            readDataAcqPage = sendReceiveEcuData(outputData, 1, inputData, 1)

            If readDataAcqPage And inputData(0) = commands.INPUT_COMMAND_OK Then
                ' Only outputData(0) and (1) are sent in this step, so older bytes further on in
                ' the buffer do not matter.
                outputData(0) = HighByteUI(page)
                outputData(1) = LowByteUI(page)
                readDataAcqPage = sendReceiveEcuData(outputData, 2, inputData, 260)
            Else
                readDataAcqPage = False
            End If        'ready

            If readDataAcqPage Then
                readDataAcqPage = checkSync(260, inputData)

                If readDataAcqPage Then

                    ' 256 data bytes start at frame index 2; indexes 258 and 259 hold the closing
                    ' "E","P".
                    For x = 0 To 255
                        dataAcqPage(x) = inputData(x + 2)
                    Next
                End If
            End If
        End If        'online
    End Function
End Module
