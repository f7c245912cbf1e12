<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrameGrabber
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrameGrabber))
        Me.grpBoardInfo = New System.Windows.Forms.GroupBox()
        Me.lblBdInfoFW = New System.Windows.Forms.Label()
        Me.lblBdInfoSN = New System.Windows.Forms.Label()
        Me.lblBdInfoIndex = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.sldHue = New System.Windows.Forms.TrackBar()
        Me.sldSaturation = New System.Windows.Forms.TrackBar()
        Me.grpLevels = New System.Windows.Forms.GroupBox()
        Me.chkTransparentFontBackground = New System.Windows.Forms.CheckBox()
        Me.btnLevelDefaults = New System.Windows.Forms.Button()
        Me.sldContrast = New System.Windows.Forms.TrackBar()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.sldBrightness = New System.Windows.Forms.TrackBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnTakeSingleSnapshot = New System.Windows.Forms.Button()
        Me.btnStartVideoRecording = New System.Windows.Forms.Button()
        Me.btnStartAutoSnapshot = New System.Windows.Forms.Button()
        Me.lblCurrentRecordingMode = New System.Windows.Forms.Label()
        Me.cmbOSDPosition = New System.Windows.Forms.ComboBox()
        Me.cmbOSDFont = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnForceVideoRecording = New System.Windows.Forms.Button()
        Me.grpBoardInfo.SuspendLayout()
        CType(Me.sldHue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLevels.SuspendLayout()
        CType(Me.sldContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpBoardInfo
        '
        Me.grpBoardInfo.Controls.Add(Me.lblBdInfoFW)
        Me.grpBoardInfo.Controls.Add(Me.lblBdInfoSN)
        Me.grpBoardInfo.Controls.Add(Me.lblBdInfoIndex)
        Me.grpBoardInfo.Controls.Add(Me.Label15)
        Me.grpBoardInfo.Controls.Add(Me.Label12)
        Me.grpBoardInfo.Controls.Add(Me.Label5)
        Me.grpBoardInfo.Location = New System.Drawing.Point(12, 12)
        Me.grpBoardInfo.Name = "grpBoardInfo"
        Me.grpBoardInfo.Size = New System.Drawing.Size(129, 98)
        Me.grpBoardInfo.TabIndex = 21
        Me.grpBoardInfo.TabStop = False
        Me.grpBoardInfo.Text = "Board Info"
        '
        'lblBdInfoFW
        '
        Me.lblBdInfoFW.AutoSize = True
        Me.lblBdInfoFW.Location = New System.Drawing.Point(53, 52)
        Me.lblBdInfoFW.Name = "lblBdInfoFW"
        Me.lblBdInfoFW.Size = New System.Drawing.Size(27, 13)
        Me.lblBdInfoFW.TabIndex = 5
        Me.lblBdInfoFW.Text = "xxxx"
        '
        'lblBdInfoSN
        '
        Me.lblBdInfoSN.AutoSize = True
        Me.lblBdInfoSN.Location = New System.Drawing.Point(53, 33)
        Me.lblBdInfoSN.Name = "lblBdInfoSN"
        Me.lblBdInfoSN.Size = New System.Drawing.Size(43, 13)
        Me.lblBdInfoSN.TabIndex = 4
        Me.lblBdInfoSN.Text = "000000"
        '
        'lblBdInfoIndex
        '
        Me.lblBdInfoIndex.AutoSize = True
        Me.lblBdInfoIndex.Location = New System.Drawing.Point(53, 16)
        Me.lblBdInfoIndex.Name = "lblBdInfoIndex"
        Me.lblBdInfoIndex.Size = New System.Drawing.Size(13, 13)
        Me.lblBdInfoIndex.TabIndex = 3
        Me.lblBdInfoIndex.Text = "0"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 52)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(27, 13)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "FW:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(18, 33)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(25, 13)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "SN:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Index:"
        '
        'sldHue
        '
        Me.sldHue.AutoSize = False
        Me.sldHue.Location = New System.Drawing.Point(70, 55)
        Me.sldHue.Maximum = 50
        Me.sldHue.Minimum = -50
        Me.sldHue.Name = "sldHue"
        Me.sldHue.Size = New System.Drawing.Size(78, 17)
        Me.sldHue.TabIndex = 7
        Me.sldHue.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldSaturation
        '
        Me.sldSaturation.AutoSize = False
        Me.sldSaturation.Location = New System.Drawing.Point(70, 42)
        Me.sldSaturation.Maximum = 255
        Me.sldSaturation.Name = "sldSaturation"
        Me.sldSaturation.Size = New System.Drawing.Size(78, 17)
        Me.sldSaturation.TabIndex = 6
        Me.sldSaturation.TickStyle = System.Windows.Forms.TickStyle.None
        Me.sldSaturation.Value = 128
        '
        'grpLevels
        '
        Me.grpLevels.Controls.Add(Me.chkTransparentFontBackground)
        Me.grpLevels.Controls.Add(Me.btnLevelDefaults)
        Me.grpLevels.Controls.Add(Me.sldHue)
        Me.grpLevels.Controls.Add(Me.sldSaturation)
        Me.grpLevels.Controls.Add(Me.sldContrast)
        Me.grpLevels.Controls.Add(Me.Label19)
        Me.grpLevels.Controls.Add(Me.Label18)
        Me.grpLevels.Controls.Add(Me.Label17)
        Me.grpLevels.Controls.Add(Me.Label16)
        Me.grpLevels.Controls.Add(Me.sldBrightness)
        Me.grpLevels.Location = New System.Drawing.Point(147, 12)
        Me.grpLevels.Name = "grpLevels"
        Me.grpLevels.Size = New System.Drawing.Size(217, 98)
        Me.grpLevels.TabIndex = 22
        Me.grpLevels.TabStop = False
        Me.grpLevels.Text = "Levels"
        '
        'chkTransparentFontBackground
        '
        Me.chkTransparentFontBackground.AutoSize = True
        Me.chkTransparentFontBackground.Location = New System.Drawing.Point(11, 75)
        Me.chkTransparentFontBackground.Name = "chkTransparentFontBackground"
        Me.chkTransparentFontBackground.Size = New System.Drawing.Size(168, 17)
        Me.chkTransparentFontBackground.TabIndex = 36
        Me.chkTransparentFontBackground.Text = "Transparent Font Background"
        Me.chkTransparentFontBackground.UseVisualStyleBackColor = True
        '
        'btnLevelDefaults
        '
        Me.btnLevelDefaults.Location = New System.Drawing.Point(149, 15)
        Me.btnLevelDefaults.Name = "btnLevelDefaults"
        Me.btnLevelDefaults.Size = New System.Drawing.Size(62, 23)
        Me.btnLevelDefaults.TabIndex = 8
        Me.btnLevelDefaults.Text = "Defaults"
        Me.btnLevelDefaults.UseVisualStyleBackColor = True
        '
        'sldContrast
        '
        Me.sldContrast.AutoSize = False
        Me.sldContrast.Location = New System.Drawing.Point(70, 29)
        Me.sldContrast.Maximum = 255
        Me.sldContrast.Name = "sldContrast"
        Me.sldContrast.Size = New System.Drawing.Size(78, 17)
        Me.sldContrast.TabIndex = 5
        Me.sldContrast.TickStyle = System.Windows.Forms.TickStyle.None
        Me.sldContrast.Value = 128
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 55)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(27, 13)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Hue"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 42)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(55, 13)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "Saturation"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 29)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(46, 13)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "Contrast"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(56, 13)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "Brightness"
        '
        'sldBrightness
        '
        Me.sldBrightness.AutoSize = False
        Me.sldBrightness.Location = New System.Drawing.Point(70, 13)
        Me.sldBrightness.Maximum = 255
        Me.sldBrightness.Name = "sldBrightness"
        Me.sldBrightness.Size = New System.Drawing.Size(78, 18)
        Me.sldBrightness.TabIndex = 0
        Me.sldBrightness.TickStyle = System.Windows.Forms.TickStyle.None
        Me.sldBrightness.Value = 128
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 135)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(700, 29)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "DATA WILL BE SAVED TO:"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 55
        '
        'btnTakeSingleSnapshot
        '
        Me.btnTakeSingleSnapshot.Location = New System.Drawing.Point(495, 18)
        Me.btnTakeSingleSnapshot.Name = "btnTakeSingleSnapshot"
        Me.btnTakeSingleSnapshot.Size = New System.Drawing.Size(190, 23)
        Me.btnTakeSingleSnapshot.TabIndex = 26
        Me.btnTakeSingleSnapshot.Text = "Take Single Snapshot"
        Me.btnTakeSingleSnapshot.UseVisualStyleBackColor = True
        '
        'btnStartVideoRecording
        '
        Me.btnStartVideoRecording.Location = New System.Drawing.Point(495, 74)
        Me.btnStartVideoRecording.Name = "btnStartVideoRecording"
        Me.btnStartVideoRecording.Size = New System.Drawing.Size(190, 25)
        Me.btnStartVideoRecording.TabIndex = 27
        Me.btnStartVideoRecording.Text = "Start Video Recording"
        Me.btnStartVideoRecording.UseVisualStyleBackColor = True
        '
        'btnStartAutoSnapshot
        '
        Me.btnStartAutoSnapshot.Location = New System.Drawing.Point(495, 46)
        Me.btnStartAutoSnapshot.Name = "btnStartAutoSnapshot"
        Me.btnStartAutoSnapshot.Size = New System.Drawing.Size(190, 23)
        Me.btnStartAutoSnapshot.TabIndex = 28
        Me.btnStartAutoSnapshot.Text = "Start Auto-Snapshot"
        Me.btnStartAutoSnapshot.UseVisualStyleBackColor = True
        '
        'lblCurrentRecordingMode
        '
        Me.lblCurrentRecordingMode.AutoSize = True
        Me.lblCurrentRecordingMode.Location = New System.Drawing.Point(12, 113)
        Me.lblCurrentRecordingMode.Name = "lblCurrentRecordingMode"
        Me.lblCurrentRecordingMode.Size = New System.Drawing.Size(166, 13)
        Me.lblCurrentRecordingMode.TabIndex = 29
        Me.lblCurrentRecordingMode.Text = "CURRENT RECORDING MODE:"
        '
        'cmbOSDPosition
        '
        Me.cmbOSDPosition.FormattingEnabled = True
        Me.cmbOSDPosition.Items.AddRange(New Object() {"Bottom", "Top"})
        Me.cmbOSDPosition.Location = New System.Drawing.Point(370, 35)
        Me.cmbOSDPosition.Name = "cmbOSDPosition"
        Me.cmbOSDPosition.Size = New System.Drawing.Size(119, 21)
        Me.cmbOSDPosition.TabIndex = 30
        '
        'cmbOSDFont
        '
        Me.cmbOSDFont.FormattingEnabled = True
        Me.cmbOSDFont.Items.AddRange(New Object() {"8x14", "16x16"})
        Me.cmbOSDFont.Location = New System.Drawing.Point(370, 75)
        Me.cmbOSDFont.Name = "cmbOSDFont"
        Me.cmbOSDFont.Size = New System.Drawing.Size(119, 21)
        Me.cmbOSDFont.TabIndex = 31
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(370, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 13)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "Overlay Position"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(370, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "Overlay Font"
        '
        'btnForceVideoRecording
        '
        Me.btnForceVideoRecording.Location = New System.Drawing.Point(495, 105)
        Me.btnForceVideoRecording.Name = "btnForceVideoRecording"
        Me.btnForceVideoRecording.Size = New System.Drawing.Size(190, 25)
        Me.btnForceVideoRecording.TabIndex = 36
        Me.btnForceVideoRecording.Text = "Force Video Recording"
        Me.btnForceVideoRecording.UseVisualStyleBackColor = True
        '
        'FrameGrabber
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(714, 163)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnForceVideoRecording)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbOSDFont)
        Me.Controls.Add(Me.cmbOSDPosition)
        Me.Controls.Add(Me.lblCurrentRecordingMode)
        Me.Controls.Add(Me.btnStartAutoSnapshot)
        Me.Controls.Add(Me.btnStartVideoRecording)
        Me.Controls.Add(Me.btnTakeSingleSnapshot)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.grpBoardInfo)
        Me.Controls.Add(Me.grpLevels)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrameGrabber"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "VCPT Control"
        Me.grpBoardInfo.ResumeLayout(False)
        Me.grpBoardInfo.PerformLayout()
        CType(Me.sldHue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLevels.ResumeLayout(False)
        Me.grpLevels.PerformLayout()
        CType(Me.sldContrast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpBoardInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblBdInfoFW As System.Windows.Forms.Label
    Friend WithEvents lblBdInfoSN As System.Windows.Forms.Label
    Friend WithEvents lblBdInfoIndex As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents sldHue As System.Windows.Forms.TrackBar
    Friend WithEvents sldSaturation As System.Windows.Forms.TrackBar
    Friend WithEvents grpLevels As System.Windows.Forms.GroupBox
    Friend WithEvents btnLevelDefaults As System.Windows.Forms.Button
    Friend WithEvents sldContrast As System.Windows.Forms.TrackBar
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents sldBrightness As System.Windows.Forms.TrackBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnTakeSingleSnapshot As System.Windows.Forms.Button
    Friend WithEvents btnStartVideoRecording As System.Windows.Forms.Button
    Friend WithEvents btnStartAutoSnapshot As System.Windows.Forms.Button
    Friend WithEvents lblCurrentRecordingMode As System.Windows.Forms.Label
    Friend WithEvents cmbOSDPosition As System.Windows.Forms.ComboBox
    Friend WithEvents cmbOSDFont As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkTransparentFontBackground As System.Windows.Forms.CheckBox
    Friend WithEvents btnForceVideoRecording As System.Windows.Forms.Button

End Class
