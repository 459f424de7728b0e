' Stand-in for the host program's sign-in and rights (TORTERIO.DRARALIOSecure): the signed-in user
' comes from SEC_USER, the group level and write right per plug-in from SEC_POLICY.
Namespace DRARALIOSecure
    Public Class DRARALIOSecurityProvider
        Public Shared Property CurrentUser As DRARALIOUser

        ''' <summary>
        ''' Signs in a user of the host's data source; False when there is no such user.
        ''' </summary>
        Public Shared Function SignIn(userID As Integer) As Boolean
            If XMLProject.HostDataSource.GetValue("SELECT ID FROM SEC_USER WHERE ID=@p0", userID) Is Nothing Then Return False
            CurrentUser = New DRARALIOUser(userID)
            Return True
        End Function

        ''' <summary>
        ''' The signed-in user's policy for the plug-in; without a user or a policy row, no rights.
        ''' </summary>
        Public Shared Function GetInheritedSecPolicy(plugInName As String) As DRARALIOSecurityPolicy
            Dim policy As New DRARALIOSecurityPolicy With {.GroupLevel = Integer.MaxValue}
            If CurrentUser Is Nothing Then Return policy
            Dim dt As DataTable = XMLProject.HostDataSource.GetTable("SELECT GROUPLEVEL, ALLOWWRITE FROM SEC_POLICY WHERE USER_ID=@p0 AND PLUGIN=@p1", CurrentUser.ID, plugInName)
            If dt.Rows.Count > 0 Then
                policy.GroupLevel = CInt(dt.Rows(0)("GROUPLEVEL"))
                policy.AllowWrite = CBool(dt.Rows(0)("ALLOWWRITE"))
            End If
            Return policy
        End Function
    End Class

    Public Class DRARALIOUser
        Public Sub New(id As Integer)
            Me.ID = id
        End Sub

        Public ReadOnly Property ID As Integer
    End Class

    Public Class DRARALIOSecurityPolicy
        Public Property GroupLevel As Integer
        Public Property AllowWrite As Boolean
    End Class
End Namespace
