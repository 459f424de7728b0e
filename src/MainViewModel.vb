' Drives a WPF ticket list screen. It loads the tickets of the selected ticket type through
' FMTicketLayer into m_TicketTable, exposes them as the Tickets view plus a ManualFilter
' expression, and turns a selected ticket into an order (Auftrag) that is edited in an embedded
' AuftragEdit view. Choosing a ticket type loads the user's saved status filters, rebuilds the two
' linked status tables whose RowChanged handlers reload the list, and then reloads the tickets.
' Filter must follow every reload so that Tickets wraps the new table. Making an order first
' reserves it on the ticket, and the editor's Saving, SavingError and Closed events then confirm
' or undo that reservation, so m_CurrentTicket, m_AuftragID and m_CurrentAddedDocIds must stay set
' between opening the editor and those events.
Imports Microsoft.Practices.Prism.Commands
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports Auftrag.Core
Imports TORTERIO.Wpf.Common
Imports TORTERIO.PlugInLib
Imports System.Windows.Forms
Imports DOX.Framework.Core
Imports Secure.Interface

Imports System.Timers
Imports TORTERIO.XMLStructure
Imports System.Data.Common
Imports TORTERIO.Wpf.Controls
Imports System.Linq
Imports System.Xml.Linq
Imports TORTERIO.BLL
Imports TORTERIO.PM.Runtime.ClientInterface

