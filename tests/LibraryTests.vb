Imports System.IO

Public Class LibraryTests
    ''' <summary>
    ''' Seeding Random with size makes a file's bytes depend only on its size, so each run writes
    ''' the same content; returns the full path.
    ''' </summary>
    Friend Shared Function Clip(dir As String, name As String, size As Integer) As String
        Dim bytes(size - 1) As Byte
        Call New Random(size).NextBytes(bytes)
        File.WriteAllBytes(Path.Combine(dir, name), bytes)
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' Reads the second column of ListAudio, which holds each clip's full path as Clip returns it.
    ''' </summary>
    Private Shared Function Listed(main As FrmInterface) As String()
        Dim list = DirectCast(main.Controls.Find("ListAudio", True)(0), ListView)
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub SelectAudioClipsListsWavAndMp3AndSkipsOthers()
        Dim dir = Ui.NewFolder()
        Dim a = Clip(dir, "a.wav", 3000), notes = Clip(dir, "notes.txt", 10), b = Clip(dir, "b.MP3", 5000)
        Dim main = Ui.Start(Nothing)
        Ui.PickFiles("Please Select Files", a, notes, b)
        Ui.Press(main, "BtnAddClip")
        ' notes.txt is left out while b.MP3 is taken, so the extension check ignores case.
        Assert.Equal({a, b}, Listed(main))
        Assert.Equal(8000UI, AudioPackageSize)
        ' The figure leaves out the table bytes: 7,995,392 - 8000 = 7,987,392.
        Assert.Equal("2 Files Loaded. " & (7808 * 1024 - 8000) & " Bytes Avaliable", Ui.Status(main, 1))
        Ui.Press(main, "BtnClearLibrary")
        Assert.Empty(Listed(main))
        Assert.Equal(0, AudioClipCount)
        main.Close()
    End Sub

    <Fact>
    Public Sub SelectAudioClipsTakesNoClipThatFillsTheAudioMemory()
        Dim dir = Ui.NewFolder()
        ' 8 bytes of table for the clip and 7808 KiB - 8 of audio reach the E3's 7808 KiB exactly.
        Dim full = Clip(dir, "full.wav", 7808 * 1024 - 8), fits = Clip(dir, "fits.wav", 7808 * 1024 - 9)
        ' Nothing as the model falls to the E3 in ControllerChoice, so the limit is E3.AudioRam.
        Dim main = Ui.Start(Nothing)
        Ui.PickFiles("Please Select Files", full)
        Ui.Press(main, "BtnAddClip")
        ' Refused, and the status below still reports all 7808 KiB free.
        Assert.Empty(Listed(main))
        Assert.Equal("0 Files Loaded. " & 7808 * 1024 & " Bytes Avaliable", Ui.Status(main, 1))
        Ui.PickFiles("Please Select Files", fits)
        Ui.Press(main, "BtnAddClip")
        ' One byte less is taken, so the total must stay strictly below AudioRam.
        Assert.Equal({fits}, Listed(main))
        main.Close()
    End Sub

    <Fact>
    Public Sub SaveLibraryFileWritesTheTableAndTheClips()
        Dim dir = Ui.NewFolder()
        Dim a = Clip(dir, "a.wav", 3000), b = Clip(dir, "b.mp3", 70000)
        Dim main = Ui.Start(Nothing)
        Ui.PickFiles("Please Select Files", a, b)
        Ui.Press(main, "BtnAddClip")
        Ui.CreateProject(main, dir, "lib")
        Ui.Press(main, "BtnSaveLibrary")
        Dim saved = File.ReadAllBytes(Path.Combine(dir, "lib", "000.LIB"))
        ' Address and length of each clip, most significant byte first: 131088 = &H20010.
        Assert.Equal(New Byte() {0, 2, 0, &H10, 0, 0, &HB, &HB8, 0, 2, &HB, &HC8, 0, 1, &H11, &H70}, saved.Take(16).ToArray())
        ' The audio follows the 16 table bytes directly, in the order the clips were picked.
        Assert.Equal(File.ReadAllBytes(a).Concat(File.ReadAllBytes(b)), saved.Skip(16))
        Assert.Equal("Audio Library File Created", Ui.Status(main, 1))
        main.Close()
    End Sub
End Class
