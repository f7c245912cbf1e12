' Video display window that paints through the native library and records a click in the shared
' focus flag.
Imports System
Imports System.Math 
 Imports System.Runtime.InteropServices 
Imports System.Windows 
Public Class VidWin


    Private Sub VidWin_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' The native repaint draws on the raw device context, so it must be released afterwards.
        Dim hdc As IntPtr = e.Graphics.GetHdc()
        mid2253.S2253_RepaintWindow(hdc, 0, 0)
        e.Graphics.ReleaseHdc(hdc)


    End Sub

    Private Sub VidWin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        SetFrameGrabberFocus = True
    End Sub
End Class
