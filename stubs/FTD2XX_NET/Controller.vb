' Stand-in for the two-stage nitrous controller behind the FTDI link. It answers the commands that
' telletra sends and keeps its state in the files of one folder, the unit:
'   memory.bin    config (76 bytes), stages 1 to 3 (116 bytes each), extra (10 bytes): the payloads
'                 of the write frames, stored by the save command
'   readings.bin  the 64-byte live readings frame as sent, read again at every poll
'   datalog.bin   the 256-byte log directory, then 256-byte pages
'   flash.bin     the flash image that a firmware update writes, each record at its address
' The folder is TELLETRA_UNIT_DIR, or the working directory when it is not set; while it does not
' exist, the controller is unplugged.
Namespace FTD2XX_NET
    Friend Class Controller

        Private Const COMMAND_OK As Byte = &H5A
        Private Const CONFIG_SIZE As Integer = 76
        Private Const STAGE_SIZE As Integer = 116
        Private Const EXTRA_SIZE As Integer = 10
        Private Const EXTRA_OFFSET As Integer = CONFIG_SIZE + 3 * STAGE_SIZE
        Private Const MEMORY_SIZE As Integer = EXTRA_OFFSET + EXTRA_SIZE
        Private Const PAGE_SIZE As Integer = 256

        Private Shared current As Controller

        Public ReadOnly Reply As New Queue(Of Byte)
        Private ReadOnly folder As String
        Private ReadOnly memory(MEMORY_SIZE - 1) As Byte
        Private ReadOnly incoming As New List(Of Byte)
        ' What the next bytes are: a command, or the frame, page number or flash record it awaits.
        Private awaitedLength As Integer
        Private awaitedHandler As Action(Of Byte())
        Private bootMode As Boolean
        Private diagnosticStates(1) As Byte

        ''' <summary>
        ''' One unit for each folder: reopening the port finds the same unit, with what it was sent.
        ''' </summary>
        Public Shared Function Attach() As Controller
            Dim unitFolder As String = Controller.UnitFolder()
            If current Is Nothing OrElse current.folder <> unitFolder Then current = New Controller(unitFolder)
            Return current
        End Function

        Public Shared Function UnitFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("TELLETRA_UNIT_DIR")
            If String.IsNullOrEmpty(folder) Then folder = Directory.GetCurrentDirectory()
            Return folder
        End Function

        Private Sub New(ByVal unitFolder As String)
            folder = unitFolder
            Dim saved() As Byte = ReadUnitFile("memory.bin")
            Array.Copy(saved, memory, Math.Min(saved.Length, MEMORY_SIZE))
            Await(1, AddressOf HandleCommand)
        End Sub

        Private Function ReadUnitFile(ByVal name As String) As Byte()
            Dim fileName As String = Path.Combine(folder, name)
            If File.Exists(fileName) Then Return File.ReadAllBytes(fileName)
            Return New Byte() {}
        End Function

        ''' <summary>
        ''' Takes the bytes the program wrote and handles each command or frame once it is whole.
        ''' </summary>
        Public Sub Receive(ByVal data() As Byte, ByVal length As Integer)
            incoming.AddRange(data.Take(length))
            Do While incoming.Count >= awaitedLength
                Dim message() As Byte = incoming.GetRange(0, awaitedLength).ToArray()
                incoming.RemoveRange(0, awaitedLength)
                Dim handler As Action(Of Byte()) = awaitedHandler
                Await(1, AddressOf HandleCommand)
                handler(message)
            Loop
        End Sub

        Private Sub Await(ByVal length As Integer, ByVal handler As Action(Of Byte()))
            awaitedLength = length
            awaitedHandler = handler
        End Sub

        Private Sub Answer(ByVal ParamArray data() As Byte)
            For Each b As Byte In data
                Reply.Enqueue(b)
            Next
        End Sub

        ''' <summary>
        ''' Sends "P","E", the payload, filler up to the frame length, then "E","P".
        ''' </summary>
        Private Sub AnswerFrame(ByVal frameLength As Integer, ByVal payload() As Byte)
            Dim frame(frameLength - 1) As Byte
            frame(0) = Asc("P")
            frame(1) = Asc("E")
            Array.Copy(payload, 0, frame, 2, payload.Length)
            frame(frameLength - 2) = Asc("E")
            frame(frameLength - 1) = Asc("P")
            Answer(frame)
        End Sub

        Private Function MemoryPart(ByVal offset As Integer, ByVal length As Integer) As Byte()
            Return memory.Skip(offset).Take(length).ToArray()
        End Function

        ''' <summary>
        ''' Acknowledges a write command, then keeps the payload of the frame that follows.
        ''' </summary>
        Private Sub AwaitFrame(ByVal frameLength As Integer, ByVal offset As Integer, ByVal length As Integer)
            Answer(COMMAND_OK)
            Await(frameLength, Sub(frame) Array.Copy(frame, 2, memory, offset, length))
        End Sub

        Private Sub HandleCommand(ByVal message() As Byte)
            Dim command As Byte = message(0)
            Select Case command
                Case &H68
                    ' Version 1.10.0, built 1-8-26.
                    Dim hello(15) As Byte
                    hello(0) = Asc("P")
                    hello(1) = Asc("E")
                    hello(2) = If(bootMode, Asc("B"), Asc("E"))
                    hello(3) = 1
                    hello(4) = 10
                    hello(6) = 1
                    hello(7) = 8
                    hello(8) = 26
                    Answer(hello)
                Case &HD
                    AnswerFrame(80, MemoryPart(0, CONFIG_SIZE))
                Case &HE
                    AwaitFrame(80, 0, CONFIG_SIZE)
                Case &H14, &H16, &H18
                    AnswerFrame(124, MemoryPart(StageOffset(command), STAGE_SIZE))
                Case &H15, &H17, &H19
                    AwaitFrame(120, StageOffset(command), STAGE_SIZE)
                Case &H1A
                    AnswerFrame(14, MemoryPart(EXTRA_OFFSET, EXTRA_SIZE))
                Case &H1B
                    AwaitFrame(14, EXTRA_OFFSET, EXTRA_SIZE)
                Case &HB
                    File.WriteAllBytes(Path.Combine(folder, "memory.bin"), memory)
                    AnswerFrame(6, New Byte() {CByte(MEMORY_SIZE \ 256), CByte(MEMORY_SIZE Mod 256)})
                Case &HA
                    Answer(Readings())
                Case 30
                    ClearOverCurrent()
                    Answer(COMMAND_OK)
                Case 31
                    Answer(COMMAND_OK)
                    Await(7, AddressOf SetDiagnosticMode)
                Case 40
                    AnswerFrame(260, LogBlock(0))
                Case 41
                    Answer(COMMAND_OK)
                    Await(2, Sub(page) AnswerFrame(260, LogBlock(1 + page(0) * 256 + page(1))))
                Case Asc("B")
                    bootMode = True
                Case Asc("e")
                    Answer(COMMAND_OK)
                Case Asc("w")
                    Answer(COMMAND_OK)
                    AwaitFlashRecord()
                Case Asc("R")
                    bootMode = False
            End Select
        End Sub

        Private Function StageOffset(ByVal command As Byte) As Integer
            Return CONFIG_SIZE + ((command - &H14) \ 2) * STAGE_SIZE
        End Function

        ''' <summary>
        ''' The readings frame (sync and zeros when the unit has no readings file), with the output
        ''' bit set for each solenoid that diagnostic mode holds on.
        ''' </summary>
        Private Function Readings() As Byte()
            Dim frame(63) As Byte
            Dim saved() As Byte = ReadUnitFile("readings.bin")
            If saved.Length > 0 Then
                Array.Copy(saved, frame, Math.Min(saved.Length, 64))
            Else
                frame(0) = Asc("P")
                frame(1) = Asc("E")
                frame(62) = Asc("E")
                frame(63) = Asc("P")
            End If
            For i As Integer = 0 To 1
                If diagnosticStates(i) <> 0 Then frame(15 + 4 * i) = frame(15 + 4 * i) Or CByte(1)
            Next
            Return frame
        End Function

        ''' <summary>
        ''' Zeroes the two over-current counters (bytes 14 and 18) in the readings file, the unit's
        ''' live state, so that counts written after the reset show again.
        ''' </summary>
        Private Sub ClearOverCurrent()
            Dim saved() As Byte = ReadUnitFile("readings.bin")
            If saved.Length < 19 Then Return
            saved(14) = 0
            saved(18) = 0
            File.WriteAllBytes(Path.Combine(folder, "readings.bin"), saved)
        End Sub

        ''' <summary>
        ''' Command 0 leaves diagnostic mode; any other sets the two solenoid states.
        ''' </summary>
        Private Sub SetDiagnosticMode(ByVal frame() As Byte)
            If frame(2) = 0 Then
                Array.Clear(diagnosticStates, 0, 2)
            Else
                diagnosticStates(0) = frame(3)
                diagnosticStates(1) = frame(4)
            End If
        End Sub

        ''' <summary>
        ''' Block 0 is the directory and block n is page n - 1; what lies past the file's end reads
        ''' as erased memory.
        ''' </summary>
        Private Function LogBlock(ByVal block As Integer) As Byte()
            Return ReadUnitFile("datalog.bin").Skip(block * PAGE_SIZE).Concat(Enumerable.Repeat(CByte(255), PAGE_SIZE)).Take(PAGE_SIZE).ToArray()
        End Function

        ''' <summary>
        ''' A record is a header of three little-endian words (address, length in words, a third)
        ''' and 2 × length data bytes, answered with 128 once written. A zero address or length
        ''' marks the end record, which ends the upload unanswered.
        ''' </summary>
        Private Sub AwaitFlashRecord()
            Await(6, Sub(header)
                         Dim address As Integer = header(0) + header(1) * 256
                         Dim words As Integer = header(2) + header(3) * 256
                         If words = 0 Then Return
                         Await(2 * words, Sub(data)
                                              If address = 0 Then Return
                                              WriteFlash(address, data)
                                              Answer(128)
                                              AwaitFlashRecord()
                                          End Sub)
                     End Sub)
        End Sub

        Private Sub WriteFlash(ByVal address As Integer, ByVal data() As Byte)
            Using image As New FileStream(Path.Combine(folder, "flash.bin"), FileMode.OpenOrCreate)
                image.Position = address
                image.Write(data, 0, data.Length)
            End Using
        End Sub
    End Class
End Namespace
