' Runs a serial-port utility for show controllers. It identifies the attached controller, reads
' and writes show tables and show data, sends audio libraries, a QR bitmap and firmware, and saves
' or opens show projects on disk. Control runs through StateEngine.State: a button handler checks
' for Standby, sets a state and ReceivedBytesThreshold, and writes a one-letter command.
' SerialPort1_DataReceived then dispatches each arriving batch by that state. Replies fill the
' shared Toc, ShowBuffer and _toCbuffer, which later routines read back with CurrentShow as a
' shared cursor. Bulk sends wait on the FeedMe and Retry flags, which only DataReceived sets.
Imports System.IO
Imports System.IO.Ports

Public Class FrmInterface
    ''' <summary>
    ''' Declared WithEvents so that StateEngine_StateChanged receives its StateChanged event. Its
    ''' State decides which branch of SerialPort1_DataReceived parses incoming bytes. Most handlers
    ''' that talk to the controller refuse to start unless it is Standby, so one exchange cannot
    ''' overlap another.
    ''' </summary>
    Public WithEvents StateEngine As StateEngine

    ''' <summary>
    ''' Start-up sequence: choose a port, pick online or offline mode, set tooltips and placeholder
    ''' status text, then open the port and send the first identification command. The replies to
    ''' that command are handled entirely in SerialPort1_DataReceived.
    ''' </summary>
    Private Sub frmInterface_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any error, for example the port failing to open, jumps to L0, which skips the rest of
        ' setup, leaves the program offline and shows the error in the status bar.
        On Error GoTo L0
        ' Created first because ChangeModel, the serial handler and every button test or set its
        ' State.
        StateEngine = New StateEngine()

        'Get saved settings (if any) and open com port dialog box
        UtilityPort = GetSetting("lanrelin", "defaults", "UtilityPort", "ComNone")
        FrmComPort.ShowDialog()

        'Save user choices
        SaveSetting("lanrelin", "defaults", "UtilityPort", UtilityPort)
        ' "ComNone" means no port was chosen. Offline mode then skips the whole port set-up block,
        ' so no identification exchange takes place.
        If UtilityPort = "ComNone" Then OfflineMode = True Else OfflineMode = False
        DebugMode = GetSetting("lanrelin", "defaults", "debugmode", "false")

        'Build tooltips
        ToolTip1.SetToolTip(BtnReadShows, "Receive Show Data FROM Controller")
        ToolTip1.SetToolTip(BtnOpenShows, "Select Show Files FROM Computer")
        ToolTip1.SetToolTip(BtnSaveShows, "Save Show Files TO Computer")
        ToolTip1.SetToolTip(BtnWriteShows, "Transmit Show Data TO Controller")

        ToolTip1.SetToolTip(BtnAddClip, "Select Audio Files from Computer")
        ToolTip1.SetToolTip(BtnClearLibrary, "Clear Selected Audio Clips")
        ToolTip1.SetToolTip(BtnSaveLibrary, "Save Audio Library File to Computer")
        ToolTip1.SetToolTip(BtnWriteLibrary, "Transmist Audio Clips TO Controller")

        ToolTip1.SetToolTip(BtnFirmware, "Update Controller Firmware")

        'Update status bar
        UpdateStatusLabel2("Firmware Version: ")
        UpdateStatusLabel3("Model: ")
        UpdateStatusLabel4("Serial Number: ")
        ' Loads the controller object for the string "nothing". Buttons, captions and the QR
        ' picture then have a defined state before any controller answers, and they also keep it
        ' when the program runs offline.
        ChangeModel("nothing")

        ' The timer runs during identification. The GetModel branch of SerialPort1_DataReceived
        ' switches it off once the model reply arrives.
        Timer1.Enabled = True

        'Open serial port
        If OfflineMode = False Then
            'Set up Serial Port
            With SerialPort1
                ' The line settings are fixed at 9600 baud, 8 data bits, no parity and one stop
                ' bit. Only the port name comes from the user.
                .PortName = UtilityPort
                .BaudRate = 9600
                .DataBits = 8
                .Parity = Parity.None
                .StopBits = StopBits.One
                ' DataReceived is raised once at least 3 bytes are buffered. This is the size used
                ' for the firmware version reply. Each later request sets its own threshold before
                ' it writes its command.
                .ReceivedBytesThreshold = 3
                If SerialPort1.IsOpen = False Then
                    SerialPort1.Open()
                    ' Stops the garbage collector from running the base stream's finalizer, so
                    ' that stream is not finalized on its own when objects are collected.
                    GC.SuppressFinalize(SerialPort1.BaseStream)
                    ' Any bytes already in the driver buffers are dropped, so the first batch read
                    ' is the answer to the "V" command written below.
                    SerialPort1.DiscardInBuffer()
                    SerialPort1.DiscardOutBuffer()
                End If
            End With
            'begin controller id processes. SerialPort1_DataReceived will handle the rest
            StateEngine.State = States.GetVersion
            ' The state was set to GetVersion before this write because the reply can arrive on
            ' the serial thread at once. Setting it afterwards could let the reply reach the wrong
            ' branch.
            SerialPort1.Write("V")
        End If
L0:
        ' The normal path also falls through this label. Err.Number is 0 there, so nothing
        ' changes. After any error the program is forced offline and the error text goes to the
        ' first status label.
        If Err.Number <> 0 Then OfflineMode = True : UpdateStatusLabel1(Err.Description)
    End Sub

    ''' <summary>
    ''' Raised by SerialPort on a secondary thread each time the buffered byte count reaches
    ''' ReceivedBytesThreshold. For that reason every control update below goes through Invoke or
    ''' BeginInvoke helpers. Identification moves through GetVersion, then GetModel, then
    ''' GetSerialNumber or Standby, and each step arms the next threshold and command.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim serialrxtext As String
        Select Case StateEngine.State
            ' In Standby and ReceiveToc nothing is read, so any bytes that arrive stay in the
            ' input buffer until a later state reads them.
            Case States.Standby

            Case States.ReceiveToc

            ' All text buffered at this moment is compared as a whole. "FeedMe" and "Ready!" both
            ' release the next block, and "Error!" asks for a resend. Text that matches none of
            ' the three, such as a reply split across two events, leaves both flags unchanged.
            Case States.WriteAudio, States.WriteLogo
                serialrxtext = SerialPort1.ReadExisting()
                Select Case serialrxtext
                    Case "FeedMe"
                        FeedMe = True
                    Case "Error!"
                        Retry = True
                    Case "Ready!"
                        FeedMe = True
                End Select
            Case States.ReadShows
                ' The array is sized to the bytes buffered now: with 304 bytes waiting, the upper
                ' bound is 303 and all 304 bytes are read.
                Dim buffer(SerialPort1.BytesToRead - 1) As Byte
                SerialPort1.Read(buffer, 0, buffer.Length)
                ' The E3 table carries its header in its first bytes. Every other model uses the
                ' V8 layout, with the settings stored after the ten entries.
                If CurrentController.Name = "E3" Then ReceiveShows(buffer) Else ReceiveV8Shows(buffer)
            Case States.GetNextShow
                ' The threshold was set to the current show's length, so one event normally
                ' delivers one whole show, and GetNextShow stores it.
                Dim buffer(SerialPort1.BytesToRead - 1) As Byte
                SerialPort1.Read(buffer, 0, buffer.Length)
                GetNextShow(buffer)
            Case States.SendNextShow
                ' SendNextShow ignores the text it receives. Each reply event simply triggers the
                ' next 2048-byte block.
                serialrxtext = SerialPort1.ReadExisting()
                SendNextShow(serialrxtext)
            Case States.XmitFirmware
                serialrxtext = SerialPort1.ReadExisting()
                ' Firmware replies are single characters: "T" lets BtnFirmware_Click send the next
                ' record, and "7" makes it resend the previous one.
                Select Case serialrxtext
                    Case "T"
                        FeedMe = True
                    Case "7"
                        Retry = True
                End Select
            Case States.GetVersion
                serialrxtext = SerialPort1.ReadExisting()
                ' The whole reply text, whatever its length, becomes the version string shown in
                ' the status bar.
                FwVersion = serialrxtext
                UpdateStatusLabel2("Firmware Version: " & FwVersion)
                StateEngine.State = States.GetModel
                ' Two bytes are expected for the model reply to the "M" command written next.
                SerialPort1.ReceivedBytesThreshold = 2
                SerialPort1.Write("M")
            Case States.GetModel
                serialrxtext = SerialPort1.ReadExisting()
                ' The model reply ends the timed part of identification, so the timer is stopped
                ' here.
                Timer1.Enabled = False
                StateEngine.State = States.Standby
                ' ChangeModel swaps CurrentController and reshapes the form. It must run before
                ' the lines below, because they read Name, HasSerialNumber and the serial-number
                ' settings from the new controller object.
                ChangeModel(serialrxtext)
                UpdateStatusLabel3("Model: " & CurrentController.Name)
                ' lblFwVersion is owned by the UI thread and this handler runs on the serial
                ' thread, so the text is set through Invoke.
                If lblFwVersion.InvokeRequired Then
                    lblFwVersion.Invoke(New MethodInvoker(Sub() lblFwVersion.Text = "Available Firmware Version " & GetFwVersion()))
                Else
                    lblFwVersion.Text = "Available Firmware Version " & GetFwVersion()
                End If
                If CurrentController.HasSerialNumber = True Then
                    ' The threshold becomes the expected serial-number length, so the next event
                    ' fires only when the whole number is buffered.
                    SerialPort1.ReceivedBytesThreshold = CurrentController.SerialNumberLength
                    SerialPort1.Write(CurrentController.SerialNumberCommand)
                    StateEngine.State = States.GetSerialNumber
                Else
                    StateEngine.State = States.Standby
                End If
            Case States.GetSerialNumber
                serialrxtext = SerialPort1.ReadExisting()
                ' The whole buffered text is taken as the serial number. The state then returns to
                ' Standby, which ends identification.
                CurrentController.SerialNumber = serialrxtext
                UpdateStatusLabel4("Serial Number: " & CurrentController.SerialNumber)
                StateEngine.State = States.Standby
        End Select
    End Sub

    Private Sub SerialPort1_ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles SerialPort1.ErrorReceived
    End Sub

    'Get controller object, set appropriate visibility
    Private Sub ChangeModel(model As String)
        ' Called from the Load handler on the UI thread and from DataReceived on the serial
        ' thread. Every control change below therefore checks InvokeRequired and marshals only
        ' when needed.
        CurrentController = ControllerChoice.GetController(model)

        If BtnSaveLibrary.InvokeRequired Then
            BtnSaveLibrary.Invoke(New MethodInvoker(Sub() BtnSaveLibrary.Visible = CurrentController.BtnSavelibraryVisible))
        Else
            BtnSaveLibrary.Visible = CurrentController.BtnSavelibraryVisible
        End If

        If BtnWriteLibrary.InvokeRequired Then
            BtnWriteLibrary.Invoke(New MethodInvoker(Sub()
                                                         BtnWriteLibrary.Text = CurrentController.WriteLibraryCaption
                                                         BtnWriteLibrary.Visible = CurrentController.BtnWriteLibraryVisible
                                                     End Sub))
        Else
            BtnWriteLibrary.Text = CurrentController.WriteLibraryCaption
            BtnWriteLibrary.Visible = CurrentController.BtnWriteLibraryVisible
        End If

        ' For audio-only controllers the second tab is removed. Nothing in this form adds it back,
        ' so the tab stays hidden until the form is created again.
        If CurrentController.AudioOnly = True Then
            If TabControl1.InvokeRequired() Then
                TabControl1.Invoke(New MethodInvoker(Sub() TabControl1.TabPages.Remove(TabPage2)))
            Else
                TabControl1.TabPages.Remove(TabPage2)
            End If
        End If

        ' With a single trigger the trigger B labels are hidden. Nothing here shows them again for
        ' a later controller.
        If CurrentController.TriggerCount = 1 Then
            If LblTriggerBValue.InvokeRequired Then
                LblTriggerBValue.Invoke(New MethodInvoker(Sub() LblTriggerBValue.Visible = False))
            Else
                LblTriggerBValue.Visible = False
            End If
            If LblTriggerBCaption.InvokeRequired Then
                LblTriggerBCaption.Invoke(New MethodInvoker(Sub() LblTriggerBCaption.Visible = False))
            Else
                LblTriggerBCaption.Visible = False
            End If
        End If

        If BtnReadShows.InvokeRequired Then
            BtnReadShows.Invoke(New MethodInvoker(Sub() BtnReadShows.Text = CurrentController.ReadShowsCaption))
        Else
            BtnReadShows.Text = CurrentController.ReadShowsCaption
        End If

        If BtnWriteShows.InvokeRequired Then
            BtnWriteShows.Invoke(New MethodInvoker(Sub() BtnWriteShows.Text = CurrentController.WriteShowsCaption))
        Else
            BtnWriteShows.Text = CurrentController.WriteShowsCaption
        End If
        ' Picks the QR bitmap, or hides the QR controls, for the model just selected.
        LoadQrImage()
    End Sub

