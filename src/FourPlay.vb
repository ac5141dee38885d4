''' <summary>
''' Settings for the 4+, which differs from the V8 only in its name: it reads its shows in the V8
''' layout and shows a QR code.
''' </summary>
Public Class FourPlay
    Inherits V8

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "4+"
        End Get
    End Property

    Public Overrides ReadOnly Property ReadShowsCaption() As String
        Get
            Return "Read Shows From 4+"
        End Get
    End Property

    Public Overrides ReadOnly Property WriteLibraryCaption() As String
        Get
            Return "Send Clips to 4+"
        End Get
    End Property

    Public Overrides ReadOnly Property WriteShowsCaption() As String
        Get
            Return "Write Shows to 4+"
        End Get
    End Property

End Class
