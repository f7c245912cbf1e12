Imports Microsoft.InteropFormTools

Namespace Interop

    ''' <summary>
    ''' Implements a COM callable wrapper (CCW) for the Windows Form Class ClrGuess.  This class can be instantiated by VBA through a Dim As New statement when a reference to the parent assembly's TLB is added to the VBA project.
    ''' </summary>
    ''' <remarks>All public events, methods and properties of this class that are not shadowed will be passed to the underlying Windows form.  This is a fully early-bound class.</remarks>
    <System.Runtime.InteropServices.ComVisible(True), _
     System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Public Class ClrGuess
        Inherits InteropFormProxyBase
    
        ''' <summary>
        ''' Creates a new <see cref="ClrGuess"/> form display manager object, which will interact with a public default instance of <see cref="ClrGuess"/>.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.FormInstance = New Global.InteropFormLibrary1.ClrGuess()
            Me.RegisterFormInstance()
        End Sub

        Public Overridable Shadows Property Depth As Integer
            Get
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                Return typedInstance.Depth
            End Get
            Set(value As Integer)
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                typedInstance.Depth = value
            End Set
        End Property

        Public Overridable Shadows Property DepthIncreased As Integer
            Get
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                Return typedInstance.DepthIncreased
            End Get
            Set(value As Integer)
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                typedInstance.DepthIncreased = value
            End Set
        End Property

        Public Overridable Shadows Property Input As String
            Get
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                Return typedInstance.Input
            End Get
            Set(value As String)
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                typedInstance.Input = value
            End Set
        End Property

        Public Overridable Shadows Property Output As String
            Get
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                Return typedInstance.Output
            End Get
            Set(value As String)
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                typedInstance.Output = value
            End Set
        End Property

        Public Overridable Shadows Property mode As Integer
            Get
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                Return typedInstance.mode
            End Get
            Set(value As Integer)
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                typedInstance.mode = value
            End Set
        End Property

        Public Overridable Shadows Property Path As String
            Get
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                Return typedInstance.Path
            End Get
            Set(value As String)
                Dim typedInstance as Global.InteropFormLibrary1.ClrGuess = DirectCast(Me.FormInstance, Global.InteropFormLibrary1.ClrGuess)
                typedInstance.Path = value
            End Set
        End Property

    End Class

End Namespace

Namespace My

    ''' <summary>
    ''' Provides global access to the InteropFormTools toolbox for instantiating interop form proxies.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MyInteropToolbox
            Private _toolbox As New Global.Microsoft.InteropFormTools.InteropToolbox
    
        ''' <summary>
        ''' Provides global access to the InteropFormTools toolbox for instantiating interop form proxies.
        ''' </summary>
        Public ReadOnly Property InteropToolbox() As Global.Microsoft.InteropFormTools.InteropToolbox
            Get
                Return _toolbox
            End Get
        End Property
    End Module

End Namespace
