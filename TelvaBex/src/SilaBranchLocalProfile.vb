' Holds the settings a branch device keeps locally about its linked company and its branch copy,
' turns them into a SQL Server connection string, and makes independent copies of itself.
' ConnectionString is the only place the login fields and password become connection settings.
' Copy duplicates every property and gives the remembered identity its own instance, so changing
' the copy leaves the original's identity object untouched.
Imports System.Data.SqlClient

''' <summary>
''' The local profile of a branch device: the company it is linked to, the
''' connection to its local branch copy, and the mark of that copy
''' (<see cref="CompanyMark"/>).
''' </summary>
Public NotInheritable Class SilaBranchLocalProfile
    Public Property CompanyDatabase As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property Server As String = String.Empty
    Public Property Database As String = String.Empty
    ''' <summary>Empty: integrated authentication. Else the SQL login
    ''' name.</summary>
    Public Property Login As String = String.Empty
    Public Property BranchID As Integer
    Public Property BranchName As String = String.Empty
    Public Property IsServerPc As Boolean
    Public Property LastRefreshUtc As DateTime?
    ''' <summary>The mark of this device's branch copy.
    ''' <see cref="Guid.Empty"/>: not marked yet.</summary>
    Public Property CompanyMark As Guid = Guid.Empty
    Public Property AlwaysLocal As Boolean
    Public Property LastSyncUtc As DateTime?

    Friend Property RememberedIdentity As SilaBranchRememberedIdentity

    ''' <summary>The password of the SQL login.</summary>
    Friend Property LoginPassword As String = String.Empty

    Friend Property RestoreConnectionString As String = String.Empty

    ''' <summary>
    ''' The timeout is floored at 1 second, so 0 or a negative value gives ConnectTimeout=1, while 8
    ''' stays 8. PersistSecurityInfo keeps the password in the connection's string after it opens.
    ''' </summary>
    Public Function ConnectionString(timeoutSeconds As Integer) As String
        Dim Builder As New SqlConnectionStringBuilder() With {
            .DataSource = Server,
            .InitialCatalog = Database,
            .ConnectTimeout = Math.Max(1, timeoutSeconds),
            .PersistSecurityInfo = True,
            .TrustServerCertificate = True,
            .ApplicationName = "TelvaBex"}

        ' A blank or whitespace-only login selects integrated authentication and leaves the stored
        ' password out of the string entirely.
        If String.IsNullOrWhiteSpace(Login) Then
            Builder.IntegratedSecurity = True
        Else
            Builder.IntegratedSecurity = False
            Builder.UserID = Login
            ' A Nothing password is sent as an empty one rather than left unset.
            Builder.Password = If(LoginPassword, String.Empty)
        End If

        Return Builder.ConnectionString
    End Function

    Friend Function Copy() As SilaBranchLocalProfile
        Return New SilaBranchLocalProfile() With {
            .CompanyDatabase = CompanyDatabase,
            .CompanyName = CompanyName,
            .Server = Server,
            .Database = Database,
            .Login = Login,
            .BranchID = BranchID,
            .BranchName = BranchName,
            .IsServerPc = IsServerPc,
            .LastRefreshUtc = LastRefreshUtc,
            .LoginPassword = LoginPassword,
            .RestoreConnectionString = RestoreConnectionString,
            .RememberedIdentity = CloneIdentity(RememberedIdentity),
            .CompanyMark = CompanyMark,
            .AlwaysLocal = AlwaysLocal,
            .LastSyncUtc = LastSyncUtc}
    End Function

    ''' <summary>
    ''' Nothing stays Nothing. Otherwise a new instance is filled by the source's own
    ''' CopyIdentityTo, so the two profiles never share one identity object.
    ''' </summary>
    Private Shared Function CloneIdentity(ByVal source As SilaBranchRememberedIdentity) As SilaBranchRememberedIdentity
        If source Is Nothing Then Return Nothing
        Dim Result As New SilaBranchRememberedIdentity()
        source.CopyIdentityTo(Result)
        Return Result
    End Function

End Class
