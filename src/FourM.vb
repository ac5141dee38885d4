''' <summary>
''' Describes one controller model, shown as "MP3-WS", to code that works through the Controller
''' base type. Each override returns a fixed answer about memory size, captions, trigger count and
''' which buttons are shown. The model is audio-only with one trigger and no QR support. It allows
''' writing the clip library but hides saving it, and reads no show data. Its only mutable state is
''' the serial number, which the setter stores as given.
''' </summary>
Public Class FourM
    Inherits Controller

    Private _lSerialNumber As String
    Public Overrides ReadOnly Property AudioRam() As UInteger
        Get
            ' 7808 KiB in bytes: 7808 * 1024 = 7,995,392; the product is computed as Integer and
            ' widened to UInteger.
            Return 7808 * 1024
        End Get
    End Property

    Public Overrides ReadOnly Property BtnSavelibraryVisible() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property BtnWriteLibraryVisible() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property AudioOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property TriggerCount() As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property HasQR() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property FileExtension() As String
        Get
            ' Returns the literal text "None" rather than Nothing or an empty string, so a test
            ' for a missing value will not treat it as absent; the same holds for the other "None"
            ' captions.
            Return "None"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "MP3-WS"
        End Get
    End Property

    Public Overrides ReadOnly Property ReadShowsCaption() As String
        Get
            Return "None"
        End Get
    End Property

    Public Overrides ReadOnly Property HasSerialNumber() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property SerialNumberLength() As Integer
        Get
            Return 8
        End Get
    End Property

    Public Overrides ReadOnly Property SerialNumberCommand() As String
        Get
            Return "Z"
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
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property WriteLibraryCaption() As String
        Get
            Return "Send Clips To MP3-WS"
        End Get
    End Property

    Public Overrides ReadOnly Property WriteShowsCaption() As String
        Get
            Return "None"
        End Get
    End Property
End Class
