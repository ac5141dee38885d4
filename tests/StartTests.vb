<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub StartsOfflineWithTheE3Captions()
        ' Nothing empties the port list in the Select Com Port dialog, so the program starts with
        ' no controller, as OfflineMode confirms below.
        Dim main = Ui.Start(Nothing)
        Ui.WaitFor(Function() main.Visible)
        Assert.Equal("Firmware Version: ", Ui.Status(main, 2))
        Assert.Equal("Model: ", Ui.Status(main, 3))
        Assert.Equal("Serial Number: ", Ui.Status(main, 4))
        Assert.Equal("Send Clips to E3", Ui.Button(main, "BtnWriteLibrary").Text)
        Assert.Equal("Read Shows From E3", Ui.Button(main, "BtnReadShows").Text)
        Assert.Equal("Write Shows to E3", Ui.Button(main, "BtnWriteShows").Text)
        Assert.True(OfflineMode)
        main.Close()
    End Sub

    <Fact>
    Public Sub GetControllerMapsEachModelReplyAndFallsBackToE3()
        ' Each pair is a reply and the expected Name: 4M maps to MP3-WS, and unknown or empty
        ' replies fall back to E3.
        For Each pair In {({"E3", "E3"}), ({"E3+", "E3+"}), ({"4+", "4+"}), ({"4M", "MP3-WS"}), ({"M1", "M1"}), ({"V8", "V8"}), ({"nothing", "E3"}), ({"", "E3"})}
            Assert.Equal(pair(1), ControllerChoice.GetController(pair(0)).Name)
        Next
    End Sub
End Class
