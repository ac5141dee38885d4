''' <summary>
''' Settings for the audio-only M1 player, which has one trigger and no QR support.
''' </summary>
Public Class M1
    Inherits Controller

    ''' <summary>
    ''' Backing store for SerialNumber; it starts as Nothing and only the setter changes it.
    ''' </summary>
    Private _lSerialNumber As String

    ''' <summary>
    ''' Same 7808 * 1024 bytes as E3 and V8, so clips are checked against the same limit on this
    ''' audio-only player.
    ''' </summary>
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

    ''' <summary>
    ''' True here, False on E3 and V8; the show members below agree with it, since M1 returns no
    ''' show table size.
    ''' </summary>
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

    ''' <summary>
    ''' "None" stands where the other models give .V8S, as M1 has no shows to save.
    ''' </summary>
    Public Overrides ReadOnly Property FileExtension() As String
        Get
            Return "None"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "M1"
        End Get
    End Property

    Public Overrides ReadOnly Property ReadShowsCaption() As String
        Get
            Return "None"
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

    ''' <summary>
    ''' 0 bytes to read, against 164 on the E3 and 304 on the V8, matching the "None" captions for
    ''' reading and writing shows.
    ''' </summary>
    Public Overrides ReadOnly Property ShowReadDataCount() As UInteger
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Unlike the two show captions, which are "None", this one names a real action.
    ''' </summary>
    Public Overrides ReadOnly Property WriteLibraryCaption() As String
        Get
            Return "Send Clips to M1"
        End Get
    End Property

    Public Overrides ReadOnly Property WriteShowsCaption() As String
        Get
            Return "None"
        End Get
    End Property

End Class
