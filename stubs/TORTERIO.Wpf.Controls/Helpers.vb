' Stand-ins for the host program's WPF-bound helpers: saved list layouts (TORTERIO.BLL.FMWPFLayer),
' the processor names (TORTERIO.BLL.BearbeiterConverter) and the location converters
' (TORTERIO.Wpf.Common), reading the host's data source.
Imports System.Globalization
Imports TORTERIO.BLL
Imports TORTERIO.Wpf.Common
Imports TORTERIO.Wpf.Controls

Namespace BLL
    ''' <summary>
    ''' Column widths and positions of a list, per plug-in, view and user (0 = everyone), in LISTENANSICHT.
    ''' </summary>
    Public Class FMWPFLayer
        Public Shared Sub ApplyListenansicht(ds As TORTERIODataSource, plugIn As String, view As String, userID As Integer, grid As DataGrid)
            ' Positions go in ascending order, so each one set keeps those set before it.
            For Each row As DataRow In ds.GetTable("SELECT COLUMNNAME, PROPERTY, VALUE FROM LISTENANSICHT WHERE PLUGIN=@p0 AND VIEW=@p1 AND USER_ID=@p2 ORDER BY PROPERTY, VALUE", plugIn, view, userID).Rows
                Dim column As DataGridColumn = grid.Columns.FirstOrDefault(Function(c) GetName(c) = row("COLUMNNAME").ToString)
                If column Is Nothing Then Continue For
                If row("PROPERTY").ToString = "Width" Then
                    column.Width = New System.Windows.Controls.DataGridLength(CDbl(row("VALUE")))
                Else
                    column.DisplayIndex = Math.Min(CInt(row("VALUE")), grid.Columns.Count - 1)
                End If
            Next
        End Sub

        Public Shared Sub SaveListenansicht(ds As TORTERIODataSource, plugIn As String, view As String, userID As Integer, columnName As String, propertyName As String, value As Double)
            ds.Execute("INSERT OR REPLACE INTO LISTENANSICHT (PLUGIN, VIEW, USER_ID, COLUMNNAME, PROPERTY, VALUE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", plugIn, view, userID, columnName, propertyName, value)
        End Sub

        Private Shared Function GetName(column As DataGridColumn) As String
            Dim name As String = GridViewColumnHelper.GetColumnName(column)
            Return If(name = String.Empty, GridViewColumnHelper.GetDisplayName(column), name)
        End Function
    End Class

    ''' <summary>
    ''' Shows the names of the processors whose numbers (PNR) a Bearbeiter text holds, separated by
    ''' ";" or ","; names are cached until ClearCache.
    ''' </summary>
    Public Class BearbeiterConverter
        Inherits HostValueConverter

        Private Shared ReadOnly m_Names As New Dictionary(Of String, String)

        Public Shared Sub ClearCache()
            m_Names.Clear()
        End Sub

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Return String.Join(", ", If(value, String.Empty).ToString.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(pnr) GetName(pnr.Trim)))
        End Function

        Private Shared Function GetName(pnr As String) As String
            If Not m_Names.ContainsKey(pnr) Then m_Names(pnr) = If(XMLProject.HostDataSource.GetValue("SELECT NAME FROM BEARBEITER WHERE PNR=@p0", pnr), pnr).ToString
            Return m_Names(pnr)
        End Function
    End Class
End Namespace

Namespace Wpf.Common
    ''' <summary>
    ''' A one-way converter over the host's data source.
    ''' </summary>
    Public MustInherit Class HostValueConverter
        Implements IValueConverter

        Public MustOverride Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function
    End Class

    Public Class LiegConverter
        Inherits HostValueConverter

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Return FMLiegenschaftsLayer.GetLiegDaten(XMLProject.HostDataSource, value.ToString, False, False)
        End Function
    End Class

    Public Class ObjConverter
        Inherits HostValueConverter

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Return FMObjektLayer.GetObjektDaten(XMLProject.HostDataSource, value.ToString, False)
        End Function
    End Class

    ''' <summary>
    ''' The department's long name, else its short name.
    ''' </summary>
    Public Class DienststellenConverter
        Inherits HostValueConverter

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Dim row As DataRow = FMCommon.GetDSTbyShortName(XMLProject.HostDataSource, value.ToString)
            Return If(row Is Nothing, value.ToString, row("AbtNameLang").ToString)
        End Function
    End Class

    ''' <summary>
    ''' The room's door number, else its room book number, else its RKV_ID.
    ''' </summary>
    Public Class RaumConverter
        Inherits HostValueConverter

        Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
            Return If(XMLProject.HostDataSource.GetValue("SELECT CASE WHEN TUERSNR<>'' THEN TUERSNR WHEN RAUMBUCHNUMMER<>'' THEN RAUMBUCHNUMMER ELSE RKV_ID END FROM QRR_RAUM WHERE RKV_ID=@p0", value.ToString), value.ToString).ToString
        End Function
    End Class
End Namespace
