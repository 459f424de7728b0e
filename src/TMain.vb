Imports TORTERIO.XMLStructure

<TORTERIO.PlugInLib.PlugInInfo(TMain.ProvidedName, True, "", False, "", True)>
<TORTERIO.PlugInLib.SecurityInfo(TMain.ProvidedName)>
Public Class TMain
    Inherits TORTERIO.PlugInLib.AbstractPlugInUC
    
    ''' <summary>
    ''' These fields are shared, so each new instance overwrites both policies, and also UID when a
    ''' user is logged in, and every reader sees the latest values.
    ''' </summary>
    Public Shared SecPol As DRARALIOSecurityPolicy
    Public Shared ATVSecPol As DRARALIOSecurityPolicy
    Public Shared ds As TORTERIODataSource
    Public Shared PMan As TORTERIO.PlugInLib.PlugInManager
    ''' <summary>
    ''' UID stays -1 when the constructor finds no current user.
    ''' </summary>
    Public Shared UID As Integer = -1

    Public Const ProvidedName As String = "Ticketverwaltung"
    Public Const ATVProvidedName As String = "Auftragsverwaltung"   ' necessary to get access to OTypes

    Dim m_Main As Auftrag.Core.Main
    Dim m_MainVM As MainViewModel

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean
    
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Usersperre
        If DRARALIOSecurityProvider.CurrentUser IsNot Nothing Then UID = DRARALIOSecurityProvider.CurrentUser.ID
        SecPol = DRARALIOSecurityProvider.GetInheritedSecPolicy(ProvidedName)
        ' The second policy is looked up under the other plug-in name, as that constant's comment
        ' explains.
        ATVSecPol = DRARALIOSecurityProvider.GetInheritedSecPolicy(ATVProvidedName)

    End Sub
    Private Sub InitializeControlState()
        Me.SuspendLayout()
        Me.BackColor = Color.White
        ContainerFormMenu.Visible = False
        ' The container's minimum size is this control's minimum plus 10 wide and 30 high, so
        ' 400x300 becomes 410x330.
        ContainerForm.MinimumSize = New Size(Me.MinimumSize.Width + 10, Me.MinimumSize.Height + 30)
        ' The form gets its own copy of the icon, so the handle GetHicon made is destroyed here.
        Dim hIcon As IntPtr = My.Resources.PlugInIcon.GetHicon()
        ContainerForm.Icon = DirectCast(Icon.FromHandle(hIcon).Clone(), Icon)
        DestroyIcon(hIcon)
        Me.ResumeLayout(True)
    End Sub
    Private Sub TicketMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An exception in any step skips the steps after it and is only reported, so later code must
        ' allow a missing view.
        Try
            ' ds and PMan are assigned before the header and view are built, so they are already
            ' set when the view is created.
            ds = TORTERIO.XMLStructure.XMLProject.ActiveProject.GetDataSource(My.Settings.DataSource)
            PMan = PlugInManager
            LoadHeader()
            InitializeControlState()

            LoadWPFMainControl()

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(TMain), "Fehler beim Laden der Ticketverwaltung!", ex)
        End Try
    End Sub
    Private Sub LoadHeader()
        
        Dim header As New TORTERIO.PlugInLib.ucHeader
        panTop.Controls.Add(header)
        header.Title = ProvidedName
        header.ShowReports = False
        header.ShowHelp = False
        header.Dock = DockStyle.Fill
        
    End Sub
    ''' <summary>
    ''' Builds the WPF view and its view model, gives the view to the host, and only then stores
    ''' both references.
    ''' </summary>
    Private Sub LoadWPFMainControl()

        Dim wpfMain As New Auftrag.Core.Main
        wpfMain.DataContext = New MainViewModel

        elHostMain.Child = wpfMain
        elHostMain.Cursor = System.Windows.Forms.Cursors.Arrow

        m_Main = wpfMain
        ' The view model is kept so ShutDownPlugIn can reach it. It stays Nothing if loading
        ' failed earlier.
        m_MainVM = CType(wpfMain.DataContext, MainViewModel)

    End Sub
    Public Overrides Function ShutDownPlugIn() As Boolean

        ' These checks cover a load that stopped before the view existed and a missing edit view
        ' model. In either case nothing is cancelled.
        If m_MainVM IsNot Nothing AndAlso m_MainVM.AuftragEditVM IsNot Nothing Then
            m_MainVM.AuftragEditVM.CancelAuftragBeforeExit()
        End If

        ' The base result is returned whether or not a cancel ran.
        Return MyBase.ShutDownPlugIn
    End Function
End Class
