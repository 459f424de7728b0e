' Stand-in for the host program's order layer (TORTERIO.BLL.FMAuftragsverwaltung): orders, their
' states, areas (Bereiche) and categories, in the tables of Database.sql.
Namespace BLL
    Public Class FMAuftragsverwaltung
        Public Shared Function GetAuftragFromID(ds As TORTERIODataSource, auftragID As Integer) As DataRowView
            Dim dt As DataTable = ds.GetTable("SELECT * FROM AUFTRAG WHERE ID=@p0", auftragID)
            Return If(dt.Rows.Count = 0, Nothing, dt.DefaultView(0))
        End Function

        ''' <summary>
        ''' Reserves a new order numbered with the year's 4 digits and the next 6-digit number, and
        ''' returns its row, alone in its table.
        ''' </summary>
        Public Shared Function GetNextAuftrag(ds As TORTERIODataSource, ort As String, text As String, userID As Integer) As DataRow
            Dim year As String = Now.Year.ToString
            Dim number As Integer = CInt(ds.GetValue("SELECT COALESCE(MAX(CAST(substr(Auftragsnummer, 5) AS INTEGER)), 0) + 1 FROM AUFTRAG WHERE substr(Auftragsnummer, 1, 4)=@p0", year))
            ds.Execute("INSERT INTO AUFTRAG (Auftragsnummer, Standort, Reservierung, CRUID, CRDAT) VALUES (@p0, @p1, @p2, @p3, datetime('now', 'localtime'))", year & number.ToString("000000"), ort, text, userID)
            Return GetAuftragFromID(ds, CInt(ds.GetValue("SELECT last_insert_rowid()"))).Row
        End Function

        Public Shared Function GetCreateAuftragStoredProcedure(ds As TORTERIODataSource, typeUID As String) As String
            Return If(ds.GetValue("SELECT CreateProcedure FROM TICKETTYPE WHERE TYPE_UID=@p0", typeUID), String.Empty).ToString
        End Function

        ''' <summary>
        ''' The area assigned to the key's value in the context, 0 when none. The plug-in passes no
        ''' second key nor location; the stand-in matches on the first key.
        ''' </summary>
        Public Shared Function GetBereich(ds As TORTERIODataSource, context As String, keyName As String, keyValue As String, keyName2 As String, keyValue2 As String, liegID As Integer, objID As Integer) As Integer
            Return CInt(If(ds.GetValue("SELECT BEREICH_ID FROM BEREICH_CONTEXT WHERE CONTEXT=@p0 AND KEYNAME=@p1 AND KEYVALUE=@p2", context, keyName, keyValue), 0))
        End Function

        Public Shared Function GetBereich(ds As TORTERIODataSource, bereichID As Integer) As DataTable
            Return ds.GetTable("SELECT * FROM BEREICH WHERE ID=@p0", bereichID)
        End Function

        ''' <summary>
        ''' The order column to fill from each ticket column, for the ticket type.
        ''' </summary>
        Public Shared Function GetBereichTicketAuftragMappings(ds As TORTERIODataSource, typeUID As String) As Dictionary(Of String, String)
            Dim mappings As New Dictionary(Of String, String)
            For Each row As DataRow In ds.GetTable("SELECT AuftragColumn, TicketColumn FROM BEREICH_MAPPING WHERE TYPE_UID=@p0", typeUID).Rows
                mappings(row("AuftragColumn").ToString) = row("TicketColumn").ToString
            Next
            Return mappings
        End Function

        ''' <summary>
        ''' The given column of what is assigned to the area under the key, 0 when nothing is.
        ''' </summary>
        Public Shared Function GetBereichAssignedKey(ds As TORTERIODataSource, keyName As String, columnName As String, bereichID As Integer) As Integer
            Return CInt(If(ds.GetValue("SELECT VALUE FROM BEREICH_KEY WHERE BEREICH_ID=@p0 AND KEYNAME=@p1 AND COLUMNNAME=@p2", bereichID, keyName, columnName), 0))
        End Function

        Public Shared Function GetKategorien(ds As TORTERIODataSource) As DataTable
            Return ds.GetTable("SELECT ID, Kategorie FROM KATEGORIE ORDER BY Kategorie")
        End Function

        Public Shared Function GetParentKategorie(ds As TORTERIODataSource, kategorieID As Integer) As Integer?
            Dim value As Object = ds.GetValue("SELECT ParentID FROM KATEGORIE WHERE ID=@p0", kategorieID)
            Return If(value Is Nothing OrElse IsDBNull(value), Nothing, CType(CInt(value), Integer?))
        End Function

        Public Shared Function IsClosedState(ds As TORTERIODataSource, statusNum As Object) As Boolean
            Return CBool(If(ds.GetValue("SELECT IsClosed FROM AUFTRAG_STATUS WHERE StatusNum=@p0", statusNum), False))
        End Function

        Public Shared Sub DeleteAuftrag(ds As TORTERIODataSource, auftragID As Integer)
            ds.Execute("DELETE FROM AUFTRAG WHERE ID=@p0", auftragID)
        End Sub

        Public Shared Sub MarkDeleted(ds As TORTERIODataSource, auftragID As Integer, userID As Integer, deleted As Boolean)
            ds.Execute("UPDATE AUFTRAG SET Deleted=@p1, DeletedBy=@p2 WHERE ID=@p0", auftragID, deleted, userID)
        End Sub
    End Class
End Namespace
