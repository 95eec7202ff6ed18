' Builds SQL text and runs it through the shared OBJ connection. Values are inlined as quoted
' literals: single quotes are doubled, and dates and times use invariant formats. Table and column
' existence checks query INFORMATION_SCHEMA in the dbo schema. ColumnExists keeps positive answers
' in a lock-guarded cache that lives for the whole process. SoftDelete combines these helpers: it
' checks the table, stamps the current user, date and time, and runs the update through Exec.
Option Explicit On

Imports System.Data.SqlClient

Module MedicalClinicalSql
    Private ReadOnly ColumnAnswerLock As New Object
    ''' <summary>
    ''' Keyed by connection string plus "table.column", compared ignoring case. Only True results
    ''' are ever stored, so a column that is missing is queried again on each call and is found once
    ''' it is added.
    ''' </summary>
    Private ReadOnly ColumnAnswerCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Public Function ConnectionString() As String
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
            Return OBJ.SQLconn.ConnectionString
        End If

        Return ""
    End Function

    Public Function SafeSql(ByVal value As String) As String
        If value Is Nothing Then Return ""
        ' Doubling quotes keeps the value inside a '...' literal, so O'Neil becomes O''Neil.
        Return value.Replace("'", "''")
    End Function

    Public Function NowDateSql() As String
        Return Now.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function NowTimeSql() As String
        Return Now.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function UserNo() As Long
        Try
            ' Any failure converting User, including a null OBJ, yields 0 instead of an exception.
            Return CLng(OBJ.ToDec(User, Nothing))
        Catch
            Return 0
        End Try
    End Function

    Public Function GetDataTable(ByVal sql As String) As DataTable
        Return OBJ.GetDataTable(sql)
    End Function

    Public Function GetLong(ByVal sql As String, ByVal fieldName As String) As Long
        Return CLng(OBJ.ToDec(OBJ.GetValue(sql, fieldName), Nothing))
    End Function

    Public Function ExecScalarLong(ByVal sql As String) As Long
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then
            Throw New Exception("قاعدة بيانات النظام غير متاحة.")
        End If

        ' The connection is opened only when it is closed, and the Finally block closes it only in
        ' that case, so a connection the caller left open stays open.
        Dim wasClosed As Boolean = False
        If OBJ.SQLconn.State = ConnectionState.Closed Then
            OBJ.SQLconn.Open()
            wasClosed = True
        End If

        Try
            Using command As New SqlCommand(sql, OBJ.SQLconn)
                Dim value = command.ExecuteScalar()
                Return CLng(OBJ.ToDec(value, Nothing))
            End Using
        Finally
            If wasClosed AndAlso OBJ.SQLconn.State <> ConnectionState.Closed Then
                OBJ.SQLconn.Close()
            End If
        End Try
    End Function

    Public Function TableExists(ByVal tableName As String) As Boolean
        Return OBJ.CheckRecordExsist("SELECT 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME=N'" & SafeSql(tableName) & "'")
    End Function

    Public Function ColumnExists(ByVal tableName As String, ByVal columnName As String) As Boolean
        Dim connectionKey As String = ""
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
            connectionKey = (OBJ.SQLconn.ConnectionString & "").Trim
        End If
        ' Including the connection string keeps answers from different databases apart. Names are
        ' trimmed, so " Visits " and "Visits" share one entry.
        connectionKey = connectionKey & "|" & tableName.Trim & "." & columnName.Trim

        ' The lock covers only the lookup and the store, not the query, so two threads may both
        ' query the same pair; both get the same answer.
        SyncLock ColumnAnswerLock
            Dim cachedResult As Boolean
            If ColumnAnswerCache.TryGetValue(connectionKey, cachedResult) Then
                Return cachedResult
            End If
        End SyncLock

        Dim query = "SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME=N'" & SafeSql(tableName) & "' AND COLUMN_NAME=N'" & SafeSql(columnName) & "'"
        Dim result = OBJ.CheckRecordExsist(query)

        If result Then
            SyncLock ColumnAnswerLock
                ColumnAnswerCache(connectionKey) = True
            End SyncLock
        End If

        Return result
    End Function

    Public Function ValueSql(ByVal value As Object, Optional ByVal nullWhenEmpty As Boolean = True) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return "NULL"
        End If

        Dim textValue As String = value.ToString().Trim()
        ' The text is trimmed first. With nullWhenEmpty False, blank text becomes N'' instead of
        ' NULL.
        If nullWhenEmpty AndAlso textValue = "" Then
            Return "NULL"
        End If

        Return "N'" & SafeSql(textValue) & "'"
    End Function

    ''' <summary>
    ''' A date held as text, as a quoted yyyy-MM-dd literal; empty or unreadable text gives NULL.
    ''' </summary>
    Public Function DateSqlOrNull(ByVal value As Object) As String
        Dim s As String = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString().Trim())
        If s = "" Then Return "NULL"
        Dim d As Date
        ' The exact yyyy-MM-dd form is tried first, then a culture-dependent parse. Either way the
        ' output is normalised back to yyyy-MM-dd.
        If Date.TryParseExact(s, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, d) OrElse Date.TryParse(s, d) Then Return "'" & d.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & "'"
        Return "NULL"
    End Function

    Public Sub Exec(ByVal sql As String)
        Dim result = OBJ.SqlCommand(sql, False)
        ' OBJ.SqlCommand reports failure as non-blank text, and that text is raised as the
        ' exception message.
        If result.Trim() <> "" Then
            Throw New Exception(result)
        End If
    End Sub

    Public Sub SoftDelete(ByVal tableName As String, ByVal whereClause As String)
        ' A missing table makes the call a no-op rather than an error.
        If Not TableExists(tableName) Then Exit Sub

        ' whereClause is appended after AND, so it must be a complete condition. Rows whose Del is
        ' already 1 keep their original delete stamp.
        Exec("UPDATE " & tableName & " SET Del=1, DeleteUser=" & UserNo() & ", DeleteDate='" & NowDateSql() & "', DeleteTime='" & NowTimeSql() & "' WHERE ISNULL(Del,0)<>1 AND " & whereClause)
    End Sub
End Module
