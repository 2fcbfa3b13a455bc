' My.Resources.Resources: the images FrmMenus and TroubleShootDB read (blank placeholders in My\Resources.resx).
Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources
        ''' <summary>
        ''' Looks resources up by the base name RalneRex.Resources in this assembly. Each property
        ''' below fetches its bitmap by key on every call and casts it.
        ''' </summary>
        Private ReadOnly rm As New Global.System.Resources.ResourceManager("RalneRex.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property critical() As Global.System.Drawing.Bitmap
            Get
                Return CType(rm.GetObject("critical"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sqlbackup() As Global.System.Drawing.Bitmap
            Get
                Return CType(rm.GetObject("sqlbackup"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
