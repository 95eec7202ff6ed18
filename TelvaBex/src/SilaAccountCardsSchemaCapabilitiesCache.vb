' Answers which optional schema objects a database has and picks a dashboard provider for a
' workspace module. The cache stores one load task per database identity under a shared lock. It
' probes whether dbo.TblTreeStatic exists, reads its column names, and checks whether the view
' dbo.ViewAccountCardMembership exists. The factory normalises a module's provider key and maps it
' to a provider instance.
Imports System.Data.SqlClient
Imports System.Threading

Friend NotInheritable Class SilaAccountCardsSchemaCapabilitiesCache
    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Keyed case-insensitively by database identity, so identities differing only in case share
    ''' one entry; holds both running and finished loads and is only touched inside SyncLock Gate.
    ''' </summary>
    Private Shared ReadOnly Tasks As New Dictionary(Of String, Task(Of SilaAccountCardsSchemaCapabilities))(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' After clearing, the next GetAsync for each database queries again; callers already awaiting
    ''' an earlier task still receive its result.
    ''' </summary>
    Friend Shared Sub InvalidateAll()
        SyncLock Gate
            Tasks.Clear()
        End SyncLock
    End Sub

    Friend Shared Async Function GetAsync(cancellationToken As CancellationToken) As Task(Of SilaAccountCardsSchemaCapabilities)
        Dim sessionKey = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue)
        ' Without a usable session or database identity, an empty result with no identity is
        ' returned, and neither the cache nor the database is touched.
        If sessionKey Is Nothing OrElse Not sessionKey.IsValid OrElse String.IsNullOrWhiteSpace(sessionKey.DatabaseIdentity) Then
            Return SilaAccountCardsSchemaCapabilities.Empty(String.Empty)
        End If

        cancellationToken.ThrowIfCancellationRequested()
        Dim loadTask As Task(Of SilaAccountCardsSchemaCapabilities) = Nothing
        SyncLock Gate
            If Not Tasks.TryGetValue(sessionKey.DatabaseIdentity, loadTask) Then
                ' The task is stored before it is awaited, so concurrent callers for the same
                ' database share one query. LoadCoreAsync catches every exception, so the cached
                ' task never faults; after a failure it drops its entry so the next call retries.
                loadTask = LoadCoreAsync(sessionKey)
                Tasks(sessionKey.DatabaseIdentity) = loadTask
            End If
        End SyncLock

        ' The shared load never sees the token, so a cancelled caller still waits for the query
        ' (bounded by the 15-second timeout) before the check below throws; the cached result
        ' stays for other callers.
        Dim schemaCapabilities = Await loadTask.ConfigureAwait(False)
        cancellationToken.ThrowIfCancellationRequested()
        Return schemaCapabilities
    End Function

    Private Shared Async Function LoadCoreAsync(sessionKey As VelratoWorkspaceShortcutSessionKey) As Task(Of SilaAccountCardsSchemaCapabilities)
        Try
            ' Run the rest after GetAsync has stored this task, so a failure can drop that entry.
            Await Task.Yield()
            Dim columNames As New List(Of String)()
            Dim membershipViewExists As Boolean = False
            Using connection As New SqlConnection(sessionKey.ConnectionStringValue)
                ' One batch returns two result sets: the table's column names in column_id order,
                ' then a single bit for the view's existence.
                Using command As New SqlCommand(
                    "SELECT c.name FROM sys.tables t JOIN sys.columns c ON c.object_id=t.object_id WHERE t.object_id=OBJECT_ID(N'dbo.TblTreeStatic',N'U') ORDER BY c.column_id;" &
                    "SELECT CONVERT(bit,CASE WHEN OBJECT_ID(N'dbo.ViewAccountCardMembership',N'V') IS NULL THEN 0 ELSE 1 END);",
                    connection)
                    command.CommandTimeout = 15
                    Await connection.OpenAsync().ConfigureAwait(False)

                    Using reader = Await command.ExecuteReaderAsync().ConfigureAwait(False)
                        While Await reader.ReadAsync().ConfigureAwait(False)
                            ' Null names are skipped so GetString cannot throw on them.
                            If Not reader.IsDBNull(0) Then
                                columNames.Add(reader.GetString(0))
                            End If
                        End While

                        ' AndAlso stops at the first false step, so a missing second result set or
                        ' an empty one leaves the view flag False.
                        Dim hasMemberCard = Await reader.NextResultAsync().ConfigureAwait(False) AndAlso
                                            Await reader.ReadAsync().ConfigureAwait(False)
                        If hasMemberCard Then
                            membershipViewExists = reader.GetBoolean(0)
                        End If
                    End Using
                End Using
            End Using

            ' A missing table gives OBJECT_ID NULL and so no column rows; the table is reported as
            ' existing only when at least one column was read, e.g. three names give True, zero
            ' give False.
            Return New SilaAccountCardsSchemaCapabilities(sessionKey.DatabaseIdentity,
                                                          columNames.Count > 0,
                                                          columNames,
                                                          membershipViewExists)
        Catch ex As Exception
            ' Any failure (connection, timeout, permissions) is reported as "nothing exists" for
            ' this database, but is not kept in the cache.
            SyncLock Gate
                Tasks.Remove(sessionKey.DatabaseIdentity)
            End SyncLock
            Return SilaAccountCardsSchemaCapabilities.Empty(sessionKey.DatabaseIdentity)
        End Try
    End Function
