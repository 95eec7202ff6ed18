' Exposes the startup feature switches, each of which is on by default. A switch turns off when
' its environment variable equals "0", or when its registry value under the current user's Startup
' key reads as 0. Every switch except ItemShortcutPanel goes through Read, which memoizes the
' first result per value name for the lifetime of the process. ResetForTests empties that memo so
' a test can change the environment and read again. ItemShortcutPanel reads on every access and
' compares its registry value as text.
Imports Microsoft.Win32

Public NotInheritable Class VelratoStartupPerformanceSwitches
    Private Const RegistryPath As String = "Software\TelvaBex\Startup"
    ''' <summary>
    ''' Thread-safe map from registry value name, compared case-insensitively, to the switch value
    ''' resolved on first read.
    ''' </summary>
    Private Shared ReadOnly Memo As New Concurrent.ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property InvoiceEntrySkipRedundantClear As Boolean
        Get
            Return Read("InvoiceEntrySkipRedundantClear", "VELRATO_INVOICE_ENTRY_SKIP_REDUNDANT_CLEAR")
        End Get
    End Property

    Public Shared ReadOnly Property PermissionMemo As Boolean
        Get
            Return Read("PermissionMemo", "VELRATO_PERMISSION_MEMO")
        End Get
    End Property

    Public Shared ReadOnly Property SchemaOnce As Boolean
        Get
            Return Read("SchemaOnce", "VELRATO_SCHEMA_ONCE")
        End Get
    End Property

    Public Shared ReadOnly Property CatalogOnce As Boolean
        Get
            Return Read("CatalogOnce", "VELRATO_CATALOG_ONCE")
        End Get
    End Property

    Public Shared ReadOnly Property SchemaGate As Boolean
        Get
            Return Read("SchemaGate", "VELRATO_SCHEMA_GATE")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceDisplayGrantCap As Boolean
        Get
            Return Read("InvoiceDisplayGrantCap", "VELRATO_INVOICE_DISPLAY_GRANT_CAP")
        End Get
    End Property

    Public Shared ReadOnly Property PermitCopyBatch As Boolean
        Get
            Return Read("PermitCopyBatch", "VELRATO_PERMIT_COPY_BATCH")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceEntryBatch As Boolean
        Get
            Return Read("InvoiceEntryBatch", "VELRATO_INVOICE_ENTRY_BATCH")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceEntryTwoTrip As Boolean
        Get
            Return Read("InvoiceEntryTwoTrip", "VELRATO_INVOICE_ENTRY_TWO_TRIP")
        End Get
    End Property

    Public Shared ReadOnly Property EntryQueueAll As Boolean
        Get
            Return Read("EntryQueueAll", "VELRATO_ENTRY_QUEUE_ALL")
        End Get
    End Property

    Public Shared ReadOnly Property ItemShortcutPanel As Boolean
        Get
            Try
                ' The environment override is checked first; an exact "0" wins without opening the
                ' registry.
                If String.Equals(Environment.GetEnvironmentVariable("VELRATO_ITEM_SHORTCUT_PANEL"), "0", StringComparison.Ordinal) Then Return False
                Using key = Registry.CurrentUser.OpenSubKey(RegistryPath)
                    ' A missing Startup key leaves this switch on.
                    If key Is Nothing Then Return True
                    ' Only a value whose text is exactly "0" turns the switch off. A DWORD 0
                    ' prints as "0" and does, but " 0" does not, because unlike Read nothing here
                    ' is trimmed or parsed. A missing value converts to empty text and stays on.
                    Return Not String.Equals(Convert.ToString(key.GetValue("ItemShortcutPanel"), Globalization.CultureInfo.InvariantCulture), "0", StringComparison.Ordinal)
                End Using
            Catch
                ' Any failure reads as on. Because nothing is cached, the next access tries again.
                Return True
            End Try
        End Get
    End Property

    Public Shared ReadOnly Property EntryDeepTrace As Boolean
        Get
            Return Read("EntryDeepTrace", "VELRATO_ENTRY_DEEP_TRACE")
        End Get
    End Property

    Public Shared ReadOnly Property ShortcutTileEveryTap As Boolean
        Get
            Return Read("ShortcutTileEveryTap", "VELRATO_SHORTCUT_TILE_EVERY_TAP")
        End Get
    End Property

    Public Shared ReadOnly Property ShortcutQueueNoSilentDrop As Boolean
        Get
            Return Read("ShortcutQueueNoSilentDrop", "VELRATO_SHORTCUT_QUEUE_NO_SILENT_DROP")
        End Get
    End Property

    Public Shared ReadOnly Property EntryQueueCommands As Boolean
        Get
            Return Read("EntryQueueCommands", "VELRATO_ENTRY_QUEUE_COMMANDS")
        End Get
    End Property

    Public Shared ReadOnly Property CashierSingleItemDisplay As Boolean
        Get
            Return Read("CashierSingleItemDisplay", "VELRATO_CASHIER_SINGLE_ITEM_DISPLAY")
        End Get
    End Property

    Public Shared ReadOnly Property AccountSearchScopeMemo As Boolean
        Get
            Return Read("AccountSearchScopeMemo", "VELRATO_ACCOUNT_SEARCH_SCOPE_MEMO")
        End Get
    End Property

    Public Shared ReadOnly Property GridMoveFastPath As Boolean
        Get
            Return Read("GridMoveFastPath", "VELRATO_GRID_MOVE_FAST_PATH")
        End Get
    End Property

    Public Shared ReadOnly Property AuthorizationLastKnownGood As Boolean
        Get
            Return Read("AuthorizationLastKnownGood", "VELRATO_AUTHORIZATION_LAST_KNOWN_GOOD")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceEntryReuseSoundPlayer As Boolean
        Get
            Return Read("InvoiceEntryReuseSoundPlayer", "VELRATO_INVOICE_ENTRY_REUSE_SOUND_PLAYER")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceEntryFocusRowOnce As Boolean
        Get
            Return Read("InvoiceEntryFocusRowOnce", "VELRATO_INVOICE_ENTRY_FOCUS_ROW_ONCE")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceEntryTripAGrantCap As Boolean
        Get
            Return Read("InvoiceEntryTripAGrantCap", "VELRATO_INVOICE_ENTRY_TRIP_A_GRANT_CAP")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceSpare As Boolean
        Get
            Return Read("InvoiceSpare", "VELRATO_INVOICE_SPARE")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceLazyBookPages As Boolean
        Get
            Return Read("InvoiceLazyBookPages", "VELRATO_INVOICE_LAZY_BOOK_PAGES")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceLayoutSingleScan As Boolean
        Get
            Return Read("InvoiceLayoutSingleScan", "VELRATO_INVOICE_LAYOUT_SINGLE_SCAN")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceRestaurantDrawerAsync As Boolean
        Get
            Return Read("InvoiceRestaurantDrawerAsync", "VELRATO_INVOICE_RESTAURANT_DRAWER_ASYNC")
        End Get
    End Property

    Public Shared ReadOnly Property InvoiceWorkspaceSpare As Boolean
        Get
            Return Read("InvoiceWorkspaceSpare", "VELRATO_INVOICE_WORKSPACE_SPARE")
        End Get
    End Property

    ''' <summary>
    ''' Empties the memo so the next access to each switch resolves afresh. ItemShortcutPanel is
    ''' unaffected because it never uses the memo.
    ''' </summary>
    Friend Shared Sub ResetForTests()
        Memo.Clear()
    End Sub

    Public Shared ReadOnly Property CashierPrintRecovery As Boolean
        Get
            Return Read("CashierPrintRecovery", "VELRATO_CASHIER_PRINT_RECOVERY")
        End Get
    End Property

    ''' <summary>
    ''' Resolves one switch in a fixed order: memo, then environment variable, then registry value,
    ''' then the default of on.
    ''' </summary>
    Private Shared Function Read(registryValueName As String, environmentVariable As String) As Boolean
        Dim cached As Boolean
        ' A cached answer returns without touching the environment or registry, so changes made
        ' after the first read have no effect.
        If Memo.TryGetValue(registryValueName, cached) Then Return cached

        Dim resolved As Boolean
        Try
            resolved = True
            ' Ordinal comparison against "0" means "0 " or "false" do not disable the switch.
            If String.Equals(Environment.GetEnvironmentVariable(environmentVariable), "0", StringComparison.Ordinal) Then resolved = False
            If resolved Then
                ' Opens the key read-only; a missing key yields Nothing and leaves the switch on.
                Using key = Registry.CurrentUser.OpenSubKey(RegistryPath, False)
                    If key IsNot Nothing Then
                        Dim configured = key.GetValue(registryValueName)
                        If configured IsNot Nothing Then
                            Dim value As Integer
                            ' A DWORD comes back as Integer and is used directly: 0 turns the
                            ' switch off and 5 leaves it on. A QWORD comes back as Long, so it
                            ' takes the text path, where "0" still turns the switch off.
                            If TypeOf configured Is Integer Then
                                value = CInt(configured)
                            ElseIf Not Integer.TryParse(Convert.ToString(configured, Globalization.CultureInfo.InvariantCulture).Trim(), value) Then
                                value = 1
                            End If
                            If value = 0 Then resolved = False
                        End If
                    End If
                End Using
            End If
        Catch
            ' Any exception leaves the switch on, and that result is memoized.
            resolved = True
        End Try

        ' Concurrent first reads may both resolve. The indexer overwrites rather than throwing on
        ' a key that is already present.
        Memo(registryValueName) = resolved
        Return resolved
    End Function

End Class