Public Class MainViewModel
    Implements INotifyPropertyChanged


    Private m_SelectedTicket As DataRowView
    Private m_CurrentView As FrameworkElement
    Private m_SelectedTicketType As Guid
    ''' <summary>
    ''' Declared WithEvents, so each time LoadTickets assigns a new table the RowChanged handler
    ''' below moves to that new table and the old one stops raising it.
    ''' </summary>
    Private WithEvents m_TicketTable As New DataTable

    Private m_Tickets As DataView

    ''' <summary>
    ''' The grid row that the current editor session belongs to. The Saving, SavingError and Closed
    ''' handlers write status and AT_ID back into this row and save it, so it has to stay the same
    ''' row until the editor closes.
    ''' </summary>
    Private m_CurrentTicket As DataRowView
    ''' <summary>
    ''' IDs of the documents that OnMakeAuftrag copied from the ticket to a new order. The Closed
    ''' handler deletes exactly these when it rolls back a reservation, and it is emptied at the
    ''' start of each OnMakeAuftrag run.
    ''' </summary>
    Private m_CurrentAddedDocIds As IEnumerable(Of Integer)
    Private m_ListLoadDate As String

    ''' <summary>
    ''' The list view and the order editor are swapped in CurrentView. This instance is kept for the
    ''' lifetime of the view model, so returning to the list restores the same control.
    ''' </summary>
    Private m_TicketMain As New TicketMainView()
    Private m_AuftragEdit As AuftragEdit
    ''' <summary>
    ''' WithEvents, so assigning Nothing or a new instance detaches the Closed, Saving and
    ''' SavingError handlers from the old view model and attaches them to the new one.
    ''' </summary>
    Private WithEvents m_AuftragEditVM As AuftragEditViewModel
    Public ReadOnly Property AuftragEditVM As AuftragEditViewModel
        Get
            Return m_AuftragEditVM
        End Get
    End Property

    Private m_ReportWindows As New System.Collections.Generic.Dictionary(Of Guid, TORTERIO.BLL.DRARALIO.FReports)

    ''' <summary>
    ''' Write access combined with group level 300, 400 or 500. Levels 400 and 500 also count as
    ''' Bearbeiter, which is what lets Filter skip the assignee restriction for them.
    ''' </summary>
    Public ReadOnly Property Forwarder As Boolean
        Get
            Return ((TMain.SecPol.GroupLevel = 300 OrElse TMain.SecPol.GroupLevel = 500 OrElse TMain.SecPol.GroupLevel = 400) AndAlso TMain.SecPol.AllowWrite)
        End Get
    End Property

    Public ReadOnly Property Admin As Boolean
        Get
            ' Any group level of 100 or below counts, including 0 and negative values, but only
            ' with write access.
            Return (TMain.SecPol.GroupLevel <= 100 AndAlso TMain.SecPol.AllowWrite)
        End Get
    End Property
    Public ReadOnly Property Bearbeiter As Boolean
        Get
            ' Write access combined with group level 200, 400 or 500.
            Return ((TMain.SecPol.GroupLevel = 200 OrElse TMain.SecPol.GroupLevel = 500 OrElse TMain.SecPol.GroupLevel = 400) AndAlso TMain.SecPol.AllowWrite)
        End Get
    End Property

    Public ReadOnly Property CanForwardTicket As Boolean
        Get
            ' True for levels up to 100 and for 200, 300, 400 or 500 when write access is granted.
            ' Levels between those values, such as 150, and any level without write access give
            ' False.
            Return (Me.Forwarder OrElse Me.Admin OrElse Me.Bearbeiter)
        End Get
    End Property

    Public Property Tickets As DataView
        Get
            Return m_Tickets
        End Get
        Set(ByVal value As DataView)
            m_Tickets = value
            OnPropertyChanged("Tickets")
        End Set
    End Property

    Private m_FilterText As String
    Private m_FilterDates As Boolean
    Private m_FilterDateFrom As Date
    Private m_FilterDateTo As Date
    ''' <summary>
    ''' Debounce timer for FilterText. Its Elapsed event runs on a thread-pool thread because no
    ''' SynchronizingObject is set, so the handler runs Filter on the dispatcher of the UI thread
    ''' that created this view model.
    ''' </summary>
    Private m_FilterTimer As System.Timers.Timer = New System.Timers.Timer(550)
    ''' <summary>
    ''' Captured while the field initializers run, so the view model has to be constructed on the UI
    ''' thread whose dispatcher is meant to run Filter.
    ''' </summary>
    Private m_Dispatcher As System.Windows.Threading.Dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher

    ''' <summary>
    ''' The two status tables bound as check lists. Their rows carry an ischecked flag that
    ''' LoadTickets turns into query arguments and SaveFilter turns into the stored filter strings.
    ''' </summary>
    Private m_FilterStates As DataTable
    Private m_FilterAuftragStates As DataTable

#Region "Properties"
    Public Property SelectedTicketType As Guid
        Get
            Return m_SelectedTicketType
        End Get
        Set(ByVal value As Guid)
            m_SelectedTicketType = value
            ' Reads the stored filter strings for this type and the current user. If no row is
            ' stored, the strings from the previously selected type (or from the constructor) stay
            ' in effect and seed the new check lists.
            Dim drFilter As DataRow = FMTicketLayer.LoadTicketFilter(TMain.ds, Me.SelectedTicketType.ToString, DRARALIOSecurityProvider.CurrentUser.ID)
            If drFilter IsNot Nothing Then
                Me.m_SavedFilter = drFilter.Item("StatusFilter").ToString
                Me.m_SavedATVFilter = drFilter.Item("AuftragsstatusFilter").ToString
            End If
            ' The status tables are rebuilt before the reload because LoadTickets reads their
            ' checked rows, and the reload has to use the filters of the new type.
            LoadFilterStates()
            LoadFilterAuftragStates()
            ' Running the reload command executes LoadTickets and then Filter, so Tickets ends up
            ' wrapping the table fetched for the new type.
            CommandReloadTickets.Execute("")
            CommandNewTicket.RaiseCanExecuteChanged()
            OnPropertyChanged("SelectedTicketType")
            ' Pumps the WinForms message queue so that pending UI work is processed before the
            ' setter returns.
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property

    Dim m_SelectedTicketTypeRow As DataRowView
    Public Property SelectedTicketTypeRow As DataRowView
        Get
            Return m_SelectedTicketTypeRow
        End Get
        Set(ByVal value As DataRowView)
            m_SelectedTicketTypeRow = value
            If m_SelectedTicketTypeRow IsNot Nothing Then
                ' Only a non-null row changes the type. Setting the row to Nothing keeps the
                ' previously selected type and its loaded tickets.
                SelectedTicketType = m_SelectedTicketTypeRow("TYPE_UID")
            End If
            OnPropertyChanged("SelectedTicketTypeRow")
        End Set
    End Property

    Private m_TypeIDList As List(Of String) = New List(Of String)
    Private m_TicketTypes As DataView
    Public Property TicketTypes As DataView
        Get
            Return m_TicketTypes
        End Get
        Set(ByVal value As DataView)
            m_TicketTypes = value
            ' m_TypeIDList is rebuilt from scratch on every assignment. Filter uses it to restrict
            ' the list to the known types while no single type is selected.
            m_TypeIDList.Clear()
            OnPropertyChanged("TicketTypes")
            If m_TicketTypes IsNot Nothing Then
                For Each drView As DataRowView In m_TicketTypes
                    ' For a Guid, comparing with Nothing compares with Guid.Empty, so rows with an
                    ' empty TYPE_UID stay out of the IN list that Filter builds.
                    If DirectCast(drView.Item("TYPE_UID"), System.Guid) <> Nothing Then m_TypeIDList.Add(drView.Item("TYPE_UID").ToString)
                    ' Assigning the row runs the whole type selection (filter load and ticket
                    ' reload) from inside this loop. Once it has run, SelectedTicketType is no
                    ' longer empty, so only the first row marked IsDefault is selected. If no row
                    ' is marked, no type gets selected and Filter falls back to m_TypeIDList.
                    If Me.SelectedTicketType = Nothing AndAlso drView.Item("IsDefault") Then Me.SelectedTicketTypeRow = drView
                Next
            End If
        End Set
    End Property

    Public Property SelectedTicket As DataRowView
        Get
            Return m_SelectedTicket
        End Get
        Set(ByVal value As DataRowView)
            m_SelectedTicket = value
            If (value IsNot Nothing) Then
                Try
                    ' Both fields are cleared so that InitAuftragViewModel, which only builds a
                    ' view model while the field is Nothing, creates a fresh one bound to the
                    ' editor created next. Clearing the WithEvents field also unhooks the old view
                    ' model's events.
                    m_AuftragEditVM = Nothing
                    m_AuftragEdit = Nothing

                    ' A new editor is created for every non-null selection, using the selected
                    ' ticket's TYPE_UID and this instance's ID. Selecting Nothing leaves the
                    ' previous editor and view model in place.
                    m_AuftragEdit = New AuftragEdit(TMain.ds, "CreateATV", "TickettypeId", SelectedTicket("TYPE_UID").ToString, Nothing, Nothing, 0, 0, m_InstanceID)
                    Me.InitAuftragViewModel()

                Catch ex As Exception
                    TORTERIO.LogHandler.LogError(GetType(MainViewModel), ex.ToString, ex)
                End Try
            End If
            ' Every command whose CanExecute depends on the selected ticket is re-queried here.
            ' CanExecute of CommandMakeAuftrag also rewrites the button caption and the edit flags
            ' of the view model.
            CommandMakeAuftrag.RaiseCanExecuteChanged()
            CommandViewDocs.RaiseCanExecuteChanged()
            CommandDeleteTicket.RaiseCanExecuteChanged()
            CommandCloseTicket.RaiseCanExecuteChanged()
            CommandDeleteAuftragsreservierung.RaiseCanExecuteChanged()

            OnPropertyChanged("SelectedTicket")
        End Set
    End Property

    Public Property FilterText As String
        Get
            Return m_FilterText
        End Get
        Set(ByVal value As String)
            m_FilterText = value
            ' Switching Enabled off and back on restarts the 550 ms countdown, so Filter runs
            ' once, 550 ms after the last change. Typing five characters 100 ms apart causes a
            ' single run, 550 ms after the fifth.
            m_FilterTimer.Enabled = False
            m_FilterTimer.Enabled = True
            OnPropertyChanged("FilterText")
        End Set
    End Property

    Public Property FilterDates As Boolean
        Get
            Return m_FilterDates
        End Get
        Set(ByVal value As Boolean)
            m_FilterDates = value
            OnPropertyChanged("FilterDates")
        End Set
    End Property

    Public Property FilterAuftragStates As DataView
        Get
            ' Needs the table to be loaded; the constructor loads it before any binding can read
            ' this property.
            Return m_FilterAuftragStates.DefaultView
        End Get
        Set(ByVal value As DataView)
            ' Only the underlying table is kept, and the getter hands out its DefaultView again.
            ' Assigning a view therefore replaces the whole table and discards any sort or filter
            ' set on that view.
            m_FilterAuftragStates = If(value Is Nothing, Nothing, value.Table)
            OnPropertyChanged("FilterAuftragStates")
        End Set
    End Property

    Public Property FilterStates As DataView
        Get
            Return m_FilterStates.DefaultView
        End Get
        Set(ByVal value As DataView)
            m_FilterStates = If(value Is Nothing, Nothing, value.Table)
            OnPropertyChanged("FilterStates")
        End Set
    End Property

#End Region

    Public Sub New()
        Try

            ' Set first because the SelectedTicket setter and InitAuftragViewModel pass this ID to
            ' the editor and its view model.
            m_InstanceID = Guid.NewGuid

            CurrentView = m_TicketMain

            ' Starts on the last day of the current month one year back. DaysInMonth is asked for
            ' that year separately, so February gets 28 or 29 as that year requires.
            Me.m_FilterDateFrom = New DateTime(Now.Year - 1, Now.Month, DateTime.DaysInMonth(Now.Year - 1, Now.Month))
            ' Ends on the day after the last day of the current month. In a 30-day month this is
            ' day 1 of the following month, so the whole of the current month lies inside the
            ' range.
            Me.m_FilterDateTo = New DateTime(Now.Year, Now.Month, DateTime.DaysInMonth(Now.Year, Now.Month)).AddDays(1)
            Me.FilterDates = True
            ' The handler is attached once here, and FilterText only restarts the timer. Attaching
            ' it again would run Filter several times per timer tick.
            AddHandler Me.m_FilterTimer.Elapsed, AddressOf Me.OnFilterTimer

            ' At this point no type is selected, so the filter is looked up with the empty Guid's
            ' string. The real type's filter is loaded again when LoadTicketTypes selects a
            ' default type.
            Dim drFilter As DataRow = FMTicketLayer.LoadTicketFilter(TMain.ds, Me.SelectedTicketType.ToString, DRARALIOSecurityProvider.CurrentUser.ID)
            If drFilter IsNot Nothing Then
                Me.m_SavedFilter = drFilter.Item("StatusFilter").ToString
                Me.m_SavedATVFilter = drFilter.Item("AuftragsstatusFilter").ToString
            End If

            ' Both status tables must exist before LoadTicketTypes runs, because the FilterStates
            ' and FilterAuftragStates getters dereference them even if no default type ends up
            ' selected.
            LoadFilterStates()
            LoadFilterAuftragStates()
            ' Loading the types can select a default type, which then loads that type's filter and
            ' tickets through the SelectedTicketType setter.
            LoadTicketTypes()

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim laden der Ticketverwaltung.", "Ticketverwaltung...", ex)
        End Try

    End Sub

    Private Sub LoadTickets_Old()
        Try
            Dim table As New DataTable
            Dim dt As DataTable = FMTicketLayer.GetTickets(TMain.ds)

            Dim listTable As List(Of String) = New List(Of String)

            For Each col As DataColumn In dt.Columns
                If col.ColumnName <> "Ticket" Then
                    table.Columns.Add(col.ColumnName, col.DataType)
                    listTable.Add(col.ColumnName)
                End If
            Next
            For Each rowT As Object In dt.Rows
                Dim eItems As XElement = XElement.Parse(rowT("Ticket"))
                For Each item As XElement In eItems.Elements
                    If Not table.Columns.Contains(item.Name.LocalName) Then
                        table.Columns.Add(item.Name.LocalName)
                    End If
                Next

            Next
            table.Columns.Add("LiegName")
            table.Columns.Add("ObjName")
            table.Columns.Add("DSTName")
            table.Columns.Add("RaumName")

            table.Columns.Add("CRDATSORT")

            table.Columns.Add("ATNR")

            For Each rowT As Object In dt.Rows
                Dim drInsert As DataRow = table.NewRow
                Dim eItems As XElement = XElement.Parse(rowT("Ticket"))
                For Each dc As DataColumn In table.Columns
                    If listTable.Contains(dc.ColumnName) Then
                        drInsert.Item(dc.ColumnName) = rowT(dc.ColumnName)
                    Else
                        drInsert.Item(dc.ColumnName) = If(eItems.Element(dc.ColumnName) IsNot Nothing, eItems.Element(dc.ColumnName).Value, String.Empty)
                    End If
                Next

                table.Rows.Add(drInsert)
            Next

            For Each rowT As Object In table.Rows
                rowT("LiegName") = New LiegConverter().Convert(rowT("LiegID"), GetType(String), Nothing, CultureInfo.CurrentCulture)
                rowT("ObjName") = New ObjConverter().Convert(rowT("ObjID"), GetType(String), Nothing, CultureInfo.CurrentCulture)
                rowT("DSTName") = New DienststellenConverter().Convert(rowT("oekurz"), GetType(String), Nothing, CultureInfo.CurrentCulture)
                If table.Columns.Contains("raum") Then
                    rowT("RaumName") = New RaumConverter().Convert(rowT("raum"), GetType(String), Nothing, CultureInfo.CurrentCulture)
                End If

                If IsDBNull(rowT("CRDAT")) Then
                    rowT("CRDATSORT") = DBNull.Value
                Else
                    rowT("CRDATSORT") = TORTERIO.BLL.FMCommon.ToX14Date(rowT("CRDAT"))
                End If

                If IsDBNull(rowT("AT_ID")) Then
                    rowT("ATNR") = DBNull.Value
                Else
                    rowT("ATNR") = FMAuftragsverwaltung.GetAuftragFromID(TMain.ds, rowT("AT_ID"))("Auftragsnummer")
                End If
            Next

            table.AcceptChanges()
            m_TicketTable = table
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Laden der Tickets!", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the tickets the user may see for the selected type, date range and checked statuses,
    ''' replacing m_TicketTable with the new table. If the fetch throws, the error is shown and the
    ''' previous table stays in place.
    ''' </summary>
    Private Sub LoadTickets()
        Try
            Dim listCheckedFilterTicketStates As List(Of String) = Me.GetCheckedFilterTicketStates
            Dim listCheckedFilterAuftragStates As List(Of Integer) = Me.GetCheckedFilterAuftragStates

            ' When the flag is set, a non-empty status selection is widened to also include ticket
            ' status "Neu" and order status 0. For example, {"Bearbeitet"} becomes {"Bearbeitet",
            ' "Neu"}. An empty list is passed on unchanged.
            If m_PrepareStatusFilterForNewTicket Then
                If listCheckedFilterTicketStates.Count > 0 AndAlso Not listCheckedFilterTicketStates.Contains("Neu") Then listCheckedFilterTicketStates.Add("Neu")
                If listCheckedFilterAuftragStates.Count > 0 AndAlso Not listCheckedFilterAuftragStates.Contains(0) Then listCheckedFilterAuftragStates.Add(0)
            End If

            ' The new table replaces the old one without touching Tickets. Callers follow this
            ' with Filter, which builds a new view because the table instance changed.
            m_TicketTable = FMTicketLayer.GetTicketsWithRechte(TMain.ds, PlugInManager.Instance.SecurityProvider, m_SelectedTicketType, Me.FilterDates, Me.m_FilterDateFrom, Me.m_FilterDateTo, listCheckedFilterTicketStates, listCheckedFilterAuftragStates, False, False)



            ' The load time is shown in the UI as text in the fixed dd.MM.yyyy HH:mm:ss format,
            ' independent of the current culture.
            Me.ListLoadDate = "geladen am " & Date.Now.ToString("dd.MM.yyyy HH:mm:ss")

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Laden der Tickets!", ex)
        End Try
    End Sub

    Private Sub InitAuftragViewModel()
        Try
            ' Builds a view model only when none exists. The SelectedTicket setter clears the
            ' field, so each newly selected ticket gets one view model that is wired to the editor
            ' built for it.
            If m_AuftragEditVM Is Nothing Then
                m_AuftragEditVM = New AuftragEditViewModel(TMain.ds, TMain.PMan, TMain.ATVSecPol, m_InstanceID)
                m_AuftragEditVM.AuftragEdit = m_AuftragEdit
                ' These are shared settings on the converter, so every bound editor uses the order
                ' security policy that was read here last.
                EditableConverter.CanWrite = TMain.ATVSecPol.AllowWrite
                EditableConverter.GroupLevel = TMain.ATVSecPol.GroupLevel
                m_AuftragEdit.DataContext = Me.m_AuftragEditVM
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.LogError(GetType(MainViewModel), ex.ToString, ex)
        End Try
    End Sub

    Private m_InstanceID As Guid

