Option Strict On
Option Explicit On

Namespace My.Resources
    ''' <summary>
    ''' The plug-in's images, embedded in the assembly from this folder.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        ''' <summary>
        ''' The icon of the plug-in's window: a blank placeholder image.
        ''' </summary>
        Friend ReadOnly Property PlugInIcon() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(Global.System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("GarlaRen.PlugInIcon.png"))
            End Get
        End Property
    End Module
End Namespace
