Imports System.Windows
Imports System.Windows.Media
Imports TORTERIO
Imports TORTERIO.BLL
Imports TORTERIO.DRARALIOSecure
Imports TORTERIO.Wpf.Controls
Imports TORTERIO.Wpf.Common
Imports TORTERIO.XMLStructure
Imports System.Windows.Input
Imports System.Windows.Documents

Partial Public Class TicketMainView
    ' Clones of the DataGrid's original columns
    Private m_OriginalColumns As DataGridColumn()

    ''' <summary>
    ''' Fills the Status choices with six fixed entries, then, outside the designer, applies stored
    ''' column layouts twice: first the one stored under user id 0, then the current user's. The
    ''' current user's call runs last.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Dim items As New List(Of String)
        items.Add("Neu")
        items.Add("Auftrag reserviert")
        items.Add("Auftrag erstellt")
        items.Add("Bearbeitet")
        items.Add("Urgenz")
        items.Add("nicht zuständig")

        Status.ItemsSource = items
        ' The designer branch is empty, so in design mode there is no data access and no
        ' CurrentUser lookup.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(Me) Then
        Else
            Me.LoadView(0)
            Me.LoadView(DRARALIOSecurityProvider.CurrentUser.ID)
        End If
    End Sub
    Private Sub DataGridHyperlinkColumn_LinkClicked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Opens the link's absolute URI through the shell. The sender must be a Hyperlink with a
        ' NavigateUri set, or the cast or the property access throws.
        System.Diagnostics.Process.Start(DirectCast(sender, Hyperlink).NavigateUri.AbsoluteUri)
    End Sub

    Private Sub TicketMain_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
    End Sub
    ''' <summary>
    ''' The view name is "Listenansicht" when no ticket type is selected, otherwise "Listenansicht_"
    ''' plus TYPE_UID. For example, TYPE_UID 3 gives "Listenansicht_3". SaveView builds the same
    ''' name, so the two must stay in step for a saved layout to be found again.
    ''' </summary>
    Private Sub LoadView(Optional ByVal uid As Integer = 0)
        Dim rowType As DataRowView = CType(cmbTicketTyp.SelectedItem, DataRowView)
        If rowType IsNot Nothing Then
            FMWPFLayer.ApplyListenansicht(TMain.ds, "Ticketverwaltung", "Listenansicht_" & rowType("TYPE_UID").ToString, uid, dgTickets)
        Else
            FMWPFLayer.ApplyListenansicht(TMain.ds, "Ticketverwaltung", "Listenansicht", uid, dgTickets)
        End If
    End Sub
    ''' <summary>
    ''' Stores width and display index for each grid column under the current user and the view name
    ''' for the selected type. Everything runs in one transaction: any exception rolls back all rows
    ''' written so far and shows an error.
    ''' </summary>
    Private Sub SaveView()
        Try
            TMain.ds.BeginTransaction()
            Dim rowType As DataRowView = CType(cmbTicketTyp.SelectedItem, DataRowView)
            Dim viewName As String = "Listenansicht"
            If rowType IsNot Nothing Then
                viewName = "Listenansicht_" & rowType("TYPE_UID").ToString
            End If
            For Each column As DataGridColumn In dgTickets.Columns
                ' The storage key is the helper's column name, or the display name when the column
                ' name is empty.
                Dim columnName As String = GridViewColumnHelper.GetColumnName(column)
                If columnName = String.Empty Then
                    columnName = GridViewColumnHelper.GetDisplayName(column)
                End If

                ' ActualWidth records the rendered width, not the declared Width setting.
                FMWPFLayer.SaveListenansicht(TMain.ds, "Ticketverwaltung", viewName, DRARALIOSecurityProvider.CurrentUser.ID, columnName, "Width", column.ActualWidth)
                FMWPFLayer.SaveListenansicht(TMain.ds, "Ticketverwaltung", viewName, DRARALIOSecurityProvider.CurrentUser.ID, columnName, "Index", column.DisplayIndex)
            Next
            ' The commit happens only after every column has been written.
            TMain.ds.CommitTransaction()
        Catch ex As Exception
            TMain.ds.RollbackTransaction()
            LogHandler.ShowError(GetType(TicketMainView), "Fehler beim Speichern der Ansicht.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The slider value is used as a uniform scale factor, so 1.0 is normal size and 1.5 is 150%.
    ''' Because it is a LayoutTransform, the grid's layout size grows with it.
    ''' </summary>
    Private Sub ZoomSlider_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles ZoomSlider.ValueChanged
        Dim scale As New ScaleTransform(e.NewValue, e.NewValue)
        ' ValueChanged can fire while the XAML is still loading, before dgTickets is assigned.
        If dgTickets IsNot Nothing Then
            dgTickets.LayoutTransform = scale
        End If
    End Sub

    Private Sub ZoomSlider_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles ZoomSlider.MouseWheel
        ' Each wheel event moves the zoom by a fixed 0.05, whatever the size of Delta. The
        ' resulting value change then reaches ZoomSlider_ValueChanged.
        If e.Delta > 0 Then
            ZoomSlider.Value += 0.05
        ElseIf e.Delta < 0 Then
            ZoomSlider.Value -= 0.05
        End If
    End Sub

    Private Sub btnSaveView_Click(sender As Object, e As RoutedEventArgs)
        SaveView()
    End Sub

    ''' <summary>
    ''' Replaces the grid columns with those defined for the selected ticket type. It then shows or
    ''' hides the status filters and reapplies the user's saved layout.
    ''' </summary>
    Private Sub cmbTicketTyp_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbTicketTyp.SelectionChanged
        Try
            If cmbTicketTyp.SelectedItem IsNot Nothing Then
                Dim rowType As DataRowView = CType(cmbTicketTyp.SelectedItem, DataRowView)
                Dim dt As DataTable = FMTicketLayer.GetTicketTypeColumns(TMain.ds, rowType("TYPE_UID"))
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' The original columns are captured only once, on the first swap, so a later
                    ' restore returns the starting columns rather than another type's columns.
                    If m_OriginalColumns Is Nothing Then
                        m_OriginalColumns = dgTickets.Columns.ToArray()
                    End If
                    dgTickets.Columns.Clear()

                    For Each r As DataRow In dt.Rows
                        ' Each row's "Column" field holds XAML for one DataGridColumn. A parse
                        ' error jumps to the Catch, which skips the remaining steps, including
                        ' LoadView.
                        Dim c = CType(Markup.XamlReader.Parse(r("Column").ToString()), DataGridColumn)
                        dgTickets.Columns.Add(c)
                    Next
                Else
                    ' When a type has no column definitions, the originals are restored. If no
                    ' swap has ever happened, the current columns are left as they are.
                    If m_OriginalColumns IsNot Nothing Then
                        dgTickets.Columns.Clear()
                        For Each h As DataGridColumn In m_OriginalColumns
                            dgTickets.Columns.Add(h)
                        Next
                    End If
                End If
            Else
                If m_OriginalColumns IsNot Nothing Then
                    dgTickets.Columns.Clear()
                    For Each h As DataGridColumn In m_OriginalColumns
                        dgTickets.Columns.Add(h)
                    Next
                End If
            End If
            ' All status filters are hidden first. The loop below shows them again only when a
            ' column binds to "status" or "status_ext".
            lblTicketStatus.Visibility = Windows.Visibility.Collapsed
            cmbTicketStatus.Visibility = Windows.Visibility.Collapsed
            lblATVStatus.Visibility = Windows.Visibility.Collapsed
            cmbATVStatus.Visibility = Windows.Visibility.Collapsed
            Dim vm As MainViewModel = DirectCast(DataContext, MainViewModel)
            If Not vm Is Nothing Then
                vm.StatusVisible = False
                vm.AuftragsStatusVisible = False
            End If
            For Each column As DataGridColumn In dgTickets.Columns
                Dim BindingPath As String = GridViewColumnHelper.GetBindingPath(column)
                If BindingPath <> String.Empty Then
                    ' Lowercasing lets "Status" or "STATUS" match as well.
                    BindingPath = BindingPath.ToLower()
                    If BindingPath = "status" Then
                        lblTicketStatus.Visibility = Windows.Visibility.Visible
                        cmbTicketStatus.Visibility = Windows.Visibility.Visible
                        If Not vm Is Nothing Then
                            vm.StatusVisible = True
                        End If

                    ElseIf BindingPath = "status_ext" Then
                        lblATVStatus.Visibility = Windows.Visibility.Visible
                        cmbATVStatus.Visibility = Windows.Visibility.Visible
                        If Not vm Is Nothing Then
                            vm.AuftragsStatusVisible = True
                        End If
                    End If
                End If
                If TypeOf column Is DataGridHyperlinkColumn Then
                    Dim link As DataGridHyperlinkColumn = DirectCast(column, DataGridHyperlinkColumn)
                    ' Removing the handler before adding it keeps restored original columns, which
                    ' pass through here again, from opening a link twice.
                    RemoveHandler link.LinkClicked, AddressOf DataGridHyperlinkColumn_LinkClicked
                    AddHandler link.LinkClicked, AddressOf DataGridHyperlinkColumn_LinkClicked
                End If
            Next

            ' The columns were replaced, so the user's layout is applied again under the view name
            ' for the new type.
            Me.LoadView(DRARALIOSecurityProvider.CurrentUser.ID)
        Catch ex As Exception
            LogHandler.LogError(GetType(TicketMainView), ex.ToString, ex)
        End Try
    End Sub

    Private Sub dgTickets_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles dgTickets.MouseDoubleClick
        Dim vm As MainViewModel = DirectCast(DataContext, MainViewModel)
        ' Walks up from the clicked element to its DataGridCell. Visuals use the visual parent and
        ' other elements use the logical parent. The walk ends at Nothing when the click was
        ' outside a cell.
        Dim dp As DependencyObject = DirectCast(e.OriginalSource, DependencyObject)
        While (TypeOf dp IsNot DataGridCell) And dp IsNot Nothing
            dp = If(TypeOf dp Is Visual, VisualTreeHelper.GetParent(dp), LogicalTreeHelper.GetParent(dp))
        End While
        If (TryCast(dp, DataGridCell) IsNot Nothing) Then
            ' A double click in the column whose Uid is "bearbeiter", in any letter case, does
            ' nothing.
            If DirectCast(dp, DataGridCell).Column.Uid.ToLower() = "bearbeiter" Then
                Return
            End If
        End If
        ' Only the left button creates an order, and only when the command allows it. DataContext
        ' must be a MainViewModel here, since vm is used without the check done in the selection
        ' handler.
        If e.ChangedButton = Input.MouseButton.Left AndAlso vm.CommandMakeAuftrag.CanExecute(Nothing) Then
            vm.CommandMakeAuftrag.Execute(Nothing)
        End If
    End Sub
End Class
