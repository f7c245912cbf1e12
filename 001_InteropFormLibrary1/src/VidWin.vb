Imports System
Imports System.Math 
 Imports System.Runtime.InteropServices 
Imports System.Windows 
Public Class VidWin


    Private Sub WinVid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Redraws the native video at client origin on every paint.
        mid2253.S2253_RepaintWindow(New IntPtr(e.Graphics.GetHdc().ToInt32()), 0, 0)


    End Sub

    Private Sub VidWin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Clicking the video sets the shared focus flag.
        SetForm1Focus = True
    End Sub
End Class