#Region "Receiving Data From Controller"

    ''' <summary>
    ''' _rxCount holds the number of table bytes received, and BtnReadShows_Click sets it back to 0.
    ''' _toCbuffer holds the raw table bytes. ReceiveToc, ReceiveV8Toc and Open_cfg fill it, and
    ''' Save_Toc and WriteV8Shows read it back.
    ''' </summary>
    Dim _rxCount As Integer
    Dim _toCbuffer As Byte()

    'Receive E3 show data and process accordingly
    Private Sub ReceiveShows(ByVal rxBytes As Byte())

        ' E3 header: byte 1 is the show count, byte 2 is "Y" for ambient mode and byte 3 is "O"
        ' for normally-open triggers. Byte 0 is not read.
        ShowCount = rxBytes(1)
        UpdatelblShowCount(ShowCount)

        If Chr(rxBytes(2)) = "Y" Then
            AmbientMode = True
            UpdateLblAmbientText("Yes")
        Else
            AmbientMode = False
            UpdateLblAmbientText("No")
        End If

        If Chr(rxBytes(3)) = "O" Then
            TriggerMode = Trigger.NormallyOpen
            UpdateLblTriggerText("N.O.")
        Else
            TriggerMode = Trigger.NormallyClosed
            UpdateLblTriggerText("N.C.")
        End If
        ' The ten table entries are parsed from the same batch. The header flags have to be set
        ' first, because AmbientMode decides the first show to read just below.
        ReceiveToc(rxBytes)
        ' Show 0 is the ambient show. Without ambient mode, reading starts at show 1.
        If AmbientMode = True Then CurrentShow = 0 Else CurrentShow = 1
        StateEngine.State = States.GetNextShow
        ' If the first show is empty, the exchange ends in Standby. Otherwise the threshold is set
        ' to that show's length: a 5000-byte show raises one event once all 5000 bytes are
        ' buffered. The same "*" is written in both branches, and only the state and threshold
        ' differ.
        If Toc(CurrentShow).ShowLength = 0 Then
            StateEngine.State = States.Standby
            SerialPort1.Write("*")
        Else
            SerialPort1.ReceivedBytesThreshold = Toc(CurrentShow).ShowLength
            SerialPort1.Write("*")
        End If

    End Sub

    'Receives Table of Contents for E3 or V8 show data and populates show list
    Public Sub ReceiveToc(ByVal rxBytes As Byte())

        ' The first batch is taken as the buffer itself. _rxCount then records its length for the
        ' comparison below.
        If _rxCount = 0 Then
            _toCbuffer = rxBytes
        Else
            ReDim _toCbuffer(_toCbuffer.Length + rxBytes.Length)
            Array.Copy(rxBytes, 0, _toCbuffer, _rxCount, rxBytes.Length)
        End If
        _rxCount = rxBytes.Length

        ' Parsing happens only when the received count equals the controller's ShowReadDataCount.
        ' BtnReadShows_Click uses the same value as the threshold, so normally one event delivers
        ' the whole table.
        If _rxCount = CurrentController.ShowReadDataCount Then
            For i = 0 To 9
                ' Entry i starts 16 bytes apart, offset by the 3 header bytes. Example: for show
                ' 2, entryOffset is 35, the start is bytes 36–39, the length is 40–43, and the clip
                ' number is byte 44.
                Dim entryOffset As Integer = i * 16 + 3
                With Toc(i)
                    ' BitConverter reads the four bytes in the machine's byte order, which is
                    ' least-significant byte first on little-endian hosts. WriteE3Shows reverses
                    ' that order when it sends the table back.
                    .ShowStart = BitConverter.ToUInt32(rxBytes, 1 + entryOffset)
                    .ShowLength = BitConverter.ToUInt32(rxBytes, 5 + entryOffset)
                    .AudioClipNum = rxBytes(9 + entryOffset)
                    ' Clip, volume and both delays above 99 are replaced with 0, so blank or unset
                    ' entries show as 0 in the list.
                    If .AudioClipNum > 99 Then .AudioClipNum = 0
                    .AudioVolumeNum = rxBytes(10 + entryOffset)
                    If .AudioVolumeNum > 99 Then .AudioVolumeNum = 0
                    .PreShowDelay = rxBytes(11 + entryOffset)
                    If .PreShowDelay > 99 Then .PreShowDelay = 0
                    .PostShowDelay = rxBytes(12 + entryOffset)
                    If .PostShowDelay > 99 Then .PostShowDelay = 0
                    .Configuration = rxBytes(13 + entryOffset)
                    ' The eight raw start and length bytes are also kept unchanged so that
                    ' Save_Show can write them back exactly as received.
                    .RawShowStart0 = rxBytes(1 + entryOffset)
                    .RawShowStart1 = rxBytes(2 + entryOffset)
                    .RawShowStart2 = rxBytes(3 + entryOffset)
                    .RawShowStart3 = rxBytes(4 + entryOffset)
                    .RawShowLength4 = rxBytes(5 + entryOffset)
                    .RawShowLength5 = rxBytes(6 + entryOffset)
                    .RawShowLength6 = rxBytes(7 + entryOffset)
                    .RawShowLength7 = rxBytes(8 + entryOffset)
                End With
            Next
            ' The list view is rebuilt only after all ten entries have been refreshed.
            RebuildShowList()
        End If
    End Sub

    'Receive data from V8
    Private Sub ReceiveV8Shows(ByVal rxBytes As Byte())
        ' Follows the same flow as ReceiveShows. Ambient mode, trigger mode and the show count
        ' come from the table itself, so they are set inside ReceiveV8Toc before the first show is
        ' chosen.
        ReceiveV8Toc(rxBytes)
        If AmbientMode = True Then CurrentShow = 0 Else CurrentShow = 1
        StateEngine.State = States.GetNextShow
        If Toc(CurrentShow).ShowLength = 0 Then
            StateEngine.State = States.Standby
            ' With an empty first show the exchange ends in Standby, and the threshold drops to 1
            ' so that any later byte raises an event.
            SerialPort1.ReceivedBytesThreshold = 1
            SerialPort1.Write("*")
        Else
            If Toc(CurrentShow).ShowLength = 0 Then
                SerialPort1.ReceivedBytesThreshold = 1
            Else
                ' One event fires once the whole first show is buffered, and GetNextShow then
                ' stores it.
                SerialPort1.ReceivedBytesThreshold = Toc(CurrentShow).ShowLength
            End If
            SerialPort1.Write("*")
        End If
    End Sub

    'Receive V8 Table of Contents data and change visible label accordingly
    Public Sub ReceiveV8Toc(ByVal rxBytes As Byte())
        ' Uses the same buffering as ReceiveToc, but the fields below are parsed from _toCbuffer
        ' instead of the batch argument.
        If _rxCount = 0 Then
            _toCbuffer = rxBytes
        Else
            ReDim _toCbuffer(_toCbuffer.Length + rxBytes.Length)
            Array.Copy(rxBytes, 0, _toCbuffer, _rxCount, rxBytes.Length)
        End If
        _rxCount = rxBytes.Length

        ' The layout needs 304 bytes. Ten 16-byte entries fill bytes 0–159. Byte 160 is the show
        ' count and byte 161 holds flag bits. Bytes 166 and 167 are the trigger actions and byte
        ' 172 is the LCD value. Eight 16-byte names fill bytes 175–302.
        If _rxCount >= 304 Then
            For i = 0 To 9
                ' Entries start at the buffer's first byte, with no header before them. For show 3
                ' the offset is 48, the start is bytes 48–51, the length is bytes 52–55 and the
                ' clip number is byte 56.
                Dim cfgOffset As Integer = i * 16
                With Toc(i)
                    .ShowStart = BitConverter.ToUInt32(_toCbuffer, 0 + cfgOffset)
                    ' Starts above 131072 and lengths above 65536 become 0, so an unset entry is
                    ' read as an empty show.
                    If .ShowStart > 131072 Then .ShowStart = 0
                    .ShowLength = BitConverter.ToUInt32(_toCbuffer, 4 + cfgOffset)
                    If .ShowLength > 65536 Then .ShowLength = 0
                    .AudioClipNum = _toCbuffer(8 + cfgOffset)
                    If .AudioClipNum > 99 Then .AudioClipNum = 0
                    .AudioVolumeNum = _toCbuffer(9 + cfgOffset)
                    If .AudioVolumeNum > 99 Then .AudioVolumeNum = 0
                    .PreShowDelay = _toCbuffer(10 + cfgOffset)
                    If .PreShowDelay > 99 Then .PreShowDelay = 0
                    .PostShowDelay = _toCbuffer(11 + cfgOffset)
                    If .PostShowDelay > 99 Then .PostShowDelay = 0
                    .Configuration = _toCbuffer(12 + cfgOffset)
                    .RawShowStart0 = _toCbuffer(0 + cfgOffset)
                    .RawShowStart1 = _toCbuffer(1 + cfgOffset)
                    .RawShowStart2 = _toCbuffer(2 + cfgOffset)
                    .RawShowStart3 = _toCbuffer(3 + cfgOffset)
                    .RawShowLength4 = _toCbuffer(4 + cfgOffset)
                    .RawShowLength5 = _toCbuffer(5 + cfgOffset)
                    .RawShowLength6 = _toCbuffer(6 + cfgOffset)
                    .RawShowLength7 = _toCbuffer(7 + cfgOffset)
                End With
            Next
            ShowCount = _toCbuffer(160)
            UpdatelblShowCount(ShowCount)
            ' Bit 1 is ambient, bit 2 is normally closed and bit 4 is lockout. WriteE3Shows and
            ' WriteV8Shows build flagBits with the same bits.
            If (_toCbuffer(161) And 1) Then
                AmbientMode = True
                UpdateLblAmbientText("Yes")
            Else
                AmbientMode = False
                UpdateLblAmbientText("No")
            End If

            If (_toCbuffer(161) And 2) Then
                TriggerMode = Trigger.NormallyClosed
                UpdateLblTriggerText("N.C")
            Else
                TriggerMode = Trigger.NormallyOpen
                UpdateLblTriggerText("N.O")
            End If

            If (_toCbuffer(161) And 4) Then
                LockMode = True
                UpdateLblLockoutText("Yes")
            Else
                LockMode = False
                UpdateLblLockoutText("No")
            End If

            ' Codes 0, 1 and 2 are Next, Previous and Stop, and any higher code starts a show
            ' numbered two below it. For example, 5 is shown as "# 3 Start".
            Select Case _toCbuffer(166)
                Case 0
                    UpdateLblTriggerAText("Next")
                Case 1
                    UpdateLblTriggerAText("Previous")
                Case 2
                    UpdateLblTriggerAText("Stop")
                Case Else
                    UpdateLblTriggerAText("# " & _toCbuffer(166) - 2 & " Start")
            End Select

            ' The raw action code is kept in the label's Tag, converted to its decimal text,
            ' alongside the readable caption.
            UpdateLblTriggerATag(_toCbuffer(166))
            Select Case _toCbuffer(167)
                Case 0
                    UpdateLblTriggerBText("Next")
                Case 1
                    UpdateLblTriggerBText("Previous")
                Case 2
                    UpdateLblTriggerBText("Stop")
                Case Else
                    UpdateLblTriggerBText("# " & _toCbuffer(167) - 2 & " Start")
            End Select
            UpdateLblTriggerBTag(_toCbuffer(167))
            ' The byte is passed where a string is expected, so the label shows its decimal value.
            UpdateLblLcdText(_toCbuffer(172))

            Dim t As New System.Text.ASCIIEncoding()
            For i = 0 To 7
                ' Each name is 16 ASCII bytes. Name 7 starts at 175 + 112 = 287 and ends at byte
                ' 302, the last byte this parser reads.
                OutputNames(i) = t.GetString(_toCbuffer, 175 + (i * 16), 16)
            Next

            RebuildShowList()
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblShowCount
    Private Sub UpdatelblShowCount(ByVal caption As String)
        ' This helper and the other label helpers here use BeginInvoke. The serial thread does not
        ' wait for the UI, so a label can update after code that ran later on the serial thread.
        If LblShowCount.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblShowCount.Text = caption))
        Else
            LblShowCount.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblLCD
    Private Sub UpdateLblLcdText(ByVal caption As String)
        If LblLCD.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblLCD.Text = caption))
        Else
            LblLCD.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblLockout 
    Private Sub UpdateLblLockoutText(ByVal caption As String)
        If LblLockout.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblLockout.Text = caption))
        Else
            LblLockout.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the LblTrigger
    Private Sub UpdateLblTriggerText(ByVal caption As String)
        If LblTrigger.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblTrigger.Text = caption))
        Else
            LblTrigger.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the LblAmbient
    Private Sub UpdateLblAmbientText(ByVal caption As String)
        If LblAmbient.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblAmbient.Text = caption))
        Else
            LblAmbient.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblTriggerAValue
    Private Sub UpdateLblTriggerAText(ByVal caption As String)
        If LblTriggerAValue.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblTriggerAValue.Text = caption))
        Else
            LblTriggerAValue.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblTriggerAValue tag
    Private Sub UpdateLblTriggerATag(ByVal caption As String)
        If LblTriggerAValue.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblTriggerAValue.Tag = caption))
        Else
            LblTriggerAValue.Tag = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblTriggerBValue
    Private Sub UpdateLblTriggerBText(ByVal caption As String)
        If LblTriggerBValue.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblTriggerBValue.Text = caption))
        Else
            LblTriggerBValue.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblTriggerBValue tag
    Private Sub UpdateLblTriggerBTag(ByVal caption As String)
        If LblTriggerBValue.InvokeRequired Then
            BeginInvoke(New MethodInvoker(Sub() LblTriggerBValue.Tag = caption))
        Else
            LblTriggerBValue.Tag = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblstatusStrip1
    Private Sub UpdateStatusLabel1(ByVal caption As String)
        ' The status-bar helpers use Invoke instead of BeginInvoke. A call from the serial thread
        ' blocks until the UI thread has set the text.
        If StatusStrip1.InvokeRequired Then
            StatusStrip1.Invoke(New MethodInvoker(Sub() ToolStripStatusLabel1.Text = caption))
        Else
            ToolStripStatusLabel1.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblstatusStrip2
    Private Sub UpdateStatusLabel2(ByVal caption As String)
        If StatusStrip1.InvokeRequired Then
            StatusStrip1.Invoke(New MethodInvoker(Sub() ToolStripStatusLabel2.Text = caption))
        Else
            ToolStripStatusLabel2.Text = caption
        End If
    End Sub


    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblstatusStrip3
    Private Sub UpdateStatusLabel3(ByVal caption As String)
        If StatusStrip1.InvokeRequired Then
            StatusStrip1.Invoke(New MethodInvoker(Sub() ToolStripStatusLabel3.Text = caption))
        Else
            ToolStripStatusLabel3.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of thread that is owner of the lblstatusStrip4
    Private Sub UpdateStatusLabel4(ByVal caption As String)
        If StatusStrip1.InvokeRequired Then
            StatusStrip1.Invoke(New MethodInvoker(Sub() ToolStripStatusLabel4.Text = caption))
        Else
            ToolStripStatusLabel4.Text = caption
        End If
    End Sub

    'Delegate that allows the code inside to be run in the context of the thread that is the owner of the listview
    Private Sub RebuildShowList()
        ' Always posted with BeginInvoke, even from the UI thread. The list is therefore rebuilt
        ' later and reads Toc as it stands when the UI thread runs the delegate, not as it stood
        ' at the call.
        ListShows.BeginInvoke(New MethodInvoker(Sub()
                                                    ListShows.Clear()
                                                    ListShows.View = View.Details
                                                    Dim columnheader1 As New ColumnHeader
                                                    Dim columnheader2 As New ColumnHeader
                                                    Dim columnheader3 As New ColumnHeader
                                                    Dim columnheader4 As New ColumnHeader
                                                    Dim columnheader5 As New ColumnHeader
                                                    Dim columnheader6 As New ColumnHeader
                                                    Dim columnheader7 As New ColumnHeader
                                                    Dim columnheader8 As New ColumnHeader
                                                    columnheader1.Text = "#"
                                                    columnheader1.TextAlign = HorizontalAlignment.Left
                                                    columnheader1.Width = 30
                                                    columnheader2.Text = "Start"
                                                    columnheader2.TextAlign = HorizontalAlignment.Left
                                                    columnheader2.Width = 100
                                                    columnheader3.Text = "Length"
                                                    columnheader3.TextAlign = HorizontalAlignment.Left
                                                    columnheader3.Width = 100
                                                    columnheader4.Text = "Clip"
                                                    columnheader4.TextAlign = HorizontalAlignment.Left
                                                    columnheader4.Width = 50
                                                    columnheader5.Text = "Vol"
                                                    columnheader5.TextAlign = HorizontalAlignment.Left
                                                    columnheader5.Width = 50
                                                    columnheader6.Text = "Pre"
                                                    columnheader6.TextAlign = HorizontalAlignment.Left
                                                    columnheader6.Width = 50
                                                    columnheader7.Text = "Post"
                                                    columnheader7.TextAlign = HorizontalAlignment.Left
                                                    columnheader7.Width = 50
                                                    columnheader8.Text = "Cfg"
                                                    columnheader8.TextAlign = HorizontalAlignment.Left
                                                    columnheader8.Width = 50
                                                    ListShows.Columns.Add(columnheader1)
                                                    ListShows.Columns.Add(columnheader2)
                                                    ListShows.Columns.Add(columnheader3)
                                                    ListShows.Columns.Add(columnheader4)
                                                    ListShows.Columns.Add(columnheader5)
                                                    ListShows.Columns.Add(columnheader6)
                                                    ListShows.Columns.Add(columnheader7)
                                                    ListShows.Columns.Add(columnheader8)

                                                    ' The sub-items are added in the same order as the
                                                    ' eight column headers. All ten entries are listed,
                                                    ' including empty ones.
                                                    Dim item As ListViewItem
                                                    For cfgShowIdx = 0 To 9
                                                        item = New ListViewItem
                                                        item.Text = CStr(cfgShowIdx)
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).ShowStart))
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).ShowLength))
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).AudioClipNum))
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).AudioVolumeNum))
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).PreShowDelay))
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).PostShowDelay))
                                                        item.SubItems.Add(CStr(Toc(cfgShowIdx).Configuration))
                                                        ListShows.Items.Add(item)
                                                    Next
                                                    ListShows.Refresh()
                                                End Sub))

    End Sub
#End Region

#Region "Writing Data to Controller"

    'Get show data from sd card of controller
    Private Sub GetNextShow(ByVal rxBytes As Byte())
        Dim numberOfShows As Integer
        ' Each batch becomes the whole buffer for the current show, and any earlier contents are
        ' replaced.
        ShowBuffer(CurrentShow) = rxBytes
        ' numberOfShows is the index of the last show: shows 0 to ShowCount−1 with ambient mode,
        ' or 1 to ShowCount without it. With ShowCount 4 that is 3 in ambient mode and 4
        ' otherwise.
        If AmbientMode = True Then numberOfShows = ShowCount - 1 Else numberOfShows = ShowCount

        ' After the last show is stored, the state returns to Standby and the user is asked
        ' whether to save. The prompt runs on the serial thread, so this event does not return
        ' until it is answered.
        If CurrentShow = numberOfShows Then
            StateEngine.State = States.Standby
            SerialPort1.Write("*")

            If MessageBox.Show("Save Shows to Computer?", "prompt", MessageBoxButtons.YesNo, MessageBoxIcon.None) = DialogResult.Yes Then
                ' Shows are saved only if a project folder was actually created.
                If CreateProject() Then SaveShowFiles()
            End If
            UpdateStatusLabel1("Done")
            Exit Sub
        Else
            CurrentShow = CurrentShow + 1
        End If
        ' An empty next show cannot fill a threshold of its own length, so the threshold drops to
        ' 1. If that empty show is also the last one, the exchange ends here instead.
        If Toc(CurrentShow).ShowLength = 0 Then
            If CurrentShow = numberOfShows Then
                StateEngine.State = States.Standby
                SerialPort1.Write("*")
                If MessageBox.Show("Save Shows to Computer?", "prompt", MessageBoxButtons.YesNo, MessageBoxIcon.None) = DialogResult.Yes Then
                    If CreateProject() Then SaveShowFiles()
                End If
                UpdateStatusLabel1("Done")
                Exit Sub
            Else
                SerialPort1.ReceivedBytesThreshold = 1
            End If
        Else
            ' The next event fires when the whole next show is buffered. The "*" below requests it
            ' in both branches that reach that line.
            SerialPort1.ReceivedBytesThreshold = Toc(CurrentShow).ShowLength
        End If
        SerialPort1.Write("*")
    End Sub

    'Send show data to controller
    Dim _byteCount As Integer
    ''' <summary>
    ''' _byteCount is the offset of the next block inside the current show's buffer.
    ''' _currentShowLength counts the bytes still to send. Both are set in WriteE3Shows and
    ''' WriteV8Shows, and CurrentShow moves on as each show finishes.
    ''' </summary>
    Dim _currentShowLength As Long
    ''' <summary>
    ''' Called once for each reply event in the SendNextShow state, and each call sends one block. A
    ''' 5000-byte show goes out as 2048, 2048 and then 904 bytes. The call that sends the 904 bytes
    ''' also moves on to the next show.
    ''' </summary>
    Private Sub SendNextShow(ByVal serialrxtext As String)
        ' Each controller reply is expected to be 6 bytes, so one reply raises one event and
        ' releases one block.
        SerialPort1.ReceivedBytesThreshold = 6
        If _currentShowLength > 2048 Then
            SerialPort1.Write(ShowBuffer(CurrentShow), _byteCount, 2048)
            _byteCount = _byteCount + 2048
            _currentShowLength = _currentShowLength - 2048
        Else
            ' An empty show sends "*" in place of data, which still counts as that show's turn.
            If _currentShowLength = 0 Then
                SerialPort1.Write("*")
            Else
                SerialPort1.Write(ShowBuffer(CurrentShow), _byteCount, _currentShowLength)
            End If

            CurrentShow = CurrentShow + 1
            ' The last show sent is number ShowCount, or ShowCount − 1 when show 0 is the ambient
            ' show, as GetNextShow reads them. After it, CurrentShow is reset to 1 and the state
            ' returns to Standby.
            If CurrentShow > ShowCount - If(AmbientMode, 1, 0) Then
                CurrentShow = 1
                StateEngine.State = States.Standby
                UpdateStatusLabel1("Download Complete")
            Else
                ' The offset restarts at 0 for the new show, and the remaining count becomes that
                ' show's full length.
                _byteCount = 0
                _currentShowLength = Toc(CurrentShow).ShowLength
            End If
        End If
    End Sub

    Private Sub BtnAddClip_Click(sender As Object, e As EventArgs) Handles BtnAddClip.Click
        With OpenFileDialog1
            .Title = "Please Select Files"
            .Filter = "Sound Files (*.wav;*.mp3)|*.wav;*.mp3"
            .Multiselect = True
        End With
        If OpenFileDialog1.ShowDialog <> DialogResult.Cancel Then
            ' The size and count are reset and loading starts at slot 0, so a new selection
            ' replaces the library. Dropping files onto the list appends instead.
            AudioPackageSize = 0
            AudioClipCount = 0
            LoadPlayList(0, OpenFileDialog1.FileNames)
            DisplayPlaylist()
        End If
    End Sub

    'Load existing library, choose to add new files to library
    Private Sub LoadPlayList(start As Integer, vfiles As String())
        ' Each pass of the For loop fills slot i with the next file that has a valid extension
        ' and fits. The While loop skips over rejected extensions and clips that do not fit.
        Dim fileLengthSum, loadCount As Integer
        loadCount = 0
        ' The progress bar measures bytes of controller audio memory used.
        ProgressBar1.Maximum = CurrentController.AudioRam
        For i = start To start + UBound(vfiles)
            While loadCount <= UBound(vfiles)
                If ValidAudioFile(vfiles(loadCount)) = False Then
                    loadCount = loadCount + 1
                    Continue While
                End If
                ' The slot is filled before the size check. A clip that does not fit is
                ' overwritten by the next candidate, or left in the slot beyond AudioClipCount.
                Library(i).FileName = vfiles(loadCount)
                Library(i).FileLength = FileLen(vfiles(loadCount))
                ' 8 bytes are added for each valid-extension file checked in this call, whether or
                ' not it fits. With AudioRam 1000, a 900-byte file fits because 0 + 8 + 900 = 908.
                ' A following 100-byte file does not fit, because 900 + 16 + 100 = 1016.
                fileLengthSum = fileLengthSum + 8 'account for overhead
                ' AudioPackageSize grows by the clip length alone. The overhead counted here lives
                ' only in the local fileLengthSum.
                If AudioPackageSize + fileLengthSum + Library(i).FileLength < CurrentController.AudioRam Then
                    AudioClipCount = AudioClipCount + 1
                    AudioPackageSize = AudioPackageSize + Library(i).FileLength
                    ProgressBar1.Value = AudioPackageSize
                    ProgressBar1.Refresh()
                    loadCount = loadCount + 1
                Else
                    loadCount = loadCount + 1
                    Continue While
                End If
                ' Leaves the While loop after a clip has been accepted, so the For loop moves on
                ' to the next slot.
                Exit While
            End While
        Next
        ' Reports the remaining space as AudioRam minus the clip bytes, without the per-file
        ' overhead.
        UpdateStatusLabel1(AudioClipCount & " Files Loaded. " & CurrentController.AudioRam - AudioPackageSize & " Bytes Avaliable")
        StatusStrip1.Refresh()
    End Sub

    'Check file extesnios for mp3 or wav
    Private Function ValidAudioFile(filename As String) As Boolean
        ' The extension is upper-cased before the comparison, so ".Mp3" and ".wav" are both
        ' accepted.
        Dim testext As String = UCase(Path.GetExtension(filename))
        Select Case testext
            Case ".MP3"
                Return True
            Case ".WAV"
                Return True
            Case Else
                Return False
        End Select
    End Function

    'Populates audioclip listview
    Private Sub DisplayPlaylist()
        ' Clear removes the columns as well as the items, so the headers are rebuilt each time.
        ListAudio.Clear()
        ListAudio.View = View.Details

        Dim columnheader1 As New ColumnHeader
        Dim columnheader2 As New ColumnHeader
        Dim columnheader3 As New ColumnHeader
        columnheader1.Text = "#"
        columnheader1.TextAlign = HorizontalAlignment.Left
        columnheader1.Width = 30
        columnheader2.Text = "File Name"
        columnheader2.TextAlign = HorizontalAlignment.Left
        columnheader2.Width = 350
        columnheader3.Text = "File Size"
        columnheader3.TextAlign = HorizontalAlignment.Left
        columnheader3.Width = 100
        ListAudio.Columns.Add(columnheader1)
        ListAudio.Columns.Add(columnheader2)
        ListAudio.Columns.Add(columnheader3)

        ' Only the first AudioClipCount slots are listed, numbered from 1.
        For i = 0 To AudioClipCount - 1
            Dim item As New ListViewItem
            item.Text = CStr(i + 1)
            item.SubItems.Add(Library(i).FileName)
            item.SubItems.Add(Library(i).FileLength)
            ListAudio.Items.Add(item)
        Next
        ListAudio.Refresh()
    End Sub

    'Handles loading of audio library
    Private Sub BtnWriteLibrary_Click(sender As Object, e As EventArgs) Handles BtnWriteLibrary.Click
        ' Sequence: "D", the clip count as one character, an address and length for each clip, the
        ' total size, and then the audio. The first packet is shortened, and the rest goes in
        ' 2048-byte blocks, each released by FeedMe.
        If StateEngine.State <> States.Standby Then Exit Sub
        If SerialPort1.IsOpen Then  '# open port
            ' Checking AudioPackageSize = 0 also guarantees that Library(0) holds a file before it
            ' is read below.
            If AudioPackageSize = 0 Then Exit Sub '# avoid sending nothing
            SerialPort1.ReceivedBytesThreshold = 6
            StateEngine.State = States.WriteAudio
            Text = ""

            ProgressBar1.Maximum = CInt(AudioPackageSize / 2048)
            SerialPort1.DiscardInBuffer()
            SerialPort1.Write("D")
            ' The count is sent as a single character code, so the number of clips must fit in one
            ' character.
            SerialPort1.Write(Chr(AudioClipCount))
            Dim i As UInt32
            ' For 3 clips the first address is 131072 + 24 = 131096. Each later clip starts where
            ' the previous one ends, at 131096 plus the first clip's length.
            Dim CurrentAddress As UInt32 = 131072 + (8 * AudioClipCount)  '# start Clips after 128K block
            Dim CurrentLength As UInt32
            For i = 0 To AudioClipCount - 1
                TX_Int32(CurrentAddress)
                CurrentLength = Library(i).FileLength
                TX_Int32(CurrentLength)
                CurrentAddress = CurrentAddress + CurrentLength
            Next
            UpdateStatusLabel1("Loading Audio Clips into Computer Memory")


            ''read audio file to single buffer
            Dim tmpbuf As Byte() = File.ReadAllBytes(Library(0).FileName)
            Dim dst As UInt32 = Library(0).FileLength
            Dim src As UInt32
            For i = 1 To AudioClipCount - 1
                src = Library(i).FileLength
                Dim newbuf As Byte() = File.ReadAllBytes(Library(i).FileName)
                ' ReDim's bound is an upper index, so the buffer keeps one element more than dst +
                ' src. A 1000-byte clip followed by a 500-byte clip gives an upper bound of 1500.
                ReDim Preserve tmpbuf(dst + src)
                System.Buffer.BlockCopy(newbuf, 0, tmpbuf, dst, src)
                dst += src
                ProgressBar1.Value = CInt(dst / 2048)
                ProgressBar1.Refresh()
            Next

            ' The total size is sent as four bytes through TX_Int32, after the address table.
            TX_Int32(AudioPackageSize)

            'send first packet plus fill, ensure it clears driver buffer if fed-me results


            Dim initialFillerSize As UInt16 = 8 * AudioClipCount


            ' The first packet is 2048 bytes minus 8 per clip, so the address table and that
            ' packet together fill 2048 bytes. With 3 clips the packet holds 2024 bytes.
            FeedMe = False
SendAudio:
            ' Resent from the start when the serial handler reports "Error!" before any "FeedMe"
            ' or "Ready!". The Do loop spins on the UI thread while the serial thread sets the
            ' flags.
            SerialPort1.Write(tmpbuf, 0, Math.Min(2048 - initialFillerSize, AudioPackageSize))
            Do
                If Retry = True Then
                    Retry = False
                    GoTo SendAudio
                End If
            Loop While Not FeedMe

            FeedMe = False

            UpdateStatusLabel1("Transmitting Audio clips to " & CurrentController.Name)

            ' The rest of the data starts after the first packet, in 2048-byte steps, with a
            ' shorter last block. With a 5000-byte package and 3 clips, i is 2024 and then 4072,
            ' and the last block is 928 bytes.
            For i = (2048 - initialFillerSize) To AudioPackageSize - 1 Step 2048
                If (i + 2048) > AudioPackageSize Then
                    SerialPort1.Write(tmpbuf, i, AudioPackageSize - i)
                Else
                    SerialPort1.Write(tmpbuf, i, 2048)
                End If

                ' Each block waits for FeedMe. Retry is not checked in this loop.
                While (Not FeedMe)
                End While
                ' A Dim with no initializer inside a loop keeps its value between passes, so
                ' blocksSent counts the blocks sent.
                Dim blocksSent As Integer
                blocksSent = blocksSent + 1
                ' The bar's maximum is the package size divided by 2048, so its value is capped at
                ' that maximum.
                If blocksSent <= ProgressBar1.Maximum Then ProgressBar1.Value = blocksSent

                FeedMe = False
                initialFillerSize = 0



            Next
            UpdateStatusLabel1("Audio Library Transmission Complete")
            StateEngine.State = States.Standby
        End If
    End Sub

    'Converts numeric data to hex string and sends to controler
    Private Sub TX_Int32(ByVal value As System.Single)
        Dim Hexchars As String
        Dim i As Integer
        Dim x As Integer
        Dim buf(1) As Byte

        ' One zero byte is written for each missing pair of hex digits. Six hex digits get one,
        ' and seven or eight get none.
        For i = 2 To 8 - Len(Hex(value)) Step 2
            SerialPort1.Write(Chr(0))

        Next i
        'check for and send single/ first nibble
        i = 1
        If (Len(Hex(value)) Mod 2 = 1) Then
            Hexchars = "&h" & Mid(Hex(value), i, 1)
            ' The "&h" text is converted to a Byte when assigned, so "&h18" becomes 24.
            buf(0) = Hexchars
            SerialPort1.Write(buf, 0, 1)
            i = 2
        End If
        For x = i To Len(Hex(value)) Step 2
            Hexchars = "&h" & Mid(Hex(value), x, 2)
            buf(0) = Hexchars
            SerialPort1.Write(buf, 0, 1)
        Next
    End Sub

    'Reset all show data to zero
    Private Sub BtnClearLibrary_Click(sender As Object, e As EventArgs) Handles BtnClearLibrary.Click
        ' Only the count and size are reset. The Library slots keep their old names, but
        ' DisplayPlaylist and the transfer code read only the first AudioClipCount slots.
        AudioClipCount = 0
        AudioPackageSize = 0
        ListAudio.Clear()
        ProgressBar1.Value = 0
        UpdateStatusLabel1(AudioClipCount & " Files Loaded. " & CurrentController.AudioRam - AudioPackageSize & " Bytes Avaliable")
        StatusStrip1.Refresh()
    End Sub

    'Drag drop handlers for clips box
    Private Sub ListAudio_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles ListAudio.DragEnter
        ' Only file drops are accepted. Any other data leaves the drop effect at its default, so
        ' it cannot be dropped.
        If e.Data.GetDataPresent(DataFormats.FileDrop, False) Then e.Effect = DragDropEffects.All
    End Sub

    Private Sub ListAudio_DragDrop(sender As Object, e As DragEventArgs) Handles ListAudio.DragDrop
        Dim droppedfiles As String()
        droppedfiles = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
        ' Dropped files are appended after the clips already loaded, and the space check counts
        ' the existing AudioPackageSize.
        LoadPlayList(AudioClipCount, droppedfiles)
        DisplayPlaylist()
    End Sub


#End Region

    Public Function GetFileName(path As String) As String
        Return System.IO.Path.GetFileNameWithoutExtension(path)
    End Function

    ''' <summary>
    ''' Present only to receive the event, and it takes no action.
    ''' </summary>
    Private Sub StateEngine_StateChanged(sender As Object, e As StateChangedEventArgs) Handles StateEngine.StateChanged

    End Sub

