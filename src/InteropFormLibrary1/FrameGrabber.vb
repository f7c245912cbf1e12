' Runs a capture board through the S2253_ functions inside a form that a COM host drives by
' setting its interop properties, with the live preview in a separate VidWin window kept docked
' directly below the form. Timer1_Tick is the hub: each tick it reads the mode and one-shot flags
' the host has set (SetOSDSettings, SetScreenPosition, StartVideoRecording, TakeSnapshot,
' RecordingMode), acts on them and clears the flags so each request runs once. While a board is
' counted, it also pushes the Overlay text to the on-screen display. While none is counted, it
' re-opens and re-initialises the board; WndProc zeroes that count when the board reports removal,
' so a replugged board is picked up again. Snapshots go from S2253_GetSample into the pinned
' buffer, through UYVYtoRGB into tmpBuffer, and out through SaveImageUncompressed as a 24-bit BMP,
' while cb forwards native data blocks over udpClient.
Imports Microsoft.InteropFormTools
Imports System.Runtime.InteropServices

''' <summary>
''' Marks the form for the interop forms toolkit; members tagged with InteropFormPropertyAttribute
''' below become properties the host can read and set.
''' </summary>
<InteropFormAttribute()>
Public Class FrameGrabber
    Inherits System.Windows.Forms.Form

    Private aRunning As Boolean = False ' True after initilization
    Private bRunning As Boolean = False ' True via start button	
    Private decoding As Boolean = False
    ''' <summary>
    ''' Holds one 720x480 frame at 3 bytes per pixel, which also leaves room for the
    ''' 2-byte-per-pixel UYVY frame that S2253_GetSample writes into buffer.
    ''' </summary>
    Const BUFFER_SIZE As Integer = 1036800
    Const MAX_PATH As Integer = 260
    Const WM_DEVICEEVENT As Integer = 32770
    Dim status As MID2253STATUS
    Public udpClient As New System.Net.Sockets.UdpClient
    ''' <summary>
    ''' VBFixedArray allocates nothing; buffer and tmpBuffer are created in InitializeSensoray,
    ''' where buffer is also pinned so bufPtr can be handed to native code.
    ''' </summary>
    <VBFixedArray(BUFFER_SIZE)> Dim buffer() As Byte
    <VBFixedArray(BUFFER_SIZE)> Dim tmpBuffer() As Byte
    <VBFixedArray(BUFFER_SIZE)> Dim ovlBuffer() As Byte
    <VBFixedArray(MAX_PATH)> Dim decodeFilename() As Char
    ''' <summary>
    ''' Keeps buffer pinned so the address in bufPtr stays valid while native sampling writes into
    ''' it; freed in InitializeSensoray before re-pinning and in FrameGrabber_FormClosed.
    ''' </summary>
    Dim bufHandle As GCHandle
    Dim bufPtr As IntPtr
    Dim decodeFilenameHandle As GCHandle
    Dim decodeFilenamePtr As IntPtr
    ''' <summary>
    ''' Scratch copy of each block passed to cb; starts at 1025 bytes and only ever grows.
    ''' </summary>
    Dim cbData(1024) As Byte
    ''' <summary>
    ''' Delegate for cb kept in a field so it stays reachable for as long as the form lives.
    ''' </summary>
    Dim streamCB As Callback
    Dim CurrentOverlay As String
    ''' <summary>
    ''' OSD settings shared by the control handlers and SetOSDOptions; Timer1_Tick sends it to both
    ''' OSD channels on every tick while a board is counted, so edits take effect at the next tick.
    ''' </summary>
    Dim osd As MID2253OSD
    Dim VideoFilename As String
    Dim DontCallVidWin As Boolean
    Public vidWin As VidWin
    ''' <summary>
    ''' Set by Timer1_Tick while it moves the form, so FrameGrabber_Move does not overwrite VCPTLeft
    ''' and VCPTTop mid-update.
    ''' </summary>
    Dim DoNotChange As Boolean
    Const no As Integer = 0
    Const yes As Integer = 1
    ''' <summary>
    ''' Total horizontal frame thickness (outer width minus client width), used as the gap when
    ''' docking vidWin below the form.
    ''' </summary>
    Dim BorderWidth As Integer
    ''' <summary>
    ''' Zero makes Timer1_Tick try to reopen the board on every tick; WndProc sets it to zero on
    ''' device removal.
    ''' </summary>
    Dim numDevices As Integer

    Private m_overlay As String
    Private m_filename As String
    Private m_RecordingMode As Integer
    Private m_StartVideoRecording As Integer
    Private m_TakeSnapshot As Integer
    Private m_CurrentDepth As String
    Private m_SensorayPresent As Integer
    Private m_OSDFont As Integer
    Private m_OSDPosition As Integer
    Private m_OSDTransparency As Integer
    Private m_SetOSDSettings As Integer
    Private m_VCPTTop As Integer
    Private m_VCPTLeft As Integer
    Private m_SetScreenPosition As Integer
    
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Text shown on the video OSD; Timer1_Tick copies it into osd.line on every tick.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property Overlay() As String
        Get
            Return m_overlay
        End Get
        Set(ByVal value As String)
            m_overlay = value
        End Set
    End Property
    ''' <summary>
    ''' Path prefix for saved files; CurrentDepth and an extension are appended, so "C:\CPT Video "
    ''' with depth "12" gives "C:\CPT Video 12.mp4".
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property filename() As String
        Get
            Return m_filename
        End Get
        Set(ByVal value As String)
            m_filename = value
        End Set
    End Property
    ''' <summary>
    ''' Mode read by Timer1_Tick: 1 records video, 2 saves one snapshot per TakeSnapshot request, 3
    ''' resets the buttons for manual control, 4 stops recording stream 1; -1, -2 and -3 only change
    ''' the mode label.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property RecordingMode() As Integer
        Get
            Return m_RecordingMode
        End Get
        Set(ByVal value As Integer)
            m_RecordingMode = value
        End Set
    End Property
    ''' <summary>
    ''' One-shot flag: when it is 1 in mode 1, the next tick starts recording and resets it to 0.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property StartVideoRecording() As Integer
        Get
            Return m_StartVideoRecording
        End Get
        Set(ByVal value As Integer)
            m_StartVideoRecording = value
        End Set
    End Property
    ''' <summary>
    ''' One-shot flag: when it is 1 in mode 2, the next tick saves one snapshot and resets it to 0.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property TakeSnapshot() As Integer
        Get
            Return m_TakeSnapshot
        End Get
        Set(ByVal value As Integer)
            m_TakeSnapshot = value
        End Set
    End Property
    ''' <summary>
    ''' Text appended to filename to name each saved file.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property CurrentDepth() As String
        Get
            Return m_CurrentDepth
        End Get
        Set(ByVal value As String)
            m_CurrentDepth = value
        End Set
    End Property
    ''' <summary>
    ''' Reported to the host as 1 when a board is counted and 0 when none is or it was removed.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property SensorayPresent() As Integer
        Get
            Return m_SensorayPresent
        End Get
        Set(ByVal value As Integer)
            m_SensorayPresent = value
        End Set
    End Property
    ''' <summary>
    ''' One-based font choice; the font combo box shows it at index OSDFont - 1.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property OSDFont() As Integer
        Get
            Return m_OSDFont
        End Get
        Set(ByVal value As Integer)
            m_OSDFont = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as the position combo box's index and copied into osd.positionTop.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property OSDPosition() As Integer
        Get
            Return m_OSDPosition
        End Get
        Set(ByVal value As Integer)
            m_OSDPosition = value
        End Set
    End Property
    ''' <summary>
    ''' A value of 0 unchecks the transparent-background box and any other value checks it; the box
    ''' writes back only 1 or 0.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property OSDTransparency() As Integer
        Get
            Return m_OSDTransparency
        End Get
        Set(ByVal value As Integer)
            m_OSDTransparency = value
        End Set
    End Property
    ''' <summary>
    ''' One-shot flag: when it is 1, the next tick calls SetOSDOptions to apply the host's OSD
    ''' values and resets it to 0.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property SetOSDSettings() As Integer
        Get
            Return m_SetOSDSettings
        End Get
        Set(ByVal value As Integer)
            m_SetOSDSettings = value
        End Set
    End Property
    ''' <summary>
    ''' Together with VCPTLeft, written by FrameGrabber_Move with the form's position and read by
    ''' Timer1_Tick when SetScreenPosition asks to move the form.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property VCPTTop() As Integer
        Get
            Return m_VCPTTop
        End Get
        Set(ByVal value As Integer)
            m_VCPTTop = value
        End Set
    End Property
    <InteropFormPropertyAttribute()>
    Public Property VCPTLeft() As Integer
        Get
            Return m_VCPTLeft
        End Get
        Set(ByVal value As Integer)
            m_VCPTLeft = value
        End Set
    End Property
    ''' <summary>
    ''' One-shot flag: when it is 1, the next tick moves the form to VCPTLeft, VCPTTop and resets it
    ''' to 0.
    ''' </summary>
    <InteropFormPropertyAttribute()>
    Public Property SetScreenPosition() As Integer
        Get
            Return m_SetScreenPosition
        End Get
        Set(ByVal value As Integer)
            m_SetScreenPosition = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps vidWin docked under the form at the same Left, and publishes the new position through
    ''' VCPTLeft and VCPTTop so the host can read it and later restore it.
    ''' </summary>
    Private Sub FrameGrabber_Move(sender As Object, e As System.EventArgs) Handles MyBase.Move
        If DoNotChange = False Then
            vidWin.Left = Me.Left
            vidWin.Top = Me.Top + Me.Height + BorderWidth

            VCPTLeft = Me.Left
            VCPTTop = Me.Top
            vidWin.Focus()
        End If
    End Sub

    Private Sub FrameGrabber_Click(sender As Object, e As System.EventArgs) Handles MyBase.Click
        vidWin.BringToFront()
    End Sub

    ''' <summary>
    ''' Puts the controls into their idle state, opens the board and initialises it if one is
    ''' counted, then loads the OSD controls from the host's properties; setting those controls
    ''' fires their change handlers, which write the same values back into the properties and osd.
    ''' </summary>
    Private Sub FrameGrabber_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Clears the shared flag that Timer1_Tick checks before taking focus.
        SetFrameGrabberFocus = False

        ' For example, a 736-wide form with a 720-wide client area gives 16.
        BorderWidth = Me.Width - Me.ClientSize.Width
        vidWin = New VidWin

        bufHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        bufPtr = bufHandle.AddrOfPinnedObject

        btnStartVideoRecording.Enabled = False
        btnStartAutoSnapshot.Enabled = False
        btnTakeSingleSnapshot.Enabled = False
        Label1.Text = "CURRENT STATUS: NOT RECORDING"


        ' The device count decides whether the board is configured now or left for Timer1_Tick to
        ' retry on later ticks.
        S2253_Open(-1)
        S2253_GetNumDevices(numDevices)
        If numDevices > 0 Then
            SensorayPresent = 1
            InitializeSensoray()
        Else
            SensorayPresent = 0
        End If

        cmbOSDPosition.SelectedIndex = OSDPosition
        ' OSDFont is one-based, so font 1 selects index 0; an OSDFont of 0 gives -1, which clears
        ' the selection.
        cmbOSDFont.SelectedIndex = OSDFont - 1

        If OSDTransparency = 0 Then
            chkTransparentFontBackground.Checked = False
        Else
            chkTransparentFontBackground.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Configures board 0 from scratch: reads serial and firmware for the info labels, sets its
    ''' clock, sets image and stream options for stream indexes 0 and 1, re-allocates and re-pins
    ''' the frame buffers, routes device notices to this window and starts the preview in vidWin.
    ''' Runs at load and on every reconnect from Timer1_Tick.
    ''' </summary>
    Private Sub InitializeSensoray()
        Dim version As Integer
        Dim clock As MID2253CLOCK
        Dim serialNumber As UInteger
        Dim era As New DateTime(1970, 1, 1)
        Dim epochSecs As UInteger
        Dim rect As Rectangle


        '=== Get Board Info ===
        S2253_GetSerialNumber(serialNumber, 0)
        ' The serial number and firmware version only feed the board-info labels.
        S2253_GetParam(MID2253_PARAM.MID2253_PARAM_FIRMWARE, version, 0, 0)
        lblBdInfoIndex.Text = 0
        lblBdInfoSN.Text = serialNumber.ToString()
        lblBdInfoFW.Text = version.ToString()


        '=== Set Clock ===
        epochSecs = Convert.ToUInt32((DateTime.Now - era).TotalSeconds)
        ' epochSecs counts seconds since the Unix epoch from local clock time, not UTC;
        ' Convert.ToUInt32 rounds off the fractional part.
        clock.sec = epochSecs
        clock.usec = 0%
        S2253_SetClock(clock, 0%)

        '=== Config Stream ===
        S2253_SetVidSys(2, 0)
        ' Both stream indexes get a 720x480 image, matching the 480 by 720 sizes passed to
        ' UYVYtoRGB and SaveImageUncompressed and the preview rectangle below.
        S2253_SetImageSize(720, 480, 0, 1)
        S2253_SetImageSize(720, 480, 0, 0)

        '=== Config Stream Types ===
        S2253_SetStreamType(3, 0, 0)
        S2253_SetStreamType(1, 0, 1)

        ' Stream 1 is the one set up for MP4 video recording; Timer1_Tick starts recording on it,
        ' and mode 4 and the stop button stop it.
        S2253_SetMp4Mode(MID2253_MP4MODE.MID2253_MP4MODE_STANDARD, 0, 1)
        S2253_SetRecordMode(MID2253_RECMODE.MID2253_RECMODE_VIDEO, 0, 1)

        '=== Bitrate and Quality Settings ===
        S2253_SetBitrate(5000, 0, 1)
        S2253_SetJpegQ(75, 0, 1)

        S2253_SetJpegQ(75, 0, 0)

        status.bIsRecording = False
        status.bIsRunning = False
        status.iFileSize = 0
        status.szClipPath = 0
        status.szFilePath = 0

        ' New Byte(BUFFER_SIZE) makes BUFFER_SIZE + 1 elements, one spare beyond a full frame.
        buffer = New Byte(BUFFER_SIZE) {}
        tmpBuffer = New Byte(BUFFER_SIZE) {}

        ' The buffer pinned before, at load or at the last reconnect, is released first.
        If bufHandle.IsAllocated Then bufHandle.Free()
        ' Re-pinning is needed because buffer is a new array; otherwise bufPtr would still point
        ' at the old one.
        bufHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        bufPtr = bufHandle.AddrOfPinnedObject

        '=== Set Notify ====
        S2253_SetNotify(Me.Handle, WM_DEVICEEVENT, 0)

        ' === Set Streaming Callback ===
        streamCB = AddressOf Me.cb

        ' The preview window must exist before its handle is given to the board; it is placed at a
        ' fixed point first and docked under this form at the end.
        vidWin.Show()
        vidWin.Location = New System.Drawing.Point(0, 164)
        S2253_SetStreamWindow(vidWin.Handle, 0, 0)
        ' Matches the 720x480 image size set above.
        rect = New System.Drawing.Rectangle(0, 0, 720, 480)
        S2253_SetStreamWindowPosition(rect, 0, 0)
        S2253_EnableSnapshot(True, 0, 0)
        S2253_StartPreview(0, 0)

        '=== Standard OSD Options ===
        'OSD - OSDOn(size, 8x14 = 1, 16x16 = 2), PositionTop(0 = at bottom, 1 = at top), Transparent(1 = transparent background, 0 = light gray background)
        osd.ddmm = 0
        osd.fraction = 0
        osd.transparent = 3
        osd.year2 = 0
        osd.xoffset = 0
        osd.yoffset = 0
        ' The host's OSD values override the defaults above, including the transparent value set
        ' just before.
        osd.osdOn = OSDFont
        osd.positionTop = OSDPosition
        osd.transparent = OSDTransparency
        ' Docks vidWin directly below the form, the same way FrameGrabber_Move does.
        Refresh()
        vidWin.Left = Me.Left
        vidWin.Top = Me.Top + Me.Height + BorderWidth
        Me.Focus()
    End Sub

    Private Sub FrameGrabber_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        Me.Focus()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Applies OSD values the host has pushed into the properties: first to the controls, whose
    ''' change handlers also fire, then directly to osd so they reach the board on the next SetOsd
    ''' call.
    ''' </summary>
    Private Sub SetOSDOptions()
        cmbOSDFont.SelectedIndex = OSDFont - 1
        cmbOSDPosition.SelectedIndex = OSDPosition
        If OSDTransparency = 0 Then
            chkTransparentFontBackground.Checked = False
        Else
            chkTransparentFontBackground.Checked = True
        End If

        osd.osdOn = OSDFont
        osd.positionTop = OSDPosition
        osd.transparent = OSDTransparency
    End Sub

    ''' <summary>
    ''' Polls the state that the host and the buttons set. Flags are cleared once acted on, so each
    ''' request runs once; with no board counted, the tick tries to reopen it instead.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim rc As Integer
        Dim actual As UInteger
        Dim hueByte As Byte
        ' A true SetFrameGrabberFocus is a request for focus, which is taken here and the flag
        ' cleared.
        If SetFrameGrabberFocus = True Then
            Me.Focus()
            SetFrameGrabberFocus = False
        End If

        If RecordingMode = -1 Then
            lblCurrentRecordingMode.Text = "CURRENT MODE: START VIDEO RECORDING AT TEST START"
        ElseIf RecordingMode = -2 Then
            lblCurrentRecordingMode.Text = "CURRENT MODE: START AUTO-SNAPSHOT RECORDING AT TEST START"
        ElseIf RecordingMode = -3 Then
            lblCurrentRecordingMode.Text = "CURRENT MODE: MANUAL CONTROL"
        End If

        If SetOSDSettings = 1 Then
            Call SetOSDOptions()
            SetOSDSettings = 0
        End If

        If SetScreenPosition = 1 Then
            ' Assigning Left fires FrameGrabber_Move before Top is set, which would write the old
            ' Top back into VCPTTop. DoNotChange blocks that until both values are applied.
            DoNotChange = True
            Me.Left = VCPTLeft
            Me.Top = VCPTTop
            vidWin.Left = Me.Left
            vidWin.Top = Me.Top + Me.Height + BorderWidth
            SetScreenPosition = 0
            DoNotChange = False
            Me.Focus()
            vidWin.Focus()
        End If

        osd.line = Overlay

       
        ' The Overlay text goes to OSD channels 0 and 1 on every tick, so host text changes appear
        ' within one tick.
        If numDevices > 0 Then
            osd.osdChan = 0
            S2253_SetOsd(MID2253_OSDTYPE.MID2253_OSDTYPE_TEXT, osd, 0, 0)
            osd.osdChan = 1
            S2253_SetOsd(MID2253_OSDTYPE.MID2253_OSDTYPE_TEXT, osd, 0, 1)

            ' VideoFilename is rebuilt from the current filename and CurrentDepth each time
            ' recording starts, so a start at a new depth writes a new file.
            If RecordingMode = 1 And StartVideoRecording = 1 Then
                VideoFilename = filename & CurrentDepth & ".mp4"

                lblCurrentRecordingMode.Text = "CURRENT MODE: RECORDING VIDEO"
                Label1.Text = "SAVING VIDEO TO FILE: " & VideoFilename
                S2253_StartRecord(VideoFilename, 0, 0, 1)
                StartVideoRecording = 0
                btnStartVideoRecording.Text = "Stop Video Recording"
                btnStartVideoRecording.Enabled = True
                btnTakeSingleSnapshot.Enabled = True
            ElseIf RecordingMode = 2 And TakeSnapshot = 1 Then
                VideoFilename = filename & CurrentDepth & ".bmp"
                lblCurrentRecordingMode.Text = "CURRENT MODE: AUTO-RECORDING SNAPSHOTS"
                Label1.Text = "SNAPSHOT SAVED TO: " & VideoFilename
                ' The frame goes into the pinned buffer, is converted into tmpBuffer as BGR, then
                ' written as a BMP of 480 rows by 720 columns.
                rc = S2253_GetSample(bufPtr, BUFFER_SIZE, actual, 100, 0, 0)
                UYVYtoRGB(tmpBuffer, buffer, 480, 720)
                SaveImageUncompressed(tmpBuffer, VideoFilename, 480, 720)
                TakeSnapshot = 0
                btnStartAutoSnapshot.Text = "Stop Auto-Snapshot"
                btnStartAutoSnapshot.Enabled = True
                btnStartVideoRecording.Enabled = False
                btnTakeSingleSnapshot.Enabled = False
            ElseIf RecordingMode = 3 Then
                btnStartAutoSnapshot.Text = "Start Auto-Snapshot"
                btnStartVideoRecording.Text = "Start Video Recording"
                btnTakeSingleSnapshot.Text = "Take Single Snapshot"
                btnStartAutoSnapshot.Enabled = True
                btnStartVideoRecording.Enabled = True
                btnTakeSingleSnapshot.Enabled = True
            ElseIf RecordingMode = 4 Then
                lblCurrentRecordingMode.Text = "CURRENT MODE: VIDEO RECORDING PAUSED (CLAMP OFF)"
                Label1.Text = "SAVING VIDEO TO: N/A"
                btnStartAutoSnapshot.Text = "Start Auto-Snapshot"
                btnStartVideoRecording.Text = "Start Video Recording"
                btnTakeSingleSnapshot.Text = "Take Single Snapshot"
                btnStartAutoSnapshot.Enabled = True
                btnStartVideoRecording.Enabled = True
                btnTakeSingleSnapshot.Enabled = True
                ' Stops stream 1, the index recording was started on.
                S2253_StopStream(0, 1)

            End If

        Else
            ' Reached at startup without a board or after WndProc handled removal; each tick
            ' retries the open until a board is counted.
            S2253_Open(-1)
            S2253_GetNumDevices(numDevices)
            If numDevices > 0 Then
                InitializeSensoray()
                ' After reinitialising, the current slider levels are sent again, using the same
                ' level ids and hue encoding as the slider handlers.
                S2253_SetLevel(2, sldBrightness.Value, 0)
                S2253_SetLevel(1, sldContrast.Value, 0)
                S2253_SetLevel(4, sldSaturation.Value, 0)
                hueByte = BitConverter.GetBytes(System.Math.Abs(sldHue.Value))(0)
                If sldHue.Value < 0 Then
                    hueByte = hueByte Or 128
                End If
                S2253_SetLevel(8, hueByte, 0)
                SensorayPresent = 1
                ' Re-arms the one-shot flag of the active mode, so recording or snapshotting
                ' resumes on the next tick under a freshly built file name.
                If RecordingMode = 1 Then
                    StartVideoRecording = 1
                ElseIf RecordingMode = 2 Then
                    TakeSnapshot = 1
                End If
            Else
                SensorayPresent = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Board notices arrive as WM_DEVICEEVENT (&amp;H8000 + 2, in the WM_APP range) because
    ''' InitializeSensoray registers this window for them.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Select Case m.Msg
            Case WM_DEVICEEVENT

                If S2253_TestDecodeDone(0) > 0 Then
                    '=== Decode Done ===
                End If

                ' On removal the board is closed and numDevices zeroed, which sends Timer1_Tick
                ' down its reconnect path.
                If S2253_TestDeviceRemoval(0) > 0 Then
                    SensorayPresent = 0
                    '=== Device Removal ===
                    S2253_Close(-1)
                    numDevices = 0
                    btnTakeSingleSnapshot.Enabled = False
                    btnStartAutoSnapshot.Enabled = False
                    btnStartVideoRecording.Enabled = False
                End If

            ' Device notices are consumed above; every other message goes to the standard form
            ' handling.
            Case Else
                MyBase.WndProc(m)

        End Select
    End Sub

    ''' <summary>
    ''' Grabs and converts one frame the same way as the single-snapshot button, passing a name
    ''' built from filename plus TEST.bmp to SaveImageUncompressed; it pins buffer again and
    ''' refreshes bufPtr before sampling.
    ''' </summary>
    Private Sub TestTakingSingleSnapshot()
        Dim rc As Integer
        Dim actual As UInteger
        VideoFilename = filename & CurrentDepth & ".bmp"
        If RecordingMode = 3 Or RecordingMode = 4 Then
            Label1.Text = "SNAPSHOT SAVED TO: " & VideoFilename
        End If
        Dim TestFilename As String = filename & "TEST.bmp"
        bufHandle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        bufPtr = bufHandle.AddrOfPinnedObject

        '=== Get Sample ===

        rc = S2253_GetSample(bufPtr, BUFFER_SIZE, actual, 100, 0, 0)
        UYVYtoRGB(tmpBuffer, buffer, 480, 720)
        SaveImageUncompressed(tmpBuffer, TestFilename, 480, 720)
    End Sub

    ''' <summary>
    ''' Captures one frame manually through the buffer pinned by InitializeSensoray; the save label
    ''' changes only in modes 3 and 4, where it is not showing recording status.
    ''' </summary>
    Private Sub btnTakeSingleSnapshot_Click(sender As System.Object, e As System.EventArgs) Handles btnTakeSingleSnapshot.Click
        Dim rc As Integer
        Dim actual As UInteger
        VideoFilename = filename & CurrentDepth & ".bmp"
        If RecordingMode = 3 Or RecordingMode = 4 Then
            Label1.Text = "SNAPSHOT SAVED TO: " & VideoFilename
        End If
        
        rc = S2253_GetSample(bufPtr, BUFFER_SIZE, actual, 100, 0, 0)
        UYVYtoRGB(tmpBuffer, buffer, 480, 720)
        SaveImageUncompressed(tmpBuffer, VideoFilename, 480, 720)
        vidWin.Focus()
    End Sub

    ''' <summary>
    ''' Toggles between auto-snapshot (2) and manual (3). Entering mode 2 does not set TakeSnapshot,
    ''' so the first auto snapshot waits for the host to request one.
    ''' </summary>
    Private Sub btnStartAutoSnapshot_Click(sender As System.Object, e As System.EventArgs) Handles btnStartAutoSnapshot.Click
        If RecordingMode = 2 Then
            RecordingMode = 3
            lblCurrentRecordingMode.Text = "CURRENT MODE: MANUAL"
            btnStartAutoSnapshot.Text = "Start Auto Snapshot"
            btnTakeSingleSnapshot.Enabled = True
            btnStartVideoRecording.Enabled = True
        Else
            RecordingMode = 2
            btnStartAutoSnapshot.Text = "Stop Auto Snapshot"
            btnTakeSingleSnapshot.Enabled = False
            btnStartVideoRecording.Enabled = False
        End If
        vidWin.Focus()
    End Sub

    ''' <summary>
    ''' Toggles between video (1) and manual (3). Starting only arms StartVideoRecording, so
    ''' recording begins on the next tick; stopping halts stream 1 at once.
    ''' </summary>
    Private Sub btnStartVideoRecording_Click(sender As System.Object, e As System.EventArgs) Handles btnStartVideoRecording.Click
        If RecordingMode = 1 Then
            RecordingMode = 3
            lblCurrentRecordingMode.Text = "CURRENT MODE: MANUAL"
            btnStartVideoRecording.Text = "Start Video Recording"
            btnTakeSingleSnapshot.Enabled = True
            btnStartAutoSnapshot.Enabled = True
            S2253_StopStream(0, 1)
        Else
            RecordingMode = 1
            StartVideoRecording = 1
            btnStartVideoRecording.Text = "Stop Video Recording"
            btnTakeSingleSnapshot.Enabled = True
            btnStartAutoSnapshot.Enabled = False
        End If
        vidWin.Focus()

    End Sub

    ''' <summary>
    ''' Timer1 is stopped first so no tick reopens or drives the board during teardown; both streams
    ''' are stopped before the pin is freed and the board is closed.
    ''' </summary>
    Private Sub FrameGrabber_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        '=== Cleanup  ===
        Timer1.Enabled = False

        S2253_StopStream(0, 1)

        S2253_StopStream(0, 0)

        bufHandle.Free()
        S2253_Close(-1)
        vidWin.Close()
        udpClient.Close()

    End Sub

    ''' <summary>
    ''' Copies a native block of size bytes into cbData and sends it as one UDP datagram through
    ''' udpClient, then returns 0. When a block is larger than cbData, the array is replaced by one
    ''' of size + 1 bytes, and the socket's send buffer is raised to at least size.
    ''' </summary>
    Public Function cb(ByVal merged As IntPtr, ByVal size As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        If size > cbData.Length Then
            cbData = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            cbData = New Byte(size) {}
        End If

        If size > udpClient.Client.SendBufferSize Then udpClient.Client.SendBufferSize = size
        System.Runtime.InteropServices.Marshal.Copy(merged, cbData, 0, size)
        udpClient.Send(cbData, size)
        ' Keeps the client and the delegate reachable up to this point in the call.
        GC.KeepAlive(udpClient)
        GC.KeepAlive(streamCB)
        Return 0

    End Function

    ''' <summary>
    ''' Bound to Scroll, so it runs only when the user moves the slider; setting Value in code does
    ''' not call it, which is why btnLevelDefaults sends the levels itself.
    ''' </summary>
    Private Sub sldBrightness_ValueChanged(sender As System.Object, e As System.EventArgs) Handles sldBrightness.Scroll
        S2253_SetLevel(2, sldBrightness.Value, 0)
        vidWin.Focus()

    End Sub

    Private Sub sldContrast_ValueChanged(sender As System.Object, e As System.EventArgs) Handles sldContrast.Scroll
        S2253_SetLevel(1, sldContrast.Value, 0)
        vidWin.Focus()
    End Sub

    Private Sub sldSaturation_ValueChanged(sender As System.Object, e As System.EventArgs) Handles sldSaturation.Scroll
        S2253_SetLevel(4, sldSaturation.Value, 0)
        vidWin.Focus()

    End Sub

    ''' <summary>
    ''' Hue is sent as sign and magnitude in one byte: the low byte of the absolute value, with bit
    ''' 7 set for negatives, so -10 gives 10 Or 128 = 138 and 25 stays 25.
    ''' </summary>
    Private Sub sldHue_ValueChanged(sender As System.Object, e As System.EventArgs) Handles sldHue.Scroll
        Dim hueByte As Byte
        hueByte = BitConverter.GetBytes(System.Math.Abs(sldHue.Value))(0)
        If sldHue.Value < 0 Then
            hueByte = hueByte Or 128
        End If
        S2253_SetLevel(8, hueByte, 0)
        vidWin.Focus()

    End Sub

    ''' <summary>
    ''' Converts one pixel with integer math: Y is offset by 16 and the chroma values by 128, then
    ''' multiplied by coefficients scaled by 65536 (76309/65536 is about 1.164) and shifted right by
    ''' 16. For example, Y = 235 with neutral chroma gives (76309 * 219) &gt;&gt; 16 = 254 for each
    ''' channel.
    ''' </summary>
    Private Sub YUVtoRGBpixels(ByVal Y As Integer, ByVal Cr As Integer, ByVal Cb As Integer, ByRef pR As Byte, ByRef pG As Byte, ByRef pB As Byte)
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer
        Dim iY As Integer
        Dim iCR As Integer
        Dim iCb As Integer

        iY = Y - 16
        iCR = Cr - 128
        iCb = Cb - 128
        R = (76309 * iY + 104597 * iCR) >> 16
        G = (76309 * iY + -53279 * iCR + -25675 * iCb) >> 16
        B = (76309 * iY + 132201 * iCb) >> 16
        ' Results can leave the byte range (Y = 255 and Cr = 255 give R = 480 before clamping),
        ' and CByte would throw on any value outside 0 to 255.
        If R > 255 Then R = 255
        If G > 255 Then G = 255
        If B > 255 Then B = 255
        If R < 0 Then R = 0
        If G < 0 Then G = 0
        If B < 0 Then B = 0
        pR = CByte(R)
        pG = CByte(G)
        pB = CByte(B)
    End Sub

    ''' <summary>
    ''' Each 4 input bytes (U, Y0, V, Y1) yield two pixels that share one chroma pair (V is Cr, U is
    ''' Cb), written as 6 output bytes in the B, G, R order of a 24-bit BMP. A 720x480 frame reads
    ''' 691,200 bytes and writes 1,036,800, which is exactly BUFFER_SIZE. Width must be even.
    ''' </summary>
    Private Sub UYVYtoRGB(ByRef outBuf() As Byte, ByRef inBuf() As Byte, ByVal height As Integer, ByVal width As Integer)
        Dim x1 As Integer
        Dim y1 As Integer
        Dim r As Byte
        Dim g As Byte
        Dim b As Byte
        Dim u As Integer
        Dim y As Integer
        Dim v As Integer
        Dim inIndex As Integer
        Dim outIndex As Integer
        Dim startY As Integer

        inIndex = 0
        outIndex = 0
        startY = 0

        For y1 = startY To height - 1
            ' x1 walks the row's width * 2 input bytes in steps of 4, so each row takes width / 2
            ' passes of two pixels each; rows come out top-down, which SaveImageUncompressed
            ' reverses.
            For x1 = 0 To (width * 2) - 1 Step 4
                u = inBuf(inIndex) : inIndex += 1
                y = inBuf(inIndex) : inIndex += 1
                v = inBuf(inIndex) : inIndex += 1
                ' The second Y of the group below reuses this chroma pair.
                YUVtoRGBpixels(y, v, u, r, g, b)
                outBuf(outIndex) = b : outIndex += 1
                outBuf(outIndex) = g : outIndex += 1
                outBuf(outIndex) = r : outIndex += 1
                y = inBuf(inIndex) : inIndex += 1
                YUVtoRGBpixels(y, v, u, r, g, b)
                outBuf(outIndex) = b : outIndex += 1
                outBuf(outIndex) = g : outIndex += 1
                outBuf(outIndex) = r : outIndex += 1

            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes a 24-bit uncompressed BMP: a 14-byte file header and a 40-byte info header, 54 bytes
    ''' in all, followed by the pixel rows. Rows are written unpadded, so the layout fits BMP only
    ''' when width * 3 is a multiple of 4, as 2160 is for width 720. Only the file open is guarded;
    ''' on failure a message is shown and nothing is written.
    ''' </summary>
    Private Sub SaveImageUncompressed(ByRef image() As Byte, ByVal filename As String, ByVal height As Integer, ByVal width As Integer)
        Dim i As Integer
        Dim stride As Integer
        Dim bmHeight As Integer
        Dim bits As Integer
        Dim ivalue As Integer
        Dim sw As System.IO.FileStream
        Dim lvalue As Long

        stride = width * 3

        bmHeight = height
        ' stride / width is 3 here, so biBitCount below becomes 3 * 8 = 24.
        bits = stride / width

        Try
            sw = System.IO.File.Create(VideoFilename)
        Catch ex As Exception
            MessageBox.Show("File open error: " & ex.ToString)
            Exit Sub
        End Try

        'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/gdi/bitmaps_8cld.asp
        'BITMAPFILEHEADER
        'UINT    bfType;
        'DWORD   bfSize;
        'UINT    bfReserved1;
        'UINT    bfReserved2;
        'DWORD   bfOffBits;
        ivalue = &H4D42
        ' Writing only the two low bytes of &H4D42, little-endian, gives the BM signature.
        sw.Write(BitConverter.GetBytes(ivalue), 0, 2)

        ' The file size for a 720x480 frame is 2160 * 480 + 54 = 1,036,854 bytes; GetBytes of a
        ' Long gives 8 bytes, and the first 4 form the little-endian DWORD.
        lvalue = stride * bmHeight + 54
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        ivalue = 0
        sw.Write(BitConverter.GetBytes(ivalue), 0, 2)
        sw.Write(BitConverter.GetBytes(ivalue), 0, 2)
        lvalue = 54
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)

        'BITMAPINFOHEADER
        'DWORD  biSize;
        'LONG   biWidth;
        'LONG   biHeight;
        'WORD   biPlanes;
        'WORD   biBitCount
        'DWORD  biCompression;
        'DWORD  biSizeImage;
        'LONG   biXPelsPerMeter;
        'LONG   biYPelsPerMeter;
        'DWORD  biClrUsed;
        'DWORD  biClrImportant;
        lvalue = 40
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        sw.Write(BitConverter.GetBytes(width), 0, 4)
        sw.Write(BitConverter.GetBytes(height), 0, 4)
        ivalue = 1
        sw.Write(BitConverter.GetBytes(ivalue), 0, 2)

        ivalue = bits * 8
        sw.Write(BitConverter.GetBytes(ivalue), 0, 2)
        lvalue = 0
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        lvalue = stride * bmHeight
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        ' A value of 2835 pixels per meter is about 72 per inch, used for both axes.
        lvalue = 2835
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        lvalue = 0
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        sw.Write(BitConverter.GetBytes(lvalue), 0, 4)
        'flip the image
        For i = bmHeight - 1 To 0 Step -1
            ' A positive biHeight means bottom-up rows, so the top-down rows from UYVYtoRGB are
            ' written last row first.
            sw.Write(image, i * stride, stride)
        Next
        sw.Close()

    End Sub

    ''' <summary>
    ''' Resets brightness, contrast and saturation to 128 and hue to 0, and sends the same values to
    ''' the board, since assigning Value does not raise the Scroll handlers.
    ''' </summary>
    Private Sub btnLevelDefaults_Click(sender As System.Object, e As System.EventArgs) Handles btnLevelDefaults.Click
        sldBrightness.Value = 128
        sldContrast.Value = 128
        sldSaturation.Value = 128
        sldHue.Value = 0

        S2253_SetLevel(2, 128, 0)
        S2253_SetLevel(1, 128, 0)
        S2253_SetLevel(4, 128, 0)
        S2253_SetLevel(8, 0, 0)
        vidWin.Focus()
    End Sub

    ''' <summary>
    ''' Updates both the host-visible property and osd; the board gets the change on the next tick's
    ''' SetOsd.
    ''' </summary>
    Private Sub chkTransparentFontBackground_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkTransparentFontBackground.CheckedChanged
        If chkTransparentFontBackground.Checked = True Then
            OSDTransparency = 1
        Else
            OSDTransparency = 0
        End If
        osd.transparent = OSDTransparency
        vidWin.Focus()
    End Sub

    ''' <summary>
    ''' The combo box index is stored as is and reaches the board through osd on the next tick.
    ''' </summary>
    Private Sub cmbOSDPosition_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbOSDPosition.SelectedIndexChanged
        OSDPosition = cmbOSDPosition.SelectedIndex
        osd.positionTop = OSDPosition
        vidWin.Focus()
    End Sub

    ''' <summary>
    ''' Index 0 maps to OSDFont 1, the inverse of the mapping used when loading.
    ''' </summary>
    Private Sub cmbOSDFont_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbOSDFont.SelectedIndexChanged
        OSDFont = cmbOSDFont.SelectedIndex + 1
        osd.osdOn = OSDFont
        vidWin.Focus()
    End Sub

    ''' <summary>
    ''' Starts video recording whatever the current mode, falling back to a fixed path prefix when
    ''' filename is empty (Nothing also compares equal to "" in VB); the next tick rebuilds
    ''' VideoFilename and calls S2253_StartRecord.
    ''' </summary>
    Private Sub btnForceVideoRecording_Click(sender As System.Object, e As System.EventArgs) Handles btnForceVideoRecording.Click
        If filename = "" Then
            filename = "C:\CPT Video "
        End If
        VideoFilename = filename & CurrentDepth & ".mp4"
        RecordingMode = 1
        StartVideoRecording = 1
        btnStartVideoRecording.Text = "Stop Video Recording"
        btnTakeSingleSnapshot.Enabled = True
        btnStartAutoSnapshot.Enabled = False

    End Sub


End Class
