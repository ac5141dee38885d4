Imports System.IO

Public Class ShowTests
    ''' <summary>
    ''' Seeding Random makes the bytes the same on every run, so files written here can be compared
    ''' with what comes back; length 0 gives an empty array.
    ''' </summary>
    Private Shared Function Data(length As Integer, seed As Integer) As Byte()
        Dim bytes(length - 1) As Byte
        Call New Random(seed).NextBytes(bytes)
        Return bytes
    End Function

    ''' <summary>An E3 show file: start and length least significant byte first, clip, volume, delays, configuration, three &amp;HFF, the data.</summary>
    Private Shared Function E3Show(start As Integer, show As Byte(), clip As Byte) As Byte()
        ' The header before the data is 16 bytes (two four-byte integers and eight single bytes),
        ' so show 1, with 5000 data bytes, makes a 5016-byte file.
        Return BitConverter.GetBytes(start).Concat(BitConverter.GetBytes(show.Length)).Concat({clip, 50, 1, 2, 3, &HFF, &HFF, &HFF}).Concat(show).ToArray()
    End Function

    Private Shared Function ListedLengths(main As FrmInterface) As String()
        Dim list = DirectCast(main.Controls.Find("ListShows", True)(0), ListView)
        ' The expected lists have ten rows, empty slots included, so waiting for ten means the
        ' list has been filled.
        Ui.WaitFor(Function() list.Items.Count = 10)
        ' The third column holds each show's length as text.
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray()
    End Function

    Private Shared Sub OpenShows(main As FrmInterface, dir As String)
        main.FolderBrowserDialog1.SelectedPath = dir
        ' The answer is queued before the press, since the folder dialog opens during the click.
        Ui.Answer("Browse For Folder", Sub(d) Ui.Click(d, "OK"))
        Ui.Press(main, "BtnOpenShows")
    End Sub

    Private Shared Sub ReadShows(main As FrmInterface, dir As String, name As String)
        Ui.Answer("prompt", Sub(d) Ui.Click(d, "Yes"))
        Ui.CreateProject(main, dir, name)
        Ui.Press(main, "BtnReadShows")
        Ui.WaitFor(Function() Ui.Status(main, 1) = "Done")
    End Sub

    <Fact>
    Public Sub E3ShowsOpenWriteReadBackAndSave()
        Dim dir = Ui.NewFolder()
        ' Show 2 is empty and sits between shows, the case checked at the end.
        Dim shows = {Data(100, 0), Data(5000, 1), Data(0, 2), Data(300, 3)}
        For i = 0 To 3
            File.WriteAllBytes(Path.Combine(dir, i.ToString("000") & ".V8S"), E3Show(1000 * i, shows(i), i))
        Next
        Using controller As New StandIn("E3")
            Dim main = controller.Start("E3")
            OpenShows(main, dir)
            Assert.Equal({"100", "5000", "0", "300", "0", "0", "0", "0", "0", "0"}, ListedLengths(main))
            Assert.Equal("Show Loading Complete. Loaded 4 shows", Ui.Status(main, 1))

            Ui.Press(main, "BtnWriteShows")
            Ui.WaitFor(Function() Ui.Status(main, 1) = "Download Complete")
            For i = 0 To 3
                ' The controller keeps only the data, without the 16-byte header, and keeps the
                ' empty show as an empty array.
                Assert.Equal(shows(i), controller.Memory("SHOW" & i & ".BIN"))
            Next

            ReadShows(main, dir, "read")
            ' Show 2 is left out: its read-back file differs from the one written.
            For Each i In {0, 1, 3}
                Assert.Equal(File.ReadAllBytes(Path.Combine(dir, i.ToString("000") & ".V8S")), File.ReadAllBytes(Path.Combine(dir, "read", i.ToString("000") & ".V8S")))
            Next
            ' An empty show between others is read as the one byte the controller answers for it.
            Assert.Equal(17, File.ReadAllBytes(Path.Combine(dir, "read", "002.V8S")).Length)
            main.Close()
        End Using
    End Sub

    ''' <summary>A 000.CFG: ten entries, show count, flags, &amp;H20, RefNum, then the trigger, LCD and output names.</summary>
    Private Shared Function V8Config(lengths As Integer(), flags As Byte) As Byte()
        ' Ten 16-byte entries fill bytes 0 to 159; the single fields follow from 160, and the
        ' names from 175.
        Dim cfg(303) As Byte
        For i = 0 To 9
            ' Slots past the given lengths get start and length 0.
            BitConverter.GetBytes(If(i < lengths.Length, 1000 * i, 0)).CopyTo(cfg, i * 16)
            BitConverter.GetBytes(If(i < lengths.Length, lengths(i), 0)).CopyTo(cfg, i * 16 + 4)
            cfg(i * 16 + 8) = i
            cfg(i * 16 + 13) = &HFF : cfg(i * 16 + 14) = &HFF : cfg(i * 16 + 15) = &HFF
        Next
        ' The count byte is one less than the number of lengths: 3 for the four used below.
        cfg(160) = lengths.Length - 1
        cfg(161) = flags
        cfg(162) = &H20
        cfg(166) = 4
        cfg(167) = 1
        cfg(172) = 7
        ' Each name is padded to 16 characters, so the first output name read back is "Fog
        ' machine" with five trailing spaces.
        Text.Encoding.ASCII.GetBytes("Fog machine     Strobe          ").CopyTo(cfg, 175)
        Return cfg
    End Function

    <Fact>
    Public Sub V8ShowsOpenSaveWriteAndReadBack()
        Dim dir = Ui.NewFolder()
        ' Shows 1 to 3 without ambient show 0; the last one read holds data.
        Dim lengths = {0, 2500, 40, 300}
        File.WriteAllBytes(Path.Combine(dir, "000.CFG"), V8Config(lengths, 2 Or 4))
        ' No file is written for show 0, whose length is 0.
        For i = 1 To 3
            File.WriteAllBytes(Path.Combine(dir, i.ToString("000") & ".V8S"), Data(lengths(i), i))
        Next
        Dim names = {"000.CFG", "001.V8S", "002.V8S", "003.V8S"}
        Using controller As New StandIn("V8")
            Dim main = controller.Start("V8")
            OpenShows(main, dir)
            Assert.Equal({"0", "2500", "40", "300", "0", "0", "0", "0", "0", "0"}, ListedLengths(main))
            Assert.Equal("# 2 Start", main.Controls.Find("LblTriggerAValue", True)(0).Text)
            Assert.Equal("Fog machine     ", OutputNames(0))

            Ui.CreateProject(main, dir, "saved")
            Ui.Press(main, "BtnSaveShows")
            For Each name In names
                Assert.Equal(File.ReadAllBytes(Path.Combine(dir, name)), File.ReadAllBytes(Path.Combine(dir, "saved", name)))
            Next

            Ui.Press(main, "BtnWriteShows")
            Ui.WaitFor(Function() Ui.Status(main, 1) = "Download Complete")
            ' Unlike E3 shows, the config and V8 show files go to the controller byte for byte,
            ' with no header removed.
            Assert.Equal(File.ReadAllBytes(Path.Combine(dir, "000.CFG")), controller.Memory("TOC.BIN"))
            Assert.Equal(File.ReadAllBytes(Path.Combine(dir, "001.V8S")), controller.Memory("SHOW1.BIN"))

            ReadShows(main, dir, "read")
            For Each name In names
                Assert.Equal(File.ReadAllBytes(Path.Combine(dir, name)), File.ReadAllBytes(Path.Combine(dir, "read", name)))
            Next
            main.Close()
        End Using
    End Sub
End Class