#Region "Controller Menu Buttons And Associated Methods"
    Private Sub BtnReadShows_Click(sender As Object, e As EventArgs) Handles BtnReadShows.Click
        If StateEngine.State <> States.Standby Then Exit Sub
        ' The state and _rxCount are set before the "u" command, so the table reply reaches the
        ' ReadShows branch and ReceiveToc starts with an empty count.
        StateEngine.State = States.ReadShows
        _rxCount = 0
        ' The threshold is the controller's full table size, so the whole table normally arrives
        ' in one event.
        SerialPort1.ReceivedBytesThreshold = CurrentController.ShowReadDataCount
        SerialPort1.Write("u")
        UpdateStatusLabel1("Reading Shows from Controller")
    End Sub

    ''' <summary>
    ''' Writes "000.LIB" in the project folder. It holds the same address and length table that
    ''' BtnWriteLibrary_Click sends, with each value as four big-endian bytes, followed by the clip
    ''' files in library order.
    ''' </summary>
    Private Sub BtnSaveLibrary_Click(sender As Object, e As EventArgs) Handles BtnSaveLibrary.Click
        Dim curFileSize As Long
        ' The guard passes for Standby and for any state whose enum value is below Standby.
        If StateEngine.State > States.Standby Then Exit Sub
        If AudioPackageSize = 0 Then Exit Sub
        Text = ""
        ProgressBar1.Maximum = CInt(AudioPackageSize / 2048)

        ' If no project exists, one is created. If that is cancelled, ProjectName stays empty and
        ' the check below skips the save.
        If Len(ProjectName) = 0 Then CreateProject()

        ' ProjectName already ends with a backslash, so the file name is appended directly.
        Dim tmpfilename As String = ProjectName & "000.LIB"

        If Len(ProjectName) Then
            ' An old file is deleted first because AppendByteToDisk only ever appends.
            If File.Exists(tmpfilename) Then File.Delete(tmpfilename)

            Dim CurrentAddress As UInt32 = 131072 + (8 * AudioClipCount)  '# start Clips after 128K block
            Dim CurrentLength As UInt32
            Dim LibraryContents As Byte()
            For i = 0 To AudioClipCount - 1
                LibraryContents = BitConverter.GetBytes(CurrentAddress)
                ' GetBytes uses machine order, so on little-endian hosts the bytes are reversed to
                ' send the most significant byte first, as TX_Int32 does.
                If BitConverter.IsLittleEndian Then LibraryContents = LibraryContents.Reverse.ToArray
                AppendByteToDisk(tmpfilename, LibraryContents)
                CurrentLength = Library(i).FileLength
                LibraryContents = BitConverter.GetBytes(CurrentLength)
                If BitConverter.IsLittleEndian Then LibraryContents = LibraryContents.Reverse.ToArray
                AppendByteToDisk(tmpfilename, LibraryContents)
                CurrentAddress = CurrentAddress + CurrentLength
            Next

            ProgressBar1.Value = 0
            UpdateStatusLabel1("Copying Audio Clips to Library File")
            For i = 0 To AudioClipCount - 1
                Dim AudioClip As Byte() = File.ReadAllBytes(Library(i).FileName)
                AppendByteToDisk(tmpfilename, AudioClip)
                curFileSize += Library(i).FileLength
                ProgressBar1.Value = CInt(curFileSize / 2048)
                ProgressBar1.Refresh()
            Next
            ProgressBar1.Value = 0
            UpdateStatusLabel1("Audio Library File Created")
        End If
    End Sub

#End Region

#Region "Saving Show Files"
    Private Sub AppendByteToDisk(ByVal filepathToAppendTo As String, ByRef content As Byte())
        ' Append mode creates the file if it is missing and writes after any existing bytes.
        Dim destFileStream As New IO.FileStream(filepathToAppendTo, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        destFileStream.Write(content, 0, content.Length)
        destFileStream.Close()
    End Sub

    ''' <summary>
    ''' Returns True only after a folder has been chosen, a name entered and the folder created. A
    ''' cancelled folder choice falls through to L0 and shows "Cancelled" in the failure box. An
    ''' empty name returns False without a message.
    ''' </summary>
    Private Function CreateProject() As Boolean
        On Error GoTo L0
        ' The folder browser reports its result through the shared ProjectOk and ProjectDir, not
        ' through a return value.
        BrowseFolderForDirectory(True)
        Dim msg As String
        If ProjectOk Then
            Dim tempProjectName As String
            tempProjectName = InputBox("Enter Project Name", "New Project", "")
            If Len(tempProjectName) > 0 Then
                ' The trailing backslash lets the save routines append file names directly, giving
                ' paths such as the project folder plus "001.V8S".
                ProjectName = ProjectDir & "\" & tempProjectName & "\"
                My.Computer.FileSystem.CreateDirectory(ProjectName)
                msg = "Project Folder: " & tempProjectName & " Created" & vbCrLf
                MessageBox.Show(msg, "Project Creation Status", MessageBoxButtons.OK)
                Return True
            Else
                Return False
            End If
        Else
            msg = "Cancelled"
        End If
