''' <summary>
''' Checks how the program starts and what it carries from one start to the next, each test running
''' on the program's thread through Ui.Run. Start is pointed at a unit folder that is never created,
''' so no controller answers, and the replies "Yes" and "Ok" take the search prompt and the
''' not-found message in that order. Later tests close the main window with CloseMain and show it
''' again to see the layout read back from the config file, or write a config header by hand and
''' call ReadConfigFile directly.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartOpensTheMainWindowOfflineWithoutAController()
        Ui.Run(Sub()
                   ' Started from another folder than its own, the program still finds its driver.
                   Dim folder As String = Directory.GetCurrentDirectory()
                   Directory.SetCurrentDirectory(NewFolder())
                   ' The "unplugged" path is only combined, never created, so the search fails and
                   ' both replies are used.
                   Dim shown = Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")
                   Directory.SetCurrentDirectory(folder)

                   Assert.Equal({"Search for the controller?", "Controller Not Found!"}, shown)
                   Assert.Equal({"File", "Controller", "Tuning/Configuration", "Display", "Help"},
                                Controls(Of MenuStrip)(Main).First().Items.Cast(Of ToolStripItem)().Select(Function(item) item.Text.Replace("&", "")))
                   Assert.Equal("Offline", Status()(0).Text.Trim())
                   ' Without a controller these two Help entries stay hidden.
                   Assert.False(Menu("Help", "Data Acquisition").Visible)
                   Assert.False(Menu("Help", "Extra").Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheAboutBox()
        Ui.Run(Sub()
                   Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")
                   Dim about As String = Nothing

                   Answering(Sub() Menu("Help", "About").PerformClick(),
                             New Action(Of Form)(Sub(window)
                                                     about = String.Join(" ", Controls(Of Label)(window).Select(Function(label) label.Text))
                                                     Press(window, "Ok")
                                                 End Sub))

                   ' The label texts are joined with one space, so the expected string is the
                   ' name, a blank line and the version.
                   Assert.Equal("Maximizer 4" & vbCrLf & vbCrLf & "Version 1.10.00", about)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheWindowLayoutIsRestoredAtTheNextStart()
        Ui.Run(Sub()
                   Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")
                   Main.Left = 77
                   Menu("Tuning/Configuration", "Input Config").PerformClick()

                   CloseMain()
                   ' Clearing the in-memory layout means the asserted position and open window can
                   ' only come from what closing saved.
                   ReDim saveWindow(NUMBER_OF_WINDOWS)
                   Answering(Sub() Main.Show(), "Yes", "Ok")

                   Assert.Equal(77, Main.Left)
                   Assert.True(Forms.frmConfig.Visible)
                   Assert.False(Forms.frmData.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub AConfigFileWithAnotherHeaderIsIgnoredAndACutOneResetsTheLayout()
        Ui.Run(Sub()
                   Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")
                   Dim configFile As String = iniDirectory & "\" & CFG_FILE_NAME
                   Dim writeHeader = Sub(minor As Integer)
                                         Using w As New BinaryWriter(File.Create(configFile))
                                             ' Nine Integers are written and nothing after them,
                                             ' so only the second value differs between the two
                                             ' files.
                                             For Each value As Integer In {1, minor, 0, 1, 0, 5, 5, 5, 5}
                                                 w.Write(value)
                                             Next
                                         End Using
                                     End Sub
                   ' Markers set first make any change by ReadConfigFile show up in the asserts.
                   saveWindow(0).left = 55
                   firmwareUpdateFileName = "update.nxb"

                   ' With 9 in the header the file is skipped, so the left position stays at 55.
                   writeHeader(9)
                   Main.ReadConfigFile()
                   Assert.Equal(55, saveWindow(0).left)

                   ' With 10 the header is taken, but the file ends after it, so the layout falls
                   ' back to 10 and the firmware file name is cleared.
                   writeHeader(10)
                   Main.ReadConfigFile()
                   Assert.Equal(10, saveWindow(0).left)
                   Assert.Equal("", firmwareUpdateFileName)
               End Sub)
    End Sub

End Class
