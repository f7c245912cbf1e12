Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The VCPT Control form through its proxy, as the host drives it, on the stand-in board.</summary>
Public Class FrameGrabberTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own random folder under
    ''' the temp path and cannot see another test's snapshot or video.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The form is expected to name its files from the prefix and depth that Show sets, folder plus
    ''' "CPT " plus "1.25", then the extension. The snapshot and video asserts depend on that.
    ''' </summary>
    Private ReadOnly snapshot As String = Path.Combine(folder, "CPT 1.25.bmp")
    Private ReadOnly video As String = Path.Combine(folder, "CPT 1.25.mp4")
    Private proxy As Interop.FrameGrabber
    Private form As FrameGrabber

    ''' <summary>
    ''' mid2253 keeps its state in shared members that outlive a test, so each test resets the
    ''' device count, the level table and the frame variable first. The assembly attribute above
    ''' turns off parallel runs, so two tests never reset the same state at once.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(folder)
        mid2253.Devices = 1
        mid2253.Levels.Clear()
        ' A test that wants a frame sets the variable after this reset, so a frame file from an
        ' earlier test never reaches the board.
        Environment.SetEnvironmentVariable("MID2253_FRAME", Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' proxy stays Nothing when Show never ran. It is also Nothing when the test closed the
        ' form itself, as the close test does, so the form is never closed twice. The folder is
        ' deleted only after the close, along with any snapshot or video still in it.
        If proxy IsNot Nothing Then UI.Run(Sub() proxy.Close())
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Creates the proxy, makes the host's settings and shows the form, in one go as the host does.</summary>
    Private Sub Show(Optional ByVal settings As Action(Of Interop.FrameGrabber) = Nothing)
        ' The host's settings are applied before Show, so the form already sees them when it
        ' opens, the way a host that sets everything and then shows would drive it.
        UI.Run(Sub()
                   proxy = New Interop.FrameGrabber()
                   proxy.filename = Path.Combine(folder, "CPT ")
                   proxy.CurrentDepth = "1.25"
                   If settings IsNot Nothing Then settings(proxy)
                   proxy.Show()
                   form = Application.OpenForms.OfType(Of FrameGrabber)().Last()
               End Sub)
    End Sub

    ''' <summary>
    ''' Invoke waits until the click's handler has run on the UI thread, so the test can assert
    ''' straight after. A click that opens a message box would block here.
    ''' </summary>
    Private Sub Click(ByVal button As String)
        UI.Run(Sub() Find(Of Button)(form, button).PerformClick())
    End Sub

    Private Function Text(ByVal control As String) As String
        Return UI.Run(Function() Find(Of Control)(form, control).Text)
    End Function

    ''' <summary>
    ''' The result is in the order single snapshot, auto snapshot, video recording.
    ''' </summary>
    Private Function CaptureButtonsEnabled() As Boolean()
        Return UI.Run(Function() {"btnTakeSingleSnapshot", "btnStartAutoSnapshot", "btnStartVideoRecording"}.Select(Function(name) Find(Of Button)(form, name).Enabled).ToArray())
    End Function

    ''' <summary>Moves a slider as its user would, which raises Scroll.</summary>
    Private Sub Scroll(ByVal slider As String, ByVal value As Integer)
        ' Setting Value does not raise Scroll. OnScroll is protected, so it is called through
        ' reflection to run the form's Scroll handler as a user's drag would.
        UI.Run(Sub()
                   Dim bar As TrackBar = Find(Of TrackBar)(form, slider)
                   bar.Value = value
                   GetType(TrackBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(bar, {EventArgs.Empty})
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenSetsUpTheBoardAndDocksTheVideoWindowBelow()
        Show()
        Assert.Equal(1, proxy.SensorayPresent)
        Assert.Equal(mid2253.SerialNumber.ToString(), Text("lblBdInfoSN"))
        Assert.Equal(mid2253.Firmware.ToString(), Text("lblBdInfoFW"))
        ' The board clock must hold Unix seconds within a minute of now.
        Assert.InRange((DateTime.Now - New DateTime(1970, 1, 1)).TotalSeconds - mid2253.Clock.sec, -60, 60)
        ' Each array holds stream 0 first, then stream 1.
        Assert.Equal({720, 720}, mid2253.Width)
        Assert.Equal({480, 480}, mid2253.Height)
        Assert.Equal({3, 1}, mid2253.StreamType)
        Assert.True(mid2253.Running(0) AndAlso mid2253.Snapshot(0))
        UI.Run(Sub()
                   Assert.Equal(form.Handle, mid2253.NotifyWindow)
                   Assert.True(form.vidWin.Visible)
                   Assert.Equal(form.Left, form.vidWin.Left)
                   ' The video window must sit below the form, offset by the width the border
                   ' adds. For example, a form 736 wide with a 720 wide client puts the window 16
                   ' pixels under form.Bottom.
                   Assert.Equal(form.Bottom + form.Width - form.ClientSize.Width, form.vidWin.Top)
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenWithoutABoardKeepsTheCaptureButtonsDisabled()
        mid2253.Devices = 0
        Show(Sub(host) host.RecordingMode = 3)
        ' The pause gives the form's timers time to tick, so disabled buttons show the form's
        ' decision and not just a late start.
        Thread.Sleep(300)
        Assert.Equal(0, proxy.SensorayPresent)
        Assert.Equal({False, False, False}, CaptureButtonsEnabled())
        Assert.False(mid2253.Running(0))
    End Sub

    <Fact>
    Public Sub VideoRecordingStartsFromTheHostTheToggleAndTheForceButton()
        Show(Sub(host)
                 host.RecordingMode = 1
                 host.StartVideoRecording = 1
             End Sub)
        Assert.True(UI.WaitFor(Function() File.Exists(video)))
        Assert.Equal(video, mid2253.RecordFile(1))
        ' A start request from the host is consumed: the form sets the flag back to 0 once
        ' recording has begun.
        Assert.Equal(0, proxy.StartVideoRecording)

        ' This click stops recording. RecordingMode becomes 3 and stream 1 stops.
        Click("btnStartVideoRecording")
        Assert.Equal(3, proxy.RecordingMode)
        Assert.False(mid2253.Running(1))
        ' The file is deleted so the next wait can only pass on a file the second click wrote.
        File.Delete(video)
        Click("btnStartVideoRecording")
        Assert.True(UI.WaitFor(Function() File.Exists(video) AndAlso mid2253.Running(1)))

        ' With no filename prefix, the force button records to the fixed path the next assert
        ' expects. The file lands outside the test folder, so it is deleted by hand.
        UI.Run(Sub() proxy.filename = "")
        Click("btnForceVideoRecording")
        Assert.True(UI.WaitFor(Function() mid2253.RecordFile(1) = "C:\CPT Video 1.25.mp4"))
        File.Delete(mid2253.RecordFile(1))
    End Sub

    <Fact>
    Public Sub SnapshotsSaveTheBoardsFrameAsA24BitBmp()
        ' A UYVY frame whose top half is white (Y 240, past the top of the range) and bottom half red (Y 82, U 90, V 240).
        Dim frame(720 * 480 * 2 - 1) As Byte
        Dim white As Byte() = {128, 240, 128, 240}, red As Byte() = {90, 82, 240, 82}
        For i As Integer = 0 To frame.Length - 1
            frame(i) = If(i < frame.Length \ 2, white, red)(i Mod 4)
        Next
        File.WriteAllBytes(Path.Combine(folder, "frame.uyvy"), frame)
        Environment.SetEnvironmentVariable("MID2253_FRAME", Path.Combine(folder, "frame.uyvy"))
        Show(Sub(host)
                 host.RecordingMode = 2
                 host.TakeSnapshot = 1
             End Sub)
        ' TakeSnapshot returns to 0 once the form has handled the request.
        Assert.True(UI.WaitFor(Function() proxy.TakeSnapshot = 0))
        Dim bytes As Byte() = File.ReadAllBytes(snapshot)
        ' Each row is 720 × 3 = 2160 bytes, a multiple of 4, so there is no padding. The file is
        ' 54 + 1,036,800 = 1,036,854 bytes. Offset 2 holds the file size and offset 34 the image
        ' size.
        Assert.Equal(54 + 720 * 480 * 3, bytes.Length)
        Assert.Equal(bytes.Length, BitConverter.ToInt32(bytes, 2))
        Assert.Equal(720 * 480 * 3, BitConverter.ToInt32(bytes, 34))
        Using image As New Bitmap(snapshot)
            Assert.Equal(New Size(720, 480), image.Size)
            Assert.Equal(Color.FromArgb(255, 255, 255).ToArgb(), image.GetPixel(0, 0).ToArgb())
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), image.GetPixel(719, 479).ToArgb())
        End Using

        File.Delete(snapshot)
        ' The auto snapshot button toggles RecordingMode from 2 to 3. A single snapshot still
        ' works in mode 3, and a second click goes back to 2.
        Click("btnStartAutoSnapshot")
        Assert.Equal(3, proxy.RecordingMode)
        Click("btnTakeSingleSnapshot")
        Assert.True(File.Exists(snapshot))
        Click("btnStartAutoSnapshot")
        Assert.Equal(2, proxy.RecordingMode)
    End Sub

    <Fact>
    Public Sub OverlayTextAndSettingsReachBothStreams()
        Show(Sub(host) host.Overlay = "DEPTH 1.25")
        Assert.True(UI.WaitFor(Function() mid2253.Osd(0).line = "DEPTH 1.25" AndAlso mid2253.Osd(1).line = "DEPTH 1.25"))
        ' The overlay line goes to both channels, 0 and 1.
        Assert.Equal({0, 1}, mid2253.Osd.Select(Function(osd) osd.osdChan))

        UI.Run(Sub()
                   proxy.OSDFont = 2
                   proxy.OSDPosition = 1
                   proxy.OSDTransparency = 1
                   ' SetOSDSettings = 1 asks the form to apply the font, position and
                   ' transparency. The form clears it to 0 when done.
                   proxy.SetOSDSettings = 1
               End Sub)
        Assert.True(UI.WaitFor(Function() proxy.SetOSDSettings = 0 AndAlso mid2253.Osd(1).osdOn = 2))
        Assert.Equal(1, mid2253.Osd(1).positionTop)
        Assert.Equal(1, mid2253.Osd(1).transparent)
        ' The proxy's font number is the combo index plus one. OSDFont 2 selects index 1, "16x16",
        ' and sets osdOn 2. Index 0 gives osdOn 1 and OSDFont 1.
        Assert.Equal("16x16", Text("cmbOSDFont"))

        UI.Run(Sub()
                   Find(Of ComboBox)(form, "cmbOSDFont").SelectedIndex = 0
                   Find(Of ComboBox)(form, "cmbOSDPosition").SelectedIndex = 0
                   Find(Of CheckBox)(form, "chkTransparentFontBackground").Checked = False
               End Sub)
        Assert.True(UI.WaitFor(Function() mid2253.Osd(0).osdOn = 1 AndAlso mid2253.Osd(0).positionTop = 0 AndAlso mid2253.Osd(0).transparent = 0))
        Assert.Equal(1, proxy.OSDFont)
    End Sub

    <Fact>
    Public Sub LevelSlidersSetTheBoardAndDefaultsResetIt()
        Show()
        Scroll("sldBrightness", 200)
        Scroll("sldContrast", 100)
        Scroll("sldSaturation", 50)
        Scroll("sldHue", -20)
        ' Hue goes as sign and magnitude: -20 is 20 with bit 7 set.
        Assert.Equal({200, 100, 50, 148}, {2, 1, 4, 8}.Select(Function(level) mid2253.Levels(level)))
        ' Defaults put brightness, contrast and saturation back to 128 and hue to 0, on the board
        ' and on the sliders.
        Click("btnLevelDefaults")
        Assert.Equal({128, 128, 128, 0}, {2, 1, 4, 8}.Select(Function(level) mid2253.Levels(level)))
        Assert.Equal("128", UI.Run(Function() Find(Of TrackBar)(form, "sldBrightness").Value.ToString()))
    End Sub

    <Fact>
    Public Sub MovingTheFormKeepsTheVideoWindowDockedAndReportsIt()
        Show()
        UI.Run(Sub() form.Location = New Point(100, 40))
        ' Moving the form reports its new position back through the proxy.
        Assert.Equal({100, 40}, {proxy.VCPTLeft, proxy.VCPTTop})
        UI.Run(Sub() Assert.Equal(New Point(100, form.Bottom + form.Width - form.ClientSize.Width), form.vidWin.Location))

        UI.Run(Sub()
                   proxy.VCPTLeft = 30
                   proxy.VCPTTop = 20
                   ' Here the host asks for a position instead: SetScreenPosition = 1 moves the
                   ' form, and the form resets the flag to 0. The video window follows the form.
                   proxy.SetScreenPosition = 1
               End Sub)
        Assert.True(UI.WaitFor(Function() proxy.SetScreenPosition = 0))
        Assert.Equal({30, 20}, {proxy.VCPTLeft, proxy.VCPTTop})
        UI.Run(Sub()
                   Assert.Equal(New Point(30, 20), form.Location)
                   Assert.Equal(New Point(30, form.Bottom + form.Width - form.ClientSize.Width), form.vidWin.Location)
               End Sub)
    End Sub

    <Fact>
    Public Sub ARemovedBoardIsFoundAgainAndItsModeReArmed()
        Show(Sub(host) host.RecordingMode = 2)
        Scroll("sldBrightness", 90)
        mid2253.Devices = 0
        ' The form must notice the missing board within a second.
        Assert.True(UI.WaitFor(Function() proxy.SensorayPresent = 0, 1000))
        Assert.False(mid2253.Running(0))
        Assert.Equal({False, False, False}, CaptureButtonsEnabled())
        ' After the extra wait it must still report no board, and no snapshot may have been
        ' written in mode 2.
        Thread.Sleep(200)
        Assert.Equal(0, proxy.SensorayPresent)
        Assert.False(File.Exists(snapshot))

        ' Levels is cleared so that brightness 90 appearing again proves the form rewrote it after
        ' finding the board. A new snapshot proves mode 2 was armed again.
        mid2253.Levels.Clear()
        mid2253.Devices = 1
        Assert.True(UI.WaitFor(Function() proxy.SensorayPresent = 1 AndAlso File.Exists(snapshot)))
        Assert.Equal(90, mid2253.Levels(2))
    End Sub

    <Fact>
    Public Sub PausedAndManualModesAndTheLabelsOfTheOthers()
        Show(Sub(host)
                 host.RecordingMode = 1
                 host.StartVideoRecording = 1
             End Sub)
        Assert.True(UI.WaitFor(Function() mid2253.Running(1)))
        UI.Run(Sub() proxy.RecordingMode = 4)
        ' Mode 4 pauses recording. Stream 1 stops, but the capture buttons stay enabled.
        Assert.True(UI.WaitFor(Function() Not mid2253.Running(1)))
        Assert.Equal("CURRENT MODE: VIDEO RECORDING PAUSED (CLAMP OFF)", Text("lblCurrentRecordingMode"))
        Assert.Equal({True, True, True}, CaptureButtonsEnabled())

        For Each mode As KeyValuePair(Of Integer, String) In New Dictionary(Of Integer, String) From {
                {-1, "CURRENT MODE: START VIDEO RECORDING AT TEST START"},
                {-2, "CURRENT MODE: START AUTO-SNAPSHOT RECORDING AT TEST START"},
                {-3, "CURRENT MODE: MANUAL CONTROL"}}
            UI.Run(Sub() proxy.RecordingMode = mode.Key)
            Assert.True(UI.WaitFor(Function() Text("lblCurrentRecordingMode") = mode.Value))
        Next
        ' Back in mode 3 the video button shows its start caption again.
        UI.Run(Sub() proxy.RecordingMode = 3)
        Assert.True(UI.WaitFor(Function() Text("btnStartVideoRecording") = "Start Video Recording"))
        Assert.Equal({True, True, True}, CaptureButtonsEnabled())
    End Sub

    <Fact>
    Public Sub CloseStopsTheStreamsAndClosesTheBoardAndTheVideoWindow()
        Show()
        ' The window is captured before the close, so its disposal can be checked afterwards.
        Dim videoWindow As VidWin = form.vidWin
        UI.Run(Sub() proxy.Close())
        ' Clearing proxy keeps Dispose from closing the form a second time.
        proxy = Nothing
        Assert.Equal({False, False}, mid2253.Running)
        Assert.False(mid2253.IsOpen)
        Assert.True(videoWindow.IsDisposed)
    End Sub

    <Fact>
    Public Sub UdpModuleSendsEachCallbackAsOneDatagramUntilClosed()
        ' More than the module's first buffer of 1024 bytes, which it grows to fit.
        Dim data As Byte() = Enumerable.Range(0, 1500).Select(Function(i) CByte(i Mod 251)).ToArray()
        File.WriteAllBytes(Path.Combine(folder, "frame.uyvy"), data)
        Environment.SetEnvironmentVariable("MID2253_FRAME", Path.Combine(folder, "frame.uyvy"))
        ' Port 0 lets the system pick a free loopback port. The 5 s timeout makes a missing
        ' datagram fail the Receive instead of hanging the test.
        Using receiver As New Sockets.UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            receiver.Client.ReceiveTimeout = 5000
            Dim streamer As New UDPmodule()
            streamer.open("127.0.0.1", CType(receiver.Client.LocalEndPoint, IPEndPoint).Port, 0, 1)
            Dim sender As IPEndPoint = Nothing
            ' Two receives, each equal to the whole 1500-byte file, show that each callback's data
            ' comes as one datagram and that sending repeats.
            Assert.Equal(data, receiver.Receive(sender))
            Assert.Equal(data, receiver.Receive(sender))
            ' After close, stream 1 must be stopped. Datagrams already in flight are drained, then
            ' 300 ms must pass with nothing new arriving.
            streamer.close()
            Assert.False(mid2253.Running(1))
            Thread.Sleep(100)
            While receiver.Available > 0
                receiver.Receive(sender)
            End While
            Thread.Sleep(300)
            Assert.Equal(0, receiver.Available)
        End Using
    End Sub
End Class
