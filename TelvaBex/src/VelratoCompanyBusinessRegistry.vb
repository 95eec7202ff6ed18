' Keeps the business and association identities stored on dbo.COMPANY rows consistent, with each
' row keyed by its databasename column. Public entry points open their own serializable
' transaction through InTransaction, while the Friend overloads run on a connection and
' transaction the caller supplies. Every path that writes calls EnsureSchema first, and its
' application lock and column installation must come before the reads and writes that follow.
' CountRows and ReadIdentity lock the whole table until the transaction ends. A row that breaks
' the identity rules is reported through the shared stale-association exception.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

''' <summary>
''' Owns the transactional invariant between dbo.COMPANY rows that represent
''' one durable business/accounting lineage.
''' </summary>
Public NotInheritable Class VelratoCompanyBusinessRegistry
    ''' <summary>
    ''' Every member is Shared, so the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Probes only durable registry membership for proposed grouped businesses.
    ''' It intentionally does not create the ownership schema, repair stale rows,
    ''' or acquire mutation locks.
    ''' </summary>
    Public Shared Function ContainsAnyBusiness(configurationConnectionString As String, businesses As IEnumerable(Of Guid)) As Boolean
        ' Duplicate candidates collapse into one entry in the set, and an empty input returns
        ' False before any connection is opened.
        Dim candidates As New HashSet(Of Guid)(businesses)
        If candidates.Count = 0 Then Return False

        ' Runs without a transaction and without the application lock that the writing paths take,
        ' so a concurrent mutation is not excluded while the scan runs.
        Using connection As New SqlConnection(configurationConnectionString)
            ' SELECT * lets the BusinessId column be found by name; on a table where the ownership
            ' schema was never installed, that column is simply absent.
            Using command As New SqlCommand("SELECT * FROM dbo.COMPANY;", connection)
                ' Eight-second command limit; a timeout surfaces as a SqlException rather than as
                ' a False result.
                command.CommandTimeout = 8
                connection.Open()
                Using reader As SqlDataReader = command.ExecuteReader()
                    Dim businessOrdinal As Integer = -1
                    ' Column names are matched case-insensitively; if several columns match, the
                    ' last ordinal wins.
                    For ordinal As Integer = 0 To reader.FieldCount - 1
                        If String.Equals(reader.GetName(ordinal), "BusinessId", StringComparison.OrdinalIgnoreCase) Then
                            businessOrdinal = ordinal
                        End If
                    Next

                    ' Without a BusinessId column no row can belong to any candidate, so the probe
                    ' answers False instead of failing.
                    If businessOrdinal < 0 Then
                        Return False
                    End If

                    ' Stops at the first match. NULL BusinessId values, which unassigned legacy
                    ' rows carry, never match a candidate.
                    Do While reader.Read()
                        If Not reader.IsDBNull(businessOrdinal) AndAlso
                           candidates.Contains(reader.GetGuid(businessOrdinal)) Then
                            Return True
                        End If
                    Loop
                End Using
            End Using
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Idempotently installs the ownership schema in its own serializable transaction.
    ''' </summary>
    Public Shared Sub EnsureSchema(configurationConnectionString As String)
        ' The lambda returns True only to satisfy InTransaction's generic result; the real work is
        ' the schema installation, which is committed when it succeeds.
        InTransaction(configurationConnectionString, Function(connection, transaction)
                                                         EnsureSchema(connection, transaction)
                                                         Return True
                                                     End Function)
    End Sub

    ''' <summary>
    ''' Runs on the caller's transaction and must be the first step of every writing path. Its lock
    ''' is held until that transaction commits or rolls back, so concurrent registry mutations run
    ''' one after another.
    ''' </summary>
    Friend Shared Sub EnsureSchema(connection As SqlConnection, transaction As SqlTransaction)
        ' sp_getapplock with LockOwner Transaction waits up to 15 seconds for an exclusive lock on
        ' the named resource. A negative return code means the lock was not granted and becomes
        ' error 51001. The table check comes after the lock, so a missing table fails with 51002
        ' before any ALTER runs.
        Execute(connection, transaction,
                "DECLARE @result int; " &
                "EXEC @result=sys.sp_getapplock @Resource=N'Velrato.CompanyBusinessRegistry.v1',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; " &
                "IF @result<0 THROW 51001,'Company registry is busy; retry.',1; " &
                "IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NULL THROW 51002,'Company registry is missing.',1;")

        ' Each column is added only when COL_LENGTH reports it missing, so repeated calls change
        ' nothing. WITH VALUES sets GroupedRequired to 0 on existing rows, which is the ungrouped
        ' state that CaptureCore mints IDs for. The ID columns stay NULL until then.
        Execute(connection, transaction,
                "IF COL_LENGTH(N'dbo.COMPANY',N'BusinessId') IS NULL " &
                "ALTER TABLE dbo.COMPANY ADD BusinessId uniqueidentifier NULL; " &
                "IF COL_LENGTH(N'dbo.COMPANY',N'BusinessAssociationId') IS NULL " &
                "ALTER TABLE dbo.COMPANY ADD BusinessAssociationId uniqueidentifier NULL; " &
                "IF COL_LENGTH(N'dbo.COMPANY',N'GroupedRequired') IS NULL " &
                "ALTER TABLE dbo.COMPANY ADD GroupedRequired bit NOT NULL DEFAULT(0) WITH VALUES; " &
                "IF COL_LENGTH(N'dbo.COMPANY',N'AssociatedFromBusinessId') IS NULL " &
                "ALTER TABLE dbo.COMPANY ADD AssociatedFromBusinessId uniqueidentifier NULL;")
    End Sub

    ''' <summary>
    ''' Captures the selected row's identity; an ungrouped row that lacks
    ''' business or association IDs receives stable ones first.
    ''' </summary>
    Public Shared Function Capture(configurationConnectionString As String, selectedRegistryKey As String) As VelratoCompanyBusinessIdentity
        ' The key is validated before a connection opens, so a blank or over-long key never
        ' reaches the database.
        ValidateKey(selectedRegistryKey)
        Return InTransaction(configurationConnectionString, Function(connection, transaction)
                                                             ' The schema is installed first so the UPDATE and
                                                             ' SELECT in CaptureCore can name the ownership
                                                             ' columns, even on a table that lacked them.
                                                             EnsureSchema(connection, transaction)
                                                             Return CaptureCore(connection, transaction, selectedRegistryKey)
                                                         End Function)
    End Function

    ''' <summary>
    ''' Reads a selected row for startup without minting or repairing identity
    ''' and without installing the ownership schema.
    ''' </summary>
    Public Shared Function CaptureForStartup(configurationConnectionString As String, selectedRegistryKey As String) As VelratoCompanyStartupIdentity
        ' Uses the same serializable wrapper as Capture, but the read is the only work and nothing
        ' is written.
        ValidateKey(selectedRegistryKey)
        Return InTransaction(configurationConnectionString, Function(connection, transaction)
                                                             Return CaptureForStartup(connection, transaction, selectedRegistryKey)
                                                         End Function)
    End Function

    ''' <summary>
    ''' Sorts the selected row into one of three startup states or throws. Unlike ReadIdentity, it
    ''' tolerates a missing schema and unassigned IDs. It also accepts an ungrouped row that still
    ''' records a prior business, which ReadIdentity rejects.
    ''' </summary>
    Friend Shared Function CaptureForStartup(connection As SqlConnection, transaction As SqlTransaction, selectedRegistryKey As String) As VelratoCompanyStartupIdentity
        ValidateKey(selectedRegistryKey)
        ' TOP(2) is enough to tell a unique key from a duplicated one without reading further.
        ' HOLDLOCK keeps the matched key range locked for the rest of the transaction.
        Using command As New SqlCommand("IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NULL " &
               "THROW 51002,'Company registry table is unavailable.',1; " &
               "SELECT TOP(2) * FROM dbo.COMPANY WITH(HOLDLOCK) WHERE databasename=@key", connection, transaction)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 128).Value = selectedRegistryKey
            Using reader As SqlDataReader = command.ExecuteReader()
                ' A key with no row is handled like a stale selection.
                If Not reader.Read() Then
                    Throw StaleAssociation()
                End If

                ' The ownership columns are located by name because the schema may be absent,
                ' partial, or in any column order.
                Dim names = {"BusinessId", "BusinessAssociationId", "GroupedRequired", "AssociatedFromBusinessId"}
                Dim ordinals = {-1, -1, -1, -1}
                Dim presentCount As Integer
                For observed = 0 To reader.FieldCount - 1
                    For expected = 0 To names.Length - 1
                        If String.Equals(reader.GetName(observed), names(expected), StringComparison.OrdinalIgnoreCase) Then
                            ordinals(expected) = observed
                            presentCount += 1
                        End If
                    Next
                Next

                Dim startupState As VelratoCompanyStartupIdentity
                ' When none of the four columns exists, the table predates the ownership schema
                ' and no identity is returned.
                If presentCount = 0 Then
                    startupState = New VelratoCompanyStartupIdentity(selectedRegistryKey, SilaCompanyStartupIdentityStatus.LegacySchemaAbsent, Nothing)
                ElseIf presentCount <> names.Length OrElse
                       reader.GetFieldType(ordinals(0)) IsNot GetType(Guid) OrElse
                       reader.GetFieldType(ordinals(1)) IsNot GetType(Guid) OrElse
                       reader.GetFieldType(ordinals(2)) IsNot GetType(Boolean) OrElse
                       reader.GetFieldType(ordinals(3)) IsNot GetType(Guid) OrElse
                       reader.IsDBNull(ordinals(2)) Then
                    ' Reached when only some ownership columns exist, when a column has an
                    ' unexpected type, or when GroupedRequired is NULL. OrElse tests the column
                    ' count first, so GetFieldType never receives the -1 placeholder of a missing
                    ' column.
                    Throw StaleAssociation()
                Else
                    ' A grouped row must name the business it came from, and a recorded prior
                    ' business may never be the empty GUID.
                    Dim grouped As Boolean = reader.GetBoolean(ordinals(2))
                    Dim priorBusinessId As Guid? = Nothing
                    If Not reader.IsDBNull(ordinals(3)) Then
                        priorBusinessId = reader.GetGuid(ordinals(3))
                    End If
                    If (grouped AndAlso Not priorBusinessId.HasValue) OrElse
                       (priorBusinessId.HasValue AndAlso priorBusinessId.Value = Guid.Empty) Then
                        Throw StaleAssociation()
                    End If

                    ' The two IDs must be either both NULL or both set. A half-assigned row is
                    ' rejected here rather than completed.
                    Dim businessIsNull = reader.IsDBNull(ordinals(0))
                    Dim associationIsNull = reader.IsDBNull(ordinals(1))
                    If businessIsNull <> associationIsNull Then
                        Throw StaleAssociation()
                    End If
                    ' Unassigned IDs are allowed only on an ungrouped row with no prior business.
                    ' Such a row reports LegacyIdentityUnassigned until Capture mints its IDs
                    ' through CaptureCore.
                    If businessIsNull Then
                        If grouped OrElse priorBusinessId.HasValue Then
                            Throw StaleAssociation()
                        End If
                        startupState = New VelratoCompanyStartupIdentity(selectedRegistryKey, SilaCompanyStartupIdentityStatus.LegacyIdentityUnassigned, Nothing)
                    Else
                        Dim businessId As Guid = reader.GetGuid(ordinals(0))
                        Dim associationId As Guid = reader.GetGuid(ordinals(1))
                        ' IDs that are set must not be the empty GUID.
                        If businessId = Guid.Empty OrElse associationId = Guid.Empty Then
                            Throw StaleAssociation()
                        End If
                        startupState = New VelratoCompanyStartupIdentity(
                            selectedRegistryKey,
                            SilaCompanyStartupIdentityStatus.EstablishedIdentity,
                            New VelratoCompanyBusinessIdentity(selectedRegistryKey, businessId, associationId, grouped, priorBusinessId))
                    End If
                End If

                ' A second row under the same key makes the selection ambiguous. This is checked
                ' after classification, so even a valid first row is rejected.
                If reader.Read() Then
                    Throw StaleAssociation()
                End If

                Return startupState
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Registers a new registry key with freshly minted business and association
    ''' identities. An existing key is rejected.
    ''' </summary>
    Public Shared Function RegisterNewBusiness(configurationConnectionString As String, registryKey As String, displayName As String) As VelratoCompanyBusinessIdentity
        ' The duplicate-key check and the insert run in one serializable transaction, behind
        ' EnsureSchema's application lock and CountRows' exclusive table lock. A concurrent
        ' registration of the same key therefore waits rather than passing the check alongside
        ' this one.
        ValidateKey(registryKey)
        Return InTransaction(configurationConnectionString, Function(connection, transaction)
                                                             EnsureSchema(connection, transaction)
                                                             If CountRows(connection, transaction, registryKey) <> 0 Then
                                                                 Throw New InvalidOperationException("Company registry key already exists.")
                                                             End If
                                                             ' A new business starts ungrouped with no prior
                                                             ' business. This satisfies ReadIdentity's rule that
                                                             ' GroupedRequired is set exactly when a prior
                                                             ' business is recorded.
                                                             Dim identity As New VelratoCompanyBusinessIdentity(registryKey, Guid.NewGuid(), Guid.NewGuid(), False, Nothing)
                                                             InsertIdentity(connection, transaction, displayName, identity)
                                                             Return identity
                                                         End Function)
    End Function

    ''' <summary>
    ''' Creates a fiscal alias on the caller's transaction with the same lineage
    ''' as its source; an existing alias must already share that lineage.
    ''' </summary>
    Friend Shared Function RegisterFiscalAlias(connection As SqlConnection, transaction As SqlTransaction, sourceRegistryKey As String, aliasRegistryKey As String, displayName As String) As VelratoCompanyBusinessIdentity
        ' Runs inside the caller's transaction and commits nothing itself; the caller decides
        ' whether the alias, and any IDs minted for the source, persist.
        ValidateKey(sourceRegistryKey)
        ValidateKey(aliasRegistryKey)
        EnsureSchema(connection, transaction)

        ' CaptureCore may mint IDs for a legacy source row, so the alias always copies a complete
        ' identity that has passed ReadIdentity's checks.
        Dim source As VelratoCompanyBusinessIdentity = CaptureCore(connection, transaction, sourceRegistryKey)
        ' An existing alias is accepted only when all four identity fields equal the source's, and
        ' Nullable.Equals treats two absent prior businesses as equal. A repeated call therefore
        ' returns the same alias instead of failing.
        If CountRows(connection, transaction, aliasRegistryKey) <> 0 Then
            Dim existing As VelratoCompanyBusinessIdentity = ReadIdentity(connection, transaction, aliasRegistryKey)
            If existing.BusinessId <> source.BusinessId OrElse
               existing.AssociationId <> source.AssociationId OrElse
               existing.GroupedRequired <> source.GroupedRequired OrElse
               Not Nullable.Equals(existing.AssociatedFromBusinessId, source.AssociatedFromBusinessId) Then
                Throw New InvalidOperationException("Fiscal alias belongs to a different or unconfirmed business lineage.")
            End If
            Return existing
        End If

        ' The alias shares every identity field with its source. Later association, rebind and
        ' release updates match rows on BusinessId and association, so they move both rows
        ' together.
        Dim [alias] As New VelratoCompanyBusinessIdentity(aliasRegistryKey, source.BusinessId, source.AssociationId, source.GroupedRequired, source.AssociatedFromBusinessId)
        InsertIdentity(connection, transaction, displayName, [alias])
        Return [alias]
    End Function

    ''' <summary>
    ''' Attaches an existing business to a confirmed grouped association. The
    ''' selected registry row must still carry the same prior business and
    ''' association identity; proof of the association is deliberately external.
    ''' </summary>
    Public Shared Function AssociateConfirmedGroupedBusiness(
            configurationConnectionString As String,
            selectedRegistryKey As String,
            priorBusinessId As Guid,
            centralBusinessId As Guid,
            expectedAssociationId As Guid) As VelratoCompanyBusinessIdentity

        ValidateKey(selectedRegistryKey)
        ' Empty GUIDs are rejected up front because the stored identity rules never allow them.
        ' Here centralBusinessId may equal priorBusinessId, unlike in
        ' RebindConfirmedGroupedBusiness.
        If priorBusinessId = Guid.Empty OrElse centralBusinessId = Guid.Empty OrElse expectedAssociationId = Guid.Empty Then
            Throw New ArgumentException("Business and association identities must be nonempty.")
        End If

        Return InTransaction(configurationConnectionString, Function(connection, transaction)
                                                                EnsureSchema(connection, transaction)

                                                                ' The row is read through the startup classifier
                                                                ' rather than ReadIdentity, so an ungrouped row that
                                                                ' records a prior business is still visible. Nothing
                                                                ' means the row has no established identity.
                                                                Dim current As VelratoCompanyBusinessIdentity = CaptureForStartup(connection, transaction, selectedRegistryKey).Identity
                                                                If current Is Nothing Then Throw StaleAssociation()

                                                                ' For an ungrouped row that records a prior
                                                                ' business, the only accepted completion keeps the
                                                                ' business in place. Example: a row at (P, A,
                                                                ' grouped 0, from O), called with prior P, central P
                                                                ' and expected A, becomes (P, A, true, O). Any other
                                                                ' arguments throw.
                                                                If Not current.GroupedRequired AndAlso current.AssociatedFromBusinessId.HasValue Then
                                                                    If current.AssociationId = expectedAssociationId AndAlso
                                                                       current.BusinessId = priorBusinessId AndAlso
                                                                       centralBusinessId = priorBusinessId Then
                                                                        ' Every row sharing this BusinessId must already
                                                                        ' carry the same association and origin, so one
                                                                        ' deviating row fails the whole call. TABLOCKX with
                                                                        ' HOLDLOCK keeps the table exclusively locked until
                                                                        ' the transaction ends.
                                                                        Using standalone As New SqlCommand("SELECT COUNT(*) FROM dbo.COMPANY WITH(TABLOCKX,HOLDLOCK) WHERE BusinessId=@business AND (BusinessAssociationId IS NULL OR BusinessAssociationId<>@association OR AssociatedFromBusinessId IS NULL OR AssociatedFromBusinessId<>@origin)", connection, transaction)
                                                                            standalone.Parameters.Add("@business", SqlDbType.UniqueIdentifier).Value = current.BusinessId
                                                                            standalone.Parameters.Add("@association", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                            standalone.Parameters.Add("@origin", SqlDbType.UniqueIdentifier).Value = current.AssociatedFromBusinessId.Value
                                                                            If Convert.ToInt32(standalone.ExecuteScalar()) <> 0 Then Throw StaleAssociation()
                                                                        End Using

                                                                        ' Sets the grouped flag on every matching row of the
                                                                        ' lineage in one statement. Zero affected rows means
                                                                        ' the state changed underneath and is reported as
                                                                        ' stale.
                                                                        Using confirm As New SqlCommand("UPDATE dbo.COMPANY SET GroupedRequired=1 WHERE BusinessId=@business AND BusinessAssociationId=@association AND GroupedRequired=0 AND AssociatedFromBusinessId=@origin", connection, transaction)
                                                                            confirm.Parameters.Add("@business", SqlDbType.UniqueIdentifier).Value = current.BusinessId
                                                                            confirm.Parameters.Add("@association", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                            confirm.Parameters.Add("@origin", SqlDbType.UniqueIdentifier).Value = current.AssociatedFromBusinessId.Value
                                                                            If confirm.ExecuteNonQuery() < 1 Then Throw StaleAssociation()
                                                                        End Using
                                                                        ' ReadIdentity now accepts the row because the
                                                                        ' grouped flag and the prior business agree.
                                                                        Return ReadIdentity(connection, transaction, selectedRegistryKey)
                                                                    End If

                                                                    Throw StaleAssociation()
                                                                End If

                                                                ' From here on the row must satisfy ReadIdentity, so
                                                                ' GroupedRequired is set exactly when a prior
                                                                ' business is recorded.
                                                                Dim grouped As VelratoCompanyBusinessIdentity = ReadIdentity(connection, transaction, selectedRegistryKey)
                                                                If grouped.AssociationId <> expectedAssociationId Then Throw StaleAssociation()
                                                                ' A grouped row is accepted as a repeat call when it
                                                                ' sits on the central business and either records
                                                                ' priorBusinessId as its source, or central equals
                                                                ' prior, in which case any recorded source is
                                                                ' accepted.
                                                                If grouped.GroupedRequired Then
                                                                    If grouped.BusinessId = centralBusinessId AndAlso
                                                                       grouped.AssociatedFromBusinessId.HasValue AndAlso
                                                                       (grouped.AssociatedFromBusinessId.Value = priorBusinessId OrElse
                                                                        grouped.BusinessId = priorBusinessId) Then Return grouped
                                                                    Throw StaleAssociation()
                                                                End If
                                                                ' An ungrouped row must still be on the prior
                                                                ' business; ReadIdentity already guarantees that it
                                                                ' records no source.
                                                                If grouped.BusinessId <> priorBusinessId OrElse grouped.AssociatedFromBusinessId.HasValue Then
                                                                    Throw StaleAssociation()
                                                                End If

                                                                ' Every row of the prior business must be ungrouped,
                                                                ' have no source, and carry the expected
                                                                ' association. A row that was already moved, or has
                                                                ' a different association, blocks the whole lineage
                                                                ' move.
                                                                Using standalone As New SqlCommand("SELECT COUNT(*) FROM dbo.COMPANY WITH(TABLOCKX,HOLDLOCK) WHERE BusinessId=@prior AND (BusinessAssociationId IS NULL OR BusinessAssociationId<>@expected OR GroupedRequired<>0 OR AssociatedFromBusinessId IS NOT NULL)", connection, transaction)
                                                                    standalone.Parameters.Add("@prior", SqlDbType.UniqueIdentifier).Value = priorBusinessId
                                                                    standalone.Parameters.Add("@expected", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                    If Convert.ToInt32(standalone.ExecuteScalar()) <> 0 Then Throw StaleAssociation()
                                                                End Using

                                                                ' Moves every row of the prior business with this
                                                                ' association to the central business, sets the
                                                                ' grouped flag and records the prior business as the
                                                                ' source. Example: keys K1 and K2, both at (P, A, 0,
                                                                ' none), with central C, become (C, A, 1, P). A
                                                                ' repeat call then returns through the
                                                                ' already-grouped branch.
                                                                Using associate As New SqlCommand("UPDATE dbo.COMPANY SET BusinessId=@central,GroupedRequired=1,AssociatedFromBusinessId=@prior WHERE BusinessId=@prior AND BusinessAssociationId=@expected", connection, transaction)
                                                                    associate.Parameters.Add("@prior", SqlDbType.UniqueIdentifier).Value = priorBusinessId
                                                                    associate.Parameters.Add("@central", SqlDbType.UniqueIdentifier).Value = centralBusinessId
                                                                    associate.Parameters.Add("@expected", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                    If associate.ExecuteNonQuery() < 1 Then Throw StaleAssociation()
                                                                End Using
                                                                Return ReadIdentity(connection, transaction, selectedRegistryKey)
                                                            End Function)
    End Function

    ''' <summary>
    ''' Rebinds one grouped operating account to its distinct central business,
    ''' recording the prior business as its source. Every row of the prior
    ''' business must carry the expected association and the grouped flag.
    ''' </summary>
    Public Shared Function RebindConfirmedGroupedBusiness(
            configurationConnectionString As String,
            selectedRegistryKey As String,
            priorBusinessId As Guid,
            centralBusinessId As Guid,
            expectedAssociationId As Guid) As VelratoCompanyBusinessIdentity

        ValidateKey(selectedRegistryKey)
        ' Prior and central must be distinct as well as nonempty, because rebinding a business to
        ' itself would change nothing.
        If priorBusinessId = Guid.Empty OrElse
           centralBusinessId = Guid.Empty OrElse
           expectedAssociationId = Guid.Empty OrElse
           priorBusinessId = centralBusinessId Then
            Throw New ArgumentException("Distinct nonempty business identities and an association identity are required.")
        End If

        Return InTransaction(configurationConnectionString, Function(connection, transaction)
                                                                EnsureSchema(connection, transaction)

                                                                Dim current As VelratoCompanyBusinessIdentity =
                                                                    ReadIdentity(connection, transaction, selectedRegistryKey)
                                                                ' The selected row must already be grouped under the
                                                                ' expected association.
                                                                If current.AssociationId <> expectedAssociationId OrElse
                                                                   Not current.GroupedRequired Then
                                                                    Throw StaleAssociation()
                                                                End If

                                                                ' On a repeat call the row already sits on the
                                                                ' central business with the prior business as its
                                                                ' source, so it is returned unchanged.
                                                                If current.BusinessId = centralBusinessId AndAlso
                                                                   current.AssociatedFromBusinessId.HasValue AndAlso
                                                                   current.AssociatedFromBusinessId.Value = priorBusinessId Then
                                                                    Return current
                                                                End If

                                                                ' Otherwise the row must still be on the prior
                                                                ' business; a row on any third business is stale.
                                                                If current.BusinessId <> priorBusinessId Then
                                                                    Throw StaleAssociation()
                                                                End If

                                                                ' Every row of the prior business must carry the
                                                                ' expected association and be grouped, so a rebind
                                                                ' never splits a lineage between grouped and
                                                                ' ungrouped rows.
                                                                Using standalone As New SqlCommand(
                                                                    "SELECT COUNT(*) FROM dbo.COMPANY WITH(TABLOCKX,HOLDLOCK) WHERE BusinessId=@prior AND " &
                                                                    "(BusinessAssociationId IS NULL OR BusinessAssociationId<>@expected OR GroupedRequired<>1)",
                                                                    connection, transaction)
                                                                    standalone.Parameters.Add("@prior", SqlDbType.UniqueIdentifier).Value = priorBusinessId
                                                                    standalone.Parameters.Add("@expected", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                    If Convert.ToInt32(standalone.ExecuteScalar()) <> 0 Then
                                                                        Throw StaleAssociation()
                                                                    End If
                                                                End Using

                                                                ' Moves all those rows to the central business and
                                                                ' overwrites their recorded source with the prior
                                                                ' business. Example: rows at (P, A, 1, O) rebound
                                                                ' from P to C become (C, A, 1, P), and the earlier
                                                                ' source O is no longer recorded.
                                                                Using updateRow As New SqlCommand(
                                                                    "UPDATE dbo.COMPANY SET BusinessId=@central,AssociatedFromBusinessId=@prior " &
                                                                    "WHERE BusinessId=@prior AND BusinessAssociationId=@expected AND GroupedRequired=1",
                                                                    connection, transaction)
                                                                    updateRow.Parameters.Add("@prior", SqlDbType.UniqueIdentifier).Value = priorBusinessId
                                                                    updateRow.Parameters.Add("@central", SqlDbType.UniqueIdentifier).Value = centralBusinessId
                                                                    updateRow.Parameters.Add("@expected", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                    If updateRow.ExecuteNonQuery() < 1 Then
                                                                        Throw StaleAssociation()
                                                                    End If
                                                                End Using

                                                                ' The re-read returns the updated row after it has
                                                                ' passed ReadIdentity's checks.
                                                                Return ReadIdentity(connection, transaction, selectedRegistryKey)
                                                            End Function)
    End Function

    ''' <summary>
    ''' Converts a confirmed grouped operating account into an independent
    ''' ordinary business. The current IDs and grouped flag must still match
    ''' the identity read by this transaction; an already released account is
    ''' returned as it stands.
    ''' </summary>
    Public Shared Function ReleaseGroupedBusiness(configurationConnectionString As String, selectedRegistryKey As String, lockedBusinessId As Guid, expectedAssociationId As Guid) As VelratoCompanyBusinessIdentity
        ValidateKey(selectedRegistryKey)
        If lockedBusinessId = Guid.Empty OrElse expectedAssociationId = Guid.Empty Then
            Throw New ArgumentException("Business and association identities must be nonempty.")
        End If

        Return InTransaction(configurationConnectionString, Function(connection, transaction)
                                                             EnsureSchema(connection, transaction)
                                                             Dim current = ReadIdentity(connection, transaction, selectedRegistryKey)
                                                             ' An account already released with the same IDs is
                                                             ' returned unchanged, which makes the call
                                                             ' repeatable.
                                                             If Not current.GroupedRequired AndAlso
                                                                current.BusinessId = lockedBusinessId AndAlso
                                                                current.AssociationId = expectedAssociationId AndAlso
                                                                Not current.AssociatedFromBusinessId.HasValue Then
                                                                 Return current
                                                             End If
                                                             ' Any other state must be grouped on
                                                             ' lockedBusinessId under the expected association.
                                                             If current.AssociationId <> expectedAssociationId OrElse
                                                                Not current.GroupedRequired OrElse
                                                                current.BusinessId <> lockedBusinessId Then
                                                                 Throw StaleAssociation()
                                                             End If
                                                             ' Clears the flag and the source on every grouped
                                                             ' row of that business and association together, and
                                                             ' leaves the IDs in place. Example: rows at (C, A,
                                                             ' 1, P) released with locked C and expected A become
                                                             ' (C, A, 0, none), which the early return above
                                                             ' recognises on a repeat call.
                                                             Using command As New SqlCommand("UPDATE dbo.COMPANY SET GroupedRequired=0,AssociatedFromBusinessId=NULL WHERE BusinessId=@locked AND BusinessAssociationId=@expected AND GroupedRequired=1", connection, transaction)
                                                                 command.Parameters.Add("@locked", SqlDbType.UniqueIdentifier).Value = lockedBusinessId
                                                                 command.Parameters.Add("@expected", SqlDbType.UniqueIdentifier).Value = expectedAssociationId
                                                                 If command.ExecuteNonQuery() < 1 Then Throw StaleAssociation()
                                                             End Using
                                                             Return ReadIdentity(connection, transaction, selectedRegistryKey)
                                                         End Function)
    End Function

    ''' <summary>
    ''' Requires exactly one row for the key. ISNULL fills each missing ID on its own, and only on
    ''' ungrouped rows with no source. Example: a row with a NULL BusinessId and association X gets
    ''' a fresh BusinessId and keeps X. A grouped or sourced row with a NULL ID is left as it is and
    ''' then rejected by ReadIdentity.
    ''' </summary>
    Private Shared Function CaptureCore(connection As SqlConnection, transaction As SqlTransaction, registryKey As String) As VelratoCompanyBusinessIdentity
        If CountRows(connection, transaction, registryKey) <> 1 Then Throw StaleAssociation()
        Using command As New SqlCommand("UPDATE dbo.COMPANY SET BusinessId=ISNULL(BusinessId,NEWID()),BusinessAssociationId=ISNULL(BusinessAssociationId,NEWID()) WHERE databasename=@key AND GroupedRequired=0 AND AssociatedFromBusinessId IS NULL AND (BusinessId IS NULL OR BusinessAssociationId IS NULL)", connection, transaction)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 128).Value = registryKey
            ' The affected-row count is ignored, since zero just means the row already had both
            ' IDs or was not eligible.
            command.ExecuteNonQuery()
        End Using
        Return ReadIdentity(connection, transaction, registryKey)
    End Function

    ''' <summary>
    ''' Returns the checked identity of the single row for the key, or throws. The count runs first,
    ''' so duplicate keys are rejected before the row is read.
    ''' </summary>
    Private Shared Function ReadIdentity(connection As SqlConnection, transaction As SqlTransaction, registryKey As String) As VelratoCompanyBusinessIdentity
        If CountRows(connection, transaction, registryKey) <> 1 Then Throw StaleAssociation()
        Using command As New SqlCommand("SELECT BusinessId,BusinessAssociationId,GroupedRequired,AssociatedFromBusinessId FROM dbo.COMPANY WITH(TABLOCKX,HOLDLOCK) WHERE databasename=@key", connection, transaction)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 128).Value = registryKey
            Using reader As SqlDataReader = command.ExecuteReader()
                ' BusinessId, the association and GroupedRequired must be present; only the source
                ' column may be NULL.
                If Not reader.Read() OrElse reader.IsDBNull(0) OrElse reader.IsDBNull(1) OrElse reader.IsDBNull(2) Then Throw StaleAssociation()
                Dim priorBusinessId As Guid? = Nothing
                If Not reader.IsDBNull(3) Then priorBusinessId = reader.GetGuid(3)
                Dim identity As New VelratoCompanyBusinessIdentity(registryKey, reader.GetGuid(0), reader.GetGuid(1), reader.GetBoolean(2), priorBusinessId)
                ' Enforces the stored-identity rules: IDs are nonempty, GroupedRequired is true
                ' exactly when a source is recorded, and a recorded source is not the empty GUID.
                If identity.BusinessId = Guid.Empty OrElse identity.AssociationId = Guid.Empty OrElse
                   identity.GroupedRequired <> priorBusinessId.HasValue OrElse
                   (priorBusinessId.HasValue AndAlso priorBusinessId.Value = Guid.Empty) Then
                    Throw StaleAssociation()
                End If
                Return identity
            End Using
        End Using
    End Function

    ''' <summary>
    ''' TABLOCKX with HOLDLOCK takes an exclusive lock on the whole table and holds it until the
    ''' transaction ends. Concurrent writers are blocked while the insert or update that follows in
    ''' the same transaction relies on the count.
    ''' </summary>
    Private Shared Function CountRows(connection As SqlConnection, transaction As SqlTransaction, registryKey As String) As Integer
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.COMPANY WITH(TABLOCKX,HOLDLOCK) WHERE databasename=@key", connection, transaction)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 128).Value = registryKey
            Return Convert.ToInt32(command.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' A NULL display name is stored as an empty string, and an absent source is stored as SQL
    ''' NULL.
    ''' </summary>
    Private Shared Sub InsertIdentity(connection As SqlConnection, transaction As SqlTransaction, displayName As String, identity As VelratoCompanyBusinessIdentity)
        Using command As New SqlCommand("INSERT dbo.COMPANY(COMPANY,databasename,BusinessId,BusinessAssociationId,GroupedRequired,AssociatedFromBusinessId) VALUES(@name,@key,@business,@association,@grouped,@prior)", connection, transaction)
            ' Size -1 declares NVARCHAR(MAX), so the parameter does not truncate display names.
            command.Parameters.Add("@name", SqlDbType.NVarChar, -1).Value = If(displayName, "")
            command.Parameters.Add("@key", SqlDbType.NVarChar, 128).Value = identity.RegistryKey
            command.Parameters.Add("@business", SqlDbType.UniqueIdentifier).Value = identity.BusinessId
            command.Parameters.Add("@association", SqlDbType.UniqueIdentifier).Value = identity.AssociationId
            command.Parameters.Add("@grouped", SqlDbType.Bit).Value = identity.GroupedRequired
            ' The Guid is boxed to Object so that both branches of If share one type under Option
            ' Strict.
            command.Parameters.Add("@prior", SqlDbType.UniqueIdentifier).Value = If(identity.AssociatedFromBusinessId.HasValue, CType(identity.AssociatedFromBusinessId.GetValueOrDefault(), Object), DBNull.Value)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Opens a dedicated connection and a serializable transaction, runs the action, and commits
    ''' only if the action returns. An exception skips Commit, and disposing the uncommitted
    ''' transaction rolls it back.
    ''' </summary>
    Private Shared Function InTransaction(Of T)(connectionString As String, action As Func(Of SqlConnection, SqlTransaction, T)) As T
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim value As T = action(connection, transaction)
                transaction.Commit()
                ' The result is handed back only after a successful commit.
                InTransaction = value
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs one batch on the caller's transaction and discards the affected-row count.
    ''' </summary>
    Private Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub ValidateKey(registryKey As String)
        If String.IsNullOrWhiteSpace(registryKey) OrElse registryKey.Length > 128 Then
            Throw New ArgumentException("A selected registry database key is required.")
        End If
    End Sub

    ''' <summary>
    ''' Builds the shared exception without throwing it; callers write Throw StaleAssociation(), so
    ''' every state reported this way gives the same message.
    ''' </summary>
    Private Shared Function StaleAssociation() As InvalidOperationException
        Return New InvalidOperationException("Company business association is stale, ambiguous, or invalid; select the company again.")
    End Function
End Class
