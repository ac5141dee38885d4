<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInterface
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInterface))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ListAudio = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BtnWriteLibrary = New System.Windows.Forms.Button()
        Me.BtnSaveLibrary = New System.Windows.Forms.Button()
        Me.BtnClearLibrary = New System.Windows.Forms.Button()
        Me.BtnAddClip = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LblLCD = New System.Windows.Forms.Label()
        Me.LblLockout = New System.Windows.Forms.Label()
        Me.LblTriggerBValue = New System.Windows.Forms.Label()
        Me.LblTriggerAValue = New System.Windows.Forms.Label()
        Me.LblTrigger = New System.Windows.Forms.Label()
        Me.LblAmbient = New System.Windows.Forms.Label()
        Me.LblShowCount = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblTriggerBCaption = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnWriteShows = New System.Windows.Forms.Button()
        Me.BtnSaveShows = New System.Windows.Forms.Button()
        Me.BtnOpenShows = New System.Windows.Forms.Button()
        Me.BtnReadShows = New System.Windows.Forms.Button()
        Me.ListShows = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.QRdisplay = New System.Windows.Forms.PictureBox()
        Me.BtnQRcode = New System.Windows.Forms.Button()
        Me.lblFwVersion = New System.Windows.Forms.Label()
        Me.BtnFirmware = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.QRdisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(13, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(708, 298)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ListAudio)
        Me.TabPage1.Controls.Add(Me.BtnWriteLibrary)
        Me.TabPage1.Controls.Add(Me.BtnSaveLibrary)
        Me.TabPage1.Controls.Add(Me.BtnClearLibrary)
        Me.TabPage1.Controls.Add(Me.BtnAddClip)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(700, 272)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Audio Library"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ListAudio
        '
        Me.ListAudio.AllowDrop = True
        Me.ListAudio.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.ListAudio.GridLines = True
        Me.ListAudio.Location = New System.Drawing.Point(6, 16)
        Me.ListAudio.Name = "ListAudio"
        Me.ListAudio.Size = New System.Drawing.Size(668, 217)
        Me.ListAudio.TabIndex = 4
        Me.ListAudio.UseCompatibleStateImageBehavior = False
        Me.ListAudio.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "#"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "File Name"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "File Size"
        '
        'BtnWriteLibrary
        '
        Me.BtnWriteLibrary.Location = New System.Drawing.Point(423, 240)
        Me.BtnWriteLibrary.Name = "BtnWriteLibrary"
        Me.BtnWriteLibrary.Size = New System.Drawing.Size(133, 27)
        Me.BtnWriteLibrary.TabIndex = 3
        Me.BtnWriteLibrary.Text = "Send Clips to E3"
        Me.BtnWriteLibrary.UseVisualStyleBackColor = True
        '
        'BtnSaveLibrary
        '
        Me.BtnSaveLibrary.Location = New System.Drawing.Point(284, 240)
        Me.BtnSaveLibrary.Name = "BtnSaveLibrary"
        Me.BtnSaveLibrary.Size = New System.Drawing.Size(133, 27)
        Me.BtnSaveLibrary.TabIndex = 2
        Me.BtnSaveLibrary.Text = "Save Library File"
        Me.BtnSaveLibrary.UseVisualStyleBackColor = True
        '
        'BtnClearLibrary
        '
        Me.BtnClearLibrary.Location = New System.Drawing.Point(145, 240)
        Me.BtnClearLibrary.Name = "BtnClearLibrary"
        Me.BtnClearLibrary.Size = New System.Drawing.Size(133, 27)
        Me.BtnClearLibrary.TabIndex = 1
        Me.BtnClearLibrary.Text = "Clear Library"
        Me.BtnClearLibrary.UseVisualStyleBackColor = True
        '
        'BtnAddClip
        '
        Me.BtnAddClip.Location = New System.Drawing.Point(6, 240)
        Me.BtnAddClip.Name = "BtnAddClip"
        Me.BtnAddClip.Size = New System.Drawing.Size(133, 27)
        Me.BtnAddClip.TabIndex = 0
        Me.BtnAddClip.Text = "Select Audio Clips"
        Me.BtnAddClip.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LblLCD)
        Me.TabPage2.Controls.Add(Me.LblLockout)
        Me.TabPage2.Controls.Add(Me.LblTriggerBValue)
        Me.TabPage2.Controls.Add(Me.LblTriggerAValue)
        Me.TabPage2.Controls.Add(Me.LblTrigger)
        Me.TabPage2.Controls.Add(Me.LblAmbient)
        Me.TabPage2.Controls.Add(Me.LblShowCount)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.LblTriggerBCaption)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.BtnWriteShows)
        Me.TabPage2.Controls.Add(Me.BtnSaveShows)
        Me.TabPage2.Controls.Add(Me.BtnOpenShows)
        Me.TabPage2.Controls.Add(Me.BtnReadShows)
        Me.TabPage2.Controls.Add(Me.ListShows)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(700, 272)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Show Read / Write"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LblLCD
        '
        Me.LblLCD.AutoSize = True
        Me.LblLCD.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblLCD.Location = New System.Drawing.Point(635, 161)
        Me.LblLCD.Name = "LblLCD"
        Me.LblLCD.Size = New System.Drawing.Size(10, 13)
        Me.LblLCD.TabIndex = 23
        Me.LblLCD.Text = "-"
        '
        'LblLockout
        '
        Me.LblLockout.AutoSize = True
        Me.LblLockout.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblLockout.Location = New System.Drawing.Point(635, 137)
        Me.LblLockout.Name = "LblLockout"
        Me.LblLockout.Size = New System.Drawing.Size(10, 13)
        Me.LblLockout.TabIndex = 22
        Me.LblLockout.Text = "-"
        '
        'LblTriggerBValue
        '
        Me.LblTriggerBValue.AutoSize = True
        Me.LblTriggerBValue.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblTriggerBValue.Location = New System.Drawing.Point(635, 113)
        Me.LblTriggerBValue.Name = "LblTriggerBValue"
        Me.LblTriggerBValue.Size = New System.Drawing.Size(10, 13)
        Me.LblTriggerBValue.TabIndex = 21
        Me.LblTriggerBValue.Text = "-"
        '
        'LblTriggerAValue
        '
        Me.LblTriggerAValue.AutoSize = True
        Me.LblTriggerAValue.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblTriggerAValue.Location = New System.Drawing.Point(635, 89)
        Me.LblTriggerAValue.Name = "LblTriggerAValue"
        Me.LblTriggerAValue.Size = New System.Drawing.Size(10, 13)
        Me.LblTriggerAValue.TabIndex = 20
        Me.LblTriggerAValue.Text = "-"
        '
        'LblTrigger
        '
        Me.LblTrigger.AutoSize = True
        Me.LblTrigger.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblTrigger.Location = New System.Drawing.Point(635, 65)
        Me.LblTrigger.Name = "LblTrigger"
        Me.LblTrigger.Size = New System.Drawing.Size(10, 13)
        Me.LblTrigger.TabIndex = 19
        Me.LblTrigger.Text = "-"
        '
        'LblAmbient
        '
        Me.LblAmbient.AutoSize = True
        Me.LblAmbient.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblAmbient.Location = New System.Drawing.Point(635, 41)
        Me.LblAmbient.Name = "LblAmbient"
        Me.LblAmbient.Size = New System.Drawing.Size(10, 13)
        Me.LblAmbient.TabIndex = 18
        Me.LblAmbient.Text = "-"
        '
        'LblShowCount
        '
        Me.LblShowCount.AutoSize = True
        Me.LblShowCount.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblShowCount.Location = New System.Drawing.Point(635, 17)
        Me.LblShowCount.Name = "LblShowCount"
        Me.LblShowCount.Size = New System.Drawing.Size(10, 13)
        Me.LblShowCount.TabIndex = 17
        Me.LblShowCount.Text = "-"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(561, 161)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "LCD:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(561, 137)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Lockout:"
        '
        'LblTriggerBCaption
        '
        Me.LblTriggerBCaption.AutoSize = True
        Me.LblTriggerBCaption.Location = New System.Drawing.Point(561, 113)
        Me.LblTriggerBCaption.Name = "LblTriggerBCaption"
        Me.LblTriggerBCaption.Size = New System.Drawing.Size(53, 13)
        Me.LblTriggerBCaption.TabIndex = 14
        Me.LblTriggerBCaption.Text = "Trigger B:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(561, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Trigger A:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(561, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Trigger Mode:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(561, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Ambient Mode:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(561, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Show Count:"
        '
        'BtnWriteShows
        '
        Me.BtnWriteShows.Location = New System.Drawing.Point(423, 240)
        Me.BtnWriteShows.Name = "BtnWriteShows"
        Me.BtnWriteShows.Size = New System.Drawing.Size(133, 27)
        Me.BtnWriteShows.TabIndex = 9
        Me.BtnWriteShows.Text = "Write Shows to E3"
        Me.BtnWriteShows.UseVisualStyleBackColor = True
        '
        'BtnSaveShows
        '
        Me.BtnSaveShows.Location = New System.Drawing.Point(284, 240)
        Me.BtnSaveShows.Name = "BtnSaveShows"
        Me.BtnSaveShows.Size = New System.Drawing.Size(133, 27)
        Me.BtnSaveShows.TabIndex = 8
        Me.BtnSaveShows.Text = "Save Show Files"
        Me.BtnSaveShows.UseVisualStyleBackColor = True
        '
        'BtnOpenShows
        '
        Me.BtnOpenShows.Location = New System.Drawing.Point(145, 240)
        Me.BtnOpenShows.Name = "BtnOpenShows"
        Me.BtnOpenShows.Size = New System.Drawing.Size(133, 27)
        Me.BtnOpenShows.TabIndex = 7
        Me.BtnOpenShows.Text = "Open Show Files"
        Me.BtnOpenShows.UseVisualStyleBackColor = True
        '
        'BtnReadShows
        '
        Me.BtnReadShows.Location = New System.Drawing.Point(6, 240)
        Me.BtnReadShows.Name = "BtnReadShows"
        Me.BtnReadShows.Size = New System.Drawing.Size(133, 27)
        Me.BtnReadShows.TabIndex = 6
        Me.BtnReadShows.Text = "Read Shows From E3"
        Me.BtnReadShows.UseVisualStyleBackColor = True
        '
        'ListShows
        '
        Me.ListShows.AllowDrop = True
        Me.ListShows.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.ListShows.GridLines = True
        Me.ListShows.Location = New System.Drawing.Point(6, 17)
        Me.ListShows.Name = "ListShows"
        Me.ListShows.Size = New System.Drawing.Size(549, 217)
        Me.ListShows.TabIndex = 5
        Me.ListShows.UseCompatibleStateImageBehavior = False
        Me.ListShows.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "#"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "File Name"
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "File Size"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.QRdisplay)
        Me.TabPage3.Controls.Add(Me.BtnQRcode)
        Me.TabPage3.Controls.Add(Me.lblFwVersion)
        Me.TabPage3.Controls.Add(Me.BtnFirmware)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(700, 272)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Firmware"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'QRdisplay
        '
        Me.QRdisplay.Location = New System.Drawing.Point(204, 52)
        Me.QRdisplay.Name = "QRdisplay"
        Me.QRdisplay.Size = New System.Drawing.Size(160, 128)
        Me.QRdisplay.TabIndex = 4
        Me.QRdisplay.TabStop = False
        '
        'BtnQRcode
        '
        Me.BtnQRcode.Location = New System.Drawing.Point(220, 239)
        Me.BtnQRcode.Name = "BtnQRcode"
        Me.BtnQRcode.Size = New System.Drawing.Size(133, 27)
        Me.BtnQRcode.TabIndex = 3
        Me.BtnQRcode.Text = "Update QR Code"
        Me.BtnQRcode.UseVisualStyleBackColor = True
        '
        'lblFwVersion
        '
        Me.lblFwVersion.AutoSize = True
        Me.lblFwVersion.Location = New System.Drawing.Point(6, 110)
        Me.lblFwVersion.Name = "lblFwVersion"
        Me.lblFwVersion.Size = New System.Drawing.Size(133, 13)
        Me.lblFwVersion.TabIndex = 2
        Me.lblFwVersion.Text = "Available Firmware Version"
        '
        'BtnFirmware
        '
        Me.BtnFirmware.Location = New System.Drawing.Point(9, 239)
        Me.BtnFirmware.Name = "BtnFirmware"
        Me.BtnFirmware.Size = New System.Drawing.Size(133, 27)
        Me.BtnFirmware.TabIndex = 1
        Me.BtnFirmware.Text = "Update Firmware"
        Me.BtnFirmware.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 348)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(730, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(4, 17)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(4, 17)
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(4, 17)
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(4, 17)
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 312)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(705, 29)
        Me.ProgressBar1.TabIndex = 2
        '
        'FrmInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(730, 370)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmInterface"
        Me.Text = "Interface Utility"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.QRdisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BtnWriteLibrary As System.Windows.Forms.Button
    Friend WithEvents BtnSaveLibrary As System.Windows.Forms.Button
    Friend WithEvents BtnClearLibrary As System.Windows.Forms.Button
    Friend WithEvents BtnAddClip As System.Windows.Forms.Button
    Friend WithEvents ListAudio As System.Windows.Forms.ListView
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ListShows As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents BtnWriteShows As System.Windows.Forms.Button
    Friend WithEvents BtnSaveShows As System.Windows.Forms.Button
    Friend WithEvents BtnOpenShows As System.Windows.Forms.Button
    Friend WithEvents BtnReadShows As System.Windows.Forms.Button
    Friend WithEvents BtnFirmware As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LblTriggerBCaption As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblTrigger As System.Windows.Forms.Label
    Friend WithEvents LblAmbient As System.Windows.Forms.Label
    Friend WithEvents LblShowCount As System.Windows.Forms.Label
    Friend WithEvents LblLCD As System.Windows.Forms.Label
    Friend WithEvents LblLockout As System.Windows.Forms.Label
    Friend WithEvents LblTriggerBValue As System.Windows.Forms.Label
    Friend WithEvents LblTriggerAValue As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblFwVersion As System.Windows.Forms.Label
    Friend WithEvents BtnQRcode As System.Windows.Forms.Button
    Friend WithEvents QRdisplay As System.Windows.Forms.PictureBox

End Class
