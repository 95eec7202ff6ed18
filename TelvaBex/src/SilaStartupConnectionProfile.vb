' Carries one server, credential and company-database set from Resolve to the connection-string
' builders; nothing here validates or connects, so a blank server or user passes through
' unchanged.
Imports System.Data.SqlClient
''' <summary>
''' Immutable startup connection settings. Null inputs become empty strings, so no property returns
''' Nothing.
''' </summary>
Friend NotInheritable Class SilaStartupConnectionProfile
    Private ReadOnly _serverName As String
    Private ReadOnly _userName As String
    Private ReadOnly _password As String
    Private ReadOnly _companyDatabase As String
    Private ReadOnly _usesDefaultValues As Boolean

    Public Sub New(ByVal serverName As String, ByVal userName As String, ByVal password As String,
                   ByVal companyDatabase As String, ByVal usesDefaultValues As Boolean)
        ' A missing user name becomes "", which BuildServerConnectionString treats as a request
        ' for Windows authentication.
        _serverName = If(serverName, String.Empty)
        _userName = If(userName, String.Empty)
        _password = If(password, String.Empty)
        _companyDatabase = If(companyDatabase, String.Empty)
        ' The flag is kept as given: Resolve passes False for any non-blank saved server, even
        ' when the saved user or database is blank.
        _usesDefaultValues = usesDefaultValues
    End Sub

    Public ReadOnly Property ServerName() As String
        Get
            Return _serverName
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return _userName
        End Get
    End Property

    ''' <summary>
    ''' The password is kept even when the user name is blank, but the builder then leaves it out.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Return _password
        End Get
    End Property

    Public ReadOnly Property CompanyDatabase() As String
        Get
            Return _companyDatabase
        End Get
    End Property

    ''' <summary>
    ''' True only when Resolve fell back to the built-in defaults.
    ''' </summary>
    Public ReadOnly Property UsesDefaultValues() As Boolean
        Get
            Return _usesDefaultValues
        End Get
    End Property
End Class
