' Reports whether the database named by a connection string has the cloud mailbox setting on,
' caching each answer for a minute per server and database pair. A non-null TestOverride replaces
' the lookup, and Forget empties the cache so the next call reads the database again.
Imports System.Collections.Concurrent

''' <summary>
''' Read-only process-local cache for the optional branch cloud mailbox setting.
''' </summary>
Public NotInheritable Class SilaBranchMailboxSettings
    Private Sub New()
    End Sub

    Private Const CacheSeconds As Integer = 60
    Private Shared ReadOnly Cache As New ConcurrentDictionary(Of String, Entry)(StringComparer.OrdinalIgnoreCase)
    Friend Shared TestOverride As Func(Of String, Boolean)

    Public Shared Function Enabled(connectionString As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return False
            Dim test = TestOverride
            If test IsNot Nothing Then Return test(connectionString)

            Dim builder As New SqlClient.SqlConnectionStringBuilder(connectionString)
            ' For "Data Source= srv ;Initial Catalog=db" the key is "srv|db", and case is ignored,
            ' so "SRV|DB" shares the entry.
            Dim key = builder.DataSource.Trim() & "|" & builder.InitialCatalog.Trim()
            Dim cached As Entry = Nothing
            ' Entries 60 seconds old or more are read again; stale entries are overwritten, never
            ' removed.
            If Cache.TryGetValue(key, cached) AndAlso (DateTime.UtcNow - cached.ReadUtc).TotalSeconds < CacheSeconds Then
                Return cached.Value
            End If

            Dim value = False
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                ' Returns 0 when the column is missing; the dynamic SQL keeps the column reference
                ' from being compiled in that case.
                Using cmd As New SqlClient.SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting', N'UseCloudMailbox') IS NULL SELECT CONVERT(int, 0) ELSE EXEC sys.sp_executesql N'SELECT CONVERT(int, ISNULL((SELECT TOP(1) CONVERT(int, ISNULL(UseCloudMailbox, 0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo, 0) = 0), 0))'", cn) With {.CommandTimeout = 15}
                    Dim result = cmd.ExecuteScalar()
                    value = result IsNot Nothing AndAlso Not IsDBNull(result) AndAlso Convert.ToInt32(result, Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
            Cache(key) = New Entry With {.Value = value, .ReadUtc = DateTime.UtcNow}
            Return value
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_MAILBOX_SETTING " & ex.GetType().Name)
            Return False
        End Try
    End Function

    Public Shared Sub Forget()
        Cache.Clear()
    End Sub

    Private NotInheritable Class Entry
        Public Value As Boolean
        Public ReadUtc As DateTime
    End Class
End Class
