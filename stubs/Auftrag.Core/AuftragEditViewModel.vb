' Stand-in for the order module's view model of the order form (Auftrag.Core.AuftragEditViewModel):
' saves the order row to AUFTRAG and reports saving, a failed save and closing.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Data
Imports Microsoft.Practices.Prism.Commands
Imports TORTERIO.DRARALIOSecure
Imports TORTERIO.PlugInLib

Public Class AuftragEditViewModel
    Implements INotifyPropertyChanged

    Private ReadOnly m_ds As TORTERIODataSource
    Private ReadOnly m_SecurityPolicy As DRARALIOSecurityPolicy
    Private m_Auftrag2Edit As DataRowView
    Private m_CanEdit As Boolean
    Private m_IsDirty As Boolean

    Public Sub New(ds As TORTERIODataSource, plugInManager As PlugInManager, securityPolicy As DRARALIOSecurityPolicy, instanceID As Guid)
        m_ds = ds
        m_SecurityPolicy = securityPolicy
        CommandSave = New DelegateCommand(Of Object)(Sub(param) Save(True), AddressOf CanSave)
        CommandSaveOnly = New DelegateCommand(Of Object)(Sub(param) Save(False), AddressOf CanSave)
        CommandClose = New DelegateCommand(Of Object)(Sub(param) Close())
    End Sub

    Public Event Closed()
    Public Event Saving(ID As Integer)
    Public Event SavingError(ID As Integer)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property AuftragEdit As AuftragEdit
    Public Property CanAdminEdit As Boolean
    Public Property IsOpeningEdit As Boolean
    Public ReadOnly Property CommandSave As DelegateCommand(Of Object)
    Public ReadOnly Property CommandSaveOnly As DelegateCommand(Of Object)
    Public ReadOnly Property CommandClose As DelegateCommand(Of Object)

    ''' <summary>
    ''' The order being edited; a change of one of its values makes the form dirty.
    ''' </summary>
    Public Property Auftrag2Edit As DataRowView
        Get
            Return m_Auftrag2Edit
        End Get
        Set(value As DataRowView)
            If m_Auftrag2Edit IsNot Nothing Then RemoveHandler m_Auftrag2Edit.Row.Table.ColumnChanged, AddressOf OnColumnChanged
            m_Auftrag2Edit = value
            If m_Auftrag2Edit IsNot Nothing Then AddHandler m_Auftrag2Edit.Row.Table.ColumnChanged, AddressOf OnColumnChanged
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Auftrag2Edit"))
        End Set
    End Property

    Public Property CanEdit As Boolean
        Get
            Return m_CanEdit
        End Get
        Set(value As Boolean)
            m_CanEdit = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CanEdit"))
        End Set
    End Property

    Public Property IsDirty As Boolean
        Get
            Return m_IsDirty
        End Get
        Set(value As Boolean)
            m_IsDirty = value
            CommandSave.RaiseCanExecuteChanged()
            CommandSaveOnly.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' Closes an order form that is open with unsaved changes, as the host does before it exits.
    ''' </summary>
    Public Sub CancelAuftragBeforeExit()
        If m_Auftrag2Edit IsNot Nothing AndAlso IsDirty Then Close()
    End Sub

    Private Function CanSave(param As Object) As Boolean
        Return m_Auftrag2Edit IsNot Nothing AndAlso CanEdit AndAlso IsDirty AndAlso m_SecurityPolicy.AllowWrite
    End Function

    ''' <summary>
    ''' Writes every column of the row that AUFTRAG has, then raises Saving, or SavingError when the write fails.
    ''' </summary>
    Private Sub Save(closeAfter As Boolean)
        Dim id As Integer = CInt(m_Auftrag2Edit("ID"))
        Try
            m_Auftrag2Edit.EndEdit()
            Dim tableColumns As DataColumnCollection = m_ds.GetTable("SELECT * FROM AUFTRAG WHERE 0").Columns
            Dim names As List(Of String) = (From column As DataColumn In m_Auftrag2Edit.Row.Table.Columns Where column.ColumnName <> "ID" AndAlso tableColumns.Contains(column.ColumnName) Select column.ColumnName).ToList
            Dim values As New List(Of Object) From {id}
            values.AddRange(names.Select(Function(name) m_Auftrag2Edit.Row(name)))
            m_ds.Execute("UPDATE AUFTRAG SET " & String.Join(", ", names.Select(Function(name, i) String.Format("""{0}""=@p{1}", name, i + 1))) & " WHERE ID=@p0", values.ToArray)
            IsDirty = False
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(AuftragEditViewModel), "Fehler beim Speichern des Auftrags.", ex)
            RaiseEvent SavingError(id)
            Return
        End Try
        RaiseEvent Saving(id)
        If closeAfter Then Close()
    End Sub

    Private Sub Close()
        Auftrag2Edit = Nothing
        IsDirty = False
        RaiseEvent Closed()
    End Sub

    Private Sub OnColumnChanged(sender As Object, e As DataColumnChangeEventArgs)
        IsDirty = True
    End Sub
End Class

''' <summary>
''' Whether a field of the order form may be edited: where the form allows it and the user may write.
''' GroupLevel is kept for the host's field rules, which the stand-in does not have.
''' </summary>
Public Class EditableConverter
    Implements IValueConverter

    Public Shared Property CanWrite As Boolean
    Public Shared Property GroupLevel As Integer

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return CanWrite AndAlso CBool(value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
