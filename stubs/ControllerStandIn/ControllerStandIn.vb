' Stand-in for the show controller, a device this project does not have: a small console program,
' not the device's firmware. It answers what FrmInterface sends over the serial link, keeps what it
' is sent in a folder (its memory) and answers reads from what it keeps.
'
'   ControllerStandIn MODEL PORT FOLDER [SERIAL]
'
' MODEL is the reply to "M" (E3, E3+, 4+, 4M, M1 or V8); PORT the port the program opens, such as
' /dev/ttyUSB0, which socat links to this stand-in; FOLDER its memory: TOC.BIN (the show table as
' "u" sends it), SHOW0.BIN to SHOW9.BIN, CLIP001.BIN on, FIRMWARE.HEX and QR.BIN; SERIAL the
' 8-character serial number a 4M gives to "Z". It runs until its standard input ends.
Imports System.IO
Imports System.Threading

Module ControllerStandIn
    Const Version As String = "1.0"
    Private _model, _folder, _serial As String
    Private _in, _out As FileStream
    Private _firmware As List(Of Byte())

    Sub Main(args As String())
        _model = args(0)
        _folder = args(2)
        _serial = If(args.Length > 3, args(3), "00000001")
        Directory.CreateDirectory(_folder)
        Dim own = Path.Combine(_folder, "PORT")
        Dim socat = Process.Start("socat", "pty,raw,echo=0,link=" & args(1) & " pty,raw,echo=0,link=" & own)
        While Not (File.Exists(own) AndAlso File.Exists(args(1)))
            Thread.Sleep(20)
        End While
        _in = New FileStream(own, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        _out = New FileStream(own, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Call New Thread(AddressOf Serve) With {.IsBackground = True}.Start()
        Console.WriteLine("ready: " & _model & " on " & args(1))
        Console.In.ReadToEnd()
        socat.Kill()
        socat.WaitForExit()
        File.Delete(args(1))
        File.Delete(own)
    End Sub

    Private Sub Serve()
        Do
            Dim command As Char
            Try
                command = Chr(ReadExact(1)(0))
            Catch ex As IOException
                Return
            End Try
            Select Case command
                Case "V"
                    Reply(Version)
                Case "M"
                    Reply(_model)
                Case "Z"
                    If _model = "4M" Then Reply(_serial)
                Case "u"
                    SendShows()
                Case "d"
                    ReceiveShows()
                Case "D"
                    ReceiveClips()
                Case "F"
                    ReceiveFirmware()
                Case "r"
                    If _firmware IsNot Nothing Then Keep("FIRMWARE.HEX", Text.Encoding.ASCII.GetBytes(String.Concat(_firmware.Select(Function(r) ":" & BitConverter.ToString(r).Replace("-", "") & vbLf))))
                    _firmware = Nothing
                Case "x"
                    _firmware = Nothing
                Case "q"
                    Keep("QR.BIN", ReceiveBlocks(BigEndian(ReadExact(4), 0), 2048))
            End Select
        Loop
    End Sub

    Private Function Memory(name As String) As String
        Return Path.Combine(_folder, name)
    End Function

    ''' <summary>Keeps data under name, whole or not at all.</summary>
    Private Sub Keep(name As String, data As Byte())
        File.WriteAllBytes(Memory(name & ".part"), data)
        File.Delete(Memory(name))
        File.Move(Memory(name & ".part"), Memory(name))
    End Sub

    Private Function ReadExact(count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = _in.Read(data, got, count - got)
            If n <= 0 Then Throw New EndOfStreamException()
            got += n
        End While
        Return data
    End Function

    Private Sub Send(data As Byte())
        _out.Write(data, 0, data.Length)
        _out.Flush()
    End Sub

    Private Sub Reply(message As String)
        ' The device takes a moment to act on what it received before it answers.
        Thread.Sleep(5)
        Send(Text.Encoding.ASCII.GetBytes(message))
    End Sub

    Private Function BigEndian(data As Byte(), offset As Integer) As Integer
        Return CInt(data(offset)) << 24 Or CInt(data(offset + 1)) << 16 Or CInt(data(offset + 2)) << 8 Or data(offset + 3)
    End Function

    ''' <summary>Reads count bytes in blocks, the first firstBlock long, then 2048; "FeedMe" after each but the last if lastUnanswered.</summary>
    Private Function ReceiveBlocks(count As Integer, firstBlock As Integer, Optional lastUnanswered As Boolean = False) As Byte()
        Dim data(count - 1) As Byte
        Dim got = 0, block = firstBlock
        While got < count
            Dim part = ReadExact(Math.Min(block, count - got))
            part.CopyTo(data, got)
            got += part.Length
            block = 2048
            If got < count OrElse Not lastUnanswered Then Reply("FeedMe")
        End While
        Return data
    End Function

#Region "Show table"
    ' The E3 reads its table as 4 header bytes (show count at 1, "Y" at 2 for ambient, "O" at 3 for
    ' normally open) and ten 16-byte entries from byte 4; the others as ten 16-byte entries, then
    ' the show count at 160 and the flag bits at 161 (1 ambient, 2 normally closed, 4 lockout), 304
    ' bytes in all. Starts and lengths read back least significant byte first.
    Private ReadOnly Property E3Layout As Boolean
        Get
            Return _model = "E3"
        End Get
    End Property

    Private Function EntryOffset(show As Integer) As Integer
        Return If(E3Layout, 4, 0) + show * 16
    End Function

    Private Function ShowCount(table As Byte()) As Integer
        Return table(If(E3Layout, 1, 160))
    End Function

    Private Function Ambient(table As Byte()) As Boolean
        Return If(E3Layout, table(2) = Asc("Y"), (table(161) And 1) = 1)
    End Function

    ''' <summary>The last show the program reads and writes: shows 1 to the show count, or 0 to one less with an ambient show.</summary>
    Private Function LastShow(table As Byte()) As Integer
        Return ShowCount(table) - If(Ambient(table), 1, 0)
    End Function

    Private Function ShowLength(table As Byte(), show As Integer) As Integer
        If show > 9 Then Return 0
        Return BitConverter.ToInt32(table, EntryOffset(show) + 4)
    End Function

    Private Function LoadTable() As Byte()
        If File.Exists(Memory("TOC.BIN")) Then Return File.ReadAllBytes(Memory("TOC.BIN"))
        Dim empty(If(E3Layout, 163, 303)) As Byte
        If E3Layout Then empty(2) = Asc("N") : empty(3) = Asc("O")
        Return empty
    End Function

    Private Function ShowData(show As Integer) As Byte()
        Return File.ReadAllBytes(Memory("SHOW" & show & ".BIN"))
    End Function

    ''' <summary>"u": the table, then a show for each "*" until the program ends the read.</summary>
    Private Sub SendShows()
        Dim table = LoadTable()
        Send(table)
        Dim show = If(Ambient(table), 0, 1)
        Dim last = LastShow(table)
        ReadExact(1)
        If ShowLength(table, show) = 0 Then Return
        Send(ShowData(show))
        Do
            ReadExact(1)
            If show = last Then Return
            show += 1
            If ShowLength(table, show) > 0 Then
                Send(ShowData(show))
            ElseIf show = last Then
                Return
            Else
                Send({0})
            End If
        Loop
    End Sub

    ''' <summary>"d": the table as written (starts and lengths most significant byte first), then the shows.</summary>
    Private Sub ReceiveShows()
        Dim written = ReadExact(If(E3Layout, 164, 304))
        For i = 0 To 19
            Array.Reverse(written, i * 4 + (i \ 2) * 8, 4)
        Next
        Dim table = LoadTable()
        If E3Layout Then
            For i = 0 To 9
                Array.Copy(written, i * 16, table, EntryOffset(i), 16)
            Next
            table(1) = written(160)
            table(2) = Asc(If((written(161) And 1) = 1, "Y", "N"))
            table(3) = Asc(If((written(161) And 2) = 2, "C", "O"))
        Else
            table = written
        End If
        Keep("TOC.BIN", table)
        Reply("FeedMe")
        Dim first = If(Ambient(table), 0, 1), last = LastShow(table)
        For show = first To last
            Dim length = ShowLength(table, show)
            Dim data As Byte() = {}
            If length = 0 Then
                ReadExact(1)
                If show < last Then Reply("FeedMe")
            Else
                data = ReceiveBlocks(length, 2048, show = last)
            End If
            If show <= 9 Then Keep("SHOW" & show & ".BIN", data)
        Next
    End Sub
#End Region

    ''' <summary>"D": clip count, address and length of each clip, total size, then the audio.</summary>
    Private Sub ReceiveClips()
        Dim count = ReadExact(1)(0)
        Dim entries = ReadExact(8 * count)
        Dim audio = ReceiveBlocks(BigEndian(ReadExact(4), 0), 2048 - 8 * count)
        Dim offset = 0
        For i = 0 To count - 1
            Dim length = BigEndian(entries, i * 8 + 4)
            Keep("CLIP" & (i + 1).ToString("000") & ".BIN", audio.Skip(offset).Take(length).ToArray())
            offset += length
        Next
    End Sub

    ''' <summary>"F": Intel HEX records, each ':' and its bytes; "T" for a good one, "7" for a bad checksum.</summary>
    Private Sub ReceiveFirmware()
        Dim records As New List(Of Byte())
        Reply("T")
        Do
            Select Case Chr(ReadExact(1)(0))
                Case "x"
                    Return
                Case ":"
                    Dim head = ReadExact(4)
                    Dim record = head.Concat(ReadExact(head(0) + 1)).ToArray()
                    If record.Sum(Function(b) CInt(b)) Mod 256 <> 0 Then
                        Reply("7")
                        Continue Do
                    End If
                    records.Add(record)
                    ' No reply to the end-of-file record: "r" applies the firmware, "x" drops it.
                    If head(3) = 1 Then Exit Do
                    Reply("T")
            End Select
        Loop
        _firmware = records
    End Sub
End Module
