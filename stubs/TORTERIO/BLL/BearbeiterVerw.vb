' Stand-in for the host program's dialog that edits its processors (TORTERIO.BLL.BearbeiterVerw):
' the BEARBEITER table of the host's data source, number (PNR) and name.
Namespace BLL
    Public Class BearbeiterVerw
        Private ReadOnly m_Bearbeiter As DataTable = XMLProject.HostDataSource.GetTable("SELECT PNR, NAME FROM BEARBEITER ORDER BY NAME")

        Private Sub BearbeiterVerw_Load(sender As Object, e As EventArgs) Handles Me.Load
            dgvBearbeiter.DataSource = m_Bearbeiter
        End Sub

        ''' <summary>
        ''' Replaces the table's rows with the grid's in one transaction.
        ''' </summary>
        Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
            Dim ds As TORTERIODataSource = XMLProject.HostDataSource
            Try
                dgvBearbeiter.EndEdit()
                ds.BeginTransaction()
                ds.Execute("DELETE FROM BEARBEITER")
                For Each row As DataRow In m_Bearbeiter.Select()
                    ds.Execute("INSERT INTO BEARBEITER (PNR, NAME) VALUES (@p0, @p1)", row("PNR"), row("NAME"))
                Next
                ds.CommitTransaction()
                m_Bearbeiter.AcceptChanges()
                Close()
            Catch ex As Exception
                ds.RollbackTransaction()
                LogHandler.ShowError(GetType(BearbeiterVerw), "Fehler beim Speichern der Bearbeiter.", ex)
            End Try
        End Sub
    End Class
End Namespace
