''' <summary>
''' Settings for the E3+, which reads its shows in the V8 layout and shows a QR code.
''' </summary>
Public Class E3Plus
    Inherits Controller

    Private _lSerialNumber As String

    Public Overrides ReadOnly Property AudioRam() As UInteger
        Get
            Return 7808 * 1024
        End Get
    End Property

    Public Overrides ReadOnly Property BtnSavelibraryVisible() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property BtnWriteLibraryVisible() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property AudioOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property TriggerCount() As Integer
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property HasQR() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property FileExtension() As String
        Get
            Return ".V8S"
        End Get
    End Property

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

    Public Overrides ReadOnly Property HasSerialNumber() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SerialNumberLength() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property SerialNumberCommand() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Property SerialNumber() As String
        Get
            Return _lSerialNumber
        End Get
        Set(ByVal value As String)
            _lSerialNumber = value
        End Set
    End Property

    Public Overrides ReadOnly Property ShowReadDataCount() As UInteger
        Get
            Return 304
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
