Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Role/purpose: central read-only access to company AI/Telegram settings stored in dbo.TblProgSetting.
''' Glossary:
'''   Provider      - configured AI backend identifier (velrato for Velrato handled backend, claude for configured Anthropic backend)
'''   RoutingMode   - Claude model routing intent: auto, balanced Sonnet, premium Opus
'''   ReadonlySqlMode - free SQL policy: 0 auto, 1 approval only, 2 disabled
'''   MaxToolCalls  - Agent mode cap for Claude tool iterations per reply
'''   ApiKeySource  - configured company key source: settings in TblProgSetting, or velrato_gateway when the backend supplies the key
''' Called by:
'''   clsAI.GetProviderName(), clsAIModelRouter, clsAIToolExecutor.CallClaude(), frmAgentChat, TelegramAIHandler.RecordActivity().
''' </summary>
Public NotInheritable Class VelratoAiProviderSettings
    Public Const DefaultProvider As String = "velrato"
    Public Const DefaultClaudeBaseUrl As String = "https://api.anthropic.com"
    Public Const DefaultMaxToolCalls As Integer = 8

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Role/purpose: identifies where the current company AI key was configured from.
    ''' Glossary:
    '''   settings     - TblProgSetting.VelratoAiApiKey/CompanyApiKey is configured by this company
    '''   velrato_gateway - the Velrato-owned backend supplies the Claude key for managed routes
    ''' Called by:
    '''   frmAgentChat UI metadata and AI diagnostics.
    ''' </summary>
    Public Shared Function ApiKeySource() As String
        ' A stored key that fails to decode counts as absent, so it reports velrato_gateway.
        If CompanyApiKey() <> "" Then Return "settings"
        Return "velrato_gateway"
    End Function

    Private Const CacheSeconds As Integer = 60
    Private Shared ReadOnly _syncRoot As New Object()
    Private Shared _cached As Dictionary(Of String, Object)
    Private Shared _cachedAt As DateTime = DateTime.MinValue
    Private Shared _cachedConnection As String = ""

    ' Test-only override. Lets unit tests exercise provider resolution without
    ' touching TblProgSetting. ALWAYS leave empty in production code.
    Friend Shared TestProviderOverride As String = ""

    ''' <summary>
    ''' Role/purpose: resolves the current AI provider name for the active company.
    ''' Glossary:
    '''   Claude       - velrato or configured Anthropic-backed assistant path
    ''' Called by:
    '''   clsAI.GetProviderName(), Agent UI text, Telegram status prose.
    ''' </summary>
  Public Shared ReadOnly Property ProviderName() As String
        Get
            ' The test override replaces the stored setting when non-empty. Matching is
            ' case-insensitive, and "anthropic" is accepted as another name for "claude".
            Dim raw = (If(TestProviderOverride <> "", TestProviderOverride, ReadText("VelratoAiProvider"))).ToLowerInvariant()
            If raw = "claude" OrElse raw = "anthropic" Then
                ' "claude" is only returned when a usable company key exists. Otherwise the stored
                ' choice falls back to DefaultProvider.
                If CompanyApiKey() <> "" Then Return "claude"
            End If
            Return DefaultProvider
        End Get
    End Property

    Public Shared ReadOnly Property UsesClaudeEngine() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Role/purpose: reads and decodes the configured company API key, supporting optional dpapi:<base64>
    ''' values without logging or exposing secrets.
    ''' Glossary:
    '''   dpapi-local-machine - local-machine encrypted TblProgSetting.VelratoAiApiKey value
    ''' Called by:
    '''   AI provider resolution and runtime call paths.
    ''' </summary>
    Public Shared Function CompanyApiKey() As String
        Return DecodeStoredKey(ReadText("VelratoAiApiKey"))
    End Function

    ''' <summary>
    ''' Role/purpose: decodes a possibly protected stored API key.
    ''' 
    ''' Inputs:
    '''   stored - raw TblProgSetting key value, optionally prefixed with dpapi:
    ''' 
    ''' Returns:
    '''   Returns the plain API key, or empty string when no key is available.
    ''' 
    ''' Called by:
    '''   CompanyApiKey.
    ''' </summary>
    Friend Shared Function DecodeStoredKey(stored As String) As String
        Dim value = If(stored, "").Trim()
        If value = "" Then Return ""

        If value.StartsWith("dpapi:", StringComparison.OrdinalIgnoreCase) Then
            Try
                ' The 6 skips the "dpapi:" prefix. Bad base64 or a failed unprotect lands in the
                ' Catch and gives "", the same as no key.
                Dim encrypted = Convert.FromBase64String(value.Substring(6))
                ' LocalMachine scope means a value protected on another machine cannot be
                ' unprotected here and yields "".
                Return Encoding.UTF8.GetString(ProtectedData.Unprotect(encrypted, Nothing, DataProtectionScope.LocalMachine)).Trim()
            Catch
                Return ""
            End Try
        End If

        ' A value without the prefix is returned as plain text, trimmed.
        Return value
    End Function

    Public Shared ReadOnly Property FreeSqlDisabled() As Boolean
        Get
            ' Only the exact trimmed text "-1" disables free SQL. ReadonlySqlMode maps that same
            ' value to 0.
            Return ReadText("VelratoAiReadonlySqlMode") = "-1"
        End Get
    End Property

  Public Shared ReadOnly Property RoutingMode() As Integer
        Get
            ' -1 marks an unset value. Values outside 0..2 fall through to inference from the
            ' model name.
            Dim rawValue = ReadInt("VelratoAiRoutingMode", -1)
            If rawValue >= 0 AndAlso rawValue <= 2 Then
                Return rawValue
            End If

            Dim model = ReadText("VelratoAiModel").ToLowerInvariant()
            ' Opus is checked before Sonnet, so a name containing both gives 2.
            If model.Contains("opus") Then Return 2
            If model.Contains("sonnet") Then Return 1
            Return 0
        End Get
    End Property

    Public Shared ReadOnly Property ReadonlySqlMode() As Integer
        Get
            Dim value = ReadInt("VelratoAiReadonlySqlMode", 0)
            Return If(value < 0 OrElse value > 2, 0, value)
        End Get
    End Property

    Public Shared ReadOnly Property MaxToolCalls() As Integer
        Get
            Dim value = ReadInt("VelratoAiAgentMaxToolCalls", DefaultMaxToolCalls)
            ' 0 or a negative value gives 8, and values above 16 are capped. For example, 20 gives
            ' 16.
            If value < 1 Then Return DefaultMaxToolCalls
            Return Math.Min(value, 16)
        End Get
    End Property