L0:
        ' Reached after any error and on the cancelled path. On the cancelled path Err.Description
        ' is empty, so only "Cancelled" appears.
        msg = msg & vbCrLf & Err.Description
        MessageBox.Show(msg, "Project Creation Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' Saves the same show range that GetNextShow reads. With ambient mode and ShowCount 3 that is
    ''' shows 0, 1 and 2; without it, shows 1 to 3.
    ''' </summary>
    Private Sub SaveShowFiles()
        Dim showIdx, lastShow As Integer

        If AmbientMode = True Then
            CurrentShow = 0
            lastShow = ShowCount - 1
            ' E3 files get a 16-byte entry header in front of the data. Other models save raw
            ' data, and their entries go into 000.CFG.
            If CurrentController.Name = "E3" Then
                Save_Show()
            Else
                Save_V8_Show()
            End If
        Else
            lastShow = ShowCount
        End If

        For showIdx = 1 To lastShow
            CurrentShow = showIdx
            If CurrentController.Name = "E3" Then
                Save_Show()
            Else
                Save_V8_Show()
            End If
        Next

        ' Only V8, 4+ and E3+ get a .CFG file written from _toCbuffer.
        If CurrentController.Name = "V8" Then Save_Toc()
        If CurrentController.Name = "4+" Then Save_Toc()
        If CurrentController.Name = "E3+" Then Save_Toc()


    End Sub
    ''' <summary>
    ''' Writes the show's 16-byte entry: the raw start and length bytes, clip, volume, both delays
    ''' and the configuration byte, then three 0xFF bytes. The show data follows. Open_Show reads
    ''' this layout back and skips 16 bytes to reach the data.
    ''' </summary>
    Public Function Save_Show() As Boolean
        On Error GoTo L0
        Dim filename As String = ProjectName & Format(CurrentShow, "000") & ".V8S"
        If Len(filename) Then
            If File.Exists(filename) Then File.Delete(filename)
        End If
        ' The FileStream is closed before WriteAllBytes opens the same file again to append to it.
        Dim f As New IO.FileStream(filename, FileMode.Create)
        f.WriteByte(Toc(CurrentShow).RawShowStart0)
        f.WriteByte(Toc(CurrentShow).RawShowStart1)
        f.WriteByte(Toc(CurrentShow).RawShowStart2)
        f.WriteByte(Toc(CurrentShow).RawShowStart3)
        f.WriteByte(Toc(CurrentShow).RawShowLength4)
        f.WriteByte(Toc(CurrentShow).RawShowLength5)
        f.WriteByte(Toc(CurrentShow).RawShowLength6)
        f.WriteByte(Toc(CurrentShow).RawShowLength7)
        f.WriteByte(Toc(CurrentShow).AudioClipNum)
        f.WriteByte(Toc(CurrentShow).AudioVolumeNum)
        f.WriteByte(Toc(CurrentShow).PreShowDelay)
        f.WriteByte(Toc(CurrentShow).PostShowDelay)
        f.WriteByte(Toc(CurrentShow).Configuration)
        f.WriteByte(&HFF)
        f.WriteByte(&HFF)
        f.WriteByte(&HFF)
        f.Close()
        ' The append flag is True, so the data lands after the 16-byte header.
        My.Computer.FileSystem.WriteAllBytes(filename, ShowBuffer(CurrentShow), True)

        Save_Show = True
        ' Mid strips the project folder from the path, so the status shows only a name such as
        ' "001.V8S".
        UpdateStatusLabel1("Show Saved as: " & Mid(filename, Len(ProjectName) + 1))
        Exit Function
L0:
        Save_Show = False
        UpdateStatusLabel1("Show Save Failed: " & Err.Description)
    End Function
    ''' <summary>
    ''' Saves the raw show bytes only. This model's entries live in 000.CFG, which Save_Toc writes.
    ''' </summary>
    Public Function Save_V8_Show() As Boolean
        On Error GoTo L0
        Dim filename As String = ProjectName & Format(CurrentShow, "000") & ".V8S"
        If Len(filename) Then
            If File.Exists(filename) Then File.Delete(filename)
        End If

        My.Computer.FileSystem.WriteAllBytes(filename, ShowBuffer(CurrentShow), False)

        Save_V8_Show = True
        UpdateStatusLabel1("Show Saved as: " & Mid(filename, Len(ProjectName) + 1))
        Exit Function
L0:
        Save_V8_Show = False
        UpdateStatusLabel1("Show Save Failed: " & Err.Description)
    End Function

    Public Function Save_Toc() As Boolean
        On Error GoTo L0
        ' Format(0, "000") gives "000", so the table is saved as "000.CFG", the name Open_cfg
        ' looks for.
        Dim filename As String = ProjectName & Format(0, "000") & ".CFG"
        If Len(filename) Then
            If File.Exists(filename) Then File.Delete(filename)
        End If

        ' The received table is written byte for byte, so Open_cfg and WriteV8Shows can reuse the
        ' same offsets.
        My.Computer.FileSystem.WriteAllBytes(filename, _toCbuffer, False)

        Save_Toc = True
        UpdateStatusLabel1("CFG Saved as: " & Mid(filename, Len(ProjectName) + 1))
        Exit Function
L0:
        Save_Toc = False
        UpdateStatusLabel1("CFG Save Failed: " & Err.Description)
    End Function

    ''' <summary>
    ''' CreateProject can be called on the serial thread from GetNextShow, so the method re-runs
    ''' itself on the UI thread. Invoke waits, so ProjectOk and ProjectDir are set before the caller
    ''' continues.
    ''' </summary>
    Public Sub BrowseFolderForDirectory(displayNewButton As Boolean)
        If ListShows.InvokeRequired Then
            ListShows.Invoke(New MethodInvoker(Sub() BrowseFolderForDirectory(displayNewButton)))
        Else
            With FolderBrowserDialog1
                .ShowNewFolderButton = displayNewButton
                If (.ShowDialog() = DialogResult.OK) Then
                    ProjectDir = FolderBrowserDialog1.SelectedPath
                    ProjectOk = True
                Else
                    ProjectOk = False
                End If
            End With
        End If
    End Sub
#End Region

#Region "Opening Show Files"
    Private Sub BtnSaveShows_Click(sender As Object, e As EventArgs) Handles BtnSaveShows.Click
        ' Saves the shows currently held in Toc and ShowBuffer, whether they came from the
        ' controller or from disk.
        If CreateProject() Then SaveShowFiles()
    End Sub

    Private Sub BtnOpenShows_Click(sender As Object, e As EventArgs) Handles BtnOpenShows.Click
        On Error GoTo L0
        If StateEngine.State <> States.Standby Then Exit Sub
        ' The count and ambient flag are reset because E3 loading rebuilds them from the files it
        ' finds, and Open_cfg sets them for other models.
        ShowCount = 0 ''## reset showcount
        AmbientMode = False ''## reset AmbientMode

        BrowseFolderForDirectory(False)
        If ProjectOk = False Then Exit Sub

        ' V8, 4+, 4M and E3+ load their entries and settings from 000.CFG before the show files.
        If CurrentController.Name = "V8" Then Open_cfg()
        If CurrentController.Name = "4+" Then Open_cfg()
        If CurrentController.Name = "4M" Then Open_cfg()
        If CurrentController.Name = "E3+" Then Open_cfg()

        For showIdx As Integer = 0 To 9
            CurrentShow = showIdx

            ' E3 show files carry their own entries, and each file found raises ShowCount. The
            ' labels are refreshed on every pass.
            If CurrentController.Name = "E3" Then
                Open_Show()
                UpdatelblShowCount(ShowCount)
                If AmbientMode = True Then
                    UpdateLblAmbientText("Yes")
                Else
                    UpdateLblAmbientText("No")
                End If
            Else
                Open_V8_Show()
            End If

        Next
        ' The list is refreshed once, after all ten slots have been tried.
        RebuildShowList()

        UpdateStatusLabel1("Show Loading Complete. Loaded " & ShowCount & " shows")
        Exit Sub
L0:
        UpdateStatusLabel1(Err.Description)

    End Sub

    Public Sub Open_cfg()
        On Error GoTo L0
        ' The name is spelt as Save_Toc writes it, "000.CFG": off Windows, file names keep their case.
        ' The file needs at least 303 bytes for the names read below.
        Dim filename As String = ProjectDir & "\000.CFG"
        If Len(filename) Then
            If File.Exists(filename) Then
                _toCbuffer = File.ReadAllBytes(filename)
                ' CurrentShow is used as the loop counter, so it ends at 10. The caller sets it
                ' again for each show it opens.
                For CurrentShow = 0 To 9
                    With Toc(CurrentShow)
                        .RawShowStart0 = _toCbuffer(CurrentShow * 16)
                        .RawShowStart1 = _toCbuffer(CurrentShow * 16 + 1)
                        .RawShowStart2 = _toCbuffer(CurrentShow * 16 + 2)
                        .RawShowStart3 = _toCbuffer(CurrentShow * 16 + 3)
                        .RawShowLength4 = _toCbuffer(CurrentShow * 16 + 4)
                        .RawShowLength5 = _toCbuffer(CurrentShow * 16 + 5)
                        .RawShowLength6 = _toCbuffer(CurrentShow * 16 + 6)
                        .RawShowLength7 = _toCbuffer(CurrentShow * 16 + 7)
                        .AudioClipNum = _toCbuffer(CurrentShow * 16 + 8)
                        .AudioVolumeNum = _toCbuffer(CurrentShow * 16 + 9)
                        .PreShowDelay = _toCbuffer(CurrentShow * 16 + 10)
                        .PostShowDelay = _toCbuffer(CurrentShow * 16 + 11)
                        ' Out-of-range values are replaced after all the raw bytes are read, the
                        ' same rule as the received table.
                        If .AudioClipNum > 99 Then .AudioClipNum = 0
                        If .AudioVolumeNum > 99 Then .AudioVolumeNum = 0
                        If .PreShowDelay > 99 Then .PreShowDelay = 0
                        If .PostShowDelay > 99 Then .PostShowDelay = 0
                        .Configuration = _toCbuffer(CurrentShow * 16 + 12)
                        ' Start and length use the machine byte order, as in ReceiveV8Toc.
                        .ShowStart = BitConverter.ToUInt32(_toCbuffer, 0 + CurrentShow * 16)
                        .ShowLength = BitConverter.ToUInt32(_toCbuffer, 4 + CurrentShow * 16)
                    End With
                Next

                ShowCount = _toCbuffer(160)
                UpdatelblShowCount(ShowCount)
                If (_toCbuffer(161) And 1) Then
                    AmbientMode = True
                    UpdateLblAmbientText("Yes")
                Else
                    AmbientMode = False
                    UpdateLblAmbientText("No")
                End If

                If (_toCbuffer(161) And 2) Then
                    TriggerMode = Trigger.NormallyClosed
                    UpdateLblTriggerText("N.C")
                Else
                    TriggerMode = Trigger.NormallyOpen
                    UpdateLblTriggerText("N.O")
                End If

                If (_toCbuffer(161) And 4) Then
                    LockMode = True
                    UpdateLblLockoutText("Yes")
                Else
                    LockMode = False
                    UpdateLblLockoutText("No")
                End If

                Select Case _toCbuffer(166)
                    Case 0
                        UpdateLblTriggerAText("Next")
                    Case 1
                        UpdateLblTriggerAText("Previous")
                    Case 2
                        UpdateLblTriggerAText("Stop")
                    Case Else
                        UpdateLblTriggerAText("# " & _toCbuffer(166) - 2 & " Start")
                End Select

                UpdateLblTriggerATag(_toCbuffer(166))
                Select Case _toCbuffer(167)
                    Case 0
                        UpdateLblTriggerBText("Next")
                    Case 1
                        UpdateLblTriggerBText("Previous")
                    Case 2
                        UpdateLblTriggerBText("Stop")
                    Case Else
                        UpdateLblTriggerBText("# " & _toCbuffer(167) - 2 & " Start")
                End Select
                UpdateLblTriggerBTag(_toCbuffer(167))
                UpdateLblLcdText(_toCbuffer(172))

                Dim t As New System.Text.ASCIIEncoding()
                For i = 0 To 7
                    OutputNames(i) = t.GetString(_toCbuffer, 175 + (i * 16), 16)
                Next
                UpdateStatusLabel1("Config Opened: " & Mid(filename, Len(ProjectDir) + 1))
                Exit Sub
            End If
        End If

        UpdateStatusLabel1("Cfg File Not Found.")
        Exit Sub
L0:
        UpdateStatusLabel1(Err.Description)
    End Sub

    Public Sub Open_Show()
        On Error GoTo L0
        ' The name combines the three-digit show number with the controller's FileExtension.
        Dim filename As String = ProjectDir & "\" & Format(CurrentShow, "000") & CurrentController.FileExtension
        Dim fileContents() As Byte
        If Len(filename) Then
            If File.Exists(filename) Then
                fileContents = File.ReadAllBytes(filename)
                Toc(CurrentShow).RawShowStart0 = fileContents(0)
                Toc(CurrentShow).RawShowStart1 = fileContents(1)
                Toc(CurrentShow).RawShowStart2 = fileContents(2)
                Toc(CurrentShow).RawShowStart3 = fileContents(3)
                Toc(CurrentShow).RawShowLength4 = fileContents(4)
                Toc(CurrentShow).RawShowLength5 = fileContents(5)
                Toc(CurrentShow).RawShowLength6 = fileContents(6)
                Toc(CurrentShow).RawShowLength7 = fileContents(7)
                Toc(CurrentShow).AudioClipNum = fileContents(8)
                Toc(CurrentShow).AudioVolumeNum = fileContents(9)
                Toc(CurrentShow).PreShowDelay = fileContents(10)
                Toc(CurrentShow).PostShowDelay = fileContents(11)
                Toc(CurrentShow).Configuration = fileContents(12)
                Toc(CurrentShow).ShowStart = BitConverter.ToUInt32(fileContents, 0)
                Toc(CurrentShow).ShowLength = BitConverter.ToUInt32(fileContents, 4)
                ' The length comes from bytes 4–7 of the header. A 300-byte show needs a file of
                ' at least 316 bytes, and ReDim gives an upper bound of 300, which is 301
                ' elements.
                ReDim ShowBuffer(CurrentShow)(Toc(CurrentShow).ShowLength)
                Array.Copy(fileContents, 16, ShowBuffer(CurrentShow), 0, Toc(CurrentShow).ShowLength)

                ' Every file found counts as a show, including show 0.
                ShowCount += 1

                ' A file for show 0 means an ambient show exists, so ambient mode is switched on.
                If CurrentShow = 0 Then
                    AmbientMode = True
                End If
                UpdateStatusLabel1("Show Opened: " & Mid(filename, Len(ProjectDir) + 1))
                Exit Sub
            End If
        End If
        UpdateStatusLabel1("Show " & CurrentShow & " File Not Found.")
        Exit Sub
L0:
        UpdateStatusLabel1(Err.Description)
    End Sub

    Public Sub Open_V8_Show()
        On Error GoTo L0
        Dim filename As String = ProjectDir & "\" & Format(CurrentShow, "000") & ".V8S"
        If Len(filename) = 0 Then Exit Sub
        If File.Exists(filename) Then
            ReDim ShowBuffer(CurrentShow)(Toc(CurrentShow).ShowLength)
            ' The whole file becomes the show buffer. Its length is not compared with the entry
            ' loaded from 000.CFG.
            ShowBuffer(CurrentShow) = File.ReadAllBytes(filename)
            UpdateStatusLabel1("Show Opened: " & Mid(filename, Len(ProjectDir) + 1))
        Else
            UpdateStatusLabel1("Show " & CurrentShow & " File Not Found.")
        End If
        Exit Sub
L0:
        UpdateStatusLabel1(Err.Description)
    End Sub

#End Region
    Private Sub BtnWriteShows_Click(sender As Object, e As EventArgs) Handles BtnWriteShows.Click
        ' Nothing is sent when no shows are loaded.
        If ShowCount = 0 Then Exit Sub
        If CurrentController.Name = "E3" Then
            WriteE3Shows()
        Else
            WriteV8Shows()
        End If
    End Sub


    ''' <summary>
    ''' Sends "d", then ten 16-byte entries, then a 4-byte settings block. The shows themselves go
    ''' out later, one block per controller reply, through SendNextShow.
    ''' </summary>
    Private Sub WriteE3Shows()
        Dim shw As Integer
        If StateEngine.State <> States.Standby Then Exit Sub
        If SerialPort1.IsOpen Then  '# open port
            SerialPort1.ReceivedBytesThreshold = 6
            StateEngine.State = States.WriteShows
            Text = ""
            SerialPort1.Write("d")
            Dim flagBits As Byte
            ' One 16-byte array is reused. Bytes 8–15 hold each entry's settings, and bytes 0–3
            ' later hold the settings block.
            Dim dataByte As Byte() = New Byte(15) {}

            For shw = 0 To 9
                Dim dataInt32 As Byte() = BitConverter.GetBytes(Toc(shw).ShowStart)
                ' The start and length are reversed to big-endian on little-endian hosts, the
                ' opposite of the order ReceiveToc reads them in.
                If BitConverter.IsLittleEndian Then dataInt32 = dataInt32.Reverse.ToArray
                SerialPort1.Write(dataInt32, 0, 4)
                dataInt32 = BitConverter.GetBytes(Toc(shw).ShowLength)
                If BitConverter.IsLittleEndian Then dataInt32 = dataInt32.Reverse.ToArray
                SerialPort1.Write(dataInt32, 0, 4)
                dataByte(8) = Toc(shw).AudioClipNum
                dataByte(9) = Toc(shw).AudioVolumeNum
                dataByte(10) = Toc(shw).PreShowDelay
                dataByte(11) = Toc(shw).PostShowDelay
                dataByte(12) = Toc(shw).Configuration
                ' The three 0xFF bytes fill each entry out to 16 bytes, the same padding that
                ' Save_Show writes.
                dataByte(13) = &HFF
                dataByte(14) = &HFF
                dataByte(15) = &HFF
                SerialPort1.Write(dataByte, 8, 8)
            Next
            'send config
            flagBits = 0
            ' These are the same bits that ReceiveV8Toc and Open_cfg decode from byte 161.
            If AmbientMode = True Then flagBits = flagBits Or 1
            If TriggerMode = Trigger.NormallyClosed Then flagBits = flagBits Or 2
            If LockMode = True Then flagBits = flagBits Or 4
            'reference lib_file vector
            Dim RefNum As Byte
            If AmbientMode = True Then
                ' RefNum becomes 1 when the first show sent starts at 65535 or above, and 0
                ' otherwise.
                If Toc(0).ShowStart >= 65535 Then RefNum = 1 Else RefNum = 0
            Else
                If Toc(1).ShowStart >= 65535 Then RefNum = 1 Else RefNum = 0
            End If
            dataByte(0) = ShowCount
            dataByte(1) = flagBits
            dataByte(2) = &H20
            dataByte(3) = RefNum
            SerialPort1.Write(dataByte, 0, 4)

            ' Sending starts from the same first show that the read routines use.
            If AmbientMode = True Then CurrentShow = 0 Else CurrentShow = 1
            _byteCount = 0
            _currentShowLength = Toc(CurrentShow).ShowLength
            ' Replies arriving before this line meet the WriteShows state, which no DataReceived
            ' branch handles, so they stay buffered. After it, each reply sends the next block.
            StateEngine.State = States.SendNextShow
        End If
    End Sub

    ''' <summary>
    ''' Follows WriteE3Shows, then adds the stored settings bytes. Ten entries (160 bytes) plus the
    ''' 4-byte block plus 140 bytes makes 304, the same size ReceiveV8Toc expects.
    ''' </summary>
    Private Sub WriteV8Shows()
        Dim shw As Integer
        If StateEngine.State <> States.Standby Then Exit Sub
        If SerialPort1.IsOpen Then  '# open port
            SerialPort1.ReceivedBytesThreshold = 6
            StateEngine.State = States.WriteShows
            Text = ""
            SerialPort1.Write("d")
            Dim flagBits As Byte
            Dim dataByte As Byte() = New Byte(15) {}

            For shw = 0 To 9
                Dim dataInt32 As Byte() = BitConverter.GetBytes(Toc(shw).ShowStart)
                If BitConverter.IsLittleEndian Then dataInt32 = dataInt32.Reverse.ToArray
                SerialPort1.Write(dataInt32, 0, 4)
                dataInt32 = BitConverter.GetBytes(Toc(shw).ShowLength)
                If BitConverter.IsLittleEndian Then dataInt32 = dataInt32.Reverse.ToArray
                SerialPort1.Write(dataInt32, 0, 4)
                dataByte(8) = Toc(shw).AudioClipNum
                dataByte(9) = Toc(shw).AudioVolumeNum
                dataByte(10) = Toc(shw).PreShowDelay
                dataByte(11) = Toc(shw).PostShowDelay
                dataByte(12) = Toc(shw).Configuration
                dataByte(13) = &HFF
                dataByte(14) = &HFF
                dataByte(15) = &HFF
                SerialPort1.Write(dataByte, 8, 8)
            Next
            'send config
            flagBits = 0
            If AmbientMode = True Then flagBits = flagBits Or 1
            If TriggerMode = Trigger.NormallyClosed Then flagBits = flagBits Or 2
            If LockMode = True Then flagBits = flagBits Or 4
            'reference lib_file vector
            Dim RefNum As Byte
            If AmbientMode = True Then
                If Toc(0).ShowStart >= 65535 Then RefNum = 1 Else RefNum = 0
            Else
                If Toc(1).ShowStart >= 65535 Then RefNum = 1 Else RefNum = 0
            End If
            ' These four bytes take the place of bytes 160–163 of the table: the show count, the
            ' flag byte, and the fixed bytes 0x20 and RefNum.
            dataByte(0) = ShowCount
            dataByte(1) = flagBits
            dataByte(2) = &H20
            dataByte(3) = RefNum
            SerialPort1.Write(dataByte, 0, 4)

            'send rest of config
            SerialPort1.Write(_toCbuffer, 164, 140)

            If AmbientMode = True Then CurrentShow = 0 Else CurrentShow = 1
            _byteCount = 0
            _currentShowLength = Toc(CurrentShow).ShowLength
            StateEngine.State = States.SendNextShow
        End If
    End Sub

    ''' <summary>
    ''' The embedded firmware is split into records and sent one record per "T" reply, starting
    ''' after the "F" command. A "7" reply resends the last record. More than 40 retries in a row
    ''' sends "x" and aborts.
    ''' </summary>
    Private Sub BtnFirmware_Click(sender As Object, e As EventArgs) Handles BtnFirmware.Click
        Dim lastByte, numOfRetries As Integer
        Dim Hexfile As New List(Of Byte())
        If StateEngine.State <> States.Standby Then Exit Sub
        If SerialPort1.IsOpen Then  '# open port
            If Not GetHexFile(Hexfile, lastByte) Then Exit Sub
            SerialPort1.ReceivedBytesThreshold = 1
            StateEngine.State = States.XmitFirmware
            Text = ""
            ' lastByte is the record count, so the progress bar counts records.
            ProgressBar1.Maximum = lastByte
            SerialPort1.Write("F")
            Dim i As Integer = 0

            Do
                ' DoEvents keeps the form responsive while this loop waits for the serial thread
                ' to set FeedMe or Retry.
                Application.DoEvents()
                If FeedMe Then
                    FeedMe = False
                    numOfRetries = 0
                ElseIf Retry Then
                    Retry = False
                    ' i is stepped back so the record just sent goes out again. If i is 5 after
                    ' record 4 was sent, it becomes 4.
                    i = i - 1
                    numOfRetries += 1
                    If numOfRetries > 40 Then
                        SerialPort1.Write("x")
                        UpdateStatusLabel1("Firmware Download Aborted")
                        StateEngine.State = States.Standby
                        Exit Sub
                    End If
                Else
                    ' In a Do...Loop While, Continue Do jumps to the condition, so the loop keeps
                    ' polling until a flag is set.
                    Continue Do
                End If
                SerialPort1.Write(Hexfile(i), 0, Hexfile(i).Length)
                ProgressBar1.Value = i
                i = i + 1
            Loop While i < lastByte
            StateEngine.State = States.Standby
            'reset controler
            If MsgBox("Reset " & CurrentController.Name & " and apply Firmware update?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' After the reset command the port is disposed and the form closes. An IOException
                ' from Dispose is ignored.
                SerialPort1.Write("r")
                Try
                    SerialPort1.Dispose()
                Catch ex As IOException
                End Try
                Me.Close()
            Else
                MsgBox("Firmware will be installed on next controller power cycle")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only 4+, E3+ and V8 have a bitmap. Every other model hides the QR picture and its button.
    ''' </summary>
    Private Sub LoadQrImage()
        Select Case CurrentController.Name
            Case "4+"
                DisplayQr(My.Resources._4_FW1_12)
            Case "E3+"
                DisplayQr(My.Resources.E3pFW1_12)
            Case "V8"
                DisplayQr(My.Resources.V8FW1_08)
            Case Else
                DisplayQr(Nothing)
        End Select
    End Sub

    Private Sub DisplayQr(bmpName As Bitmap)

        If bmpName Is Nothing Then
            If QRdisplay.InvokeRequired Then
                QRdisplay.Invoke(New MethodInvoker(Sub()
                                                       QRdisplay.Visible = False
                                                       BtnQRcode.Visible = False
                                                   End Sub))
            Else
                QRdisplay.Visible = False
                BtnQRcode.Visible = False
            End If
        Else
            ' The bitmap is also kept in QRimage, which BtnQRcode_Click converts and sends.
            QRimage = bmpName
            If QRdisplay.InvokeRequired Then
                QRdisplay.Invoke(New MethodInvoker(Sub()
                                                       QRdisplay.Image = bmpName
                                                       QRdisplay.Refresh()
                                                       QRdisplay.Visible = True
                                                       BtnQRcode.Visible = True
                                                   End Sub))
            Else
                QRdisplay.Image = bmpName
                QRdisplay.Refresh()
                QRdisplay.Visible = True
                BtnQRcode.Visible = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the firmware version text stored in the resources for the current model, or a fixed
    ''' message for other models.
    ''' </summary>
    Private Function GetFwVersion() As String
        Select Case CurrentController.Name
            Case "MP3-WS"
                Return My.Resources.FwVer_FourM
            Case "4+"
                Return My.Resources.FwVer_FourPlay
            Case "E3+"
                Return My.Resources.FwVer_E3Plus
            Case "M1"
                Return My.Resources.FwVer_M1
            Case "V8"
                Return My.Resources.FwVer_V8
            Case "E3"
                Return My.Resources.FwVer_E3
            Case Else
                Return "Firmware Update Not Available"
        End Select
    End Function

    ''' <summary>
    ''' Splits the model's embedded hex text into records, one per line. A CR is skipped and an LF
    ''' ends a record. The ':' is kept as the first byte, and each following pair of hex digits
    ''' becomes one byte, so ":10AB" gives the bytes 0x3A, 0x10, 0xAB.
    ''' </summary>
    Private Function GetHexFile(ByRef fwbytes As List(Of Byte()), ByRef totalLen As Integer) As Boolean

        Dim HexFileData As Byte()
        Dim b As Byte()
        Dim bytepos As Integer = 0
        Dim strpos As Integer = 0
        Dim hexchars As String = Nothing

        Select Case CurrentController.Name
            Case "MP3-WS"
                HexFileData = My.Resources._4play1_4FW
            Case "4+"
                HexFileData = My.Resources._4playPlus1_12_FW
            Case "E3+"
                HexFileData = My.Resources.E3Plus_1_13Fw
            Case "M1"
                HexFileData = My.Resources.E3amp_1_0_FW
            Case "V8"
                ' For V8 an update is offered only when the user confirms a full-size SD card.
                If MsgBox("Full Size SD card?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    MsgBox("Firmware update not available")
                    Return False
                Else
                    HexFileData = My.Resources.E8_1_7fw
                End If
                Exit Select
            Case "E3"
                HexFileData = My.Resources.E3_1_6_fw
            Case Else
                MsgBox("Uknown Controller")
                Return False
        End Select

        ' A one-element array holds the ':' byte. Each completed hex pair grows it by one.
        ReDim b(0)

        For i As Long = 0 To HexFileData.Length - 1
            Select Case Chr(HexFileData(i))
                Case vbCr
                    Continue For
                Case vbLf
                    ' A record is added only when an LF is met, so text after the last LF is not
                    ' added.
                    fwbytes.Add(b)
                    ReDim b(0)
                    bytepos = 0

                Case ":"
                    b(bytepos) = HexFileData(i)
                Case Else
                    hexchars &= Chr(HexFileData(i))
                    strpos += 1
                    If strpos = 2 Then
                        bytepos += 1
                        Array.Resize(b, b.Length + 1)
                        b(bytepos) = Convert.ToByte(hexchars, 16)
                        strpos = 0
                        hexchars = Nothing
                    End If
            End Select
        Next
        ' The record count is returned through totalLen and becomes the upper limit of the send
        ' loop.
        totalLen = fwbytes.Count
        Return True
    End Function

    Private Sub SerialPort1_Disposed(sender As Object, e As EventArgs) Handles SerialPort1.Disposed

    End Sub

    Private Sub ListAudio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListAudio.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Sends "q", the bitmap size from TX_Int32, and then the bitmap in 2048-byte blocks, each
    ''' released by FeedMe. ConvertToByteArray must run before LogoSize is used, because it sets
    ''' that value.
    ''' </summary>
    Private Sub BtnQRcode_Click(sender As Object, e As EventArgs) Handles BtnQRcode.Click
        Dim imageBuffer() As Byte
        Dim blocksSent As Single

        If StateEngine.State <> States.Standby Then Exit Sub
        If SerialPort1.IsOpen Then  '# open port
            SerialPort1.ReceivedBytesThreshold = 6
            StateEngine.State = States.WriteLogo
            Text = ""
            SerialPort1.Write("q")
            imageBuffer = ConvertToByteArray(QRimage)

            ProgressBar1.Maximum = CInt(LogoSize / 2048)
            TX_Int32(LogoSize)
            'send second packet, get in sync with fed-me interrupt
            FeedMe = False

            ' For a 5000-byte bitmap, i is 0, 2048 and 4096, and the blocks are 2048, 2048 and 904
            ' bytes.
            For i As Single = 0 To LogoSize Step 2048
                If (i + 2048) > LogoSize Then
                    SerialPort1.Write(imageBuffer, i, LogoSize - i)
                Else
                    SerialPort1.Write(imageBuffer, i, 2048)
                End If

                ' Spins until the serial handler sees "FeedMe" or "Ready!" in the WriteLogo state.
                While (Not FeedMe)
                End While
                blocksSent += 1
                If blocksSent <= ProgressBar1.Maximum Then ProgressBar1.Value = blocksSent
                FeedMe = False
            Next

            UpdateStatusLabel1("QR Code Transmission Complete")
            StateEngine.State = States.Standby
        End If
    End Sub

    ''' <summary>
    ''' Saves the bitmap in its own raw format into memory. It also stores the byte count in
    ''' LogoSize, which BtnQRcode_Click reads after calling it.
    ''' </summary>
    Public Shared Function ConvertToByteArray(value As System.Drawing.Bitmap) As Byte()
        Dim bytes() As Byte
        Using stream As New IO.MemoryStream()
            value.Save(stream, value.RawFormat)
            bytes = stream.ToArray()
        End Using
        LogoSize = bytes.Length
        Return bytes
    End Function

End Class
