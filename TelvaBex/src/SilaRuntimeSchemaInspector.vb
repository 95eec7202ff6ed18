' Checks whether a table has a given column by querying INFORMATION_SCHEMA.COLUMNS, and keeps each
' answer in a shared, lock-guarded cache for ten minutes. The soft-delete helpers build on that
' check: when the column is present they take a predicate from SilaBusinessRules, and otherwise
' they fall back to the text "1 = 1", which the join helper recognizes and leaves out.
Imports System.Data.SqlClient

Public NotInheritable Class SilaRuntimeSchemaInspector
    Private Sub New()
    End Sub

    Private Class CachedColumnEntry
        Public Property Exists As Boolean
        Public Property CachedAt As DateTime
    End Class

    Private Shared ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' Keys are "table|column" after trimming and compare case-insensitively, so " Qaid " with
    ''' "del" shares an entry with "qaid" with "Del".
    ''' </summary>
    Private Shared ReadOnly _columnCache As New Dictionary(Of String, CachedColumnEntry)(StringComparer.OrdinalIgnoreCase)

    Public Shared Function HasDatabaseColumn(objectName As String, columnName As String) As Boolean
        Dim normalizedObjectName As String = (If(objectName, "")).Trim()
        Dim normalizedColumnName As String = (If(columnName, "")).Trim()
        If normalizedObjectName = "" OrElse normalizedColumnName = "" Then
            Return False
        End If

        Dim cacheKey As String = normalizedObjectName & "|" & normalizedColumnName
        SyncLock _syncRoot
            If _columnCache.ContainsKey(cacheKey) Then
                Dim cached = _columnCache(cacheKey)
                ' A stale entry is not removed here; the lookup below overwrites it.
                If cached IsNot Nothing AndAlso (DateTime.Now - cached.CachedAt).TotalMinutes <= 10 Then
                    Return cached.Exists
                End If
            End If
        End SyncLock

        ' The lock is released during the query, so two threads missing the same key may both
        ' query, and the later write wins.
        Dim exists As Boolean = False
        Dim connectionString As String = SilaSchemaCatalog.GetConnectionString()
        If connectionString <> "" Then
            Try
                Using cnn As New SqlConnection(connectionString)
                    cnn.Open()
                    ' Only the table and column names are matched, so a table with that name in
                    ' any schema counts.
                    Using cmd As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tableName AND COLUMN_NAME = @columnName", cnn)
                        cmd.Parameters.AddWithValue("@tableName", normalizedObjectName)
                        cmd.Parameters.AddWithValue("@columnName", normalizedColumnName)
                        exists = (cmd.ExecuteScalar() IsNot Nothing)
                    End Using
                End Using
            Catch
                ' A failure is not cached; it is passed to the caller. An empty connection string
                ' is cached as False for ten minutes.
                Throw
            End Try
        End If

        SyncLock _syncRoot
            _columnCache(cacheKey) = New CachedColumnEntry With {
                .Exists = exists,
                .CachedAt = DateTime.Now
            }
        End SyncLock

        Return exists
    End Function

    Public Shared Function BuildOptionalSoftDeletePredicate(objectName As String, aliasName As String, Optional columnName As String = "Del") As String
        ' A missing column, or a Nothing column name, yields "1 = 1" instead of a filter.
        If Not HasDatabaseColumn(objectName, columnName) Then Return "1 = 1"
        Return SilaBusinessRules.SoftDeletePredicate(aliasName, columnName)
    End Function

    Public Shared Function AppendOptionalSoftDeleteJoin(baseJoinClause As String, objectName As String, aliasName As String, Optional columnName As String = "Del") As String
        Dim normalizedJoin As String = (If(baseJoinClause, "")).TrimEnd()
        If normalizedJoin = "" Then Return ""

        Dim predicate As String = BuildOptionalSoftDeletePredicate(objectName, aliasName, columnName)
        ' When the column is absent, the trimmed join is returned unchanged; an empty join has
        ' already returned "" without any lookup.
        If predicate = "1 = 1" Then Return normalizedJoin
        Return normalizedJoin & " AND " & predicate
    End Function
End Class