Public Shared ReadOnly Property TelegramBindingMode() As Integer
        Get
            Dim value = ReadInt("TelegramBotBindingMode", 0)
            Return If(value < 0 OrElse value > 1, 0, value)
        End Get
    End Property

    Public Shared ReadOnly Property EnforceBotPermission() As Boolean
        Get
            ' Only a value of exactly 1 (after truncation) enables this. NULL, a missing column or
            ' any other number counts as off.
            Return ReadInt("TelegramBotPermissionBackfillDone", 0) = 1
        End Get
    End Property

    Public Shared ReadOnly Property TelegramLegacyEnabled() As Boolean
        Get
            Return ReadInt("TelegramBotLegacyEnabled", 0) = 1
        End Get
    End Property

    ''' <summary>
    ''' Role/purpose: clears the in-process per-company settings cache after settings screens save updates.
    ''' 
    ''' Inputs:
    '''   None.
    ''' 
    ''' Returns:
    '''   Nothing.
    ''' 
    ''' Called by:
    '''   Settings screens after saving AI settings.
    ''' </summary>
    Public Shared Sub Invalidate()
        SyncLock _syncRoot
            ' Clearing _cached forces the next LoadValues to query again, whatever connection is
            ' cached.
            _cached = Nothing
            _cachedAt = DateTime.MinValue
        End SyncLock
    End Sub

    Private Shared Function ReadText(columnName As String) As String
        Dim values = LoadValues()
        Dim rawValue As Object = Nothing
        ' A missing column, a NULL and DBNull all read as "", so callers fall back to their
        ' defaults.
        If values Is Nothing OrElse Not values.TryGetValue(columnName, rawValue) OrElse rawValue Is Nothing OrElse rawValue Is DBNull.Value Then
            Return ""
        End If

        Return Convert.ToString(rawValue, CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function ReadInt(columnName As String, defaultValue As Integer) As Integer
        Dim text = ReadText(columnName)
        If text = "" Then Return defaultValue

        Dim number As Decimal
        ' Decimals are truncated, so "2.9" gives 2. Text that does not parse gives the default.
        If Decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then
            Return Convert.ToInt32(Math.Truncate(number))
        End If

        Return defaultValue
    End Function

    Private Shared Function LoadValues() As Dictionary(Of String, Object)
        Dim connectionString As String = ""
        ' If the connection string cannot be obtained, it stays "". No query runs, an empty set is
        ' cached, and every setting reads as its default.
        Try
            connectionString = SilaSchemaCatalog.GetConnectionString()
        Catch
        End Try

        SyncLock _syncRoot
            ' The cache is keyed by connection string, so switching to another company's database
            ' reloads at once.
            If _cached IsNot Nothing AndAlso String.Equals(_cachedConnection, connectionString, StringComparison.Ordinal) Then
                If (DateTime.Now - _cachedAt).TotalSeconds <= CacheSeconds Then
                    ' The cached dictionary instance is shared by all callers and must not be
                    ' modified.
                    Return _cached
                End If
            End If
        End SyncLock

        ' Keys are case-insensitive, so lookups do not depend on how the columns are cased.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If connectionString <> "" Then
            ' The query runs outside the lock. Concurrent callers may each load, and the last one
            ' to store wins.
            Try
                Using connection As New SqlConnection(connectionString)
                    connection.Open()
                    Using command As New SqlCommand("SELECT TOP (1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection)
                        command.CommandTimeout = 15
                        Using reader As SqlDataReader = command.ExecuteReader(CommandBehavior.SingleRow)
                            If reader.Read() Then
                                For i As Integer = 0 To reader.FieldCount - 1
                                    Dim name = reader.GetName(i)
                                    ' Only AI and Telegram columns are kept. Other settings are
                                    ' never exposed through this class.
                                    If name.StartsWith("VelratoAi", StringComparison.OrdinalIgnoreCase) _
                                       OrElse name.StartsWith("TelegramBot", StringComparison.OrdinalIgnoreCase) Then
                                        values(name) = reader.GetValue(i)
                                    End If
                                Next
                            End If
                        End Using
                    End Using
                End Using
            Catch
                ' Config reads must not break chat usage.
                values.Clear()
            End Try
        End If

        SyncLock _syncRoot
            _cached = values
            _cachedAt = DateTime.Now
            _cachedConnection = connectionString
        End SyncLock

        Return values
    End Function

End Class
