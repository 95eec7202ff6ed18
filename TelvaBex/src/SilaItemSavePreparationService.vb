' Shared helpers run database checks and code reservation before an item is saved. Each public
' method opens its own SqlConnection after RequireConnectionString rejects a blank string. The
' transactional methods use ReadCommitted, commit on success, and roll back before rethrowing any
' exception. PrepareAutomaticCode locks the chosen series row, then calls VelratoItemCodeService
' to reserve a code in the same transaction. ValidateItemSelection reads the category row through
' ReadRowState.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaItemSavePreparationService
''' <summary>
''' The private constructor blocks instantiation, since every member is Shared.
''' </summary>
Private Sub New()
End Sub
Public Shared Function PrepareAutomaticCode(ByVal seriesId As Long, ByVal connectionString As String) As String
' A non-positive series ID is rejected before any connection is opened.
If seriesId <= 0 Then
    Throw New ArgumentOutOfRangeException(NameOf(seriesId))
End If
Using connection = New SqlConnection(RequireConnectionString(connectionString))
    connection.Open()
    Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            ' UPDLOCK with HOLDLOCK keeps the matched series row locked until commit or rollback,
            ' so concurrent reservations on the same series wait for each other. Only an active,
            ' non-deleted series matches.
            Using command = New SqlCommand(
                    "SELECT TOP(1) 1 FROM dbo.TblItemCodeSeries WITH (UPDLOCK,HOLDLOCK) WHERE SeriesID=@SeriesID AND IsActive=1 AND Del=0",
                    connection,
                    transaction)
                command.Parameters.Add("@SeriesID", SqlDbType.BigInt).Value = seriesId
                Dim exists = command.ExecuteScalar()
                ' No row means the series is missing, inactive or deleted. The exception goes to
                ' the Catch block, which rolls back.
                If exists Is Nothing OrElse exists Is DBNull.Value Then
                    Throw New InvalidOperationException("ITEM_CODE_SERIES_MISSING_OR_INACTIVE")
                End If
            End Using
            ' The reservation uses the same connection and transaction, so its writes commit or
            ' roll back together with the lock taken above.
            Dim code = VelratoItemCodeService.ReserveNextCode(seriesId, connection, transaction)
            transaction.Commit()
            Return code
        Catch
            ' A SqlTransaction's Connection becomes Nothing once it has been committed or rolled
            ' back. This guard skips Rollback on a transaction that is already finished.
            If transaction.Connection IsNot Nothing Then transaction.Rollback()
            Throw
        End Try
    End Using
End Using
End Function
Public Shared Function ValidateManualCode(ByVal code As String, ByVal itemId As Long?, ByVal connectionString As String) As VelratoItemCodeValidationResult
Using connection = New SqlConnection(RequireConnectionString(connectionString))
    connection.Open()
    Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            ' Whatever the service writes or reads under this transaction is committed only if it
            ' returns without throwing.
            Dim result = VelratoItemCodeService.ValidateManualCode(code, connection, transaction, itemId)
            transaction.Commit()
            Return result
        Catch
            If transaction.Connection IsNot Nothing Then transaction.Rollback()
            Throw
        End Try
    End Using
End Using
End Function
Public Shared Function ResolveDefaultSeriesID(ByVal connectionString As String) As Long
Using connection = New SqlConnection(RequireConnectionString(connectionString))
    connection.Open()
    ' This query runs without a transaction. If several active defaults exist, ORDER BY picks the
    ' lowest ID: defaults 7 and 3 give 3.
    Using command = New SqlCommand(
            "SELECT TOP(1) SeriesID FROM dbo.TblItemCodeSeries WHERE IsDefault=1 AND IsActive=1 AND Del=0 ORDER BY SeriesID",
            connection)
        Dim value = command.ExecuteScalar()
        If value Is Nothing OrElse value Is DBNull.Value Then
            Throw New InvalidOperationException("ITEM_MASTER_DEFAULT_SERIES_MISSING_OR_INACTIVE")
        End If
        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Using
End Using
End Function
Public Shared Function ValidateItemSelection(ByVal categoryId As Long?, ByVal connectionString As String,
                                            Optional ByVal originalCategoryId As Long? = Nothing) As VelratoItemSelectionValidationResult
' A null or non-positive category counts as no selection and succeeds without touching the
' database.
If Not categoryId.HasValue OrElse categoryId.Value <= 0 Then Return VelratoItemSelectionValidationResult.Success()
Using connection = New SqlConnection(RequireConnectionString(connectionString))
    connection.Open()
    Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            Dim categoryState = ReadRowState(connection, transaction, "TblItemCategory", "CategoryID", categoryId.Value)
            Dim categoryMatchesOriginal = categoryState.Exists AndAlso SelectedMatchesOriginal(categoryId, originalCategoryId)
            Dim result As VelratoItemSelectionValidationResult
            ' AndAlso binds tighter than OrElse, so this reads: missing, or (inactive and not the
            ' original). For example, inactive category 5 with original 5 succeeds, but with
            ' original 4 it fails. A missing category always fails.
            If Not categoryState.Exists OrElse Not categoryState.IsActive AndAlso Not categoryMatchesOriginal Then
                result = VelratoItemSelectionValidationResult.Failure(
                    SilaItemSelectionValidationStatus.CategoryInactive,
                    "ITEM_CATEGORY_REQUIRED_OR_INACTIVE")
            Else
                result = VelratoItemSelectionValidationResult.Success()
            End If
            transaction.Commit()
            Return result
        Catch
            If transaction.Connection IsNot Nothing Then transaction.Rollback()
            Throw
        End Try
    End Using
End Using
End Function
Private Shared Function SelectedMatchesOriginal(ByVal selectedId As Long?,
                                               ByVal originalId As Long?) As Boolean
' Both IDs must have values, so a null original never matches.
Return selectedId.HasValue AndAlso originalId.HasValue AndAlso selectedId.Value = originalId.Value
End Function
Private Shared Function ReadRowState(ByVal connection As SqlConnection,
                                     ByVal transaction As SqlTransaction,
                                     ByVal tableName As String,
                                     ByVal idColumn As String,
                                     ByVal entityId As Long) As MasterRowState
' A non-positive ID is treated as missing without running a query.
If entityId <= 0 Then Return New MasterRowState(False, False)
' tableName and idColumn are concatenated into the SQL text rather than passed as parameters, so
' callers supply fixed identifiers. Only entityId is bound as a parameter.
Using command = New SqlCommand(
        "SELECT TOP(1) IsActive FROM dbo." & tableName & " WHERE " & idColumn & "=@ID AND Del=0",
        connection,
        transaction)
    command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityId
    Dim value = command.ExecuteScalar()
    ' Rows with Del other than 0 are filtered out, so a deleted row reports as nonexistent.
    If value Is Nothing OrElse value Is DBNull.Value Then Return New MasterRowState(False, False)
    Return New MasterRowState(True, Convert.ToBoolean(value, CultureInfo.InvariantCulture))
End Using
End Function
Private Shared Function RequireConnectionString(ByVal value As String) As String
If String.IsNullOrWhiteSpace(value) Then
    ' The reported parameter name is connectionString, which matches the public methods' argument
    ' name rather than this one's.
    Throw New ArgumentException("A SQL connection string is required.", "connectionString")
End If
Return value
End Function
''' <summary>
''' An immutable pair of flags: whether the row exists and, if it does, its IsActive value.
''' </summary>
Private NotInheritable Class MasterRowState
Public ReadOnly Exists As Boolean
Public ReadOnly IsActive As Boolean
Public Sub New(ByVal exists As Boolean, ByVal isActive As Boolean)
Me.Exists = exists : Me.IsActive = isActive
End Sub
End Class
End Class
