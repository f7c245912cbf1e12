' Holds one process-wide flag that the video window's click handler sets.
Imports System
Imports System.Math 
Imports Microsoft.Win32
Module Module1
Public SetFrameGrabberFocus As Boolean
End Module
