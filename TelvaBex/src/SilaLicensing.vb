' Decides product enablement by case-insensitive name matching, and turns the activation
' connection string into an immutable connection profile. Callers use FromEnvironment or Resolve.
' Either one returns a configured profile carrying a rebuilt connection string, or an unconfigured
' profile with an empty string and a diagnostic message. Because the constructor is private, every
' profile comes from Resolve or Missing.
Imports System.Data.SqlClient

''' <summary> Decides whether a product name matches the installed system type, ignoring case and surrounding spaces.</summary>
Public NotInheritable Class ZaldaTorProductPolicy
    Private Sub New()
    End Sub

    Public Shared Function IsEnabled(systemTypeName As String, silaName As String) As Boolean
        ' A null or whitespace-only name never matches. Otherwise surrounding spaces are trimmed
        ' before comparing, so " Pro " and "pro" match.
        Return Not String.IsNullOrWhiteSpace(systemTypeName) _
               AndAlso Not String.IsNullOrWhiteSpace(silaName) _
               AndAlso String.Equals(systemTypeName.Trim(), silaName.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary> Builds the connection profile for the activation and support server from the activation connection string, with a bounded connect timeout.</summary>
Public NotInheritable Class ZaldaTorConnectionProfile
    Private ReadOnly _isConfigured As Boolean
    Private ReadOnly _connectionString As String
    Private ReadOnly _diagnostic As String

    Private Sub New(isConfigured As Boolean, connectionString As String, diagnostic As String)
        _isConfigured = isConfigured
        ' Null inputs are stored as empty strings, so ConnectionString and Diagnostic never return
        ' Nothing.
        _connectionString = If(connectionString, String.Empty)
        _diagnostic = If(diagnostic, String.Empty)
    End Sub

    Public ReadOnly Property IsConfigured As Boolean
        Get
            Return _isConfigured
        End Get
    End Property

    Public ReadOnly Property ConnectionString As String
        Get
            Return _connectionString
        End Get
    End Property

    Public ReadOnly Property Diagnostic As String
        Get
            Return _diagnostic
        End Get
    End Property

    Public Shared Function FromEnvironment(activationConnectionString As String) As ZaldaTorConnectionProfile
        ' The four support settings come from process environment variables. Integrated security
        ' counts as on only when its variable is "true" in any letter case.
        Return Resolve(activationConnectionString,
                        Environment.GetEnvironmentVariable("ZALDATOR_SQL_CONNECTION_STRING"),
                        Environment.GetEnvironmentVariable("ZALDATOR_SQL_USER"),
                        Environment.GetEnvironmentVariable("ZALDATOR_SQL_PASSWORD"),
                        String.Equals(Environment.GetEnvironmentVariable("ZALDATOR_SQL_INTEGRATED_SECURITY"), "true", StringComparison.OrdinalIgnoreCase))
    End Function

    Public Shared Function Resolve(activationConnectionString As String,
                                   explicitSupportConnectionString As String,
                                   supportUser As String,
                                   supportPassword As String,
                                   useIntegratedSecurity As Boolean) As ZaldaTorConnectionProfile
        Try
            If String.IsNullOrWhiteSpace(activationConnectionString) Then
                Return Missing("لم يتم تحديد خادم التفعيل والدعم.")
            End If

            ' SqlConnectionStringBuilder throws ArgumentException for an unknown keyword or a bad
            ' value, and the catch turns that into an unconfigured profile.
            Dim builder = New SqlConnectionStringBuilder(activationConnectionString)
            builder.ApplicationName = "TelvaBex.SupportClient"
            ' A timeout from 1 to 15 seconds is kept as given, and anything else falls back to 8.
            ' So 30 or 0 both become 8, while 10 stays 10.
            If builder.ConnectTimeout <= 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 8
            Return New ZaldaTorConnectionProfile(True, builder.ConnectionString, String.Empty)
        Catch ex As ArgumentException
            Return Missing("إعداد اتصال الدعم غير صالح.")
        End Try
    End Function

    ''' <summary>
    ''' Builds the unconfigured result used both for a blank activation string and for one that
    ''' fails to parse.
    ''' </summary>
    Private Shared Function Missing(message As String) As ZaldaTorConnectionProfile
        Return New ZaldaTorConnectionProfile(False, String.Empty, message)
    End Function
End Class
