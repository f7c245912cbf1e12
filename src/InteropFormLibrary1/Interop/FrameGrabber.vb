' Exposes a Windows form to COM clients through a proxy that forwards every property to one form
' instance. The constructor builds the form and registers it, and each property getter or setter
' then casts the stored FormInstance back to the form type and reads or writes the matching member
' on it, so all state lives in the form, not here. Nothing is cached or validated in between, and
' values pass through unchanged in both directions.
Imports System.Runtime.InteropServices

Namespace Interop
	''' <summary>
	''' AutoDual makes COM generate a dual interface from the public members, usable both
	''' early-bound and through IDispatch, so reordering, adding or removing members changes the
	''' layout that compiled clients bind to.
	''' </summary>
	<ClassInterface(ClassInterfaceType.AutoDual)> _
	<ComVisible(True)> _
	Public Class FrameGrabber
		Inherits Microsoft.InteropFormTools.InteropFormProxyBase
		''' <summary>
		''' COM clients create the object through this parameterless constructor, and the form must
		''' be assigned before registration, since registration acts on the instance held in
		''' FormInstance.
		''' </summary>
		Public Sub New()
			Me.FormInstance = New InteropFormLibrary1.FrameGrabber() ' create an instance of the form we want to  present to COM clients
			Me.RegisterFormInstance() ' Register this instance as the one to use in DefInstance callbacks from the form
		End Sub

		''' <summary>
		''' The cast succeeds because the constructor stored this form type in FormInstance; if
		''' another object were placed there, every accessor would throw InvalidCastException.
		''' </summary>
		Public Overridable Property Overlay() As String
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.Overlay
			End Get
			Set(ByVal value As String)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.Overlay = value
			End Set
		End Property
		''' <summary>
		''' The lowercase spelling is the name COM clients bind to, so renaming it breaks late-bound
		''' callers that use it.
		''' </summary>
		Public Overridable Property filename() As String
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.filename
			End Get
			Set(ByVal value As String)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.filename = value
			End Set
		End Property
		''' <summary>
		''' Integer values pass straight to the form with no range check in the proxy, so any limits
		''' are whatever the form itself applies.
		''' </summary>
		Public Overridable Property RecordingMode() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.RecordingMode
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.RecordingMode = value
			End Set
		End Property
		''' <summary>
		''' Though named like actions, this and the other Integer members below are plain
		''' properties, and any effect of assigning one comes from the form's own setter, not from
		''' this proxy; reading returns the form's current value.
		''' </summary>
		Public Overridable Property StartVideoRecording() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.StartVideoRecording
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.StartVideoRecording = value
			End Set
		End Property
		Public Overridable Property TakeSnapshot() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.TakeSnapshot
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.TakeSnapshot = value
			End Set
		End Property
		''' <summary>
		''' Unlike the numeric settings this is a String, so COM clients pass and receive it as a
		''' BSTR.
		''' </summary>
		Public Overridable Property CurrentDepth() As String
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.CurrentDepth
			End Get
			Set(ByVal value As String)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.CurrentDepth = value
			End Set
		End Property
		Public Overridable Property SensorayPresent() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.SensorayPresent
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.SensorayPresent = value
			End Set
		End Property
		''' <summary>
		''' Each assignment goes to the form immediately and the proxy keeps no copy, so a read
		''' always reflects the form's current member, even if the form changed it itself.
		''' </summary>
		Public Overridable Property OSDFont() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.OSDFont
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.OSDFont = value
			End Set
		End Property
		Public Overridable Property OSDPosition() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.OSDPosition
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.OSDPosition = value
			End Set
		End Property
		Public Overridable Property OSDTransparency() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.OSDTransparency
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.OSDTransparency = value
			End Set
		End Property
		Public Overridable Property SetOSDSettings() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.SetOSDSettings
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.SetOSDSettings = value
			End Set
		End Property
		''' <summary>
		''' VCPTTop and VCPTLeft are forwarded separately, so a client setting both makes two
		''' independent writes to the form, with no point where both change together.
		''' </summary>
		Public Overridable Property VCPTTop() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.VCPTTop
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.VCPTTop = value
			End Set
		End Property
		Public Overridable Property VCPTLeft() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.VCPTLeft
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.VCPTLeft = value
			End Set
		End Property
		Public Overridable Property SetScreenPosition() As Integer
			Get
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				Return typedInstance.SetScreenPosition
			End Get
			Set(ByVal value As Integer)
				Dim typedInstance As InteropFormLibrary1.FrameGrabber = CType(Me.FormInstance, InteropFormLibrary1.FrameGrabber)
				typedInstance.SetScreenPosition = value
			End Set
		End Property

	End Class

End Namespace
