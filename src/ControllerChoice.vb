Public Class ControllerChoice
    ''' <summary>
    ''' Maps the model reply to "M" to its settings. Any other text, such as the "nothing" that
    ''' FrmInterface passes before a controller answers, gives the E3.
    ''' </summary>
    Public Shared Function GetController(model As String) As Controller
        Select Case model
            Case "E3+"
                Return New E3Plus
            Case "4+"
                Return New FourPlay
            Case "4M"
                Return New FourM
            Case "M1"
                Return New M1
            Case "V8"
                Return New V8
            Case Else
                Return New E3
        End Select
    End Function
End Class
