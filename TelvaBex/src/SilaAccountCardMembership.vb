' Checks whether the company database has both the TblTree.CardParentOverrideID column and the
' ViewAccountCardMembership view, and builds SQL that reads an account's parent from the override
' column when it is set, otherwise from TreeParentID. Each check counts how many of the two
' objects exist: 2 means upgraded, 0 means not, and 1 throws. The connection-string overloads go
' through Snapshot, a per-connection-string cache that lasts 60 seconds and is emptied by
' Invalidate. ParentID and ListPredicate use the uncached connection overload to choose their SQL.
Imports System.Data.SqlClient

Friend NotInheritable Class SilaAccountCardMembership

    Private Sub New()
    End Sub

    ''' <summary>
    ''' One schema check result; At is the UTC time used to expire it.
    ''' </summary>
    Private NotInheritable Class CapabilitySnapshot
        Friend Available As Boolean
        Friend HasOverrides As Boolean
        Friend At As Date
    End Class

    Private Const CacheSeconds As Integer = 60
    Private Shared ReadOnly CacheGate As New Object()
    ''' <summary>
    ''' Ordinal keys mean connection strings that differ only in case or key order get separate
    ''' entries.
    ''' </summary>
    Private Shared ReadOnly Cache As New Dictionary(Of String, CapabilitySnapshot)(StringComparer.Ordinal)

    ''' <summary>
    ''' Forces the next Snapshot call for every connection string to query the database again.
    ''' </summary>
    Friend Shared Sub Invalidate()
        SyncLock CacheGate
            Cache.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Results are cached per exact connection string for CacheSeconds. The lock is not held
    ''' during the database query, so concurrent callers may each query, and the last one to
    ''' finish overwrites the cache entry.
    ''' </summary>
    Private Shared Function Snapshot(ByVal connectionString As String) As CapabilitySnapshot
        SyncLock CacheGate
            Dim cached As CapabilitySnapshot = Nothing
            ' An entry checked at 10:00:00 is reused until just before 10:01:00, then replaced by
            ' a new query.
            If Cache.TryGetValue(connectionString, cached) AndAlso
                (DateTime.UtcNow - cached.At).TotalSeconds < CacheSeconds Then
                Return cached
            End If
        End SyncLock

        ' At is set before the query runs, so the query's duration counts toward the entry's age.
        Dim result = New CapabilitySnapshot With {.At = DateTime.UtcNow}
        Dim state As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' @a is 0 to 2. The override column is read through sp_executesql only when @a is 2,
            ' because a direct reference fails when the column is missing. @o becomes 1 if any row
            ' has an override.
            Using command As New SqlCommand(
                "DECLARE @a int=CASE WHEN COL_LENGTH(N'dbo.TblTree',N'CardParentOverrideID') IS NULL THEN 0 ELSE 1 END + CASE WHEN OBJECT_ID(N'dbo.ViewAccountCardMembership',N'V') IS NULL THEN 0 ELSE 1 END; " &
                "DECLARE @o bit=0; IF @a=2 EXEC sys.sp_executesql N'IF EXISTS(SELECT 1 FROM dbo.TblTree WHERE CardParentOverrideID IS NOT NULL) SET @o=1',N'@o bit OUTPUT',@o OUTPUT; " &
                "SELECT @a,CONVERT(int,@o)", connection)
                Using reader = command.ExecuteReader()
                    ' The batch always returns exactly one row.
                    reader.Read()
                    state = reader.GetInt32(0)
                    result.HasOverrides = reader.GetInt32(1) = 1
                End Using
            End Using
        End Using

        ' A count of 1 means only one of the column and the view exists. This throws and is
        ' not cached, so every call re-checks until both exist.
        If state = 1 Then
            Throw New InvalidOperationException("تحديث روابط بطاقات الحسابات غير مكتمل. أعد تحديث قاعدة الشركة.")
        End If
        ' When state is 0, @o stays 0, so Available and HasOverrides are both False.
        result.Available = state = 2

        SyncLock CacheGate
            Cache(connectionString) = result
        End SyncLock
        Return result
    End Function

    Friend Shared Function IsAvailable(ByVal connectionString As String) As Boolean
        Return Snapshot(connectionString).Available
    End Function

    Friend Shared Function UsesMembershipView(ByVal connectionString As String) As Boolean
        Dim state = Snapshot(connectionString)
        ' Also requires at least one row to have had an override when the check ran.
        Return state.Available AndAlso state.HasOverrides
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction and bypasses the cache, so it sees uncommitted
    ''' schema changes.
    ''' </summary>
    Friend Shared Function IsAvailable(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As Boolean
        Using command As New SqlCommand(
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblTree',N'CardParentOverrideID') IS NULL THEN 0 ELSE 1 END + " &
            "CASE WHEN OBJECT_ID(N'dbo.ViewAccountCardMembership',N'V') IS NULL THEN 0 ELSE 1 END",
            connection, transaction)
            ' Any count other than 0 or 2, in practice 1, throws.
            Select Case CInt(command.ExecuteScalar())
                Case 0 : Return False
                Case 2 : Return True
                Case Else : Throw New InvalidOperationException("تحديث روابط بطاقات الحسابات غير مكتمل. أعد تحديث قاعدة الشركة.")
            End Select
        End Using
    End Function

    ''' <summary>
    ''' aliasName is concatenated into the SQL. For example, "t" gives
    ''' COALESCE(t.CardParentOverrideID,t.TreeParentID).
    ''' </summary>
    Friend Shared Function ParentExpression(ByVal upgraded As Boolean, ByVal aliasName As String) As String
        ' When upgraded is False, "t" gives t.TreeParentID.
        Dim original = aliasName & ".TreeParentID"
        Return If(upgraded, "COALESCE(" & aliasName & ".CardParentOverrideID," & original & ")", original)
    End Function

    Friend Shared Function ParentID(ByVal connectionString As String, ByVal accountID As Long) As Long
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Passing Nothing checks the schema on every call with no transaction, and a count of
            ' 1 throws here.
            Dim expression = ParentExpression(IsAvailable(connection, Nothing), "t")
            Using command As New SqlCommand("SELECT " & expression & " FROM dbo.TblTree t WHERE t.TreeID=@id", connection)
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = accountID
                Dim value = command.ExecuteScalar()
                ' Returns 0 when the account row is missing or its parent is NULL.
                Return If(value Is Nothing OrElse IsDBNull(value), 0L, CLng(value))
            End Using
        End Using
    End Function

    Friend Shared Function ListPredicate(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction,
                                         ByVal chartType As Integer) As String
        If IsAvailable(connection, transaction) Then
            Return If(chartType = 2,
                "EXISTS(SELECT 1 FROM dbo.ViewAccountCardMembership m WHERE m.TreeID=t.TreeID AND m.CardThirdLevelID=@parentID)",
                "COALESCE(t.CardParentOverrideID,t.TreeParentID)=@parentID")
        End If
        ' Pre-upgrade fallback: ViewTree's TreeID_3 column for chart type 2, and the raw
        ' TreeParentID otherwise.
        Return If(chartType = 2,
            "EXISTS(SELECT 1 FROM dbo.ViewTree v WHERE v.TreeID=t.TreeID AND v.TreeID_3=@parentID)",
            "t.TreeParentID=@parentID")
    End Function

End Class
