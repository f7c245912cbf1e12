Namespace My
    ''' <summary>
    ''' Exposes one shared toolbox instance, created once, to every caller.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyInteropToolbox
        Private _toolbox As New Microsoft.InteropFormTools.InteropToolbox

        Public ReadOnly Property InteropToolbox() As Microsoft.InteropFormTools.InteropToolbox
            Get
                Return _toolbox
            End Get
        End Property
    End Module
End Namespace
