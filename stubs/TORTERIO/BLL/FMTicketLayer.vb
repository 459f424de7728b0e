' Stand-in for the host program's ticket layer (TORTERIO.BLL.FMTicketLayer): tickets, their
' documents and the saved list filters, in the tables of Database.sql.
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq
Imports TORTERIO.DRARALIOSecure

Namespace BLL
    Public Class FMTicketLayer
        Private Shared ReadOnly TicketStates As String() = {"Neu", "Auftrag reserviert", "Auftrag erstellt", "Bearbeitet", "Urgenz", "nicht zuständig", "Gelöscht", "Abgeschlossen"}

        Private Const TicketSelect As String = "SELECT t.ID, t.TYPE_UID, y.NAME, t.Status, t.AT_ID, t.Editable, t.Bearbeiter, t.ATV_Bearbeiter, t.CRUID, t.CRDAT, t.Ticket FROM TICKET t JOIN TICKETTYPE y ON y.TYPE_UID=t.TYPE_UID"

        ''' <summary>
        ''' The types the user may see; with addAllTypes first a row with an empty TYPE_UID for all of them.
        ''' </summary>
        Public Shared Function GetTicketTypes(ds As TORTERIODataSource, userID As Integer, addAllTypes As Boolean) As DataTable
            Dim dt As DataTable = WithGuidTypeUID(ds.GetTable("SELECT y.TYPE_UID, y.NAME, y.APPSPACE_UID, y.IsDefault FROM TICKETTYPE y JOIN TICKETTYPE_RIGHT r ON r.TYPE_UID=y.TYPE_UID WHERE r.USER_ID=@p0 ORDER BY y.NAME", userID))
            If addAllTypes Then
                Dim row As DataRow = dt.NewRow
                row("TYPE_UID") = Guid.Empty
                row("NAME") = "(alle Tickettypen)"
                row("IsDefault") = False
                dt.Rows.InsertAt(row, 0)
                dt.AcceptChanges()
            End If
            Return dt
        End Function

        Public Shared Function GetTickets(ds As TORTERIODataSource) As DataTable
            Return WithGuidTypeUID(ds.GetTable(TicketSelect))
        End Function

        ''' <summary>
        ''' The tickets of the types the signed-in user may see, of one type unless typeUID is empty,
        ''' created in the range when filterDates is set, in the given ticket and order states (an empty
        ''' list does not restrict; a ticket without order has order status 0). Each row carries its XML
        ''' in Ticket and the XML's elements as columns. The two options are host views the plug-in
        ''' leaves off; the stand-in does not apply them.
        ''' </summary>
        Public Shared Function GetTicketsWithRechte(ds As TORTERIODataSource, securityProvider As DRARALIOSecurityProvider, typeUID As Guid, filterDates As Boolean, dateFrom As Date, dateTo As Date, states As List(Of String), auftragStates As List(Of Integer), option1 As Boolean, option2 As Boolean) As DataTable
            Dim dt As DataTable = WithGuidTypeUID(ds.GetTable(TicketSelect.Replace(" FROM ", ", a.Auftragsnummer AS ATNR, COALESCE(a.StatusNum, 0) AS StatusNum, s.StatusText AS Status_ext FROM ") &
                " LEFT JOIN AUFTRAG a ON a.ID=t.AT_ID LEFT JOIN AUFTRAG_STATUS s ON s.StatusNum=a.StatusNum" &
                " WHERE t.TYPE_UID IN (SELECT TYPE_UID FROM TICKETTYPE_RIGHT WHERE USER_ID=@p0) AND (@p1 IS NULL OR t.TYPE_UID=@p1) AND (@p2=0 OR (t.CRDAT>=@p3 AND t.CRDAT<@p4))",
                DRARALIOSecurityProvider.CurrentUser.ID, If(typeUID = Guid.Empty, Nothing, CType(typeUID, Object)), filterDates, dateFrom.ToString("yyyy-MM-dd HH:mm:ss"), dateTo.ToString("yyyy-MM-dd HH:mm:ss")))
            For Each row As DataRow In dt.Select()
                If (states.Count > 0 AndAlso Not states.Exists(Function(s) String.Equals(s, row("Status").ToString, StringComparison.OrdinalIgnoreCase))) OrElse
                   (auftragStates.Count > 0 AndAlso Not auftragStates.Contains(CInt(row("StatusNum")))) Then row.Delete()
            Next
            dt.Columns.Add("CRDATSORT")
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                If Not IsDBNull(row("CRDAT")) Then row("CRDATSORT") = FMCommon.ToX14Date(row("CRDAT"))
                For Each element As XElement In XElement.Parse(row("Ticket").ToString).Elements
                    If Not dt.Columns.Contains(element.Name.LocalName) Then dt.Columns.Add(element.Name.LocalName)
                    If dt.Columns(element.Name.LocalName).Ordinal > dt.Columns("CRDATSORT").Ordinal Then row(element.Name.LocalName) = element.Value
                Next
            Next
            dt.AcceptChanges()
            Return dt
        End Function

        ''' <summary>
        ''' Writes the row's state and the values of its element columns back into the ticket, and
        ''' records the user as the last to change it.
        ''' </summary>
        Public Shared Sub SaveTicket(ds As TORTERIODataSource, row As DataRow, userID As Integer)
            Dim xml As XElement = XElement.Parse(row("Ticket").ToString)
            For Each element As XElement In xml.Elements
                If row.Table.Columns.Contains(element.Name.LocalName) Then element.Value = row(element.Name.LocalName).ToString
            Next
            ds.Execute("UPDATE TICKET SET Status=@p1, AT_ID=@p2, Editable=@p3, Bearbeiter=@p4, ATV_Bearbeiter=@p5, Ticket=@p6, CHUID=@p7, CHDAT=datetime('now', 'localtime') WHERE ID=@p0",
                       row("ID"), row("Status"), row("AT_ID"), row("Editable"), row("Bearbeiter"), row("ATV_Bearbeiter"), xml.ToString, userID)
        End Sub

        Public Shared Sub DeleteTicket(ds As TORTERIODataSource, ticketID As Integer)
            ds.Execute("UPDATE TICKET SET Status='Gelöscht' WHERE ID=@p0", ticketID)
        End Sub

        Public Shared Sub CloseTicket(ds As TORTERIODataSource, ticketID As Integer)
            ds.Execute("UPDATE TICKET SET Status='Abgeschlossen' WHERE ID=@p0", ticketID)
        End Sub

        Public Shared Function GetTicketStatus(ds As TORTERIODataSource, ticketID As Integer) As String
            Return ds.GetValue("SELECT Status FROM TICKET WHERE ID=@p0", ticketID).ToString
        End Function

        ''' <summary>
        ''' The user who changed the ticket last, 0 when nobody has.
        ''' </summary>
        Public Shared Function GetTicketLastChangeUser(ds As TORTERIODataSource, ticketID As Integer) As Integer
            Dim value As Object = ds.GetValue("SELECT CHUID FROM TICKET WHERE ID=@p0", ticketID)
            Return If(IsDBNull(value), 0, CInt(value))
        End Function

        Public Shared Function HasTicketAuftrag(ds As TORTERIODataSource, ticketID As Integer) As Boolean
            Return CBool(ds.GetValue("SELECT AT_ID IS NOT NULL FROM TICKET WHERE ID=@p0", ticketID))
        End Function

        ''' <summary>
        ''' Deletes the order reserved for the ticket with its documents and sets the ticket back to "Bearbeitet".
        ''' </summary>
        Public Shared Sub ResetAuftragsreservierung(ds As TORTERIODataSource, ticketID As Integer)
            Dim auftragID As Object = ds.GetValue("SELECT AT_ID FROM TICKET WHERE ID=@p0", ticketID)
            ds.Execute("DELETE FROM DOCUMENT WHERE AUFTRAG_ID=@p0", auftragID)
            FMAuftragsverwaltung.DeleteAuftrag(ds, CInt(auftragID))
            ds.Execute("UPDATE TICKET SET Status='Bearbeitet', AT_ID=NULL WHERE ID=@p0", ticketID)
        End Sub

        Public Shared Function HasTicketDocs(ds As TORTERIODataSource, ticketID As Integer) As Boolean
            Return CInt(ds.GetValue("SELECT COUNT(*) FROM DOCUMENT WHERE TICKET_ID=@p0", ticketID)) > 0
        End Function

        Public Shared Function GetDocs(ds As TORTERIODataSource, ticketID As Integer) As DataTable
            Return ds.GetTable("SELECT ID, NAME FROM DOCUMENT WHERE TICKET_ID=@p0 ORDER BY NAME", ticketID)
        End Function

        ''' <summary>
        ''' Writes the document to the temporary folder and returns the file's path.
        ''' </summary>
        Public Shared Function GetDocument(ds As TORTERIODataSource, docID As Integer) As String
            Dim row As DataRow = ds.GetTable("SELECT NAME, CONTENT FROM DOCUMENT WHERE ID=@p0", docID).Rows(0)
            Dim fileName As String = Path.Combine(Path.GetTempPath(), docID & "_" & row("NAME").ToString)
            File.WriteAllText(fileName, row("CONTENT").ToString)
            Return fileName
        End Function

        ''' <summary>
        ''' Copies the ticket's documents to the order and returns the copies' IDs.
        ''' </summary>
        Public Shared Function AddDocsToAuftrag(ds As TORTERIODataSource, ticketID As Integer, auftragID As Integer) As IEnumerable(Of Integer)
            Dim ids As New List(Of Integer)
            For Each row As DataRow In ds.GetTable("SELECT ID FROM DOCUMENT WHERE TICKET_ID=@p0", ticketID).Rows
                ds.Execute("INSERT INTO DOCUMENT (AUFTRAG_ID, NAME, CONTENT) SELECT @p1, NAME, CONTENT FROM DOCUMENT WHERE ID=@p0", row("ID"), auftragID)
                ids.Add(CInt(ds.GetValue("SELECT last_insert_rowid()")))
            Next
            Return ids
        End Function

        Public Shared Function GetTicketTypeColumns(ds As TORTERIODataSource, typeUID As Guid) As DataTable
            Return ds.GetTable("SELECT ""Column"" FROM TICKETTYPE_COLUMN WHERE TYPE_UID=@p0 ORDER BY SORT", typeUID)
        End Function

        Public Shared Function LoadTicketFilter(ds As TORTERIODataSource, typeUID As String, userID As Integer) As DataRow
            Dim dt As DataTable = ds.GetTable("SELECT StatusFilter, AuftragsstatusFilter FROM TICKET_FILTER WHERE TYPE_UID=@p0 AND USER_ID=@p1", typeUID, userID)
            Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
        End Function

        Public Shared Sub SaveTicketFilter(ds As TORTERIODataSource, typeUID As String, userID As Integer, statusFilter As String, auftragsstatusFilter As String)
            ds.Execute("INSERT OR REPLACE INTO TICKET_FILTER (TYPE_UID, USER_ID, StatusFilter, AuftragsstatusFilter) VALUES (@p0, @p1, @p2, @p3)", typeUID, userID, statusFilter, auftragsstatusFilter)
        End Sub

        ''' <summary>
        ''' Every ticket status, checked where the saved filter (lowercased, each followed by ";") holds
        ''' it. The states are the same for every type: the stand-in does not apply typeUID.
        ''' </summary>
        Public Shared Function GetFilterStatesChecked(ds As TORTERIODataSource, savedFilter As String, typeUID As Object) As DataTable
            Dim saved As String() = savedFilter.Split(";"c)
            Dim dt As New DataTable
            dt.Columns.Add("Status", GetType(String))
            dt.Columns.Add("IsChecked", GetType(Boolean))
            For Each status As String In TicketStates
                dt.Rows.Add(status, saved.Contains(status.ToLower))
            Next
            Return dt
        End Function

        ''' <summary>
        ''' Every order status, checked where the saved filter (numbers, each followed by ";") holds it.
        ''' </summary>
        Public Shared Function GetAuftragFilterStatesChecked(ds As TORTERIODataSource, savedFilter As String) As DataTable
            Dim saved As String() = savedFilter.Split(";"c)
            Dim dt As DataTable = ds.GetTable("SELECT StatusNum, StatusText FROM AUFTRAG_STATUS ORDER BY StatusNum")
            dt.Columns.Add("IsChecked", GetType(Boolean))
            For Each row As DataRow In dt.Rows
                row("IsChecked") = saved.Contains(row("StatusNum").ToString)
            Next
            dt.AcceptChanges()
            Return dt
        End Function

        ''' <summary>
        ''' The database keeps TYPE_UID as text; callers read it as a Guid.
        ''' </summary>
        Private Shared Function WithGuidTypeUID(dt As DataTable) As DataTable
            Dim column As DataColumn = dt.Columns.Add("TYPE_UID_GUID", GetType(Guid))
            For Each row As DataRow In dt.Rows
                row(column) = New Guid(row("TYPE_UID").ToString)
            Next
            column.SetOrdinal(dt.Columns("TYPE_UID").Ordinal)
            dt.Constraints.Clear()
            dt.Columns.Remove("TYPE_UID")
            column.ColumnName = "TYPE_UID"
            dt.AcceptChanges()
            Return dt
        End Function
    End Class
End Namespace
