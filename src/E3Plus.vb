''' <summary>
''' Settings for the E3+, which differs from the V8 only in its name: it reads its shows in the V8
''' layout and shows a QR code.
''' </summary>
Public Class E3Plus
    Inherits V8

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "E3+"
        End Get
    End Property

    Public Overrides ReadOnly Property ReadShowsCaption() As String
        Get
            Return "Read Shows From E3+"
        End Get
    End Property

    Public Overrides ReadOnly Property WriteLibraryCaption() As String
        Get
            Return "Send Clips to E3+"
        End Get
    End Property

    Public Overrides ReadOnly Property WriteShowsCaption() As String
        Get
            Return "Write Shows to E3+"
        End Get
    End Property

End Class
