' Stand-in for the mid2253 module of the Sensoray 2253 SDK and for the board behind it, which can't
' be had here: only the members that FrameGrabber, VidWin and UDPmodule use. The board keeps what it
' is set to in the public fields below; its frames come from the raw UYVY file named by MID2253_FRAME,
' else they are black. Its preview renderer is not rebuilt.
Imports System.Runtime.InteropServices
Imports System.Threading

Public Module mid2253

    Public Delegate Function Callback(ByVal merged As IntPtr, ByVal size As Int32, ByVal devid As Int32, ByVal strmidx As Int32) As Int32

    Public Structure MID2253STATUS
        Public bIsRecording As Boolean
        Public bIsRunning As Boolean
        Public iFileSize As Integer
        Public szClipPath As Integer
        Public szFilePath As Integer
    End Structure

    Public Structure MID2253OSD
        Public osdOn As Integer
        Public osdChan As Integer
        Public positionTop As Integer
        Public transparent As Integer
        Public ddmm As Integer
        Public year2 As Integer
        Public fraction As Integer
        Public xoffset As Integer
        Public yoffset As Integer
        Public line As String
    End Structure

    Public Structure MID2253CLOCK
        Public sec As UInteger
        Public usec As Integer
    End Structure

    Public Enum MID2253_PARAM
        MID2253_PARAM_FIRMWARE
    End Enum

    Public Enum MID2253_MP4MODE
        MID2253_MP4MODE_STANDARD
    End Enum

    Public Enum MID2253_RECMODE
        MID2253_RECMODE_VIDEO
    End Enum

    Public Enum MID2253_OSDTYPE
        MID2253_OSDTYPE_TEXT
    End Enum

    Private boards As Integer = If(Environment.GetEnvironmentVariable("MID2253_DEVICES"), "1")

    ''' <summary>
    ''' Boards plugged in: MID2253_DEVICES, else 1. Set it to unplug the board or plug it back in: a
    ''' change sends NotifyMessage to NotifyWindow on that window's thread, as the driver does.
    ''' </summary>
    Public Property Devices As Integer
        Get
            Return boards
        End Get
        Set(ByVal value As Integer)
            If value = boards Then Return
            boards = value
            Dim window As Control = Control.FromHandle(NotifyWindow)
            Dim notification As Message = Message.Create(NotifyWindow, NotifyMessage, IntPtr.Zero, IntPtr.Zero)
            If window IsNot Nothing Then window.BeginInvoke(Sub() window.WindowTarget.OnMessage(notification))
        End Set
    End Property
    Public Const SerialNumber As UInteger = 2253001
    Public Const Firmware As Integer = 259
    Public IsOpen As Boolean
    Public Clock As MID2253CLOCK
    ''' <summary>Brightness (2), contrast (1), saturation (4) and hue (8) as last set.</summary>
    Public Levels As New Dictionary(Of Integer, Integer)
    ''' <summary>Each of the two streams' overlay, image size and type, snapshot setting and file.</summary>
    Public Osd(1) As MID2253OSD
    Public Width(1), Height(1), StreamType(1) As Integer
    Public Snapshot(1) As Boolean
    Public RecordFile(1) As String
    ''' <summary>Whether each stream is previewing, recording or calling back.</summary>
    Public Running(1) As Boolean
    Public NotifyWindow As IntPtr
    Public NotifyMessage As Integer
    Private callbacks(1) As Callback

    Private Function CurrentFrame(ByVal strmidx As Integer) As Byte()
        Dim file As String = Environment.GetEnvironmentVariable("MID2253_FRAME")
        If Not String.IsNullOrEmpty(file) Then Return IO.File.ReadAllBytes(file)
        Dim frame(Width(strmidx) * Height(strmidx) * 2 - 1) As Byte
        For i As Integer = 0 To frame.Length - 1 Step 2
            frame(i) = 128
            frame(i + 1) = 16
        Next
        Return frame
    End Function

    Public Function S2253_Open(ByVal devid As Integer) As Integer
        IsOpen = True
        Return 0
    End Function

    Public Function S2253_Close(ByVal devid As Integer) As Integer
        IsOpen = False
        Running(0) = False
        Running(1) = False
        Return 0
    End Function

    Public Function S2253_GetNumDevices(ByRef count As Integer) As Integer
        count = Devices
        Return 0
    End Function

    Public Function S2253_GetSerialNumber(ByRef serial As UInteger, ByVal devid As Integer) As Integer
        serial = SerialNumber
        Return 0
    End Function

    Public Function S2253_GetParam(ByVal param As MID2253_PARAM, ByRef value As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        value = Firmware
        Return 0
    End Function

    Public Function S2253_SetClock(ByRef newClock As MID2253CLOCK, ByVal devid As Integer) As Integer
        Clock = newClock
        Return 0
    End Function

    Public Function S2253_SetVidSys(ByVal vidsys As Integer, ByVal devid As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_SetImageSize(ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Width(strmidx) = imageWidth
        Height(strmidx) = imageHeight
        Return 0
    End Function

    Public Function S2253_SetStreamType(ByVal type As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        StreamType(strmidx) = type
        Return 0
    End Function

    Public Function S2253_SetMp4Mode(ByVal mode As MID2253_MP4MODE, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_SetRecordMode(ByVal mode As MID2253_RECMODE, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_SetBitrate(ByVal kbps As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_SetJpegQ(ByVal quality As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_SetNotify(ByVal hwnd As IntPtr, ByVal message As Integer, ByVal devid As Integer) As Integer
        NotifyWindow = hwnd
        NotifyMessage = message
        Return 0
    End Function

    Public Function S2253_SetStreamWindow(ByVal hwnd As IntPtr, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_SetStreamWindowPosition(ByVal rect As Rectangle, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_EnableSnapshot(ByVal enable As Boolean, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Snapshot(strmidx) = enable
        Return 0
    End Function

    Public Function S2253_StartPreview(ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Running(strmidx) = True
        Return 0
    End Function

    Public Function S2253_SetOsd(ByVal type As MID2253_OSDTYPE, ByRef overlay As MID2253OSD, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Osd(strmidx) = overlay
        Return 0
    End Function

    Public Function S2253_SetLevel(ByVal param As Integer, ByVal value As Integer, ByVal devid As Integer) As Integer
        Levels(param) = value
        Return 0
    End Function

    Public Function S2253_StartRecord(ByVal filename As String, ByVal options As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        ' This stub writes one unencoded frame to the file when recording starts and nothing
        ' after, whereas the board keeps writing its encoded stream to the file until the stream
        ' stops.
        IO.File.WriteAllBytes(filename, CurrentFrame(strmidx))
        RecordFile(strmidx) = filename
        Running(strmidx) = True
        Return 0
    End Function

    ''' <summary>Copies the current frame into the caller's buffer, up to its size.</summary>
    Public Function S2253_GetSample(ByVal buffer As IntPtr, ByVal size As Integer, ByRef actual As UInteger, ByVal timeout As Integer, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        ' The timeout is ignored here and the frame is returned at once, while the SDK call waits
        ' for a captured frame for up to that time.
        Dim frame As Byte() = CurrentFrame(strmidx)
        actual = Math.Min(size, frame.Length)
        Marshal.Copy(frame, 0, buffer, actual)
        Return 0
    End Function

    Public Function S2253_StopStream(ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Running(strmidx) = False
        Return 0
    End Function

    Public Function S2253_TestDecodeDone(ByVal devid As Integer) As Integer
        Return 0
    End Function

    Public Function S2253_TestDeviceRemoval(ByVal devid As Integer) As Integer
        Return If(Devices = 0, 1, 0)
    End Function

    Public Function S2253_RegisterCallback(ByVal handler As Callback, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        callbacks(strmidx) = handler
        Return 0
    End Function

    ''' <summary>Hands each frame to the registered callback, from a background thread, until the stream stops.</summary>
    Public Function S2253_StartCallback(ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Running(strmidx) = True
        Dim worker As New Thread(
            Sub()
                While Running(strmidx)
                    Dim frame As Byte() = CurrentFrame(strmidx)
                    Dim pinned As GCHandle = GCHandle.Alloc(frame, GCHandleType.Pinned)
                    callbacks(strmidx)(pinned.AddrOfPinnedObject, frame.Length, devid, strmidx)
                    pinned.Free()
                    Thread.Sleep(33)
                End While
            End Sub)
        worker.IsBackground = True
        worker.Start()
        Return 0
    End Function

    ''' <summary>The board's renderer would draw the preview here; the stand-in draws nothing.</summary>
    Public Function S2253_RepaintWindow(ByVal hdc As IntPtr, ByVal devid As Integer, ByVal strmidx As Integer) As Integer
        Return 0
    End Function
End Module
