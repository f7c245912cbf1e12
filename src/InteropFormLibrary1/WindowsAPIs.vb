Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' The kernel32 functions, structures and constants that ClrGuess uses to run clrguess.exe under
''' cmd.exe through redirected pipes.
''' </summary>
Public Class WindowsAPIs

    ''' <summary>
    ''' Makes CreateProcess apply wShowWindow; ClrGuess never sets that field, so it stays 0, which
    ''' is SW_HIDE, and the cmd.exe window is not shown.
    ''' </summary>
    Public Const STARTF_USESHOWWINDOW As Integer = &H1
    ''' <summary>
    ''' Makes CreateProcess hand the child the three std handles in STARTUPINFO; they reach the
    ''' child only if they are inheritable and bInheritHandles is True.
    ''' </summary>
    Public Const STARTF_USESTDHANDLES As Integer = &H100
    ''' <summary>
    ''' With this option DuplicateHandle ignores dwDesiredAccess, so callers pass 0 and the copy
    ''' keeps the source handle's rights.
    ''' </summary>
    Public Const DUPLICATE_SAME_ACCESS As UInteger = &H2
    Public Const NORMAL_PRIORITY_CLASS As UInteger = &H20
    ''' <summary>
    ''' WaitForMultipleObjects returns this plus the index of the lowest signalled handle, so with
    ''' ClrGuess's array 0 means the process ended and 1 means the event was set.
    ''' </summary>
    Public Const WAIT_OBJECT_0 As UInteger = &H0
    Public Const WAIT_TIMEOUT As UInteger = &H102
    Public Const WAIT_FAILED As UInteger = &HFFFFFFFFUI

    <StructLayout(LayoutKind.Sequential)>
    Public Structure SECURITY_ATTRIBUTES
        Public nLength As Integer
        Public lpSecurityDescriptor As IntPtr
        ''' <summary>
        ''' Marshalled as a four-byte Win32 BOOL; when True, handles created with these attributes
        ''' can be inherited by a child.
        ''' </summary>
        Public bInheritHandle As Boolean
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure STARTUPINFO
        ''' <summary>
        ''' Must hold the structure's marshalled size, which ClrGuess fills with Marshal.SizeOf
        ''' before the call.
        ''' </summary>
        Public cb As Integer
        Public lpReserved As String
        Public lpDesktop As String
        Public lpTitle As String
        Public dwX As Integer
        Public dwY As Integer
        Public dwXSize As Integer
        Public dwYSize As Integer
        Public dwXCountChars As Integer
        Public dwYCountChars As Integer
        Public dwFillAttribute As Integer
        Public dwFlags As Integer
        Public wShowWindow As Short
        Public cbReserved2 As Short
        Public lpReserved2 As IntPtr
        ''' <summary>
        ''' ClrGuess puts the child's pipe ends in these three fields and closes its own copies once
        ''' the child is started.
        ''' </summary>
        Public hStdInput As SafeFileHandle
        Public hStdOutput As SafeFileHandle
        Public hStdError As SafeFileHandle
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure PROCESS_INFORMATION
        ''' <summary>
        ''' hProcess and hThread are raw handles the caller must free with CloseHandle; ClrGuess
        ''' frees hThread at once and keeps hProcess for waiting until DestroyHandles.
        ''' </summary>
        Public hProcess As IntPtr
        Public hThread As IntPtr
        Public dwProcessId As Integer
        Public dwThreadId As Integer
    End Structure

    ''' <summary>
    ''' nSize 0 asks for the default buffer size; what is written to the second handle is read from
    ''' the first.
    ''' </summary>
    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function CreatePipe(<Out()> ByRef hReadPipe As SafeFileHandle, <Out()> ByRef hWritePipe As SafeFileHandle, ByRef lpPipeAttributes As SECURITY_ATTRIBUTES, ByVal nSize As UInteger) As Boolean
    End Function

    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function DuplicateHandle(ByVal hSourceProcessHandle As HandleRef, ByVal hSourceHandle As SafeFileHandle, ByVal hTargetProcessHandle As HandleRef, <Out()> ByRef lpTargetHandle As SafeFileHandle, ByVal dwDesiredAccess As UInteger, ByVal bInheritHandle As Boolean, ByVal dwOptions As UInteger) As Boolean
    End Function

    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)>
    Public Shared Function CreateProcess(ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByRef lpProcessAttributes As SECURITY_ATTRIBUTES, ByRef lpThreadAttributes As SECURITY_ATTRIBUTES, ByVal bInheritHandles As Boolean, ByVal dwCreationFlags As UInteger, ByVal lpEnvironment As IntPtr, ByVal lpCurrentDirectory As String, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Boolean
    End Function

    ''' <summary>
    ''' Takes a raw IntPtr, for the process and thread handles that no SafeHandle owns.
    ''' </summary>
    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' lpOverlapped is passed as 0 for a plain blocking write, which waits while the pipe buffer is
    ''' full.
    ''' </summary>
    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function WriteFile(ByVal hFile As SafeFileHandle, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As UInteger, ByRef lpNumberOfBytesWritten As UInteger, ByVal lpOverlapped As IntPtr) As Boolean
    End Function

    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function ReadFile(ByVal hFile As SafeFileHandle, <Out()> ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As UInteger, ByRef lpNumberOfBytesRead As UInteger, ByVal lpOverlapped As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' With a null buffer and size 0 it only reports lpTotalBytesAvail and removes nothing, so the
    ''' reader can skip ReadFile, which would block on an empty pipe.
    ''' </summary>
    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function PeekNamedPipe(ByVal hNamedPipe As SafeFileHandle, ByVal lpBuffer() As Byte, ByVal nBufferSize As UInteger, ByRef lpBytesRead As UInteger, ByRef lpTotalBytesAvail As UInteger, ByRef lpBytesLeftThisMessage As UInteger) As Boolean
    End Function

    ''' <summary>
    ''' With bWaitAll False it returns when any one handle is signalled, or WAIT_TIMEOUT after
    ''' dwMilliseconds.
    ''' </summary>
    <DllImport("kernel32", SetLastError:=True)>
    Public Shared Function WaitForMultipleObjects(ByVal nCount As UInteger, ByVal lpHandles() As IntPtr, ByVal bWaitAll As Boolean, ByVal dwMilliseconds As UInteger) As UInteger
    End Function
End Class
