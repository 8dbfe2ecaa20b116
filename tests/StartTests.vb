Public Class StartTests

    <Fact>
    Public Sub StartOpensTheMainWindowOfflineWithoutAController()
        Ui.Run(Sub()
                   Dim shown = Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")

                   Assert.Equal({"Search for the controller?", "Controller Not Found!"}, shown)
                   Assert.Equal({"File", "Controller", "Tuning/Configuration", "Display", "Help"},
                                Controls(Of MenuStrip)(Main).First().Items.Cast(Of ToolStripItem)().Select(Function(item) item.Text.Replace("&", "")))
                   Assert.Equal("Offline", Status()(0).Text.Trim())
                   Assert.False(Menu("Help", "Data Acquisition").Visible)
               End Sub)
    End Sub

End Class
