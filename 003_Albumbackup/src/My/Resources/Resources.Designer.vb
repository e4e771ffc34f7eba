Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The images of the main window: c and _0 (idle) and fz (busy).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Albumbackup.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _0() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_0"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property c() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("c"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fz() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fz"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
