Imports System
Imports System.Math 
Imports Microsoft.Win32
Module Module1
''' <summary>
''' Module-level flag shared across the library, set by VidWin.
''' </summary>
Public SetForm1Focus As Boolean
End Module
