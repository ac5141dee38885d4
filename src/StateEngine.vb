''' <summary>
''' Holds the current States value and raises StateChanged each time State is assigned, passing the
''' new value in a StateChangedEventArgs.
''' </summary>
Public Class StateEngine
    Private _currentState As States

    Public Event StateChanged As EventHandler(Of StateChangedEventArgs)

    Public Property State() As States
        Get
            Return _currentState
        End Get
        Set(ByVal value As States)
            ' The event fires on every assignment, even when the value is unchanged, and handlers
            ' run before the setter returns.
            _currentState = value
            Dim args As StateChangedEventArgs = New StateChangedEventArgs
            args.CurrentState = _currentState
            OnStateChanged(args)
        End Set
    End Property
    Protected Overridable Sub OnStateChanged(ByVal e As StateChangedEventArgs)
        RaiseEvent StateChanged(Me, e)
    End Sub

End Class
Public Class StateChangedEventArgs
    Inherits EventArgs

    Private _CurrentState As States

    Public Property CurrentState() As States
        Get
            Return _CurrentState
        End Get
        Set(ByVal value As States)
            _CurrentState = value
        End Set
    End Property

End Class