End Class

Public NotInheritable Class SilaWorkspaceModuleDashboardProviderFactory
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The key is trimmed and upper-cased before matching, so " accountCards " selects the
    ''' account-cards provider; a Nothing definition becomes an empty key and falls through to the
    ''' activity provider.
    ''' </summary>
    Public Shared Function Create(moduleDefinition As VelratoWorkspaceModuleDefinition) As ISilaWorkspaceModuleDashboardProvider
        Dim key = If(moduleDefinition Is Nothing, String.Empty, moduleDefinition.DashboardProviderKey)
        Select Case key.Trim().ToUpperInvariant()
            Case "SYSTEMSTATUS"
                Return New SilaWorkspaceSystemStatusProvider(moduleDefinition)
            Case "RECEIPTS.FOREIGNCURRENCY"
                Return New VelratoForeignCurrencyWorkspaceDashboardProvider()
            Case "FIXEDASSETS"
                Return New FendaTraedAssetsWorkspaceDashboardProvider()
            Case "ACCOUNTCARDS"
                Return New VelratoAccountCardsWorkspaceDashboardProvider()
            Case "ROOMS"
                Return New VelratoRoomsWorkspaceDashboardProvider()
            Case "HOSPITAL.MANAGEMENT", "HOSPITAL.RECEPTION", "HOSPITAL.CLINICS", "HOSPITAL.INPATIENT", "HOSPITAL.MOVEMENT"
                ' This provider receives the key exactly as stored on the definition, not the
                ' trimmed upper-cased form used for matching.
                Return New SilaHospitalWorkspaceDashboardProvider(key)
            Case "PAYROLL"
                Return New SilaPayrollWorkspaceDashboardProvider()
            Case "PROJECTS"
                Return New SilaProjectsWorkspaceDashboardProvider()
            Case "BRANCHES"
                Return New SilaBranchesWorkspaceDashboardProvider()
            Case "ORDERS.PURCHASES"
                Return New SilaOrderWorkflowDashboardProvider(True)
            Case "ORDERS.SALES"
                Return New SilaOrderWorkflowDashboardProvider(False)
            Case "ORDERS.INVENTORY"
                Return New SilaOrderWorkflowDashboardProvider(SilaOrderWorkflowDashboardMode.Inventory)
            ' Every unrecognised key, including an empty one, gets the activity provider built
            ' from the same definition.
            Case Else
                Return New SilaWorkspaceActivityDashboardProvider(moduleDefinition)
        End Select
    End Function
End Class
