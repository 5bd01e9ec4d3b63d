Option Strict On
Option Explicit On


Namespace My.Resources

    ''' <summary>
    ''' Typed access to My/Resources.resx: the art that the forms' designers show.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("BQ_BEI_Downloader.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property NorvaFen_Logo___128() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NorvaFen_Logo___128"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NorvaFen_Logo___64() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NorvaFen_Logo___64"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property openfolderHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("openfolderHS"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
