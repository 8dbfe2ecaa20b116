''' <summary>
''' Drives the program against a simulated controller in a unit folder and checks the prompts, the
''' status bar and the values that reach engineData. Start and Answering hand their answers to the
''' message boxes in turn and return the texts shown, so each list asserted checks which prompts
''' came and in what order. A value set to a marker such as 1 lets a later assert tell whether a
''' read from the controller happened. Values that come with the polled readings are awaited with
''' WaitFor.
''' </summary>
Public Class ControllerTests

    <Fact>
    Public Sub FindingTheControllerReadsConfigStagesAndExtra()
        Ui.Run(Sub()
                   ' These values are expected back after Start, so they must come from the unit's
                   ' stored blocks.
                   Dim unit As String = DefaultUnit(Sub()
                                                        engineData.rpmMax = 7777
                                                        engineData.stage(1).rampArray(20) = 6543
                                                        engineData.siExtraS(4) = -12
                                                    End Sub)

                   Assert.Equal({"Search for the controller?", "Controller Found!"}, Start(unit, "Yes", "Ok"))
                   Assert.Equal("Online", Status()(0).Text.Trim())
                   Assert.Equal(7777, engineData.rpmMax)
                   Assert.Equal(6543, engineData.stage(1).rampArray(20))
                   Assert.Equal(-12, engineData.siExtraS(4))

                   engineData.rpmMax = 1
                   Assert.Equal({"Search for the controller?"}, Answering(Sub() Menu("Controller", "Find Controller").PerformClick(), "No"))
                   Assert.Equal(1, engineData.rpmMax)
                   Assert.Equal({"Controller Found!"}, Answering(Sub() Tool("Find The Controller").PerformClick(), "Ok"))
                   Assert.Equal(7777, engineData.rpmMax)
               End Sub)
    End Sub

    <Fact>
    Public Sub AWrongFirmwareVersionLeavesTheProgramOffline()
        Ui.Run(Sub()
                   Start(DefaultUnit(), "Yes", "Ok")
                   ' This hello differs from the simulated controller's own only in byte 4, 9 in
                   ' place of 10, so the version reads 1.9.0, shown as V1.09.00.
                   Dim hello() As Byte = {Asc("P"), Asc("E"), Asc("E"), 1, 9, 0, 1, 8, 26, 0, 0, 0, 0, 0, 0, 0}

                   Dim shown As List(Of String) = Answering(Sub() decodeHello(hello, True), "Ok")

                   Assert.Contains("Incorrect Firmware Version!", shown.Single())
                   Assert.Contains("Found: V1.09.00", shown.Single())
                   Assert.False(ecuOnline)
               End Sub)
    End Sub

    <Fact>
    Public Sub AControllerInBootModeIsReportedAndNothingIsRead()
        Ui.Run(Sub()
                   Start(DefaultUnit(), "Yes", "Ok")
                   eraseBootSector()
                   engineData.rpmMax = 1

                   ' In boot mode the controller's hello carries "B" in byte 2, and the marker
                   ' left in rpmMax shows that no config was read.
                   Assert.Equal({"Controller found, but in Bootload mode!"}, Answering(Sub() Tool("Find The Controller").PerformClick(), "Ok"))
                   Assert.Equal("Boot Load Mode", Status()(0).Text.Trim())
                   Assert.Equal(1, engineData.rpmMax)
               End Sub)
    End Sub

    <Fact>
    Public Sub LiveReadingsShowInTheStatusBarAndTheDataWindowUntilALockout()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit(Sub() engineData.rpmEnable = 1)
                   ' 3000 RPM, solenoid 1 over current, 12.34 V, data acquisition running.
                   Readings(unit, 2, 11, 3, 184, 14, 2, 32, 4, 33, 210, 51, 3)
                   ' The readings give 11 × 256 + 184 = 3000 from bytes 2 and 3, and 4 × 256 + 210
                   ' = 1234 from bytes 32 and 33, the 12.34 V shown as 12.3.
                   Start(unit, "Yes", "Ok")
                   Menu("Display", "Data Window").PerformClick()

                   Assert.True(WaitFor(Function() Status()(3).Text = "Battery Voltage 12.3"))
                   Assert.Equal("Solenoid #1 Over Current  - (click to clear)", Status()(1).Text)
                   Assert.Equal(" Data Acquisition: Running ", Status()(2).Text)
                   Dim grid As DataGridView = Controls(Of DataGridView)(Forms.frmData).First()
                   ' Calling Equals on the expected string keeps a cell whose Value is still
                   ' Nothing from throwing; it gives False until a poll fills it.
                   Assert.True(WaitFor(Function() "3000 ".Equals(grid(1, 0).Value)))
                   Assert.Equal("RPM", grid(0, 0).Value)

                   ' Byte 50 set to 1 brings the lockout; its message box comes up while WaitFor
                   ' is polling, so it is answered inside Answering.
                   Readings(unit, 50, 1)
                   Assert.Equal({"System LockOut due to solenoid on time!" & vbCrLf & "Please cycle the power."},
                                Answering(Sub() WaitFor(Function() Not ecuOnline), "Ok"))
                   Assert.Equal("Offline", Status()(0).Text.Trim())
                   Assert.False(Forms.frmData.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub ClickingTheOverCurrentLabelResetsTheCountersUntilTheNextOverCurrent()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   ' Byte 18 is the second of the two over-current counters that the controller's
                   ' command 30 zeroes, hence the label for solenoid #2.
                   Readings(unit, 18, 3)
                   Start(unit, "Yes", "Ok")
                   Assert.True(WaitFor(Function() Status()(1).Visible))
                   Assert.Equal("Solenoid #2 Over Current  - (click to clear)", Status()(1).Text)

                   Status()(1).PerformClick()

                   Assert.True(WaitFor(Function() Not Status()(1).Visible))
                   Assert.Equal(0, realTimeData.solenoidOverCurrentCounter(1))
                   Readings(unit, 14, 1)
                   Assert.True(WaitFor(Function() Status()(1).Visible))
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedSettingsStayInTheControllerOverARestartAndExitOffersToSave()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   Start(unit, "Yes", "Ok")
                   engineData.rpmMax = 8888
                   com.writeConfig()

                   ' The save answers with the controller's memory size, 76 + 3 × 116 + 10 = 434,
                   ' sent as the bytes 1 and 178.
                   Assert.Equal({"Data Saved: 434"}, Answering(Sub() Tool("Save Data").PerformClick(), "Ok"))

                   unit = PowerCycled(unit)
                   Start(unit, "Yes", "Ok")
                   Assert.Equal(8888, engineData.rpmMax)

                   engineData.rpmMax = 9999
                   com.writeConfig()
                   Assert.Equal({"Controller data has changed! Save it?", "Data Saved: 434"}, Answering(AddressOf CloseMain, "Yes", "Ok"))
                   Start(PowerCycled(unit), "Yes", "Ok")
                   Assert.Equal(9999, engineData.rpmMax)
               End Sub)
    End Sub

End Class
