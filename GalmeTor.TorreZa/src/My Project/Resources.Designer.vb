Namespace My.Resources

    ''' <summary>
    ''' The images of Resources.resx: the icons of the step list.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Ok() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ok"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Critical() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Critical"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Attenzione() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Attenzione"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
