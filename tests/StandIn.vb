Imports System.IO

''' <summary>Runs the controller stand-in (stubs/ControllerStandIn) for one model on Port.</summary>
Public Class StandIn
    Implements IDisposable

    Public Const Port As String = "/dev/ttyUSB9"
    Public ReadOnly Folder As String = Ui.NewFolder()
    Private ReadOnly _process As Process

    Public Sub New(model As String, Optional serial As String = "")
        Dim start As New ProcessStartInfo("mono", String.Join(" ", "ControllerStandIn.exe", model, Port, Folder, serial)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True,
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        _process = Process.Start(start)
        _process.StandardOutput.ReadLine()
    End Sub

    ''' <summary>What the stand-in keeps under name, once it has kept it.</summary>
    Public Function Memory(name As String) As Byte()
        Ui.WaitFor(Function() File.Exists(Path.Combine(Folder, name)), 10)
        Return File.ReadAllBytes(Path.Combine(Folder, name))
    End Function

    ''' <summary>Starts the program on Port and waits until it has identified the controller as model.</summary>
    Public Function Start(model As String) As FrmInterface
        Dim main = Ui.Start(Port)
        Ui.WaitFor(Function() Ui.Status(main, 3) = "Model: " & model)
        Return main
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _process.StandardInput.Close()
        _process.WaitForExit(10000)
    End Sub
End Class
