' Stand-ins for the host program's list columns (TORTERIO.Wpf.Controls), bound like the framework's
' and naming themselves by x:Uid, and its helper that reads a column's name, header and binding.
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup

Namespace Wpf.Controls
    <UidProperty("Uid")>
    Public MustInherit Class DataGridColumn
        Inherits DataGridBoundColumn

        Public Property Uid As String = String.Empty

        Protected MustOverride Function CreateElement(editing As Boolean) As FrameworkElement

        Protected Overrides Function GenerateElement(cell As System.Windows.Controls.DataGridCell, dataItem As Object) As FrameworkElement
            Return New DataGridCell With {.Column = Me, .Content = CreateElement(False)}
        End Function

        Protected Overrides Function GenerateEditingElement(cell As System.Windows.Controls.DataGridCell, dataItem As Object) As FrameworkElement
            Return New DataGridCell With {.Column = Me, .Content = CreateElement(True)}
        End Function
    End Class

    ''' <summary>
    ''' A link whose target and text come from the binding; a click raises LinkClicked with the Hyperlink as sender.
    ''' </summary>
    Public Class DataGridHyperlinkColumn
        Inherits DataGridColumn

        Public Event LinkClicked As RoutedEventHandler

        Protected Overrides Function CreateElement(editing As Boolean) As FrameworkElement
            Dim text As New Run
            Dim link As New Hyperlink(text)
            If Binding IsNot Nothing Then
                BindingOperations.SetBinding(link, Hyperlink.NavigateUriProperty, Binding)
                BindingOperations.SetBinding(text, Run.TextProperty, Binding)
            End If
            AddHandler link.Click, Sub(sender, e) RaiseEvent LinkClicked(sender, e)
            Return New TextBlock(link)
        End Function
    End Class

    Public Class DataGridTemplateColumn
        Inherits DataGridColumn

        Public Property CellTemplate As DataTemplate
        Public Property CellEditingTemplate As DataTemplate

        Protected Overrides Function CreateElement(editing As Boolean) As FrameworkElement
            Dim presenter As New ContentPresenter With {.ContentTemplate = If(editing AndAlso CellEditingTemplate IsNot Nothing, CellEditingTemplate, CellTemplate)}
            presenter.SetBinding(ContentPresenter.ContentProperty, New Binding())
            Return presenter
        End Function
    End Class

    ''' <summary>
    ''' Shows the bound value, and while editing chooses it from ItemsSource.
    ''' </summary>
    Public Class DataGridComboBoxColumn
        Inherits DataGridColumn

        Public Property ItemsSource As IEnumerable

        Protected Overrides Function CreateElement(editing As Boolean) As FrameworkElement
            If editing Then
                Dim combo As New ComboBox With {.ItemsSource = ItemsSource}
                combo.SetBinding(ComboBox.SelectedItemProperty, Binding)
                Return combo
            End If
            Dim text As New TextBlock
            text.SetBinding(TextBlock.TextProperty, Binding)
            Return text
        End Function
    End Class

    Public Class ExtendedComboBoxColumn
        Inherits DataGridComboBoxColumn
    End Class

    Public Class GridViewColumnHelper
        Public Shared Function GetColumnName(column As DataGridColumn) As String
            Return If(column.Uid, String.Empty)
        End Function

        Public Shared Function GetDisplayName(column As DataGridColumn) As String
            Return If(column.Header, String.Empty).ToString
        End Function

        ''' <summary>
        ''' The path the column binds or sorts by.
        ''' </summary>
        Public Shared Function GetBindingPath(column As DataGridColumn) As String
            Return If(column.SortMemberPath, String.Empty)
        End Function
    End Class
End Namespace
