' Hosts a web page where a new ticket of the given type is created and reports the result through
' the Close event. On load the page address is built from a configured base URI, the type ID and
' the current user's ID. Each later navigation is checked for a success or abort page, and Close
' then carries the new ID or -1.
Imports TORTERIO
Imports TORTERIO.XMLStructure

Public Class NewTicket

    Private m_TypeID As Guid
    Private m_ds As TORTERIODataSource

    Public Sub New(ByVal ds As TORTERIODataSource, ByVal TypeID As Guid)

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_ds = ds
        m_TypeID = TypeID
    End Sub

    Event Close(ByVal ID As Integer)

    Private Sub NewTicket_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim ticketingUri As String = PropertyService.Get("RKVView.Web.TicketingUri")
        If ticketingUri <> String.Empty Then
            Me.browser.Source = New Uri(String.Format("{0}?action=newticket&typeuid={1}&uid={2}", ticketingUri, m_TypeID.ToString(), DRARALIOSecurityProvider.CurrentUser.ID))
        Else
            'No Ticketingweb Uri in Properties Found
            RaiseEvent Close(-1)
        End If
    End Sub

    Private Sub browser_Navigated(sender As Object, e As System.Windows.Navigation.NavigationEventArgs) Handles browser.Navigated
        Dim NavigateUri As String
        NavigateUri = e.Uri.ToString()
        If NavigateUri.ToLower.Contains("newticketsuccess.html") Then
            Dim tpos As Integer = NavigateUri.IndexOf("?")
            If (tpos > -1) Then
                tpos = tpos + 1
                ' Keeps only the text after the first '?', so
                ' ".../newticketsuccess.html?ticketid=42" becomes "ticketid=42".
                NavigateUri = NavigateUri.Substring(tpos, NavigateUri.Length - tpos)
                Dim queryString As System.Collections.Specialized.NameValueCollection = System.Web.HttpUtility.ParseQueryString(NavigateUri)

                If queryString.AllKeys.Contains("ticketid") Then
                    ' CInt throws if the ticketid value is not a whole number.
                    RaiseEvent Close(CInt(queryString("ticketid")))
                Else
                    RaiseEvent Close(-1)
                End If
            End If
        ElseIf NavigateUri.ToLower.Contains("newticketabort.html") Then
            RaiseEvent Close(-1)
        End If
    End Sub
End Class
