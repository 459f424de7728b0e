' Stand-in for the host program's services: error log, properties, theme and process events.

Public Class LogHandler
    Public Shared Sub ShowError(source As Type, message As String, ex As Exception)
        ShowError(source, message, "Fehler", ex)
    End Sub

    Public Shared Sub ShowError(source As Type, message As String, caption As String, ex As Exception)
        LogError(source, message, ex)
        MessageBox.Show(message & Environment.NewLine & ex.Message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Shared Sub LogError(source As Type, message As String, ex As Exception)
        Trace.TraceError("{0}: {1}{2}{3}", source.FullName, message, Environment.NewLine, ex)
    End Sub
End Class

''' <summary>
''' The host's properties, kept in the PROPERTY table of its data source.
''' </summary>
Public Class PropertyService
    Public Shared Function [Get](name As String) As String
        Return If(XMLProject.HostDataSource.GetValue("SELECT VALUE FROM PROPERTY WHERE NAME=@p0", name), String.Empty).ToString
    End Function
End Class

Namespace TORTERIO_Theming
    Public Class Theming
        Public Shared ReadOnly Property CurrentTheme As New Theming
        Public ReadOnly Property AccentColor As Color = Color.SteelBlue
    End Class
End Namespace

Namespace PM.Runtime.ClientInterface
    ''' <summary>
    ''' The host's process events, kept in PM_EVENT; an open event has no ABORTED time.
    ''' </summary>
    Public Class PMClient
        Public Shared Sub CreateEventAbortExsisting(ds As TORTERIODataSource, moduleName As String, name As String, objectID As Integer, data As Object, userID As Integer)
            AbortEvent(ds, moduleName, name, objectID)
            ds.Execute("INSERT INTO PM_EVENT (MODULE, NAME, OBJECT_ID, DATA, USER_ID, CREATED) VALUES (@p0, @p1, @p2, @p3, @p4, datetime('now'))", moduleName, name, objectID, data, userID)
        End Sub

        Public Shared Sub AbortEvent(ds As TORTERIODataSource, moduleName As String, name As String, objectID As Integer)
            ds.Execute("UPDATE PM_EVENT SET ABORTED=datetime('now') WHERE MODULE=@p0 AND NAME=@p1 AND OBJECT_ID=@p2 AND ABORTED IS NULL", moduleName, name, objectID)
        End Sub
    End Class
End Namespace

Namespace BLL.DRARALIO
    ''' <summary>
    ''' The host's report window; the plug-in only names the type.
    ''' </summary>
    Public Class FReports
    End Class
End Namespace
