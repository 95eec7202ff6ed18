' Decides whether a company database already holds the required seed data, returning False
' whenever that cannot be confirmed. SeedResultsPresent first honours two forced cases, a
' database-update flag and the SILA_LOGIN_FULL_SEED variable. Next it checks a per-user registry
' timestamp, and only if none is within 24 hours does it run ProbeSql. The remember, check and
' forget helpers share one registry key and one value name built from database, data source and
' product version. They swallow registry errors, so caching never changes the outcome by failing.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports Microsoft.Win32

''' <summary>
''' Decides whether the login package's required baseline is already present.
''' </summary>
''' <remarks>
''' This read-only probe checks that required seed/config tables are populated
''' instead of trusting schema/version markers. A successful probe is remembered
''' for a limited time for this database, server and product version.
''' </remarks>
Public NotInheritable Class SilaLoginSeedGate
    ''' <summary>
    ''' Only the exact value '1' forces a False result and clears the remembered probe; any other
    ''' value is ignored.
    ''' </summary>
    Public Const FullSeedVariable As String = "SILA_LOGIN_FULL_SEED"
    ''' <summary>
    ''' Returns 1 only when every check holds. The three tables exist, and TblDocumentType has all
    ''' 24 types, with TblNoName set for 1–23 and fixed values for 24. TblSheet covers all 11 types
    ''' 13–23, and TblCurrency has rows. No row has a zero or NULL base amount while currency amount
    ''' times rate is non-zero (three checks only up to 99999999.99), and no document number is
    ''' blank. TblEsalQabd and TblEsalSarf count zero rows in sys.partitions, which a missing table
    ''' also gives.
    ''' </summary>
    Public Const ProbeSql As String =
        "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentType',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblSheet',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblCurrency',N'U') IS NOT NULL AND (SELECT COUNT(DISTINCT DocumentType) FROM dbo.TblDocumentType WHERE DocumentType BETWEEN 1 AND 24)=24 AND NOT EXISTS (SELECT 1 FROM dbo.TblDocumentType WHERE DocumentType BETWEEN 1 AND 23 AND (TblNoName IS NULL OR TblNoName='')) AND NOT EXISTS (SELECT 1 FROM dbo.TblDocumentType WHERE DocumentType=24 AND (DocumentTypeName IS NULL OR DocumentTypeName<>N'مذكرة جرد' OR TblNoName IS NULL OR TblNoName<>'TblFatoraJardMemoNo')) AND EXISTS (SELECT 1 FROM dbo.TblSheet) AND (SELECT COUNT(DISTINCT DocumentType) FROM dbo.TblSheet WHERE DocumentType BETWEEN 13 AND 23)=11 AND EXISTS (SELECT 1 FROM dbo.TblCurrency) AND NOT EXISTS (SELECT 1 FROM TblFatora WHERE (FatoraTotal = 0 OR FatoraTotal IS NULL) AND ISNULL(CurrFatoraTotal * CurrSarf, 0) <= CAST(99999999.99 AS NUMERIC(18, 2)) AND (ISNULL(CurrFatoraTotal * CurrSarf, 0) <> 0 OR (FatoraTotal IS NULL AND CurrFatoraTotal * CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblFatora WHERE (FatoraAlkhasm=0 OR FatoraAlkhasm IS NULL) AND (ISNULL(CurrFatoraAlkhasm*CurrSarf,0)<>0 OR (FatoraAlkhasm IS NULL AND CurrFatoraAlkhasm*CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblFatora WHERE (FatoraAlsafy = 0 OR FatoraAlsafy IS NULL) AND ISNULL(CurrFatoraAlsafy * CurrSarf, 0) <= CAST(99999999.99 AS NUMERIC(18, 2)) AND (ISNULL(CurrFatoraAlsafy * CurrSarf, 0) <> 0 OR (FatoraAlsafy IS NULL AND CurrFatoraAlsafy * CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblFatora WHERE (FatoraAlmadfo=0 OR FatoraAlmadfo IS NULL) AND (ISNULL(CurrFatoraAlmadfo*CurrSarf,0)<>0 OR (FatoraAlmadfo IS NULL AND CurrFatoraAlmadfo*CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblFatora WHERE (FatoraAlbaqy=0 OR FatoraAlbaqy IS NULL) AND (ISNULL(CurrFatoraAlbaqy*CurrSarf,0)<>0 OR (FatoraAlbaqy IS NULL AND CurrFatoraAlbaqy*CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblEsal WHERE (EsalAlQema=0 OR EsalAlQema IS NULL) AND (ISNULL(CurrEsalAlQema*CurrSarf,0)<>0 OR (EsalAlQema IS NULL AND CurrEsalAlQema*CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblFatoraHaraka WHERE (Sar = 0 OR Sar IS NULL) AND ISNULL(CurrSar * CurrSarf, 0) <= CAST(99999999.99 AS NUMERIC(18, 2)) AND (ISNULL(CurrSar * CurrSarf, 0) <> 0 OR (Sar IS NULL AND CurrSar * CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblQaid WHERE (ma=0 OR ma IS NULL) AND (ISNULL(Currma*CurrSarf,0)<>0 OR (ma IS NULL AND Currma*CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblQaid WHERE (da=0 OR da IS NULL) AND (ISNULL(Currda*CurrSarf,0)<>0 OR (da IS NULL AND Currda*CurrSarf IS NOT NULL))) AND NOT EXISTS (SELECT 1 FROM TblQaidNo WHERE DocumentNo='' OR DocumentNo IS NULL) AND NOT EXISTS (SELECT 1 FROM TblFatora WHERE DocumentNo='' OR DocumentNo IS NULL) AND NOT EXISTS (SELECT 1 FROM TblEsal WHERE DocumentNo='' OR DocumentNo IS NULL) AND NOT EXISTS (SELECT 1 FROM TblGarmetraAmal WHERE DocumentNo='' OR DocumentNo IS NULL) AND ISNULL((SELECT SUM(p.rows) FROM sys.partitions p WHERE p.object_id=OBJECT_ID(N'dbo.TblEsalQabd',N'U') AND p.index_id IN (0,1)),0)=0 AND ISNULL((SELECT SUM(p.rows) FROM sys.partitions p WHERE p.object_id=OBJECT_ID(N'dbo.TblEsalSarf',N'U') AND p.index_id IN (0,1)),0)=0 THEN 1 ELSE 0 END"
    Private Const RememberPath As String = "Software\TelvaBex\LoginSeedGate"
    ''' <summary>
    ''' Positive results are trusted for this many hours: a timestamp from 2 hours ago passes, one
    ''' from 25 hours ago forces a fresh probe.
    ''' </summary>
    Private Const RememberHours As Double = 24.0

    Private Sub New()
    End Sub

    Public Shared Function SeedResultsPresent(connectionString As String, databaseWasUpdated As Boolean) As Boolean
        ' An updated database invalidates any earlier positive probe, so the entry is cleared and
        ' the data is reported as not confirmed.
        If databaseWasUpdated Then
            ForgetRecentPositiveProbe(connectionString)
            Return False
        End If
        If String.Equals(Environment.GetEnvironmentVariable(FullSeedVariable), "1", StringComparison.Ordinal) Then
            ForgetRecentPositiveProbe(connectionString)
            Return False
        End If
        ' Blank input is checked only after the forced cases, which is why
        ' ForgetRecentPositiveProbe also guards against it.
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        ' A recent positive entry skips the database entirely, so data changed within the window
        ' is not seen until the entry expires or is forgotten.
        If HasRecentPositiveProbe(connectionString) Then Return True
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand(ProbeSql, connection)
                    command.CommandTimeout = 120
                    Dim value As Object = command.ExecuteScalar()
                    ' A missing or NULL scalar counts as not ready; only the value 1 is ready.
                    Dim ready As Boolean = value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso
                                           Convert.ToInt32(value, CultureInfo.InvariantCulture) = 1
                    If ready Then
                        RememberPositiveProbe(connectionString)
                    Else
                        ' A negative probe deletes any remembered entry, so a later call cannot
                        ' return a stale True.
                        ForgetRecentPositiveProbe(connectionString)
                    End If
                    Return ready
                End Using
            End Using
        Catch
            ' Any connection or query failure yields False and leaves the cache as it is.
            Return False
        End Try
    End Function

    Private Shared Function BuildRememberKey(connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' Joins the catalog's company key, the trimmed upper-cased data source and the product
        ' version with '|', so a change of server, port or program version gives a different value
        ' name.
        Return VelratoServicePaths.CompanyKey(builder.InitialCatalog) & "|" &
               Convert.ToString(builder.DataSource).Trim().ToUpperInvariant() & "|" &
               Convert.ToString(Application.ProductVersion).Trim()
    End Function

    Private Shared Function HasRecentPositiveProbe(connectionString As String) As Boolean
        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RememberPath, False)
                If key Is Nothing Then Return False
                Dim value As Long
                ' A missing value defaults to an empty string, which fails TryParse and counts as
                ' no recent probe.
                If Not Long.TryParse(Convert.ToString(key.GetValue(BuildRememberKey(connectionString), "")),
                                     NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
                    Return False
                End If
                ' The value is UTC ticks and must be positive and younger than the window. For
                ' example, a value from 2 hours ago differs by 2 hours of ticks, under 24 hours,
                ' so the result is True.
                Return value > 0 AndAlso DateTime.UtcNow.Ticks - value < TimeSpan.FromHours(RememberHours).Ticks
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub RememberPositiveProbe(connectionString As String)
        Try
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(RememberPath)
                ' Stored as an invariant-culture string, matching the string parse in
                ' HasRecentPositiveProbe.
                key.SetValue(BuildRememberKey(connectionString), DateTime.UtcNow.Ticks.ToString(CultureInfo.InvariantCulture), RegistryValueKind.String)
            End Using
        Catch
        End Try
    End Sub

    Private Shared Sub ForgetRecentPositiveProbe(connectionString As String)
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(RememberPath, True)
                ' A missing key is skipped, and DeleteValue with False does not throw for an
                ' absent value, so forgetting is harmless when nothing was remembered.
                If key IsNot Nothing Then key.DeleteValue(BuildRememberKey(connectionString), False)
            End Using
        Catch
        End Try
    End Sub
End Class
