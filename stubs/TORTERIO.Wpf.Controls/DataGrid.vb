' Stand-in for the host program's WPF list (TORTERIO.Wpf.Controls): a framework DataGrid inside,
' fed from this control's columns, which shows its items under the published ManualFilter.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls

Namespace Wpf.Controls
    Public Class DataGrid
        Inherits ContentControl

        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(DataGrid), New PropertyMetadata(AddressOf OnItemsOrFilterChanged))
        Public Shared ReadOnly ManualFilterProperty As DependencyProperty = DependencyProperty.Register("ManualFilter", GetType(String), GetType(DataGrid), New PropertyMetadata(AddressOf OnItemsOrFilterChanged))
        Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Object), GetType(DataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

        Private ReadOnly m_Grid As New System.Windows.Controls.DataGrid With {.AutoGenerateColumns = False, .CanUserAddRows = False, .CanUserDeleteRows = False}

        Public Sub New()
            Content = m_Grid
            m_Grid.SetBinding(System.Windows.Controls.DataGrid.SelectedItemProperty, New Binding("SelectedItem") With {.Source = Me, .Mode = BindingMode.TwoWay})
            AddHandler Columns.CollectionChanged, Sub(sender, e)
                                                      m_Grid.Columns.Clear()
                                                      For Each column As DataGridColumn In Columns
                                                          m_Grid.Columns.Add(column)
                                                      Next
                                                  End Sub
        End Sub

        Public ReadOnly Property Columns As New ObservableCollection(Of DataGridColumn)

        Public Property ItemsSource As IEnumerable
            Get
                Return DirectCast(GetValue(ItemsSourceProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' A DataView RowFilter for the rows shown.
        ''' </summary>
        Public Property ManualFilter As String
            Get
                Return DirectCast(GetValue(ManualFilterProperty), String)
            End Get
            Set(value As String)
                SetValue(ManualFilterProperty, value)
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Return GetValue(SelectedItemProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedItemProperty, value)
            End Set
        End Property

        Private Shared Sub OnItemsOrFilterChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim grid As DataGrid = DirectCast(d, DataGrid)
            Dim view As DataView = TryCast(grid.ItemsSource, DataView)
            If view IsNot Nothing Then view.RowFilter = If(grid.ManualFilter, String.Empty)
            grid.m_Grid.ItemsSource = grid.ItemsSource
        End Sub
    End Class

    ''' <summary>
    ''' Holds a cell's content, so that a click in the list finds the column.
    ''' </summary>
    Public Class DataGridCell
        Inherits ContentControl

        Public Sub New()
            Focusable = False
        End Sub

        Public Property Column As DataGridColumn
    End Class
End Namespace
