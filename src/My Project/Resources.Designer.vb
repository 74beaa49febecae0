Option Strict On
Option Explicit On

Namespace My.Resources

    'The images of the window (blank placeholders), read from Resources.resx.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("NACOChartSync.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property


        Friend ReadOnly Property map_us_bulletins() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("map_us_bulletins"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("folder"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property magic_wand() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("magic_wand"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cut() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cut"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property checkmark() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("checkmark"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gear() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("gear"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property download() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("download"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
