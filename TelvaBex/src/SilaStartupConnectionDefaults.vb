' Chooses SQL Server connection settings at startup and builds and opens connections from them.
' Resolve keeps the saved values when a server name was saved; otherwise it falls back to the
' machine name and built-in defaults, passing True as the last profile argument only in that case.
' BuildServerConnectionString turns a profile into a server-level string.
' BuildCompanyConnectionString adds the database, timeout and optional port on top of it, and
' OpenCompanyConnection opens a connection with that string and checks that the server reports the
' requested database.
Imports System.Data.SqlClient
Imports System.Globalization
Friend Module SilaStartupConnectionDefaults
    Private Const DefaultUserName As String = "sa"
    Private Const DefaultPassword As String = "CHANGE_ME_SA_PASSWORD"
    Private Const DefaultCompanyDatabase As String = "A_TelvaBex"

    Public Function Resolve(ByVal savedServerName As String, ByVal savedUserName As String,
                            ByVal savedPassword As String, ByVal savedCompanyDatabase As String,
                            ByVal machineName As String) As SilaStartupConnectionProfile
        ' Only the server name decides; saved user, password and database pass through as given,
        ' even when empty, and an empty user later means Windows authentication.
        If Not String.IsNullOrWhiteSpace(savedServerName) Then
            Return New SilaStartupConnectionProfile(savedServerName, savedUserName, savedPassword,
                                                    savedCompanyDatabase, False)
        End If

        Return New SilaStartupConnectionProfile(machineName, DefaultUserName, DefaultPassword,
                                                DefaultCompanyDatabase, True)
    End Function

    ''' <summary>
    ''' Builds the company connection string. It binds the selected server/credential pair
    ''' to an explicit Initial Catalog with a long connect timeout.
    ''' </summary>
    Public Function BuildCompanyConnectionString(ByVal profile As SilaStartupConnectionProfile,
                                                 ByVal databaseName As String,
                                                 Optional ByVal accessPort As String = "") As String
        If String.IsNullOrWhiteSpace(databaseName) Then
            Throw New ArgumentException("A company database is required.", NameOf(databaseName))
        End If

        ' Starting from the server string keeps DataSource and credentials. ConnectTimeout is in
        ' seconds, and PersistSecurityInfo True keeps the password in ConnectionString after the
        ' connection opens.
        Dim builder As New SqlConnectionStringBuilder(BuildServerConnectionString(profile)) With {
            .InitialCatalog = databaseName,
            .ConnectTimeout = 300,
            .PersistSecurityInfo = True
        }
        ' Blank when the profile's server name was blank.
        If String.IsNullOrWhiteSpace(builder.DataSource) Then
            Throw New ArgumentException("A server is required.", NameOf(profile))
        End If

        If Not String.IsNullOrWhiteSpace(accessPort) Then
            Dim port As Integer
            ' For example, "1433" turns DataSource "SRV01" into "SRV01,1433", while "0", "70000"
            ' or "abc" throw.
            If Not Integer.TryParse(accessPort, port) OrElse port < 1 OrElse port > 65535 Then
                Throw New ArgumentException("Invalid SQL server port.", NameOf(accessPort))
            End If
            builder.DataSource &= "," & port.ToString(CultureInfo.InvariantCulture)
            ' A literal TCP port forces TCP instead of an inherited Named Pipes alias.
            ' Mono's SqlClient speaks TCP only and has no NetworkLibrary (it throws NotImplementedException).
            Try : builder.NetworkLibrary = "DBMSSOCN" : Catch ex As NotImplementedException : End Try
        End If

        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Opens the company connection and verifies that it targets the expected database.
    ''' </summary>
    Public Sub OpenCompanyConnection(ByVal connection As SqlConnection,
                                     ByVal connectionString As String)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))

        ' Closed first because ConnectionString cannot be assigned on an open SqlConnection;
        ' closing an already closed connection does nothing.
        connection.Close()
        Try
            ' A malformed string throws here and reaches the Catch like any other failure.
            Dim expected As New SqlConnectionStringBuilder(connectionString)
            If String.IsNullOrWhiteSpace(expected.DataSource) OrElse String.IsNullOrWhiteSpace(expected.InitialCatalog) Then
                Throw New ArgumentException("An explicit company target is required.", NameOf(connectionString))
            End If

            connection.ConnectionString = expected.ConnectionString
            connection.Open()
            ' The comparison ignores case, so a reported "a_telvabex" matches an expected
            ' "A_TelvaBex".
            If Not String.Equals(connection.Database, expected.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then
                Throw New InvalidOperationException("The selected company connection was not established.")
            End If
        Catch
            ' Leaves the connection closed on any failure, then rethrows the original exception.
            connection.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    '''     Builds the server connection string. SQL authentication uses the profile's
    '''     credentials; without a user name, Windows authentication is used.
    ''' </summary>
    Public Function BuildServerConnectionString(ByVal profile As SilaStartupConnectionProfile) As String
        If profile Is Nothing Then Throw New ArgumentNullException(NameOf(profile))

        Dim builder As New SqlConnectionStringBuilder() With {
            .DataSource = profile.ServerName
        }

        ' With a blank user the profile's password is ignored and integrated security is used.
        If String.IsNullOrWhiteSpace(profile.UserName) Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = profile.UserName
            builder.Password = profile.Password
            builder.IntegratedSecurity = False
        End If

        Return builder.ConnectionString
    End Function
End Module
