' Stand-in for the host program's plug-in library (TORTERIO.PlugInLib): the base of a plug-in's
' control, which the host fills before Load, the plug-in manager and the host's header.
Imports TORTERIO.DRARALIOSecure

Namespace PlugInLib
    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlugInInfoAttribute
        Inherits Attribute

        Public Sub New(name As String, visible As Boolean, group As String, adminOnly As Boolean, iconName As String, multipleInstances As Boolean)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SecurityInfoAttribute
        Inherits Attribute

        Public Sub New(plugInName As String)
        End Sub
    End Class

    Public Class AbstractPlugInUC
        Inherits UserControl

        Public Property ContainerForm As Form
        Public Property ContainerFormMenu As MenuStrip
        Public Property PlugInManager As PlugInManager

        ''' <summary>
        ''' Called by the host before the container form closes; False keeps it open.
        ''' </summary>
        Public Overridable Function ShutDownPlugIn() As Boolean
            Return True
        End Function
    End Class

    Public Class PlugInManager
        Public Shared ReadOnly Property Instance As New PlugInManager
        Public ReadOnly Property SecurityProvider As New DRARALIOSecurityProvider
    End Class

    Public Class ucHeader
        Inherits UserControl

        Private ReadOnly m_Title As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(FontFamily.GenericSansSerif, 16)}

        Public Sub New()
            Controls.Add(m_Title)
        End Sub

        Public Property Title As String
            Get
                Return m_Title.Text
            End Get
            Set(value As String)
                m_Title.Text = value
            End Set
        End Property

        ' The host's report and help buttons are not rebuilt; the flags are kept.
        Public Property ShowReports As Boolean
        Public Property ShowHelp As Boolean
    End Class
End Namespace
