Imports System.IO

''' <summary>
''' Runs the program against a StandIn answering as the given model and checks what the form shows
''' and what the StandIn keeps in its folder.
''' </summary>
Public Class ControllerTests
    <Fact>
    Public Sub IdentifiesTheControllerAtStart()
        Using controller As New StandIn("E3+")
            Dim main = controller.Start("E3+")
            ' The StandIn answers "V" with 1.0, so this status panel shows the controller's reply,
            ' not a fixed text.
            Assert.Equal("Firmware Version: 1.0", Ui.Status(main, 2))
            ' This caption comes from E3Plus, so it also proves the "E3+" reply chose that class.
            Assert.Equal("Send Clips to E3+", Ui.Button(main, "BtnWriteLibrary").Text)
            Assert.Equal("Available Firmware Version 1.13", main.Controls.Find("lblFwVersion", True)(0).Text)
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SendClipsToTheController()
        Dim dir = Ui.NewFolder()
        Using controller As New StandIn("V8")
            Dim main = controller.Start("V8")
            ' Audio shorter than the first block goes out whole in that block.
            Dim small = LibraryTests.Clip(dir, "small.wav", 1000)
            Ui.PickFiles("Please Select Files", small)
            Ui.Press(main, "BtnAddClip")
            Ui.Press(main, "BtnWriteLibrary")
            ' One clip: the first block is 2048 - 8 = 2040 bytes, more than the 1000 of audio, so
            ' no further block is needed.
            Assert.Equal(File.ReadAllBytes(small), controller.Memory("CLIP001.BIN"))
            ' The audio ends on a block boundary: 2048 - 16 in the first block, then three of 2048.
            Dim clips = {LibraryTests.Clip(dir, "a.wav", 3000), LibraryTests.Clip(dir, "b.mp3", 5176)}
            Ui.PickFiles("Please Select Files", clips)
            Ui.Press(main, "BtnAddClip")
            Ui.Press(main, "BtnWriteLibrary")
            Assert.Equal("Audio Library Transmission Complete", Ui.Status(main, 1))
            ' CLIP002.BIN is new and kept after CLIP001.BIN, which the short audio left.
            Assert.Equal(File.ReadAllBytes(clips(1)), controller.Memory("CLIP002.BIN"))
            ' CLIP001.BIN now holds a.wav, so each send replaces the files kept before it.
            Assert.Equal(File.ReadAllBytes(clips(0)), controller.Memory("CLIP001.BIN"))
            main.Close()
        End Using
    End Sub
End Class
Public Class FirmwareTests
    <Fact>
    Public Sub UpdateFirmwareSendsEveryRecordAndResets()
        Using controller As New StandIn("V8")
            Dim main = controller.Start("V8")
            ' "Full Size SD card?", then "Reset V8 and apply Firmware update?"
            Ui.Answer("WindowsApplication1", Sub(d) Ui.Click(d, "Yes"))
            Ui.Answer("WindowsApplication1", Sub(d) Ui.Click(d, "Yes"))
            Ui.Press(main, "BtnFirmware")
            ' The StandIn writes FIRMWARE.HEX only after "r", rebuilding each record as ':' plus
            ' uppercase hex and a line feed, so this matches only if the resource has that exact
            ' form.
            Assert.Equal(Text.Encoding.ASCII.GetString(WindowsApplication1.My.Resources.E8_1_7fw), Text.Encoding.ASCII.GetString(controller.Memory("FIRMWARE.HEX")))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateQrCodeSendsThePicture()
        Using controller As New StandIn("E3+")
            Dim main = controller.Start("E3+")
            Ui.Press(main, "BtnQRcode")
            Assert.Equal("QR Code Transmission Complete", Ui.Status(main, 1))
            ' "q" reads a 4-byte length, most significant byte first, then the picture in
            ' 2048-byte blocks.
            Assert.Equal(FrmInterface.ConvertToByteArray(QRimage), controller.Memory("QR.BIN"))
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Mp3WsShowsItsSerialNumberAndTakesItsFirmware()
        Using controller As New StandIn("4M", "SN123456")
            ' Started on the port directly; WaitFor polls until the StandIn's answer to "Z", given
            ' only for a 4M, reaches status panel 4.
            Dim main = Ui.Start(StandIn.Port)
            Ui.WaitFor(Function() Ui.Status(main, 4) = "Serial Number: SN123456")
            ' The reply "4M" is shown as MP3-WS.
            Assert.Equal("Model: MP3-WS", Ui.Status(main, 3))
            Assert.Equal("Available Firmware Version 1.4", main.Controls.Find("lblFwVersion", True)(0).Text)
            Ui.Answer("WindowsApplication1", Sub(d) Ui.Click(d, "Yes"))
            Ui.Press(main, "BtnFirmware")
            Assert.Equal(WindowsApplication1.My.Resources._4play1_4FW, controller.Memory("FIRMWARE.HEX"))
        End Using
    End Sub
End Class
