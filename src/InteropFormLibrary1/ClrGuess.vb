Imports System.IO
Imports System.Runtime.InteropServices

<Global.Microsoft.InteropFormTools.InteropFormAttribute()> _
Public Class ClrGuess
    'IMPORTANT VARIABLES
    Inherits System.Windows.Forms.Form

    Private Const CP_NOCLOSE_BUTTON As Integer = &H200
    Private Count As Integer
    Private WindowOnTop As Boolean
    ''' <summary>
    ''' These are the mode states. Buttons set the W1 and B1 states, and the timer acts on GetData,
    ''' W2 and B2.
    ''' </summary>
    Private Const idle = 1
    Private Const CalibrateW1 = 2
    Private Const CalibrateB1 = 3
    Private Const GetData = 4
    Private Const CalibrateW2 = 5
    Private Const CalibrateB2 = 6

    Private Const No = 0
    Private Const Yes = 1

    Private m_Depth As Integer
    Private m_DepthIncreased As Integer
    Private m_Input As String
    Private m_Output As String
    ''' <summary>
    ''' This field is also exposed through the mode property, and the host drives the state machine
    ''' by setting it.
    ''' </summary>
    Public m_Mode As Integer
    Private m_Path As String


    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp = MyBase.CreateParams
            ' 0x200 is the CS_NOCLOSE class style: it disables the close button, so the form is
            ' meant to be closed by its host.
            cp.ClassStyle = cp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return cp
        End Get
    End Property


    <Global.Microsoft.InteropFormTools.InteropFormPropertyAttribute()> _
    Public Property Depth() As Integer
        Get
            Return Me.m_Depth
        End Get
        Set(ByVal value As Integer)
            Me.m_Depth = value
        End Set
    End Property

    <Global.Microsoft.InteropFormTools.InteropFormPropertyAttribute()> _
   Public Property DepthIncreased() As Integer
        Get
            Return Me.m_DepthIncreased
        End Get
        Set(ByVal value As Integer)
            Me.m_DepthIncreased = value
        End Set
    End Property

    <Global.Microsoft.InteropFormTools.InteropFormPropertyAttribute()> _
    Public Property Input() As String
        Get
            Return m_Input
        End Get
        Set(ByVal value As String)
            Me.m_Input = value
        End Set
    End Property

    <Global.Microsoft.InteropFormTools.InteropFormPropertyAttribute()> _
    Public Property Output() As String
        Get
            Return m_Output
        End Get
        Set(ByVal value As String)
            Me.m_Output = value
        End Set
    End Property

    <Global.Microsoft.InteropFormTools.InteropFormPropertyAttribute()> _
    Public Property mode() As Integer
        Get
            Return m_Mode
        End Get
        Set(ByVal value As Integer)
            m_Mode = value
        End Set
    End Property

    <Global.Microsoft.InteropFormTools.InteropFormPropertyAttribute()> _
    Public Property Path() As String
        Get
            Return m_Path
        End Get
        Set(ByVal value As String)
            m_Path = value
        End Set
    End Property
    'INTIATE CLUGUESS.EXE
    'SETUP HANDLES FOR CLRGUESS.EXE COMMUNICATION
    Private ThreadSignal As System.Threading.ManualResetEvent = New System.Threading.ManualResetEvent(False)
    Private StopMonitoring As Boolean = False
    Private CurrentOutputHandle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing
    Private CurrentInputHandle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing
    Private CurrentProcessHandle As IntPtr = Nothing

    Private Sub StartProcessAndMonitor()

        StopMonitoring = False

        'Create process & handles variables
        Dim pi As WindowsAPIs.PROCESS_INFORMATION
        Dim si As WindowsAPIs.STARTUPINFO
        Dim sa As WindowsAPIs.SECURITY_ATTRIBUTES
        Dim tmpInputHandle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing
        Dim tmpOutputHandle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing

        'Set up STARTUPINFO structure to capture and redirect output
        si = New WindowsAPIs.STARTUPINFO()
        si.cb = Marshal.SizeOf(si)
        si.dwFlags = WindowsAPIs.STARTF_USESTDHANDLES Or WindowsAPIs.STARTF_USESHOWWINDOW

        'Create SECURITY_ATTRIBUTES structure to set process & thread inheritance on handles and to make handles inheritable
        sa = New WindowsAPIs.SECURITY_ATTRIBUTES()
        sa.nLength = Marshal.SizeOf(sa)
        sa.bInheritHandle = True

        'Create anonymous pipe to redirect output
        If Not WindowsAPIs.CreatePipe(tmpOutputHandle, si.hStdOutput, sa, 0) Then
            Throw New System.ComponentModel.Win32Exception()
        End If


        'Create anonymous pipe to redirect input
        If Not WindowsAPIs.CreatePipe(si.hStdInput, tmpInputHandle, sa, 0) Then
            Throw New System.ComponentModel.Win32Exception()
        End If

        'Duplicate the output pipe to serve as the error output
        Dim tmpErrorHandle As Microsoft.Win32.SafeHandles.SafeFileHandle = Nothing
        ' The error handle is made inheritable so the child's stderr lands in the same pipe as
        ' stdout.
        If Not WindowsAPIs.DuplicateHandle(New HandleRef(Me, Diagnostics.Process.GetCurrentProcess.Handle), si.hStdOutput, New HandleRef(Me, Diagnostics.Process.GetCurrentProcess.Handle), si.hStdError, 0, True, WindowsAPIs.DUPLICATE_SAME_ACCESS) Then
            Throw New System.ComponentModel.Win32Exception()
        End If

        'Duplicate output & input handles to get handles we can close ourself (thus preventing child inheriting them when the process is spawned
        If Not WindowsAPIs.DuplicateHandle(New HandleRef(Me, Diagnostics.Process.GetCurrentProcess.Handle), tmpInputHandle, New HandleRef(Me, Diagnostics.Process.GetCurrentProcess.Handle), CurrentInputHandle, 0, False, WindowsAPIs.DUPLICATE_SAME_ACCESS) Then
            Throw New System.ComponentModel.Win32Exception()
        End If
        If Not WindowsAPIs.DuplicateHandle(New HandleRef(Me, Diagnostics.Process.GetCurrentProcess.Handle), tmpOutputHandle, New HandleRef(Me, Diagnostics.Process.GetCurrentProcess.Handle), CurrentOutputHandle, 0, False, WindowsAPIs.DUPLICATE_SAME_ACCESS) Then
            Throw New System.ComponentModel.Win32Exception()
        End If

        'Close original copy of handles that were made inheritable
        tmpOutputHandle.Close()
        tmpInputHandle.Close()

        'Set disposed flag to avoid closing again when we've finished (otherwise this kills our IO thread with non intuitve error, allthough the handle is already closed
        tmpOutputHandle.Dispose()
        tmpInputHandle.Dispose()

        'Initialise process info structure
        pi = New WindowsAPIs.PROCESS_INFORMATION()

        'Start command prompt process
        If Not WindowsAPIs.CreateProcess(Nothing, "C:\Windows\System32\cmd.exe", sa, sa, True, WindowsAPIs.NORMAL_PRIORITY_CLASS, IntPtr.Zero, Nothing, si, pi) Then
            MessageBox.Show("Failed to create process. Last error reported was: " & (New System.ComponentModel.Win32Exception()).Message, "Error Launching Process", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        'Clean up unusable handles
        WindowsAPIs.CloseHandle(pi.hThread)
        si.hStdInput.Close()
        si.hStdOutput.Close()
        si.hStdError.Close()

        'Make sure the process ID and handle were returned
        If pi.dwProcessId = 0 OrElse pi.hProcess = IntPtr.Zero Then
            MessageBox.Show("Failed to find process ID and handle. Last error reported was: " & (New System.ComponentModel.Win32Exception()).Message, "Error Launching Process", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DestroyHandles()
            Return
        End If

        'Save handle to active process
        CurrentProcessHandle = pi.hProcess

        'Display a message saying process is now listening & fire off background thread
        WriteToOutputBox("Process started successfully" & vbCrLf)
        Dim BG_Thread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf BG_GetOutput))
        BG_Thread.IsBackground = True
        BG_Thread.Start()


    End Sub

   
    Private Sub SendInput(ByVal message As String)

        'Check an input handle exists
        If CurrentInputHandle Is Nothing OrElse CurrentInputHandle.IsClosed Then
            WriteToOutputBox("No process to send input to")
            Return
        End If

        'Make sure its not overlapping, lol. To avoid problems, add a carriage retun line feed
        'to signify end of input, since the compiler reading the input automatically hits ENTER
        'after reading every line
        Dim bytesToSend() As Byte = System.Text.Encoding.GetEncoding(850).GetBytes(message & vbCrLf & Chr(13))
        Dim numBytesWritten As UInteger = 0

        'Send command to Cluguess
        If Not WindowsAPIs.WriteFile(CurrentInputHandle, bytesToSend, bytesToSend.Length - 1, numBytesWritten, 0) Then
            MessageBox.Show("There was a problem sending input to the process. The last error reported was: " & (New System.ComponentModel.Win32Exception()).Message)
        End If

        'Set signal to check for output now input has been sent
        ThreadSignal.Set()

    End Sub


    Private Sub BG_GetOutput()
        Dim bytesRead As UInteger
        Dim totalBytesAvailable As UInteger
        Dim handlesToWaitFor() As IntPtr
        Dim returnVal As UInteger

        'loop while monitoring should continue
        Do

            Do
                'Sleep - We don't need the output instantly, and this avoids
                'the issue of eating cpu time in a tight loop
                System.Threading.Thread.Sleep(600)
                ' A close while sleeping has closed the pipes, so they are not read again.
                If Me.StopMonitoring Then Exit Do

                'initialise a few variables
                Dim buf(0) As Byte
                bytesRead = 0
                totalBytesAvailable = 0

                'Check to see if there are any bytes available to be read from buffer
                Debug.WriteLine("Checking to see if any output is available to be read")
                ' A successful peek with zero bytes ends the drain loop, so the thread waits
                ' instead of blocking in ReadFile.
                If WindowsAPIs.PeekNamedPipe(CurrentOutputHandle, Nothing, 0, 0, totalBytesAvailable, 0) Then

                    'Read output
                    If totalBytesAvailable > 0 Then

                        ReDim buf(totalBytesAvailable)

                        Debug.WriteLine("Attempting read from pipe")
                        'Read the pipe output
                        If WindowsAPIs.ReadFile(CurrentOutputHandle, buf, buf.Length, bytesRead, 0) Then
                            'Display output if we read anything
                            WriteToOutputBox(System.Text.Encoding.GetEncoding(850).GetString(buf, 0, bytesRead) & vbCrLf)
                        Else
                            WriteToOutputBox("There was a problem reading the process output. The last error reported was: " & (New System.ComponentModel.Win32Exception()).Message)
                            Exit Do
                        End If
                    Else
                        Debug.WriteLine("No bytes available")
                        Exit Do
                    End If
                Else
                    Debug.WriteLine("Peek failed, last error = " & (New System.ComponentModel.Win32Exception()).Message)
                    Exit Do
                End If

            Loop

            'Reset signal (it will signal again when output handle is closed, or when more input is sent)
            ThreadSignal.Reset()
            ' The order of this array fixes the wait results: index 0 is the process and index 1
            ' is the input signal.
            ReDim handlesToWaitFor(1)
            handlesToWaitFor(0) = CurrentProcessHandle
            handlesToWaitFor(1) = ThreadSignal.SafeWaitHandle.DangerousGetHandle

            Debug.WriteLine("Waiting for signal or process termination")
            ' The 10 second timeout lets the loop poll for output the tool writes on its own,
            ' without fresh input.
            returnVal = WindowsAPIs.WaitForMultipleObjects(2, handlesToWaitFor, False, 10000)

            Select Case returnVal
                Case WindowsAPIs.WAIT_OBJECT_0
                    'Process termination signalled
                    Debug.WriteLine("Continue reason = process terminated")
                    DestroyHandles()
                    Exit Do

                Case WindowsAPIs.WAIT_OBJECT_0 + 1
                    'Signal event fired
                    Debug.WriteLine("Continue reason = signal received")
                    ' Only StopMonitoring tells a close request apart from a signal raised by
                    ' SendInput.
                    If Me.StopMonitoring Then
                        Debug.WriteLine("Output monitoring thread terminating")
                        DestroyHandles()
                        Exit Do
                    End If

                Case WindowsAPIs.WAIT_TIMEOUT
                    'Timed out, just go round the loop again
                    Debug.WriteLine("Continue reason = timed out")
                    ' Where the input signal can't be waited on, a close request is seen here.
                    If Me.StopMonitoring Then Exit Do

                Case WindowsAPIs.WAIT_FAILED
                    'Something went wrong
                    Debug.WriteLine("WaitForMultipleObjects failed. Last error = " & (New System.ComponentModel.Win32Exception()).Message)
                    Exit Do

            End Select

            'Loop - get more output...
        Loop
        Debug.WriteLine("Background thread terminating")
    End Sub


    Private Sub DestroyHandles()
        If Not CurrentProcessHandle = IntPtr.Zero Then WindowsAPIs.CloseHandle(CurrentProcessHandle) : CurrentProcessHandle = IntPtr.Zero
        If Not (CurrentInputHandle Is Nothing OrElse CurrentInputHandle.IsClosed) Then CurrentInputHandle.Close()
        If Not (CurrentOutputHandle Is Nothing OrElse CurrentOutputHandle.IsClosed) Then CurrentOutputHandle.Close()
    End Sub

    Private Sub WriteToOutputBox(ByVal message As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf WriteToOutputBox), message)
            Return
        End If
        ' Only GetData output is shown; text read in any other mode is dropped.
        If mode = GetData Then
            ' Depth is in hundredths of a metre, so 1234 shows as 012.34.
            lblDepth.Text = "DEPTH: " & Format(Val(Depth) / 100, "000.00") & " meters"
            lblMunsell.Text = "MUNSELL CODE: " & message
            Output = message
            ' A reading is logged once each time the host sets DepthIncreased to Yes, and the flag
            ' is reset here. After the first logged reading, calibration stays disabled until a
            ' calibration run ends.
            If DepthIncreased = Yes Then
                btnSetW.Enabled = False
                btnSetB.Enabled = False
                OutputBox.AppendText("DEPTH: " & Format(Val(Depth) / 100, "000.00") & " meters,   MUNSELL COLOR: " & message & vbCrLf)
                OutputBox.ScrollToCaret()
                DepthIncreased = No
            End If
        End If


    End Sub
    Private Sub ClrGuess_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        DestroyHandles()
        ' StopMonitoring is set before the signal so the woken thread exits instead of looping
        ' again.
        StopMonitoring = True
        ThreadSignal.Set()

    End Sub
    Private Sub ClrGuess_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'IDLE ON INITIAL STARTUP
        Count = 0
        StartProcessAndMonitor()
        ' Quotes are stripped from Path so it cannot end the quoted argument early.
        SendInput("CD /D """ & Replace(Path, """", "") & """")
        ' The tool runs inside cmd.exe, so every later SendInput goes to the tool's stdin.
        SendInput("clrguess.exe")
        Timer1.Enabled = True
        Me.TopMost = True
        WindowOnTop = True

    End Sub

    ''' <summary>
    ''' The timer runs every 50 ms and only acts when the host has put text in Input. Input is
    ''' cleared after sending, so each request goes to the tool once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        'SEND COMMAND FOR GETDATA
        If mode = GetData And Input <> "" Then
            SendInput(Input)
            Input = ""

            'SEND COMMAND FOR CALIBRATION W2 AND DECODE VALUES RETURNED
        ElseIf mode = CalibrateW2 And Input <> "" Then
            ' The calibration values shown are parsed from the command text being sent, not from
            ' the tool's reply.
            DecodeCalString(Input, "W")
            SendInput(Input)
            Input = ""
            btnSetW.Enabled = True
            btnSetB.Enabled = True
            ' Returning to idle re-enables calibration and stops further timer action until the
            ' host sets a new mode.
            mode = idle
            MsgBox("N 9.5 HAS BEEN CALIBRATED")

            'SEND COMMAND FOR CALIBRATION B2 AND DECODE VALUES RETURNED
        ElseIf mode = CalibrateB2 And Input <> "" Then
            DecodeCalString(Input, "B")
            SendInput(Input)
            Input = ""
            btnSetW.Enabled = True
            btnSetB.Enabled = True
            mode = idle
            MsgBox("N-2.5 HAS BEEN CALIBRATED")

        End If

    End Sub


    ''' <summary>
    ''' Splits the message into space-separated fields from the third character on: red, green,
    ''' blue, then clear. The first two characters are skipped and any fields after the fourth are
    ''' ignored. For example "W 120 98 75 300" gives red 120, green 98, blue 75, clear 300. Two
    ''' spaces in a row leave an empty field.
    ''' </summary>
    Private Sub DecodeCalString(ByVal message As String, ByVal WhichCal As String)

        Dim loop1 As Integer
        Dim countParameters As Integer = 1
        Dim tempRed As String = ""
        Dim tempGreen As String = ""
        Dim tempBlue As String = ""
        Dim tempClear As String = ""

        ' Len of an empty or one-character message is below 3, so the loop does not run and all
        ' four values stay empty.
        For loop1 = 3 To Len(message)

            If Mid(message, loop1, 1) = " " Then
                countParameters = countParameters + 1
            ElseIf countParameters = 1 Then
                tempRed = tempRed & Mid(message, loop1, 1)
            ElseIf countParameters = 2 Then
                tempGreen = tempGreen & Mid(message, loop1, 1)
            ElseIf countParameters = 3 Then
                tempBlue = tempBlue & Mid(message, loop1, 1)
            ElseIf countParameters = 4 Then
                tempClear = tempClear & Mid(message, loop1, 1)

            End If

        Next

        If WhichCal = "W" Then
            lblRedCalW.Text = "  Red Cal: " & tempRed
            lblBlueCalW.Text = " Blue Cal: " & tempBlue
            lblGreenCalW.Text = "Green Cal: " & tempGreen
            lblClearCalW.Text = "Clear Cal: " & tempClear
        ElseIf WhichCal = "B" Then
            lblRedCalB.Text = "  Red Cal: " & tempRed
            lblBlueCalB.Text = " Blue Cal: " & tempBlue
            lblGreenCalB.Text = "Green Cal: " & tempGreen
            lblClearCalB.Text = "Clear Cal: " & tempClear
        End If

    End Sub

    Private Sub btnSetW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetW.Click
        MsgBox("PLACE THE N9.5 CHIP UP TO THE COLOR SENSOR. THEN PRESS OK TO START CALIBRATION. HOLD CHIP TO SENSOR UNTIL PROMPTED")
        mode = CalibrateW1
        btnSetW.Enabled = False
        btnSetB.Enabled = False

    End Sub
    Private Sub btnSetB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetB.Click
        MsgBox("PLACE THE N-2.5 CHIP UP TO THE COLOR SENSOR. THEN PRESS OK TO START CALIBRATION. HOLD CHIP TO SENSOR UNTIL PROMPTED")
        mode = CalibrateB1
        btnSetW.Enabled = False
        btnSetB.Enabled = False

    End Sub

End Class
