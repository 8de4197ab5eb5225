'------------------------------------------------------------------------------
' My.Resources: the bitmaps of Resources.resx (blank placeholder images).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("XPressEntryMusterDashboard.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property application_tile_horizontal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("application_tile_horizontal"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Demuster() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Demuster"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ic_server_connected() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ic_server_connected"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ic_server_disconnected() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ic_server_disconnected"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
