' Dialog that lists the serial ports the system reports, preselects the one held in the global
' UtilityPort, and writes the chosen port back to UtilityPort when closed. With no ports it stores
' "ComNone", and while ports exist but none is chosen it refuses to close.
Imports System.IO.Ports
Imports System.ComponentModel
Public Class FrmComPort
    Private Sub frmComPort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetInstalledComPorts()
        ' FindString does a prefix match and returns -1 when nothing matches, which leaves the
        ' list with no selection.
        ComboBox1.SelectedIndex = ComboBox1.FindString(UtilityPort)
    End Sub

    Private Sub GetInstalledComPorts()
        Dim mySerialPorts() As String
        mySerialPorts = SerialPort.GetPortNames
        ComboBox1.Items.AddRange(mySerialPorts)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If ComboBox1.Items.Count = 0 Then
            UtilityPort = "ComNone"
        Else
            If ComboBox1.SelectedIndex <> -1 Then
                UtilityPort = ComboBox1.SelectedItem.ToString
            End If
        End If
        Me.Close()
    End Sub

    Private Sub frmComPort_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If ComboBox1.Items.Count = 0 Then
            UtilityPort = "ComNone"
        Else
            If ComboBox1.SelectedIndex = -1 Then
                e.Cancel = True
            Else
                UtilityPort = ComboBox1.SelectedItem.ToString
            End If
        End If
    End Sub

End Class
