''' <summary>
''' What FrmInterface needs to know of a controller model: its captions, its limits and how its
''' shows are read. ControllerChoice.GetController picks the model from the controller's reply.
''' </summary>
Public MustInherit Class Controller
    Public MustOverride ReadOnly Property AudioRam() As UInteger
    Public MustOverride ReadOnly Property BtnSavelibraryVisible() As Boolean
    Public MustOverride ReadOnly Property BtnWriteLibraryVisible() As Boolean
    Public MustOverride ReadOnly Property AudioOnly() As Boolean
    Public MustOverride ReadOnly Property TriggerCount() As Integer
    Public MustOverride ReadOnly Property HasQR() As Boolean
    Public MustOverride ReadOnly Property FileExtension() As String
    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property ReadShowsCaption() As String
    Public MustOverride ReadOnly Property HasSerialNumber() As Boolean
    Public MustOverride ReadOnly Property SerialNumberLength() As Integer
    Public MustOverride ReadOnly Property SerialNumberCommand() As String
    Public MustOverride Property SerialNumber() As String
    Public MustOverride ReadOnly Property ShowReadDataCount() As UInteger
    Public MustOverride ReadOnly Property WriteLibraryCaption() As String
    Public MustOverride ReadOnly Property WriteShowsCaption() As String
End Class
