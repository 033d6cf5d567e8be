Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The project's strongly typed resources: the images of My Project\Resources.resx.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CodeLibMySQLVS.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DBconnect() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DBconnect"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DBdisconnect() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DBdisconnect"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Default_win32_shortcut() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Default_win32_shortcut"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