#Region "CommandFilterStatesChecked"

    ''' <summary>
    ''' Rebuilds the order status check list from the saved order filter string and hooks its
    ''' RowChanged event. A reload therefore creates a new table, and only that table drives
    ''' OnFilterATVStatesChanged from then on.
    ''' </summary>
    Private Sub LoadFilterAuftragStates()
        m_FilterAuftragStates = FMTicketLayer.GetAuftragFilterStatesChecked(TMain.ds, Me.m_SavedATVFilter)
        AddHandler m_FilterAuftragStates.RowChanged, AddressOf Me.OnFilterATVStatesChanged
        ' Assigning the property to itself stores the same table again but raises PropertyChanged,
        ' so bindings switch to the newly loaded table.
        FilterAuftragStates = FilterAuftragStates
    End Sub

    Private Sub LoadFilterStates()
        m_FilterStates = FMTicketLayer.GetFilterStatesChecked(TMain.ds, Me.m_SavedFilter, Nothing)
        AddHandler m_FilterStates.RowChanged, AddressOf Me.OnFilterStatesChanged
        ' Assigning the property to itself raises PropertyChanged so that bound lists pick up the
        ' new table.
        FilterStates = FilterStates
    End Sub

    ''' <summary>
    ''' Semicolon-terminated filter strings, either loaded from storage or written by SaveFilter.
    ''' LoadFilterStates and LoadFilterAuftragStates use them to preset the check flags.
    ''' </summary>
    Private m_SavedFilter As String = ""
    Private m_SavedATVFilter As String = ""

    ''' <summary>
    ''' Saves the checked rows of both lists for the current type and user and caches the strings.
    ''' Checked statuses "Neu" and "Bearbeitet" give "neu;bearbeitet;"; checked order statuses 0 and
    ''' 10 give "0;10;".
    ''' </summary>
    Private Sub SaveFilter()
        Dim strFilter As String = ""
        For Each dr As DataRow In Me.m_FilterStates.Rows
            If dr.Item("ischecked") Then
                strFilter &= dr.Item("Status").ToString.ToLower & ";"
            End If
        Next
        Dim strATVFilter As String = ""
        For Each dr As DataRow In Me.m_FilterAuftragStates.Rows
            If dr.Item("ischecked") Then
                strATVFilter &= dr.Item("StatusNum").ToString & ";"
            End If
        Next
        ' Saved per ticket type and user, matching the keys that LoadTicketFilter reads in the
        ' SelectedTicketType setter.
        FMTicketLayer.SaveTicketFilter(TMain.ds, Me.SelectedTicketType.ToString, DRARALIOSecurityProvider.CurrentUser.ID, strFilter, strATVFilter)
        ' The cached strings are updated so that a later type change without a stored row starts
        ' from the filter that was just saved.
        Me.m_SavedFilter = strFilter
        Me.m_SavedATVFilter = strATVFilter
    End Sub

    Private Sub LoadTicketTypes()
        TicketTypes = TORTERIO.BLL.FMTicketLayer.GetTicketTypes(TMain.ds, DRARALIOSecurityProvider.CurrentUser.ID, True).DefaultView
    End Sub

    ''' <summary>
    ''' Collects the Status texts of the checked rows in their original case. Rows whose flag is
    ''' DBNull count as unchecked.
    ''' </summary>
    Private Function GetCheckedFilterTicketStates() As List(Of String)
        Dim listTicketStates As List(Of String) = New List(Of String)
        For Each drState As DataRow In m_FilterStates.Rows
            If Not IsDBNull(drState.Item("ischecked")) Then
                If drState.Item("ischecked") = True Then
                    listTicketStates.Add(drState.Item("Status").ToString)
                End If
            End If
        Next
        Return listTicketStates
    End Function

    ''' <summary>
    ''' Collects StatusNum of the checked order status rows as integers. Rows whose flag is DBNull
    ''' are skipped.
    ''' </summary>
    Private Function GetCheckedFilterAuftragStates() As List(Of Integer)
        Dim listAuftragStates As List(Of Integer) = New List(Of Integer)
        For Each drState As DataRow In m_FilterAuftragStates.Rows
            If Not IsDBNull(drState.Item("ischecked")) Then
                If drState.Item("ischecked") = True Then
                    Dim intStatusNum As Integer = drState.Item("StatusNum")
                    listAuftragStates.Add(intStatusNum)
                End If
            End If
        Next
        Return listAuftragStates
    End Function

#End Region

#Region "CommandSaveFilter"

    Private m_CommandSaveFilter As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnSaveFilter)
    Public ReadOnly Property CommandSaveFilter As DelegateCommand(Of Object)
        Get
            Return m_CommandSaveFilter
        End Get
    End Property

    Private Sub OnSaveFilter(ByVal param As Object)
        SaveFilter()
    End Sub

#End Region


#Region "CommandSaveTicket"

    Private m_CommandSaveTicket As DelegateCommand(Of String) = New DelegateCommand(Of String)(AddressOf OnSaveTicket, AddressOf OnCanSaveTicket)
    Public ReadOnly Property CommandSaveTicket As DelegateCommand(Of String)
        Get
            Return m_CommandSaveTicket
        End Get
    End Property

    Private Sub OnSaveTicket(ByVal param As String)
        ' GetChanges returns a separate table that holds only the modified rows. The command is
        ' enabled only while such changes exist, because GetChanges returns Nothing otherwise.
        For Each row As DataRow In m_TicketTable.GetChanges.Rows
            FMTicketLayer.SaveTicket(TMain.ds, row, TMain.UID)
            ' After each ticket is saved, its ID is passed to PMClient.CreateEventAbortExsisting
            ' under the "Ticketing"/"Ticket" keys.
            PMClient.CreateEventAbortExsisting(TMain.ds, "Ticketing", "Ticket", row.Item("ID"), Nothing, TMain.UID)
        Next
        ' Accepting the changes on the live table clears the pending state, so the CanExecute
        ' checks of Save and Reject turn False afterwards.
        m_TicketTable.AcceptChanges()
        CommandSaveTicket.RaiseCanExecuteChanged()
    End Sub

    Private Function OnCanSaveTicket(ByVal param As String) As Boolean
        ' Needs pending row changes and the Forwarder or Admin role. A user who is only a
        ' Bearbeiter cannot save grid edits.
        Return If(m_TicketTable.GetChanges IsNot Nothing, Forwarder OrElse Admin, False)
    End Function

#End Region

