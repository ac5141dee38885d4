''' <summary>
''' Shared program-wide state: the chosen port, mode flags, the active Controller, the audio clip
''' library, show buffers and their table of contents, plus the enums and record types those use.
''' </summary>
Public Module Globals
    Public UtilityPort As String
    Public DebugMode As Boolean
    Public OfflineMode As Boolean
    Public FeedMe As Boolean


    ' Used to handle retry in case of communication error
    Public Retry As Boolean

    ' Current Firmware revision
    Public FwVersion As String

    ' Product we are presently working with
    Public CurrentController As Controller



    Public AudioPackageSize As UInt32
    Public AudioClipCount As Integer

    ''' <summary>
    ''' Bounds are upper indices, so Library holds 100 entries (0 to 99), Toc 129 and OutputNames 9.
    ''' </summary>
    Public Library(99) As UDT_Library
    Public LogoSize As Single
    Public QRimage As Bitmap
    Public ProjectName, ProjectDir As String
    Public ProjectOk As Boolean

    ''' <summary>
    ''' Eleven row slots, each Nothing until a byte array is assigned to it.
    ''' </summary>
    Public ShowBuffer(10)() As Byte
    Public Toc(128) As UdtToc
    Public ShowCount As Byte

    Public OutputNames(8) As String
    Public AmbientMode As Boolean

    Public TriggerMode As Integer
    Public LockMode As Boolean

    Public CurrentShow As Integer

    Public Enum Trigger As Integer
        NormallyOpen = 0
        NormallyClosed
    End Enum

    ''' <summary>
    ''' Values count up from 0 in declaration order, so GetSerialNumber is 15; inserting or
    ''' reordering members changes the numbers of those after it.
    ''' </summary>
    Public Enum States As Integer
        GetVersion = 0
        GetModel
        Standby
        EraseSector
        EraseRam
        ReceiveToc
        ReadToC
        WriteAudio
        ReadAudio
        ReadShows
        GetNextShow
        WriteShows
        SendNextShow
        XmitFirmware
        WriteLogo
        GetSerialNumber
    End Enum


    Public Structure UDT_Library
        Dim FileName As String
        Dim FileLength As Long
    End Structure

    ''' <summary>
    ''' Each 32-bit start and length field sits beside four raw byte fields; nothing here keeps the
    ''' two forms in step.
    ''' </summary>
    Public Structure UdtToc
        Dim ShowStart As UInt32
        Dim ShowLength As UInt32
        Dim AudioClipNum As Byte
        Dim AudioVolumeNum As Byte
        Dim PreShowDelay As Byte
        Dim PostShowDelay As Byte
        Dim Configuration As Byte
        Dim RawShowStart0 As Byte
        Dim RawShowStart1 As Byte
        Dim RawShowStart2 As Byte
        Dim RawShowStart3 As Byte
        Dim RawShowLength4 As Byte
        Dim RawShowLength5 As Byte
        Dim RawShowLength6 As Byte
        Dim RawShowLength7 As Byte
    End Structure


End Module
