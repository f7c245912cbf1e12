' Stand-in for Microsoft's Interop Forms Toolkit, which no registry serves: only what the library's
' forms and proxies and their host call. There is no COM here: the host creates a proxy as a .NET
' object and calls its Show and Close.

''' <summary>Marks a form that the toolkit exposes to a VB6 host.</summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class InteropFormAttribute
    Inherits Attribute
End Class

''' <summary>Marks a form property that the proxy passes to the host.</summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class InteropFormPropertyAttribute
    Inherits Attribute
End Class

''' <summary>The toolbox that My.InteropToolbox hands out.</summary>
Public Class InteropToolbox
End Class

''' <summary>Base of a proxy that shows one form to the host.</summary>
Public Class InteropFormProxyBase

    Protected Property FormInstance As System.Windows.Forms.Form

    ''' <summary>Registration with the host's COM toolbox, of which there is none here.</summary>
    Protected Sub RegisterFormInstance()
    End Sub

    Public Sub Show()
        FormInstance.Show()
    End Sub

    Public Sub Close()
        FormInstance.Close()
    End Sub
End Class