#Region "CommandRejectTicket"

    Private m_CommandRejectTicket As DelegateCommand(Of String) = New DelegateCommand(Of String)(AddressOf OnRejectTicket, AddressOf OnCanRejectTicket)
    Public ReadOnly Property CommandRejectTicket As DelegateCommand(Of String)
        Get
            Return m_CommandRejectTicket
        End Get
    End Property

    Private Sub OnRejectTicket(ByVal param As String)
        ' Restores the original values of every changed row in the current table. Rows added since
        ' the last AcceptChanges are removed.
        m_TicketTable.RejectChanges()
        ' Forces the list view to re-measure and redraw after the rollback.
        m_TicketMain.UpdateLayout()
        CommandRejectTicket.RaiseCanExecuteChanged()
    End Sub

    Private Function OnCanRejectTicket(ByVal param As String) As Boolean
        Return If(m_TicketTable.GetChanges IsNot Nothing, Forwarder OrElse Admin, False)
    End Function

#End Region

#Region "CommandReloadTickets"

    Private m_CommandReloadTickets As DelegateCommand(Of String) = New DelegateCommand(Of String)(AddressOf OnReloadTickets)
    Public ReadOnly Property CommandReloadTickets As DelegateCommand(Of String)
        Get
            Return m_CommandReloadTickets
        End Get
    End Property

    Private Sub OnReloadTickets(ByVal param As String)
        Try
            LoadTickets()
            ' Filter is required after the reload, because Tickets keeps wrapping the old table
            ' until Filter creates a view over the new one.
            Filter()
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Neu laden!", ex)
        End Try
    End Sub

#End Region

#Region "CommandBearbeiterVerwalten"

    Private m_CommandBearbeiterVerwalten As DelegateCommand(Of String) = New DelegateCommand(Of String)(AddressOf OnBearbeiterVerwalten, AddressOf OnCanBearbeiterVerwalten)
    Public ReadOnly Property CommandBearbeiterVerwalten As DelegateCommand(Of String)
        Get
            Return m_CommandBearbeiterVerwalten
        End Get
    End Property

    Private Sub OnBearbeiterVerwalten(ByVal param As String)
        Dim fVerw As New BearbeiterVerw
        ' Opens the dialog modally, so the cache is cleared only after the user has closed it.
        fVerw.ShowDialog()

        ' The cache is emptied so that display values are looked up again after edits made in the
        ' dialog.
        TORTERIO.BLL.BearbeiterConverter.ClearCache()
    End Sub

    Private Function OnCanBearbeiterVerwalten(ByVal param As String) As Boolean
        ' Only write access is checked here; the group level plays no part.
        Return TMain.SecPol.AllowWrite
    End Function

#End Region

#Region "CommandDateFilter"

    Private m_CommandDateFilter As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnDateFilter)
    Public ReadOnly Property CommandDateFilter As DelegateCommand(Of Object)
        Get
            Return m_CommandDateFilter
        End Get
    End Property

    Private Sub OnDateFilter(ByVal param As Object)
        Try
            Dim f As New FDate
            ' The dialog starts with the current range and switch. The values are taken over only
            ' when it returns OK, so Cancel leaves the filter and the list unchanged.
            f.datVon.Value = Me.m_FilterDateFrom
            f.datTo.Value = Me.m_FilterDateTo
            f.chkEnable.Checked = Me.FilterDates
            f.chkEnable.Visible = True
            If f.ShowDialog = DialogResult.OK Then
                Me.m_FilterDateFrom = f.datVon.Value
                Me.m_FilterDateTo = f.datTo.Value
                Me.FilterDates = f.chkEnable.Checked
                ' The date range is applied by the query in LoadTickets, so the list has to be
                ' reloaded and re-wrapped by Filter.
                LoadTickets()
                Filter()
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Neu laden!", ex)
        End Try
    End Sub

#End Region

#Region "CommandNewTicket"

    Private m_CommandNewTicket As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnNewTicket, AddressOf OnCanNewTicket)
    Public ReadOnly Property CommandNewTicket As DelegateCommand(Of Object)
        Get
            Return m_CommandNewTicket
        End Get
    End Property

    Private m_PrepareStatusFilterForNewTicket As Boolean = False

    Private Sub OnNewTicket(ByVal param As Object)
        ' Slashes are trimmed from both ends of the configured base address, so one ending in "/"
        ' does not double the slash that starts the appended route.
        Dim strURI As String = TORTERIO.BLL.FMWebLayer.GetWebConfigProperty(TMain.ds, "RKVView_URL", Nothing).Trim("/"c)
        Dim url As String = String.Format("/#/ticket/maske/?typeUID={0}", SelectedTicketType)
        ' Process.Start hands the composed address to the shell, which opens it in the default
        ' handler for that scheme. The ticket itself is created outside this view model.
        Process.Start(String.Format("{0}{1}", strURI, url))
    End Sub

    Private Function OnCanNewTicket(ByVal param As Object) As Boolean
        ' Enabled only when the ticketing property is non-empty, a type row is selected, and that
        ' type's setting reads "enabled" in any letter case. In addition the user needs write
        ' access at a group level of 500 or below.
        If TORTERIO.PropertyService.[Get]("RKVView.Web.TicketingUri") <> String.Empty AndAlso Me.SelectedTicketTypeRow IsNot Nothing Then
            Dim strSetting As String = DataSettings.SelectSetting(TMain.ds, "Ticketverwaltung", "RKVVIEW_NEW_TICKET", Me.SelectedTicketTypeRow.Item("APPSPACE_UID"), SelectedTicketType)
            If TMain.SecPol.GroupLevel <= 500 AndAlso TMain.SecPol.AllowWrite AndAlso Me.SelectedTicketType <> Nothing AndAlso strSetting <> String.Empty AndAlso strSetting.ToLower = "enabled" Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub NewTicketClosed(ID As Integer)
        If ID > 0 Then
            m_PrepareStatusFilterForNewTicket = True
            OnReloadTickets(String.Empty)
            m_PrepareStatusFilterForNewTicket = False
            Tickets = New DataView(m_TicketTable, "ID=" & ID, Nothing, DataViewRowState.CurrentRows)
            Me.SelectedTicket = Tickets(0)
            m_CommandMakeAuftrag.CanExecute(New System.Windows.Controls.Button)
            m_CommandMakeAuftrag.Execute(Nothing)
        Else
            CurrentView = m_TicketMain
        End If
    End Sub

#End Region

#Region "CommandExportToExcel"

    Private m_CommandExportToExcel As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnExportToExcel)
    Public ReadOnly Property CommandExportToExcel As DelegateCommand(Of Object)
        Get
            Return m_CommandExportToExcel
        End Get
    End Property

    Private Sub OnExportToExcel(ByVal param As Object)
        Try
            Dim dt As DataTable = Tickets.ToTable
            Dim dicColumns As Dictionary(Of String, String) = New Dictionary(Of String, String)
            ' Visible grid columns are taken in the order they are displayed, so the export
            ' follows the column order the user sees.
            For Each col As TORTERIO.Wpf.Controls.DataGridColumn In m_TicketMain.dgTickets.Columns.OrderBy(Function(tColumn As TORTERIO.Wpf.Controls.DataGridColumn) tColumn.DisplayIndex).Where(Function(tColumn As TORTERIO.Wpf.Controls.DataGridColumn) tColumn.Visibility = Windows.Visibility.Visible)
                ' A column is exported only if it has a binding path that names a column of the
                ' copied table. When two grid columns bind the same path, the first one in display
                ' order supplies the header.
                If GridViewColumnHelper.GetBindingPath(col) <> String.Empty AndAlso dt.Columns.Contains(GridViewColumnHelper.GetBindingPath(col)) AndAlso Not dicColumns.ContainsKey(GridViewColumnHelper.GetBindingPath(col)) Then
                    dicColumns.Add(GridViewColumnHelper.GetBindingPath(col), GridViewColumnHelper.GetDisplayName(col))
                End If
            Next

            ' The export receives the rows of the current view as a separate table, together with
            ' the map from binding path to display name.
            ExcelExporter.ExportToExcel(dt, dicColumns, TMain.ds, False)
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Erstellen des Berichts!", ex)
        End Try
    End Sub

#End Region

#Region "CommandDeleteTicket"

    Private m_CommandDeleteTicket As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnDeleteTicket, AddressOf OnCanDeleteTicket)
    Public ReadOnly Property CommandDeleteTicket As DelegateCommand(Of Object)
        Get
            Return m_CommandDeleteTicket
        End Get
    End Property

    Private Sub OnDeleteTicket(ByVal param As Object)
        Try
            If MsgBox("Soll das ausgewählte Ticket wirklich gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Ticket löschen") = MsgBoxResult.Yes Then
                TORTERIO.BLL.FMTicketLayer.DeleteTicket(TMain.ds, Me.SelectedTicket.Item("ID"))
                Me.CommandReloadTickets.Execute("")
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Löschen des Tickets.", ex)
        End Try
    End Sub

    Private Function OnCanDeleteTicket(ByVal param As Object) As Boolean
        ' Requires group level 400 or at most 100, write access and a selected ticket. Every check
        ' below queries the ticket's state again instead of trusting the grid row.
        If (TMain.SecPol.GroupLevel = 400 OrElse TMain.SecPol.GroupLevel <= 100) Then
            If TMain.SecPol.AllowWrite Then
                If (Me.SelectedTicket IsNot Nothing) Then
                    ' A ticket without an order can be deleted unless its status is already
                    ' "Gelöscht". A ticket whose order is only reserved can be deleted only by the
                    ' user who made the last change. A ticket with status "Auftrag erstellt"
                    ' matches neither case, so the command stays disabled.
                    If Not FMTicketLayer.HasTicketAuftrag(TMain.ds, Me.SelectedTicket.Item("ID")) AndAlso FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) <> "Gelöscht" Then
                        Return True
                    ElseIf FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) = "Auftrag reserviert" AndAlso FMTicketLayer.GetTicketLastChangeUser(TMain.ds, Me.SelectedTicket.Item("ID")) = DRARALIOSecurityProvider.CurrentUser.ID Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

