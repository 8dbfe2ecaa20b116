''' <summary>
''' Covers the service windows that talk to the controller: solenoid diagnostics, the firmware
''' update and the data-acquisition download. Each test works on a unit folder and checks what the
''' simulated controller does with its files, reading readings.bin and datalog.bin and writing
''' flash.bin, as well as realTimeData and the prompts shown. Answering takes either answer strings
''' or an Action(Of Form) run on the window that opens, which lets the test press its buttons and
''' read its fields. FirmwareFile and Update build the input and drive Help &gt; Update Firmware.
''' </summary>
Public Class ServiceTests

    <Fact>
    Public Sub DiagnosticsFireEachSolenoidWhileHeldAboveTwoThousandRpm()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   ' 3 × 256 + 232 = 1000 rpm in bytes 2 and 3, under the 2000 the buttons need.
                   Readings(unit, 2, 3, 3, 232)
                   Start(unit, "Yes", "Ok")
                   Dim outputs As New List(Of String)

                   Answering(Sub() Menu("Controller", "Solenoid Diagnostics").PerformClick(),
                             New Action(Of Form)(Sub(window)
                                                     Dim diagnostics As frmDiagnostics = CType(window, frmDiagnostics)
                                                     WaitFor(Function() realTimeData.rpm.cal = 1000)
                                                     outputs.Add("1000 rpm: " & diagnostics.Button1.Enabled & " " & diagnostics.Button2.Enabled)
                                                     ' 11 × 256 + 184 = 3000 rpm, which enables the
                                                     ' buttons.
                                                     Readings(unit, 2, 11, 3, 184)
                                                     WaitFor(Function() diagnostics.Button1.Enabled)
                                                     For Each button As Button In {diagnostics.Button1, diagnostics.Button2}
                                                         Raise(button, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
                                                         ' The outputs change only with a later poll, because
                                                         ' the controller sets bit 0 of readings byte 15 for
                                                         ' solenoid 1 and byte 19 for solenoid 2 while the
                                                         ' state sent with command 31 is nonzero.
                                                         WaitFor(Function() realTimeData.solenoidDigitalOut.Contains(1))
                                                         outputs.Add(String.Join(" ", realTimeData.solenoidDigitalOut.Take(2)))
                                                         Raise(button, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
                                                         WaitFor(Function() Not realTimeData.solenoidDigitalOut.Contains(1))
                                                         outputs.Add(String.Join(" ", realTimeData.solenoidDigitalOut.Take(2)))
                                                     Next
                                                     ' Key 2 pressed and released while key 1 is held leaves solenoid 1 to key 1.
                                                     Raise(diagnostics.Button1, "OnKeyDown", New KeyEventArgs(Keys.D1))
                                                     Raise(diagnostics.Button1, "OnKeyDown", New KeyEventArgs(Keys.D2))
                                                     Raise(diagnostics.Button1, "OnKeyUp", New KeyEventArgs(Keys.D2))
                                                     WaitFor(Function() realTimeData.solenoidDigitalOut.Contains(1))
                                                     outputs.Add(String.Join(" ", realTimeData.solenoidDigitalOut.Take(2)))
                                                     Raise(diagnostics.Button1, "OnKeyUp", New KeyEventArgs(Keys.D1))
                                                     WaitFor(Function() Not realTimeData.solenoidDigitalOut.Contains(1))
                                                     outputs.Add(String.Join(" ", realTimeData.solenoidDigitalOut.Take(2)))
                                                     Press(diagnostics, "Exit")
                                                 End Sub))

                   Assert.Equal({"1000 rpm: False False", "1 0", "0 0", "0 1", "0 0", "1 0", "0 0"}, outputs)
               End Sub)
    End Sub

    ''' <summary>
    ''' A firmware file: the "PE " signature, records from offset 100, and an end record last.
    ''' </summary>
    Private Shared Function FirmwareFile(ByVal signature As String) As String
        Dim firmware As New List(Of Byte)(Text.Encoding.ASCII.GetBytes(signature))
        ' New Byte(n) has n + 1 elements, so 100 - count zeros pad the file to 100 bytes; with "PE
        ' " that is 97.
        firmware.AddRange(New Byte(99 - firmware.Count) {})
        ' Header words are little-endian: &H0, &H2 is address &H200 and 2, 0 is two words, so four
        ' data bytes follow.
        firmware.AddRange({&H0, &H2, 2, 0, 0, 0, &H11, &H22, &H33, &H44})
        firmware.AddRange({&H10, &H2, 1, 0, 0, 0, &H55, &H66})
        ' Six zero bytes give a length of 0, which ends the controller's upload without an answer.
        firmware.AddRange(New Byte(5) {})
        Dim fileName As String = Path.Combine(NewFolder(), "update.nxb")
        File.WriteAllBytes(fileName, firmware.ToArray())
        Return fileName
    End Function

    ''' <summary>
    ''' Help > Update Firmware with the file chosen through Browse; returns what the window told.
    ''' </summary>
    Private Shared Function Update(ByVal firmware As String) As String
        Dim info As String = Nothing
        Answering(Sub() Menu("Help", "Update Firmware").PerformClick(),
                  New Action(Of Form)(Sub(load)
                                          Press(load, "Browse")
                                          Press(load, "Update Firmware")
                                          info = Controls(Of TextBox)(load).First(Function(box) box.Multiline).Text
                                          load.Close()
                                      End Sub), firmware, "Yes")
        Return info
    End Function

    <Fact>
    Public Sub AFirmwareFileReachesTheFlashAndTheControllerReboots()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   Start(unit, "Yes", "Ok")

                   Assert.Contains("Upload Success!", Update(FirmwareFile("PE ")))

                   Dim flash() As Byte = File.ReadAllBytes(Path.Combine(unit, "flash.bin"))
                   ' Each record's data lands in flash.bin at its header address, because the
                   ' controller writes at that offset.
                   Assert.Equal(New Byte() {&H11, &H22, &H33, &H44}, flash.Skip(&H200).Take(4))
                   Assert.Equal(New Byte() {&H55, &H66}, flash.Skip(&H210).Take(2))
                   ' The controller leaves boot mode only on the R command, so a normal hello here
                   ' shows that the update ended with it.
                   findTheEcu(False)
                   Assert.True(ecuOnline)
                   Assert.False(ecuInBootModeFlag)
               End Sub)
    End Sub

    <Fact>
    Public Sub AFileWithoutTheSignatureSendsNothing()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   Start(unit, "Yes", "Ok")

                   Assert.Contains("Binary File Error", Update(FirmwareFile("XE ")))

                   ' The controller creates flash.bin on its first record, so the file's absence
                   ' shows that no record was sent.
                   Assert.False(File.Exists(Path.Combine(unit, "flash.bin")))
                   Answering(Sub() findTheEcu(False))
                   Assert.False(ecuInBootModeFlag)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheLastLoggedRunAndTheRunBeforeItAreWrittenAsCsv()
        Ui.Run(Sub()
                   ' Page 0 is erased; runs of 8 and 16 data sets fill pages 1 to 7, each a start page
                   ' of 85s, its data pages and an end page of 170s; page 8 starts the next run, and the
                   ' directory points at the erased page 9.
                   Dim log As New List(Of Byte)({0, 9})
                   log.AddRange(Enumerable.Repeat(CByte(255), 254 + 256))
                   For Each dataSets As Integer In {8, 16}
                       ' 8 sets of 32 bytes fill one page and 16 fill two, so the runs take pages
                       ' 1 to 3 and 4 to 7.
                       log.AddRange(Enumerable.Repeat(CByte(85), 256))
                       For dataSet As Integer = 0 To dataSets - 1
                           ' Each set comes 375 ticks (1 ms) after the one before, and runs at 100 rpm more.
                           Dim ticks As Integer = 1000 + 375 * dataSet
                           Dim record(31) As Byte
                           ' Ticks and rpm are stored high byte first: set 15 has 1000 + 5625 =
                           ' 6625 ticks, bytes 25 and 225, and 1500 rpm, bytes 5 and 220.
                           record(0) = CByte(ticks \ 256)
                           record(1) = CByte(ticks Mod 256)
                           record(3) = CByte(100 * dataSet Mod 256)
                           record(2) = CByte(100 * dataSet \ 256)
                           log.AddRange(record)
                       Next
                       log.AddRange(Enumerable.Repeat(CByte(170), 256))
                   Next
                   log.AddRange(Enumerable.Repeat(CByte(85), 256))
                   Dim unit As String = DefaultUnit()
                   File.WriteAllBytes(Path.Combine(unit, "datalog.bin"), log.ToArray())
                   Start(unit, "Yes", "Ok")
                   Menu("Help", "Data Acquisition").PerformClick()
                   Dim runs As New List(Of String())

                   For Each button As Button In {Forms.frmDataAcq.Button1, Forms.frmDataAcq.Button2}
                       Dim csv As String = Path.Combine(NewFolder(), "run.csv")
                       Assert.Equal({"Save As", "File Transfer Success!"}, Answering(Sub() button.PerformClick(), csv, "Ok"))
                       runs.Add(File.ReadAllLines(csv))
                   Next

                   ' The first button gives the last run, 16 sets and a header line, and the
                   ' second gives the run before, 8 sets and a header.
                   Assert.Equal({17, 9}, runs.Select(Function(lines) lines.Length))
                   ' A directory pointing at a page that isn't erased finds no run, and no file is offered.
                   log(1) = 8
                   File.WriteAllBytes(Path.Combine(unit, "datalog.bin"), log.ToArray())
                   Assert.Empty(Answering(Sub() Forms.frmDataAcq.Button1.PerformClick()))
                   Dim lastRun() As String = runs(0)
                   Assert.StartsWith("Time,Rpm,Speed,", lastRun(0))
                   Assert.Equal(18, lastRun(1).Split(","c).Length)
                   ' Time counts from the run's first set: set i comes 375 × i ticks later, which
                   ' is i ms, so the column runs 0.000, 0.001 and so on beside 100 × i rpm.
                   Assert.Equal(Enumerable.Range(0, 16).Select(Function(i) (i / 1000).ToString("0.000") & "," & 100 * i),
                                lastRun.Skip(1).Select(Function(line) String.Join(",", line.Split(","c).Take(2))))
               End Sub)
    End Sub

End Class
