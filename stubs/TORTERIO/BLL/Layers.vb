' Stand-ins for the host program's smaller business layers (TORTERIO.BLL): common look-ups,
' properties and buildings, documents, web settings, data settings and the list export.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace BLL
    Public Class FMCommon
        ''' <summary>
        ''' The date as 14 digits, yyyyMMddHHmmss, which sorts as text.
        ''' </summary>
        Public Shared Function ToX14Date(value As Object) As String
            Return Date.Parse(value.ToString, CultureInfo.InvariantCulture).ToString("yyyyMMddHHmmss")
        End Function

        Public Shared Function GetDSTbyShortName(ds As TORTERIODataSource, shortName As String) As DataRow
            Dim dt As DataTable = ds.GetTable("SELECT AbtNameKurz, AbtNameLang FROM DIENSTSTELLE WHERE AbtNameKurz=@p0", shortName)
            Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
        End Function

        Public Shared Function ExistsDbObject(ds As TORTERIODataSource, name As String) As Boolean
            Return CInt(ds.GetValue("SELECT (SELECT COUNT(*) FROM sqlite_master WHERE name=@p0) + (SELECT COUNT(*) FROM DB_PROCEDURE WHERE NAME=@p0)", name)) > 0
        End Function

        Public Shared Function GetPNRbyUID(ds As TORTERIODataSource, userID As Object) As String
            Return If(ds.GetValue("SELECT PNR FROM SEC_USER WHERE ID=@p0", userID), String.Empty).ToString
        End Function
    End Class

    ''' <summary>
    ''' Display texts of properties; the plug-in asks for the short text, so the flags are not applied.
    ''' </summary>
    Public Class FMLiegenschaftsLayer
        Public Shared Function GetLiegDaten(ds As TORTERIODataSource, liegID As String, withNumber As Boolean, withAddress As Boolean) As String
            Return If(ds.GetValue("SELECT NAME FROM LIEGENSCHAFT WHERE ID=@p0", liegID), liegID).ToString
        End Function
    End Class

    Public Class FMObjektLayer
        Public Shared Function GetObjektDaten(ds As TORTERIODataSource, objID As String, withNumber As Boolean) As String
            Return If(ds.GetValue("SELECT NAME FROM OBJEKT WHERE ID=@p0", objID), objID).ToString
        End Function
    End Class

    Public Class FMDocuments
        Public Shared Sub DeleteDocument(ds As TORTERIODataSource, docID As Integer)
            ds.Execute("DELETE FROM DOCUMENT WHERE ID=@p0", docID)
        End Sub
    End Class

    Public Class FMWebLayer
        Public Shared Function GetWebConfigProperty(ds As TORTERIODataSource, name As String, defaultValue As String) As String
            Return If(ds.GetValue("SELECT VALUE FROM WEBCONFIG WHERE NAME=@p0", name), defaultValue)?.ToString
        End Function
    End Class

    Public Class DataSettings
        ''' <summary>
        ''' The plug-in's setting, the one for the type and app space before the general ones; empty when unset.
        ''' </summary>
        Public Shared Function SelectSetting(ds As TORTERIODataSource, plugIn As String, key As String, appspaceUID As Object, typeUID As Object) As String
            Return If(ds.GetValue("SELECT VALUE FROM DATA_SETTING WHERE PLUGIN=@p0 AND KEYNAME=@p1 AND (APPSPACE_UID IS NULL OR APPSPACE_UID=@p2) AND (TYPE_UID IS NULL OR TYPE_UID=@p3) ORDER BY TYPE_UID IS NULL, APPSPACE_UID IS NULL LIMIT 1", plugIn, key, appspaceUID, typeUID), String.Empty).ToString
        End Function
    End Class

    Public Class ExcelExporter
        ''' <summary>
        ''' Writes the columns (binding path -> header) in order to a CSV file in the temporary folder,
        ''' which Excel opens, and opens it. The stand-in always does so: it does not apply askFileName.
        ''' </summary>
        Public Shared Sub ExportToExcel(table As DataTable, columns As Dictionary(Of String, String), ds As TORTERIODataSource, askFileName As Boolean)
            Dim fileName As String = Path.Combine(Path.GetTempPath(), "Export_" & Now.ToString("yyyyMMdd_HHmmss") & ".csv")
            Using writer As New StreamWriter(fileName, False, New UTF8Encoding(True))
                writer.WriteLine(String.Join(";", columns.Values.Select(AddressOf Quote)))
                For Each row As DataRow In table.Rows
                    writer.WriteLine(String.Join(";", columns.Keys.Select(Function(column) Quote(row(column).ToString))))
                Next
            End Using
            Process.Start(fileName)
        End Sub

        Private Shared Function Quote(text As String) As String
            Return """" & text.Replace("""", """""") & """"
        End Function
    End Class
End Namespace
