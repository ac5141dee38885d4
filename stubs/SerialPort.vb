' Stand-in for System.IO.Ports.SerialPort, compiled into the program off Windows only, where
' Mono's own cannot carry the program's protocol: setting ReceivedBytesThreshold throws, DataReceived
' is never raised, and Open fails on a pseudo-terminal. This one opens the port as a file and raises
' DataReceived from a background reader, off the UI thread as the real port does. It has only the
' members the forms call; line settings are kept but not applied.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Threading

Namespace Global.System.IO.Ports
    Public Delegate Sub SerialDataReceivedEventHandler(sender As Object, e As SerialDataReceivedEventArgs)
    Public Delegate Sub SerialErrorReceivedEventHandler(sender As Object, e As SerialErrorReceivedEventArgs)

    Public Class SerialDataReceivedEventArgs
        Inherits EventArgs
    End Class

    Public Class SerialErrorReceivedEventArgs
        Inherits EventArgs
    End Class

    Public Class SerialPort
        Inherits Component

        Public Event DataReceived As SerialDataReceivedEventHandler
        Public Event ErrorReceived As SerialErrorReceivedEventHandler

        Public Property PortName As String
        Public Property BaudRate As Integer = 9600
        Public Property DataBits As Integer = 8
        Public Property Parity As Parity = Parity.None
        Public Property StopBits As StopBits = StopBits.One
        Public Property ReceivedBytesThreshold As Integer = 1

        Private _reader, _writer As FileStream
        Private ReadOnly _received As New List(Of Byte)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>The serial devices this machine has.</summary>
        Public Shared Function GetPortNames() As String()
            Return {"ttyS*", "ttyUSB*", "ttyACM*"}.SelectMany(Function(p) Directory.GetFiles("/dev", p)).ToArray()
        End Function

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _writer IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property BaseStream As Stream
            Get
                Return _writer
            End Get
        End Property

        Public Sub Open()
            _reader = New FileStream(PortName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
            _writer = New FileStream(PortName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Call New Thread(AddressOf ReadLoop) With {.IsBackground = True}.Start()
        End Sub

        ''' <summary>Raises DataReceived once each time bytes arrive and enough are waiting.</summary>
        Private Sub ReadLoop()
            Dim chunk(4095) As Byte
            Try
                Do
                    Dim count = _reader.Read(chunk, 0, chunk.Length)
                    If count <= 0 Then Exit Do
                    SyncLock _received
                        _received.AddRange(chunk.Take(count))
                    End SyncLock
                    If BytesToRead >= ReceivedBytesThreshold Then RaiseEvent DataReceived(Me, New SerialDataReceivedEventArgs())
                Loop
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
                ' The port was closed.
            End Try
        End Sub

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock _received
                    Return _received.Count
                End SyncLock
            End Get
        End Property

        Public Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            SyncLock _received
                count = Math.Min(count, _received.Count)
                _received.CopyTo(0, buffer, offset, count)
                _received.RemoveRange(0, count)
                Return count
            End SyncLock
        End Function

        Public Function ReadExisting() As String
            SyncLock _received
                Dim text = Encoding.ASCII.GetString(_received.ToArray())
                _received.Clear()
                Return text
            End SyncLock
        End Function

        Public Sub DiscardInBuffer()
            SyncLock _received
                _received.Clear()
            End SyncLock
        End Sub

        Public Sub DiscardOutBuffer()
            ' Writes are not held back, so nothing waits to be discarded.
        End Sub

        Public Sub Write(text As String)
            Dim bytes = Encoding.ASCII.GetBytes(text)
            Write(bytes, 0, bytes.Length)
        End Sub

        ''' <summary>Writes from the UI thread and from DataReceived's thread go out one at a time, each once.</summary>
        Public Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            SyncLock _writer
                _writer.Write(buffer, offset, count)
                _writer.Flush()
            End SyncLock
        End Sub

        Public Sub Close()
            Dispose()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _writer IsNot Nothing Then
                _writer.Dispose()
                _reader.Dispose()
                _writer = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
