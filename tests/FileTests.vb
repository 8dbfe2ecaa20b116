''' <summary>
''' Checks the .nxd tune file through File &gt; Save and File &gt; Open, offline and online. The
''' Save As and Open dialogs take the file name from among the answers given to Answering, and the
''' returned list holds each dialog title and message in order. Online, opening asks whether to send
''' the file to the controller. A file with a wrong first or last byte is refused with Data Error!,
''' and the first refusal also leaves the program offline.
''' </summary>
Public Class FileTests

    <Fact>
    Public Sub ASavedFileOpensBackTheSameAndHoldsTheDefaults()
        Ui.Run(Sub()
                   ' The unit folder is never created, so the simulated FTDI lists no device and
                   ' the program runs offline.
                   Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")
                   engineData.rpmMax = 4321
                   engineData.stage(2).percentArray(7) = 77
                   Dim tune As String = Path.Combine(NewFolder(), "tune.nxd")

                   Assert.Equal({"Save As", "Data saved to: " & vbCrLf & "tune.nxd"}, Answering(Sub() Menu("File", "Save").PerformClick(), tune, "Ok"))
                   engineData.rpmMax = 1
                   engineData.stage(2).percentArray(7) = 1
                   Assert.Equal({"Open"}, Answering(Sub() Menu("File", "Open").PerformClick(), tune))

                   Assert.Equal(4321, engineData.rpmMax)
                   Assert.Equal(77, engineData.stage(2).percentArray(7))
                   ' The EGT block ends 258 bytes before the end: the timeout and the lower limit
                   ' (100 °F in tenths) are its last two values.
                   Dim saved() As Byte = File.ReadAllBytes(tune)
                   Assert.Equal(20, BitConverter.ToInt16(saved, saved.Length - 260))
                   Assert.Equal(1000, BitConverter.ToInt16(saved, saved.Length - 262))
               End Sub)
    End Sub

    <Fact>
    Public Sub OpeningOnlineOffersToSendTheFileAndRefusesABadTagOrTrailer()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   Start(unit, "Yes", "Ok")
                   engineData.rpmMax = 5555
                   Dim tune As String = Path.Combine(NewFolder(), "tune.nxd")
                   Answering(Sub() Menu("File", "Save").PerformClick(), tune, "Ok")
                   engineData.rpmMax = 1

                   Assert.Equal({"Open", "Send Data to the Controller?"}, Answering(Sub() Menu("File", "Open").PerformClick(), tune, "Yes"))
                   ' The marker 1 makes 5555 after readConfig show that the file reached the
                   ' controller.
                   engineData.rpmMax = 1
                   Assert.Equal(comStatus.ok, readConfig())
                   Assert.Equal(5555, engineData.rpmMax)

                   ' A file whose stage has an unknown ramp type reaches the controller only when sent.
                   engineData.stage(0).rampType = 9
                   engineData.stage(0).percentArray(3) = 333
                   Dim badRamp As String = Path.Combine(NewFolder(), "ramp.nxd")
                   Answering(Sub() Menu("File", "Save").PerformClick(), badRamp, "Ok")
                   Start(unit, "Yes", "Ok")
                   ' Answering No keeps this file out of the controller, so after the next Start
                   ' the stage shows what the unit holds, not 333.
                   Answering(Sub() Menu("File", "Open").PerformClick(), badRamp, "No")
                   Start(unit, "Yes", "Ok")
                   Assert.NotEqual(333, engineData.stage(0).percentArray(3))

                   Dim saved() As Byte = File.ReadAllBytes(tune)
                   saved(saved.Length - 1) = 0
                   File.WriteAllBytes(tune, saved)
                   Assert.Equal({"Open", "Data Error!"}, Answering(Sub() Menu("File", "Open").PerformClick(), tune, "Ok"))
                   Assert.Equal("Offline", Status()(0).Text.Trim())

                   ' The refused file left the program offline, so the controller is found again
                   ' before the next open.
                   Start(unit, "Yes", "Ok")
                   ' &HAA goes back as the trailer, so the "X" tag is the only wrong byte left.
                   saved(saved.Length - 1) = &HAA
                   saved(0) = Asc("X")
                   File.WriteAllBytes(tune, saved)
                   Assert.Equal({"Open", "Data Error!"}, Answering(Sub() Menu("File", "Open").PerformClick(), tune, "Ok"))
               End Sub)
    End Sub

End Class