#End Region

#Region "CloseTicket"

    Private m_CommandCloseTicket As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnCloseTicket, AddressOf OnCanCloseTicket)
    Public ReadOnly Property CommandCloseTicket As DelegateCommand(Of Object)
        Get
            Return m_CommandCloseTicket
        End Get
    End Property

    Private Sub OnCloseTicket(ByVal param As Object)
        Try
            If MsgBox("Soll das ausgewählte Ticket wirklich abgeschlossen werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Ticket löschen") = MsgBoxResult.Yes Then
                TORTERIO.BLL.FMTicketLayer.CloseTicket(TMain.ds, Me.SelectedTicket.Item("ID"))
                Me.CommandReloadTickets.Execute("")
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.LogError(GetType(MainViewModel), "Fehler beim Löschen des Tickets.", ex)
        End Try
    End Sub

    Private Function OnCanCloseTicket(ByVal param As Object) As Boolean
        ' Same role and write requirements as deleting.
        If (TMain.SecPol.GroupLevel = 400 OrElse TMain.SecPol.GroupLevel <= 100) Then
            If TMain.SecPol.AllowWrite Then
                If (Me.SelectedTicket IsNot Nothing) Then
                    ' A ticket without an order can be closed unless it is "Gelöscht" or already
                    ' "Abgeschlossen". The reserved case below is checked in addition, so the user
                    ' who last changed a reserved ticket can close it too.
                    If Not FMTicketLayer.HasTicketAuftrag(TMain.ds, Me.SelectedTicket.Item("ID")) Then
                        If FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) <> "Gelöscht" Then
                            If FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) <> "Abgeschlossen" Then Return True
                        End If
                    End If

                    If FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) = "Auftrag reserviert" AndAlso FMTicketLayer.GetTicketLastChangeUser(TMain.ds, Me.SelectedTicket.Item("ID")) = DRARALIOSecurityProvider.CurrentUser.ID Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

#End Region

#Region "CommandDeleteAuftragsreservierung"

    Private Function OnCanDeleteAuftragsreservierung(arg As Object) As Boolean
        If (TMain.SecPol.GroupLevel = 400 OrElse TMain.SecPol.GroupLevel <= 100) Then
            If TMain.SecPol.AllowWrite Then
                ' Unlike deleting, this needs an existing order link and the status "Auftrag
                ' reserviert", and it does not check who made the last change.
                If Me.SelectedTicket IsNot Nothing AndAlso FMTicketLayer.HasTicketAuftrag(TMain.ds, Me.SelectedTicket.Item("ID")) AndAlso FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) = "Auftrag reserviert" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Private Sub OnDeleteAuftragsreservierung(obj As Object)
        Try
            If MsgBox("Soll die Auftragsreservierung vom ausgewählten Ticket wirklich gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Auftragsreservierung löschen") = MsgBoxResult.Yes Then
                ' The reset runs inside a transaction and is committed only if it completes. The
                ' Catch rolls it back and logs the error without showing it.
                TMain.ds.BeginTransaction()
                FMTicketLayer.ResetAuftragsreservierung(TMain.ds, SelectedTicket.Item("ID"))
                TMain.ds.CommitTransaction()
            End If
        Catch ex As Exception
            TMain.ds.RollbackTransaction()
            TORTERIO.LogHandler.LogError(GetType(MainViewModel), "Fehler beim Löschen des Tickets.", ex)
        End Try
    End Sub

    Private m_CommandDeleteAuftragsreservierung As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnDeleteAuftragsreservierung, AddressOf OnCanDeleteAuftragsreservierung)
    Public ReadOnly Property CommandDeleteAuftragsreservierung As DelegateCommand(Of Object)
        Get
            Return m_CommandDeleteAuftragsreservierung
        End Get
    End Property

#End Region


