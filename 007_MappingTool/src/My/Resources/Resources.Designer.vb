Option Strict On
Option Explicit On

Namespace My.Resources
    ''' <summary>
    ''' The splash screen's images, from My\Resources\Resources.resx (blank placeholders).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("MappingTool.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Got_it_Normal() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Got_it_Normal"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Got_it_Hover() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Got_it_Hover"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Walkthrough() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Walkthrough"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
