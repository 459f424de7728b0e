' Lists the documents for the ID given to the constructor in a grid and opens the selected one;
' the grid is filled in the constructor, before the window is shown.
Imports System.Windows.Controls
Imports System.Windows
Imports TORTERIO
Imports TORTERIO.Wpf.Controls

Public Class DocView
    Private m_TicketID As Integer
    Public Sub New(ByVal TicketID As Integer)
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        m_TicketID = TicketID
        LoadData()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Private Sub LoadData()
        dgDocs.ItemsSource = BLL.FMTicketLayer.GetDocs(TMain.ds, m_TicketID).DefaultView
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnView_Click(sender As Object, e As RoutedEventArgs) Handles btnView.Click
        ' Enabled only for exactly one selected row; the string returned for that row's ID is
        ' opened by the shell.
        Process.Start(BLL.FMTicketLayer.GetDocument(TMain.ds, CInt(dgDocs.SelectedItem("ID"))))
    End Sub

    Private Sub dgDocs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dgDocs.SelectionChanged
        btnView.IsEnabled = dgDocs.SelectedItems.Count = 1
    End Sub
End Class