#Region "CommandMakeAuftrag"
    Private m_CommandMakeAuftrag As DelegateCommand(Of FrameworkElement) = New DelegateCommand(Of FrameworkElement)(AddressOf OnMakeAuftrag, AddressOf OnCanMakeAuftrag)
    Public ReadOnly Property CommandMakeAuftrag As DelegateCommand(Of FrameworkElement)
        Get
            Return m_CommandMakeAuftrag
        End Get
    End Property

    Private Sub OnMakeAuftrag(ByVal param As FrameworkElement)
        Try
            ' While this flag is True, OnCanMakeAuftrag returns False. CanExecute queries raised
            ' during the opening therefore neither re-enable the command nor reset the view
            ' model's edit flags. The Finally block clears the flag again.
            m_AuftragEditVM.IsOpeningEdit = True

            Dim drA As System.Data.DataRowView = Nothing
            Dim blReserved As Boolean = False
            ' Cleared at the start of each run so that the Closed handler deletes only documents
            ' added in this run. Reopening a reserved order adds no documents.
            m_CurrentAddedDocIds = Enumerable.Empty(Of Integer)
            ' A linked order that is not merely reserved is opened as it is. A reserved order sets
            ' blReserved and falls into the creation branch below, which reuses the reserved order
            ' instead of drawing a new number.
            If (Not IsDBNull(SelectedTicket.Item("AT_ID"))) Then
                If FMTicketLayer.GetTicketStatus(TMain.ds, SelectedTicket.Item("ID")) <> "Auftrag reserviert" Then
                    drA = FMAuftragsverwaltung.GetAuftragFromID(TMain.ds, SelectedTicket.Item("AT_ID"))
                Else
                    blReserved = True
                End If
            End If

            If drA Is Nothing Then
                Dim rOrt As String = ""


                ' The location is taken from the first non-empty value of raum (only if that
                ' column exists), ObjID and LiegID. For example, with raum and ObjID empty and
                ' LiegID "L7", rOrt becomes "L7".
                If SelectedTicket.DataView.Table.Columns.Contains("raum") Then
                    rOrt = If(SelectedTicket.Item("raum").ToString <> String.Empty,
                    SelectedTicket.Item("raum").ToString,
                    If(SelectedTicket.Item("ObjID").ToString <> String.Empty,
                    SelectedTicket.Item("ObjID").ToString,
                    If(SelectedTicket.Item("LiegID").ToString <> String.Empty,
                    SelectedTicket.Item("LiegID").ToString,
                    String.Empty)))
                Else
                    rOrt = If(SelectedTicket.Item("ObjID").ToString <> String.Empty,
                    SelectedTicket.Item("ObjID").ToString,
                    If(SelectedTicket.Item("LiegID").ToString <> String.Empty,
                    SelectedTicket.Item("LiegID").ToString,
                    String.Empty))
                End If
                Dim dr As DataRow
                ' A new order is requested with the location, a descriptor built as
                ' "Tickettyp:<type>;TicketID:<id>" and the current user's ID. The ticket's
                ' documents are then copied to it and their IDs kept for rollback.
                If Not blReserved Then
                    dr = FMAuftragsverwaltung.GetNextAuftrag(TMain.ds, rOrt, "Tickettyp:" & SelectedTicket.Item("TYPE_UID").ToString & ";TicketID:" & SelectedTicket.Item("ID"), DRARALIOSecurityProvider.CurrentUser.ID)


                    m_CurrentAddedDocIds = FMTicketLayer.AddDocsToAuftrag(TMain.ds, SelectedTicket.Item("ID"), dr("id"))
                Else
                    dr = FMAuftragsverwaltung.GetAuftragFromID(TMain.ds, SelectedTicket.Item("AT_ID")).Row
                End If
                m_AuftragID = dr("ID")


                ' The reservation is saved from a detached copy of the grid row, so the grid row
                ' keeps its old Status and AT_ID. The Closed handler relies on that: a grid row
                ' still without AT_ID means the order was never saved.
                Dim drInsert As DataRow = SelectedTicket.Row.Table.NewRow
                drInsert.ItemArray = SelectedTicket.Row.ItemArray
                drInsert.Item("Status") = "Auftrag reserviert"
                drInsert.Item("AT_ID") = m_AuftragID
                drInsert.Item("Editable") = False
                FMTicketLayer.SaveTicket(TMain.ds, drInsert, TMain.UID)

                Dim createStoredProcedure As String = FMAuftragsverwaltung.GetCreateAuftragStoredProcedure(TMain.ds, SelectedTicket.Item("TYPE_UID").ToString)

                ' If the ticket type names a stored procedure and that database object exists, the
                ' procedure fills the order and the mapping branch is skipped. The reloaded order
                ' then gets StatusNum 10 in memory before it is handed to the editor.
                If createStoredProcedure <> String.Empty AndAlso FMCommon.ExistsDbObject(TMain.ds, createStoredProcedure) Then
                    'If create standort storedprocedure
                    TMain.ds.ExcecuteProcedure(createStoredProcedure,
                                                   TMain.ds.GetNewParameter("@AuftragID", m_AuftragID),
                                                   TMain.ds.GetNewParameter("@TicketID", SelectedTicket.Item("ID")),
                                                   TMain.ds.GetNewParameter("@UserId", TMain.UID))
                    m_CurrentTicket = SelectedTicket
                    drA = FMAuftragsverwaltung.GetAuftragFromID(TMain.ds, m_AuftragID)
                    drA.Item("StatusNum") = 10
                Else
                    'Create Auftrag with mapping
                    Dim dtATV As DataTable = dr.Table

                    ' Jahr, Nummer and ClosedState are added to the order row's table when absent,
                    ' because the assignments below and the editor write to these columns.
                    If Not dtATV.Columns.Contains("Jahr") Then dtATV.Columns.Add("Jahr")
                    If Not dtATV.Columns.Contains("Nummer") Then dtATV.Columns.Add("Nummer")

                    If Not dtATV.Columns.Contains("ClosedState") Then dtATV.Columns.Add("ClosedState")
                    Dim intATVBereich As Integer = FMAuftragsverwaltung.GetBereich(TMain.ds, "CreateATV", "TickettypeId", SelectedTicket.Item("TYPE_UID").ToString, Nothing, Nothing, 0, 0)
                    Dim dictMapping As Dictionary(Of String, String) = FMAuftragsverwaltung.GetBereichTicketAuftragMappings(TMain.ds, SelectedTicket.Item("TYPE_UID").ToString)
                    dr.Item("Bereich") = intATVBereich

                    ' Bereich 10000 starts at StatusNum 10010 and every other Bereich at 10. A
                    ' positive NewStatus key for the Bereich, read below, overrides either value.
                    dr.Item("StatusNum") = If(intATVBereich = 10000, 10010, 10)
                    dr.Item("ParentID") = DBNull.Value
                    dr.Item("IsPos") = False
                    dr.Item("Kategorie") = 0

                    ' Splits the order number: the first four characters go to Jahr and the last
                    ' six to Nummer. With a ten-character number the parts do not overlap; with a
                    ' shorter one, middle characters end up in both.
                    dr.Item("Jahr") = Left(dr.Item("Auftragsnummer"), 4)
                    dr.Item("Nummer") = Right(dr.Item("Auftragsnummer"), 6)

                    Dim intOKategorie As Integer = FMAuftragsverwaltung.GetBereichAssignedKey(TMain.ds, "DefaultOKategorie", "ID", intATVBereich)
                    Dim intUKategorie As Integer = FMAuftragsverwaltung.GetBereichAssignedKey(TMain.ds, "DefaultUKategorie", "ID", intATVBereich)

                    Dim intOKategorieFromTicket As Integer = FMAuftragsverwaltung.GetBereichAssignedKey(TMain.ds, "DefaultOKategorieFromTicket", "ID", intATVBereich)
                    Dim intUKategorieFromTicket As Integer = FMAuftragsverwaltung.GetBereichAssignedKey(TMain.ds, "DefaultUKategorieFromTicket", "ID", intATVBereich)

                    Dim intNewStatus As Integer = FMAuftragsverwaltung.GetBereichAssignedKey(TMain.ds, "NewStatus", "StatusNum", intATVBereich)

                    If intNewStatus > 0 Then
                        dr.Item("StatusNum") = intNewStatus
                    End If

                    ' Category keys tied to the ticket fall back to the Bereich's general defaults
                    ' when below 1. For example, FromTicket 0 with default 5 gives 5. If both are
                    ' 0, OKategorie is left alone and Kategorie keeps the 0 set above.
                    If intOKategorieFromTicket < 1 Then intOKategorieFromTicket = intOKategorie
                    If intUKategorieFromTicket < 1 Then intUKategorieFromTicket = intUKategorie

                    If intOKategorieFromTicket > 0 Then dr.Item("OKategorie") = intOKategorieFromTicket
                    If intUKategorieFromTicket > 0 Then dr.Item("Kategorie") = intUKategorieFromTicket

                    ' The mapping assigns order columns from ticket columns. A value is copied
                    ' only when both columns exist, and a column that fails, for instance on a
                    ' type mismatch, is logged and skipped while the rest still get filled.
                    For Each col As String In dictMapping.Keys
                        Try
                            If dtATV.Columns.Contains(col) AndAlso Me.Tickets.Table.Columns.Contains(dictMapping.Item(col)) Then
                                dr.Item(col) = SelectedTicket.Item(dictMapping.Item(col))
                            End If
                        Catch ex As Exception
                            TORTERIO.LogHandler.LogError(GetType(MainViewModel), "Fehler während dem Erstellen des Auftrags. Die Spalte """ & col & """ konnte nicht befüllt werden.", ex)
                        End Try
                    Next

                    ' This and the following defaults fill only order columns that the mapping
                    ' does not name, so a mapped column is never overwritten here.
                    If Not dictMapping.ContainsKey("Kurztitel") Then dr.Item("Kurztitel") = SelectedTicket.Item("NAME") & " " & SelectedTicket.Item("ID")


                    Dim tmpCat As String = ""
                    Dim tmpMassnahme As String = ""

                    If Me.Tickets.Table.Columns.Contains("kat") Then
                        tmpCat = SelectedTicket.Item("kat").ToString
                    End If

                    If Me.Tickets.Table.Columns.Contains("sofortmassnahme") Then
                        tmpMassnahme = SelectedTicket.Item("sofortmassnahme").ToString
                    End If

                    If Not dictMapping.ContainsKey("Langtitel") Then
                        ' Joins kat and sofortmassnahme with " - " only when both are non-empty.
                        ' kat "A" with an empty sofortmassnahme gives "A", and both non-empty give
                        ' "A - B". If the result is empty, the ticket's text is used instead.
                        dr.Item("Langtitel") = (If(tmpCat <> String.Empty, tmpCat, String.Empty) & If(tmpCat <> String.Empty AndAlso tmpMassnahme <> String.Empty, " - ", String.Empty)) & (If(tmpMassnahme <> String.Empty, tmpMassnahme, String.Empty))


                        If dr.Item("Langtitel").ToString = String.Empty AndAlso Me.Tickets.Table.Columns.Contains("text") Then
                            dr.Item("Langtitel") = SelectedTicket.Item("text").ToString
                        End If


                    End If

                    If Not dictMapping.ContainsKey("Bemerkung") Then dr.Item("Bemerkung") = SelectedTicket.Item("beschr").ToString
                    If Not dictMapping.ContainsKey("StatusBem") Then dr.Item("StatusBem") = ""


                    Dim datGendat As Date

                    If Not dictMapping.ContainsKey("gendat") AndAlso Me.Tickets.Table.Columns.Contains("gendate") Then
                        ' gendate is parsed with the current culture. An empty or unparsable value
                        ' leaves gendat unset rather than failing the creation.
                        If SelectedTicket.Item("gendate").ToString <> String.Empty AndAlso Date.TryParse(SelectedTicket.Item("gendate").ToString, datGendat) Then
                            dr.Item("gendat") = datGendat
                        End If
                    End If

                    If Not dictMapping.ContainsKey("Antragnr") AndAlso Me.Tickets.Table.Columns.Contains("antragnr") Then
                        dr.Item("Antragnr") = SelectedTicket.Item("antragnr")
                    End If

                    If Not dictMapping.ContainsKey("Standort") Then dr.Item("Standort") = rOrt

                    If Not dictMapping.ContainsKey("Dienststelle") Then dr.Item("Dienststelle") = If(SelectedTicket.Item("oekurz").ToString <> String.Empty, SelectedTicket.Item("oekurz").ToString, String.Empty)

                    If Not dictMapping.ContainsKey("Kostenstelle") AndAlso Me.Tickets.Table.Columns.Contains("kostenstelle") Then dr.Item("Kostenstelle") = If(SelectedTicket.Item("kostenstelle").ToString <> String.Empty, SelectedTicket.Item("kostenstelle").ToString, String.Empty)

                    If Not dictMapping.ContainsKey("Beginndatum") Then dr.Item("Beginndatum") = Now

                    If Not dictMapping.ContainsKey("Bearbeiter") Then dr.Item("Bearbeiter") = SelectedTicket.Item("ATV_Bearbeiter")

                    If Not dictMapping.ContainsKey("Auftraggeber") Then dr.Item("Auftraggeber") = FMCommon.GetPNRbyUID(TMain.ds, SelectedTicket.Item("CRUID"))

                    ' Uses the ticket's gentyp when that column exists and holds a value,
                    ' otherwise 1.
                    If Not dictMapping.ContainsKey("GenTyp") Then dr.Item("GenTyp") = If(SelectedTicket.Row.Table.Columns.Contains("gentyp"), If(SelectedTicket.Item("gentyp").ToString <> String.Empty, SelectedTicket.Item("gentyp").ToString, 1), 1)

                    If Not dictMapping.ContainsKey("Kategorie") Then

                        ' A category given by name is looked up in the category list. Single
                        ' quotes are doubled so that the name stays one string literal inside the
                        ' RowFilter expression.
                        If Me.Tickets.Table.Columns.Contains("kat") AndAlso SelectedTicket.Item("kat").ToString <> String.Empty Then
                            Dim dv As DataView = FMAuftragsverwaltung.GetKategorien(TMain.ds).DefaultView
                            dv.RowFilter = "Kategorie='" & SelectedTicket.Item("kat").ToString.Replace("'", "''") & "'"
                            If dv.Count > 0 Then
                                dr.Item("Kategorie") = dv(0).Item("ID")
                            End If
                        End If


                        ' A category ID on the ticket is applied after the name lookup and so
                        ' takes precedence over it. OKategorie becomes the parent category, or
                        ' DBNull when there is none.
                        If Me.Tickets.Table.Columns.Contains("katId") AndAlso SelectedTicket.Item("katId").ToString <> String.Empty Then

                            Dim okat As Integer? = FMAuftragsverwaltung.GetParentKategorie(TMain.ds, SelectedTicket.Item("katid"))


                            dr.Item("Kategorie") = SelectedTicket.Item("katid")
                            dr.Item("OKategorie") = If(okat Is Nothing, DBNull.Value, okat)
                        End If
                    End If

                    If Not dictMapping.ContainsKey("AddRooms") AndAlso Me.Tickets.Table.Columns.Contains("AddRooms") Then dr.Item("AddRooms") = SelectedTicket.Item("AddRooms").ToString

                    If Not dictMapping.ContainsKey("Schadensfeststeller") AndAlso Me.Tickets.Table.Columns.Contains("sfperson") Then dr.Item("Schadensfeststeller") = SelectedTicket.Item("sfperson")


                    ' The ticket's geraet value is copied into _AssignedHID even when the mapping
                    ' names that column.
                    If Me.Tickets.Table.Columns.Contains("geraet") Then dr.Item("_AssignedHID") = SelectedTicket.Item("geraet").ToString
                    m_CurrentTicket = SelectedTicket
                    ' The editor receives the first row of the order table's default view.
                    drA = dtATV.DefaultView(0)
                End If
            End If
            ' Reached for all three paths: an existing order, a reused reservation and a new
            ' order. m_CurrentTicket is set here again so the editor's events update this ticket
            ' row.
            m_AuftragEditVM.Auftrag2Edit = drA
            m_CurrentTicket = SelectedTicket
            ' The order is marked dirty so that both save commands are enabled even before the
            ' user changes anything. A freshly built order can therefore be saved directly.
            m_AuftragEditVM.IsDirty = True
            m_AuftragEditVM.CommandSave.RaiseCanExecuteChanged()
            m_AuftragEditVM.CommandSaveOnly.RaiseCanExecuteChanged()
            CurrentView = m_AuftragEdit
            m_AuftragEdit.SetStartupFocus()

        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Laden des Tickets!", ex)
        Finally
            m_AuftragEditVM.IsOpeningEdit = False
        End Try
    End Sub

    Private Function OnCanMakeAuftrag(ByVal param As FrameworkElement) As Boolean
        Try
            ' Returns False while OnMakeAuftrag is opening the editor. It also creates the order
            ' view model if needed, because OnMakeAuftrag dereferences m_AuftragEditVM in its
            ' first statement.
            If m_AuftragEditVM Is Nothing OrElse Not m_AuftragEditVM.IsOpeningEdit Then
                If Me.SelectedTicket IsNot Nothing Then
                    Me.InitAuftragViewModel()
                    Dim blPrepared As Boolean = False
                    ' Case one: a ticket without an order that is not "Gelöscht". The Button
                    ' caption becomes "Auftrag erstellen", and the command is disabled if the
                    ' Bereich resolved for the ticket type has AllowNewAuftrag set to False.
                    If Not FMTicketLayer.HasTicketAuftrag(TMain.ds, Me.SelectedTicket.Item("ID")) Then
                        If FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) <> "Gelöscht" Then
                            If (TypeOf (param) Is System.Windows.Controls.Button) Then CType(param, System.Windows.Controls.Button).Content = "Auftrag erstellen"

                            Dim intAuftragsBereich As Integer = FMAuftragsverwaltung.GetBereich(TMain.ds, "CreateATV", "TickettypeId", SelectedTicket.Item("TYPE_UID").ToString, Nothing, Nothing, 0, 0)

                            Dim dtAuftragsBereich As DataTable = FMAuftragsverwaltung.GetBereich(TMain.ds, intAuftragsBereich)

                            If dtAuftragsBereich IsNot Nothing AndAlso dtAuftragsBereich.Rows.Count > 0 AndAlso dtAuftragsBereich.Rows(0).Item("AllowNewAuftrag") = False Then Return False
                            If m_AuftragEditVM IsNot Nothing Then m_AuftragEditVM.CanEdit = True : m_AuftragEditVM.CanAdminEdit = True
                            blPrepared = True
                        End If
                    End If

                    ' Case two: a linked order that is not just reserved. Open orders are
                    ' captioned "Auftrag bearbeiten". Orders in a closed state are captioned
                    ' "Auftrag ansehen" and opened with CanEdit False.
                    If Not blPrepared AndAlso Not IsDBNull(SelectedTicket.Item("AT_ID")) Then

                        If FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) <> "Auftrag reserviert" Then
                            If Not FMAuftragsverwaltung.IsClosedState(TMain.ds, FMAuftragsverwaltung.GetAuftragFromID(TMain.ds, SelectedTicket.Item("AT_ID"))("StatusNum")) Then
                                If (TypeOf (param) Is System.Windows.Controls.Button) Then CType(param, System.Windows.Controls.Button).Content = "Auftrag bearbeiten"
                                If m_AuftragEditVM IsNot Nothing Then m_AuftragEditVM.CanEdit = True : m_AuftragEditVM.CanAdminEdit = True
                            Else
                                If (TypeOf (param) Is System.Windows.Controls.Button) Then CType(param, System.Windows.Controls.Button).Content = "Auftrag ansehen"
                                If m_AuftragEditVM IsNot Nothing Then m_AuftragEditVM.CanEdit = False : m_AuftragEditVM.CanAdminEdit = True
                            End If
                            blPrepared = True
                        End If
                    End If

                    ' Case three: anything left over is allowed only when the order is reserved
                    ' and the current user made the last change. A reservation by another user, or
                    ' a deleted ticket without an order, disables the command.
                    If Not blPrepared Then
                        If FMTicketLayer.GetTicketStatus(TMain.ds, Me.SelectedTicket.Item("ID")) = "Auftrag reserviert" AndAlso FMTicketLayer.GetTicketLastChangeUser(TMain.ds, Me.SelectedTicket.Item("ID")) = DRARALIOSecurityProvider.CurrentUser.ID Then
                            If (TypeOf (param) Is System.Windows.Controls.Button) Then CType(param, System.Windows.Controls.Button).Content = "Auftrag erstellen"
                            If m_AuftragEditVM IsNot Nothing Then m_AuftragEditVM.CanEdit = True : m_AuftragEditVM.CanAdminEdit = True
                        Else
                            Return False
                        End If
                    End If

                    ' Even after a case has prepared the editor, only Bearbeiter or Admin may
                    ' execute. A Forwarder-only user still sees the caption updated but gets a
                    ' disabled command.
                    If Bearbeiter OrElse Admin Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            TORTERIO.LogHandler.ShowError(GetType(MainViewModel), "Fehler beim Öffnen des Tickets!", ex)
        End Try
        Return False
    End Function
#End Region


#Region "CommandViewDocs"

    Private m_CommandViewDocs As DelegateCommand(Of Object) = New DelegateCommand(Of Object)(AddressOf OnViewDocs, AddressOf OnCanViewDocs)
    Public ReadOnly Property CommandViewDocs As DelegateCommand(Of Object)
        Get
            Return m_CommandViewDocs
        End Get
    End Property

    Private Sub OnViewDocs(ByVal param As Object)
        ' Opens the document dialog modally for the selected ticket's ID.
        Dim dView As DocView = New DocView(SelectedTicket.Item("ID"))
        dView.ShowDialog()
    End Sub

    Private Function OnCanViewDocs(ByVal param As Object) As Boolean
        If SelectedTicket IsNot Nothing Then
            ' Asks the data layer each time the command is re-queried instead of reading a flag on
            ' the grid row.
            Return FMTicketLayer.HasTicketDocs(TMain.ds, SelectedTicket.Item("ID"))
        Else
            Return False
        End If
    End Function

#End Region

#Region "Events"
    Private Sub OnFilterTimer(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        ' AutoReset is left at its default, so the timer is stopped here to make each restart fire
        ' only once.
        m_FilterTimer.Enabled = False
        ' Invoke blocks the pool thread until Filter has run on the UI thread, where Tickets and
        ' ManualFilter can raise their bindings.
        m_Dispatcher.Invoke(New Action(AddressOf Filter))
    End Sub

    Private Sub OnFilterStatesChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        For Each rowStatus As DataRowView In FilterStates
            For Each rowATV As DataRowView In FilterAuftragStates
                ' Copies each ticket status flag to the order status whose StatusText matches in
                ' any letter case. Checking "Neu" sets the matching order row, which fires
                ' OnFilterATVStatesChanged; that handler finds nothing left to change and reloads.
                ' This handler then reloads too, so one click causes two reloads. The inequality
                ' check is what stops the two handlers from calling each other endlessly.
                If rowATV.Item("StatusText").ToString.ToLower = rowStatus.Item("Status").ToString.ToLower AndAlso rowStatus.Item("IsChecked") <> rowATV.Item("IsChecked") Then
                    rowATV.Item("IsChecked") = rowStatus.Item("IsChecked")
                End If
            Next
        Next
        LoadTickets()
        Filter()
    End Sub

    Private Sub OnFilterATVStatesChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
        ' The mirror of OnFilterStatesChanged: order status flags are copied to matching ticket
        ' statuses, and the list is then reloaded and re-wrapped.
        For Each rowATV As DataRowView In FilterAuftragStates
            For Each rowStatus As DataRowView In FilterStates
                If rowStatus.Item("Status").ToString.ToLower = rowATV.Item("StatusText").ToString.ToLower AndAlso rowATV.Item("IsChecked") <> rowStatus.Item("IsChecked") Then
                    rowStatus.Item("IsChecked") = rowATV.Item("IsChecked")
                End If
            Next
        Next
        LoadTickets()
        Filter()
    End Sub
#End Region

    ''' <summary>
    ''' The host binds to this to show either the ticket list or the order editor. The Closed
    ''' handler switches back to the list.
    ''' </summary>
    Public Property CurrentView As FrameworkElement
        Get
            Return m_CurrentView
        End Get
        Set(ByVal value As FrameworkElement)
            m_CurrentView = value
            OnPropertyChanged("CurrentView")
        End Set
    End Property

    Public ReadOnly Property DataGridVisibility As Visibility
        Get
            Return Visibility.Hidden

        End Get
    End Property

    Public Property ListLoadDate As String
        Get
            Return m_ListLoadDate
        End Get
        Set(ByVal value As String)
            m_ListLoadDate = value
            OnPropertyChanged("ListLoadDate")
        End Set
    End Property

#Region "AuftragEdit"
    ''' <summary>
    ''' ID of the order created or reserved in the current editor session. The Closed handler
    ''' deletes it when rolling back, and Saving and SavingError reset it to 0.
    ''' </summary>
    Private m_AuftragID As Integer

#End Region

    Private m_ManualFilter As String
    ''' <summary>
    ''' Filter expression built by Filter for the ticket view's consumer. It is replaced as a whole
    ''' on each run.
    ''' </summary>
    Public Property ManualFilter As String
        Get
            Return m_ManualFilter
        End Get
        Set(ByVal value As String)
            m_ManualFilter = value
            OnPropertyChanged("ManualFilter")
        End Set
    End Property

    Private _AuftragsStatusVisible As Boolean = True

    Public Property AuftragsStatusVisible As Boolean
        Get
            Return _AuftragsStatusVisible
        End Get
        Set(ByVal value As Boolean)
            _AuftragsStatusVisible = value
        End Set
    End Property

    Private _StatusVisible As Boolean = True

    Public Property StatusVisible As Boolean
        Get
            Return _StatusVisible
        End Get
        Set(ByVal value As Boolean)
            _StatusVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the type and assignee expression, keeps the current sort, and wraps m_TicketTable in
    ''' a new view only when the table instance has changed since the last view was built.
    ''' </summary>
    Public Sub Filter()
        Dim strTypeFilter As String = ""
        Dim strBearbeiterFilter As String = ""

        ' With no type selected, rows are limited to the known type IDs. An empty ID list gives
        ' "1=2", which matches no row.
        If Me.SelectedTicketType = Nothing Then
            If m_TypeIDList.Count > 0 Then
                strTypeFilter &= "CONVERT(TYPE_UID,System.String) IN ('" & Join(m_TypeIDList.ToArray, "','") & "')"
            Else
                strTypeFilter &= "1=2"
            End If
        End If

        ' Users with both roles (levels 400 and 500) and users with neither role (admins) get no
        ' assignee restriction. Level 200 sees rows whose Bearbeiter contains the user's number,
        ' and level 300 sees rows without a Bearbeiter.
        If Not Me.Bearbeiter OrElse Not Me.Forwarder Then
            If Me.Bearbeiter Then
                strBearbeiterFilter = "Bearbeiter like '%" & FMCommon.GetPNRbyUID(TMain.ds, TMain.UID) & "%'"
            ElseIf Me.Forwarder Then
                strBearbeiterFilter = "Bearbeiter is NULL"
            End If
        End If


        If strBearbeiterFilter <> String.Empty Then
            If strTypeFilter = String.Empty Then
                strTypeFilter = strBearbeiterFilter
            Else
                strTypeFilter = strTypeFilter & " AND " & strBearbeiterFilter
            End If
        End If


        ' New views sort newest first unless the current view already has a user-chosen sort.
        Dim sort As String = "CRDATSORT DESC"
        If Me.Tickets IsNot Nothing AndAlso Me.Tickets.Sort <> String.Empty Then
            sort = Me.Tickets.Sort
        End If

        ' A reloaded table gets a new view, which keeps that sort.
        If Me.Tickets Is Nothing OrElse Me.Tickets.Table IsNot m_TicketTable Then
            Tickets = New DataView(m_TicketTable, String.Empty, sort, DataViewRowState.CurrentRows)
        End If

        ManualFilter = strTypeFilter
    End Sub

    ''' <summary>
    ''' Edits to grid rows change whether pending changes exist, which is what the Save and Reject
    ''' CanExecute checks test.
    ''' </summary>
    Private Sub m_TicketTable_RowChanged(sender As Object, e As DataRowChangeEventArgs) Handles m_TicketTable.RowChanged
        CommandSaveTicket.RaiseCanExecuteChanged()
        CommandRejectTicket.RaiseCanExecuteChanged()

    End Sub

    ''' <summary>
    ''' Rolls back an unfinished order when the editor closes. The grid row has no AT_ID if the
    ''' order was never saved, because the reservation was written from a copy. A reused reservation
    ''' still reads "Auftrag reserviert" from the data layer. After a successful save, Saving has
    ''' set AT_ID and the status, so nothing is deleted.
    ''' </summary>
    Private Sub m_AuftragEditVM_Closed() Handles m_AuftragEditVM.Closed
        Dim blReserved As Boolean = True
        If Not IsDBNull(m_CurrentTicket.Item("AT_ID")) Then
            If Not FMTicketLayer.GetTicketStatus(TMain.ds, Me.m_CurrentTicket.Item("ID")) = "Auftrag reserviert" Then blReserved = False
        End If

        ' The rollback deletes the order, removes the documents copied in this session, resets the
        ' ticket to "Bearbeitet" without an order and saves it.
        If blReserved Then
            FMAuftragsverwaltung.DeleteAuftrag(TMain.ds, m_AuftragID)
            m_CurrentTicket.Item("Status") = "Bearbeitet"
            m_CurrentTicket.Item("AT_ID") = DBNull.Value
            For Each id As Integer In m_CurrentAddedDocIds
                FMDocuments.DeleteDocument(TMain.ds, id)
            Next

            FMTicketLayer.SaveTicket(TMain.ds, m_CurrentTicket.Row, TMain.UID)
        End If
        ' The view returns to the list and the tickets are reloaded whether or not a rollback
        ' happened, so the grid shows the saved status.
        CurrentView = m_TicketMain

        CommandReloadTickets.Execute("")

    End Sub

    ''' <summary>
    ''' Marks the editor's ticket row as "Auftrag erstellt" with the new order ID and saves it. This
    ''' is what makes the later Closed handler skip its rollback.
    ''' </summary>
    Private Sub m_AuftragEditVM_Saving(ID As Integer) Handles m_AuftragEditVM.Saving
        m_CurrentTicket.Item("Status") = "Auftrag erstellt"
        m_CurrentTicket.Item("AT_ID") = ID
        m_CurrentTicket.Item("Editable") = False
        FMTicketLayer.SaveTicket(TMain.ds, m_CurrentTicket.Row, TMain.UID)
        ' Aborts the process event keyed by "Ticket_" plus the ticket's type UID and the ticket
        ' ID.
        PMClient.AbortEvent(TMain.ds, "Ticketing", "Ticket_" & m_CurrentTicket.Item("TYPE_UID").ToString, m_CurrentTicket.Item("ID"))
        ' Reset so that the order ID is no longer tied to this session once it has been saved.
        m_AuftragID = 0
    End Sub

    ''' <summary>
    ''' If a ticket with a real, non-reserved order fails to save, nothing is changed. Otherwise the
    ''' reservation is undone on the ticket and the order with the reported ID is marked deleted for
    ''' the current user.
    ''' </summary>
    Private Sub m_AuftragEditVM_SavingError(ID As Integer) Handles m_AuftragEditVM.SavingError
        If Not IsDBNull(m_CurrentTicket.Item("AT_ID")) Then
            If Not FMTicketLayer.GetTicketStatus(TMain.ds, Me.m_CurrentTicket.Item("ID")) = "Auftrag reserviert" Then Exit Sub
        End If

        m_CurrentTicket.Item("Status") = "Bearbeitet"
        m_CurrentTicket.Item("AT_ID") = DBNull.Value
        m_CurrentTicket.Item("Editable") = False
        FMTicketLayer.SaveTicket(TMain.ds, m_CurrentTicket.Row, TMain.UID)

        FMAuftragsverwaltung.MarkDeleted(TMain.ds, ID, DRARALIOSecurityProvider.CurrentUser.ID, True)

        m_AuftragID = 0

    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raised on whichever thread calls the setter. The timer path reaches Filter through the
    ''' dispatcher, so its notifications arrive on the UI thread.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal Name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Name))
    End Sub
End Class
