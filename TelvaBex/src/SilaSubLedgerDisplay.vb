''' <summary>
''' Chooses the parent-account caption and SQL label depending on whether sub-ledger settings for
''' the current connection are both schema-ready and enabled. IsEnabledCached memoises that check
''' per connection string for 30 seconds, and ParentCaption and ParentNameSql switch between legacy
''' and control-account forms on its result. ResetCache expires the memo so the next call reloads
''' settings.
''' </summary>
Public NotInheritable Class SilaSubLedgerDisplay

    Public Const LegacyParentCaption As String = "الحساب الرئيسي"
    Public Const ControlParentCaption As String = "الحساب الإجمالي"

#Region "Cached readiness"

    Private Shared _cacheEnabled As Boolean
    Private Shared ReadOnly CacheLock As New Object()
    Private Shared _cacheKey As String = ""
    Private Shared _cacheUntil As DateTime = DateTime.MinValue

    Private Sub New()
    End Sub

    Public Shared Function IsEnabledCached() As Boolean
        Try
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
            ' Keying on the connection string makes a database switch miss the cache even before
            ' expiry.
            Dim key As String = OBJ.SQLconn.ConnectionString

            SyncLock CacheLock
                If String.Equals(key, _cacheKey, StringComparison.Ordinal) AndAlso
                   DateTime.UtcNow < _cacheUntil Then Return _cacheEnabled
            End SyncLock

            ' Settings load outside the lock, so concurrent misses may each load; the last
            ' writer's value wins.
            Dim s As SilaSubLedgerCompanySettings = SilaSubLedgerSettings.Load(key)
            Dim effective As Boolean = (s.SchemaReady AndAlso s.Enabled)

            SyncLock CacheLock
                _cacheKey = key
                _cacheEnabled = effective
                _cacheUntil = DateTime.UtcNow.AddSeconds(30)
            End SyncLock

            Return effective
        Catch
            ' Any failure reports disabled, giving legacy captions, and is not cached.
            Return False
        End Try
    End Function

    Public Shared Sub ResetCache()
        SyncLock CacheLock
            _cacheUntil = DateTime.MinValue
        End SyncLock
        VelratoSubLedgerPickPolicy.ForgetResolved()
    End Sub

#End Region

    ' The active parent caption.
    Public Shared Function ParentCaption() As String
        If Not IsEnabledCached() Then Return LegacyParentCaption
        Return ControlParentCaption
    End Function

    ' Yields NULL when the tree has no control-account ancestor.
    Public Shared Function ControlAncestorNameSql(treeIdSql As String) As String
        ' Among the ten ancestor columns, the control ancestor with the highest TreeLevel wins;
        ' treeIdSql is spliced in as raw SQL text.
        Return "(SELECT TOP(1) ct.TreeNum+'-'+ct.TreeName" &
               " FROM ViewTree cv" &
               " JOIN TblSubLedgerControl sc ON ISNULL(sc.Del,0)=0" &
               " AND sc.TreeID IN (cv.TreeID_1,cv.TreeID_2,cv.TreeID_3,cv.TreeID_4,cv.TreeID_5," &
               "cv.TreeID_6,cv.TreeID_7,cv.TreeID_8,cv.TreeID_9,cv.TreeID_10)" &
               " JOIN TblTree ct ON ct.TreeID=sc.TreeID" &
               " WHERE cv.TreeID=" & treeIdSql &
               " ORDER BY ISNULL(ct.TreeLevel,0) DESC)"
    End Function

    ' Preferred label for a row parented on treeIdSql
    Public Shared Function ParentNameSql(treeIdSql As String, legacySql As String) As String
        If Not IsEnabledCached() Then Return legacySql
        ' Rows with no control ancestor yield NULL, so COALESCE falls back to legacySql.
        Return "COALESCE(" & ControlAncestorNameSql(treeIdSql) & "," & legacySql & ")"
    End Function

End Class
