' Stand-in for the host program's project and data sources (TORTERIO.XMLStructure). A data source
' is a SQLite file named after it beside the program; a new file gets the tables of Database.sql.
Imports System.Data.Common
Imports System.IO
Imports Microsoft.Data.Sqlite

Namespace XMLStructure
    Public Class XMLProject
        Public Shared ReadOnly Property ActiveProject As New XMLProject

        ''' <summary>
        ''' The first data source opened is the host's own: users, rights and properties are read there.
        ''' </summary>
        Friend Shared Property HostDataSource As TORTERIODataSource

        Private ReadOnly m_DataSources As New Dictionary(Of String, TORTERIODataSource)(StringComparer.OrdinalIgnoreCase)

        Public Function GetDataSource(name As String) As TORTERIODataSource
            If Not m_DataSources.ContainsKey(name) Then
                m_DataSources.Add(name, New TORTERIODataSource(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name & ".db")))
                If HostDataSource Is Nothing Then HostDataSource = m_DataSources(name)
            End If
            Return m_DataSources(name)
        End Function
    End Class

    Public Class TORTERIODataSource
        Private ReadOnly m_Connection As SqliteConnection
        Private m_Transaction As SqliteTransaction

        Friend Sub New(fileName As String)
            Dim isNew As Boolean = Not File.Exists(fileName)
            m_Connection = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = fileName}.ToString)
            m_Connection.Open()
            If isNew Then
                Using reader As New StreamReader(GetType(TORTERIODataSource).Assembly.GetManifestResourceStream("TORTERIO.Database.sql"))
                    Execute(reader.ReadToEnd)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Runs the SQL with the values as parameters @p0, @p1, ... and returns the first column of the
        ''' first row, or Nothing when there is no row.
        ''' </summary>
        Public Function GetValue(sql As String, ParamArray values() As Object) As Object
            Using command As SqliteCommand = CreateCommand(sql, values)
                Return command.ExecuteScalar()
            End Using
        End Function

        Public Function GetTable(sql As String, ParamArray values() As Object) As DataTable
            Using command As SqliteCommand = CreateCommand(sql, values), reader As SqliteDataReader = command.ExecuteReader()
                Dim table As New DataTable
                table.Load(reader)
                Return table
            End Using
        End Function

        Public Function Execute(sql As String, ParamArray values() As Object) As Integer
            Using command As SqliteCommand = CreateCommand(sql, values)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Sub BeginTransaction()
            m_Transaction = m_Connection.BeginTransaction()
        End Sub

        Public Sub CommitTransaction()
            m_Transaction.Commit()
            m_Transaction = Nothing
        End Sub

        Public Sub RollbackTransaction()
            If m_Transaction Is Nothing Then Return
            m_Transaction.Rollback()
            m_Transaction = Nothing
        End Sub

        Public Function GetNewParameter(name As String, value As Object) As DbParameter
            Return New SqliteParameter(name, ToDbValue(value))
        End Function

        ''' <summary>
        ''' SQLite has no stored procedures: a procedure is the SQL kept under its name in DB_PROCEDURE.
        ''' </summary>
        Public Sub ExcecuteProcedure(name As String, ParamArray parameters() As DbParameter)
            Using command As SqliteCommand = CreateCommand(GetValue("SELECT SQL FROM DB_PROCEDURE WHERE NAME=@p0", name).ToString, {})
                command.Parameters.AddRange(parameters)
                command.ExecuteNonQuery()
            End Using
        End Sub

        Private Function CreateCommand(sql As String, values() As Object) As SqliteCommand
            Dim command As SqliteCommand = m_Connection.CreateCommand()
            command.CommandText = sql
            command.Transaction = m_Transaction
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, ToDbValue(values(i)))
            Next
            Return command
        End Function

        ''' <summary>
        ''' Guids are kept as text and Nothing as NULL.
        ''' </summary>
        Private Shared Function ToDbValue(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Guid Then Return value.ToString
            Return value
        End Function
    End Class
End Namespace
