' The start: a short host that does the host program's part for the plug-in. It opens the data source
' "DRARALIO_SQLServer" (a SQLite file beside the program, made with the sample data when new), signs
' in the user whose ID the command line gives, and shows TMain in a form with a menu.
Imports TORTERIO.DRARALIOSecure
Imports TORTERIO.PlugInLib
Imports TORTERIO.XMLStructure

Module Program
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        XMLProject.ActiveProject.GetDataSource("DRARALIO_SQLServer")
        Dim userID As Integer
        If args.Length = 0 OrElse Not Integer.TryParse(args(0), userID) OrElse Not DRARALIOSecurityProvider.SignIn(userID) Then
            MessageBox.Show("Aufruf: Example <Benutzer-ID>", "Anmeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim form As New Form With {.Text = "Ticketverwaltung", .Size = New Size(1100, 600)}
        Dim menu As New MenuStrip
        Dim plugIn As New GarlaRen.TMain With {.Dock = DockStyle.Fill, .ContainerForm = form, .ContainerFormMenu = menu, .PlugInManager = PlugInManager.Instance}
        form.MainMenuStrip = menu
        form.Controls.Add(plugIn)
        form.Controls.Add(menu)
        AddHandler form.FormClosing, Sub(sender, e) e.Cancel = Not plugIn.ShutDownPlugIn()
        Application.Run(form)
    End Sub
End Module
