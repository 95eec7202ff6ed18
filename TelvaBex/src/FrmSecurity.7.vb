' Saves and deletes security groups stored as rows of dbo.TblSecurity. CollectSecurityValues
' builds a column-to-value map, keeping only columns that LoadSecurityColumns finds in the live
' schema. ExecuteSecurityInsert and ExecuteSecurityUpdate turn that map into parameterised
' statements on a connection and transaction the caller supplies, with bracket-quoted names bound
' in order as @p0, @p1, and so on. MarkSavedGroupMembersForSessionEnd uses the same transaction,
' so its flags commit or roll back together with the save. DeleteSecurityGroup opens its own
' serializable transaction and returns any failure as a message string instead of throwing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmSecurity
    Inherits XtraForm

    ''' <summary>
    ''' Flags every user whose primary GroupNo is the group, or who holds it as an extra role in
    ''' TblUserSecurityRole, and then re-reads inside the same transaction to confirm that no such
    ''' user is still active. The exception propagates to the code that owns the transaction.
    ''' </summary>
    Private Sub MarkSavedGroupMembersForSessionEnd(conn As SqlConnection, transaction As SqlTransaction, savedGroupNo As Long)
        ' A group number of zero or less skips all database work.
        If savedGroupNo <= 0 Then Return

        Dim remainingActiveSessions As Integer
        Using emergencyCmd As New SqlCommand("UPDATE TblUser SET EndSession=1 WHERE GroupNo=@group OR UserNo IN (SELECT UserNo FROM TblUserSecurityRole WHERE GroupNo=@group)", conn, transaction)
            emergencyCmd.Parameters.AddWithValue("@group", savedGroupNo)
            emergencyCmd.ExecuteNonQuery()
        End Using

        ' ISNULL(EndSession,0)=0 counts a NULL flag as a still-active session, so NULL rows also
        ' fail the check.
        Using verifyCmd As New SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUser WHERE (GroupNo=@group OR UserNo IN (SELECT UserNo FROM dbo.TblUserSecurityRole WHERE GroupNo=@group)) AND ISNULL(EndSession,0)=0) THEN 1 ELSE 0 END", conn, transaction)
            verifyCmd.Parameters.AddWithValue("@group", savedGroupNo)
            remainingActiveSessions = Convert.ToInt32(verifyCmd.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using

        If remainingActiveSessions <> 0 Then
            Throw New InvalidOperationException("تعذر تعليم جلسات أعضاء المجموعة المحفوظة للإبطال؛ لم يُحفظ شيء.")
        End If
    End Sub

    ''' <summary>
    ''' Tries each cache invalidation separately, so a failure in the first does not stop the
    ''' second. Failures are traced, not thrown, because the database outcome already stands.
    ''' Returns True only when both calls succeed.
    ''' </summary>
    Private Function PublishSavedGroup(savedGroupNo As Long) As Boolean
        Dim evaluatorInvalidated As Boolean = False
        Try
            SilaPermissionEvaluator.Invalidate()
            evaluatorInvalidated = True
        Catch ex As Exception
            Trace.WriteLine("Group save evaluator cache invalidation failed after commit (DB outcome stands): " & ex.ToString())
        End Try

        Dim scopeCacheCleared As Boolean = False
        Try
            VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
            scopeCacheCleared = True
        Catch ex As Exception
            Trace.WriteLine("Group save scope cache invalidation failed after commit (DB outcome stands): " & ex.ToString())
        End Try

        Return evaluatorInvalidated AndAlso scopeCacheCleared
    End Function

    ''' <summary>
    ''' Opens its own connection. The set ignores case, so later Contains lookups match a column
    ''' name whatever its casing.
    ''' </summary>
    Private Function LoadSecurityColumns() As HashSet(Of String)
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Using conn As New SqlConnection(OBJ.SQLconn.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME='TblSecurity'", conn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        columns.Add(reader.GetString(0))
                    End While
                End Using
            End Using
        End Using

        Return columns
    End Function

    ''' <summary>
    ''' Header fields are always added when their column exists. An unselected combo (SelectedIndex
    ''' -1) is stored as 0. The two Alkhasm fields are written on insert, and on update only when
    ''' PermissionScopeAllowed(ScopeHospital) is true.
    ''' </summary>
    Private Function CollectSecurityValues(isUpdate As Boolean, securityColumns As HashSet(Of String)) As Dictionary(Of String, Object)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        AddValueIfColumn(values, securityColumns, "GroupName", GroupName.Text.Trim())
        AddValueIfColumn(values, securityColumns, "CurrAlkhasmNisba", TempAlkhasmNisba.Text.Trim())
        AddValueIfColumn(values, securityColumns, "UserSarType", If(UserSarType.SelectedIndex < 0, 0, UserSarType.SelectedIndex))

        If Not isUpdate OrElse PermissionScopeAllowed(ScopeHospital) Then
            AddValueIfColumn(values, securityColumns, "AlkhasmType", If(AlkhasmType.SelectedIndex < 0, 0, AlkhasmType.SelectedIndex))
            AddValueIfColumn(values, securityColumns, "AlkhasmNisba", AlkhasmNisba.Text.Trim())
        End If

        ' Legacy mode maps every tree row to a column. Rows that resolve to an empty name are
        ' skipped, and a later row that resolves to the same column overwrites the earlier one.
        If PermissionTreeData IsNot Nothing AndAlso Not PermissionTreeV2Mode Then
            For Each row As DataRow In PermissionTreeData.Rows
                Dim fieldName = row("FieldName").ToString()
                Dim columnName = ResolveSecurityColumnName(fieldName, securityColumns)
                If columnName <> String.Empty Then
                    values(columnName) = If(PermissionValueToBool(row("Allowed")), 1, 0)
                End If
            Next
        End If

        ' In V2 mode only rows with a non-blank FieldName and an empty "Access" key feed
        ' TblSecurity columns. Other V2 rows are not written by this method.
        If PermissionTreeData IsNot Nothing AndAlso PermissionTreeV2Mode Then
            For Each row As DataRow In PermissionTreeData.Rows
                Dim fieldName = Convert.ToString(row("FieldName")).Trim()
                If fieldName <> String.Empty AndAlso PermissionV2Key(row, "Access") = String.Empty Then
                    Dim columnName = ResolveSecurityColumnName(fieldName, securityColumns)
                    If columnName <> String.Empty Then
                        values(columnName) = If(PermissionValueToBool(row("Allowed")), 1, 0)
                    End If
                End If
            Next
        End If

        ' For a legacy-mode insert, each known permission column that the tree did not set
        ' defaults to 1. Example: if the tree set X=0 and left Y out, X stays 0 and Y becomes 1.
        If Not isUpdate AndAlso Not PermissionTreeV2Mode Then
            For Each fieldName In KnownPermissionFieldNames
                Dim columnName = ResolveSecurityColumnName(fieldName, securityColumns)
                If columnName <> String.Empty AndAlso Not values.ContainsKey(columnName) Then
                    values(columnName) = 1
                End If
            Next
        End If

        Return values
    End Function

    ''' <summary>
    ''' A name missing from the schema is dropped silently, and Nothing is stored as DBNull.
    ''' </summary>
    Private Sub AddValueIfColumn(values As Dictionary(Of String, Object), columns As HashSet(Of String), columnName As String, value As Object)
        If Not columns.Contains(columnName) Then Return
        values(columnName) = If(value, DBNull.Value)
    End Sub

    Private Function ExecuteSecurityInsert(conn As SqlConnection, transaction As SqlTransaction, values As Dictionary(Of String, Object)) As Long
        Dim columns = (From name In values.Keys Where Not String.Equals(name, "GroupNo", StringComparison.OrdinalIgnoreCase)).ToList()

        Dim sql = "DECLARE @silaRoleIds TABLE(ID bigint); " &
            "INSERT INTO dbo.TblSecurity (" & String.Join(",", columns.Select(Function(name) QuoteSqlName(name))) & ") OUTPUT INSERTED.GroupNo INTO @silaRoleIds(ID) VALUES (" & String.Join(",", Enumerable.Range(0, columns.Count).Select(Function(i) "@p" & i)) & "); " &
            "SELECT ID AS __SilaRoleInsertedID FROM @silaRoleIds"

        Using cmd As New SqlCommand(sql, conn, transaction)
            AddCommandParameters(cmd, columns, values)
            Dim newGroupNo As Long = 0
            Dim insertedIdCount As Integer = 0
            Using reader = cmd.ExecuteReader()
                Do
                    ' Worked out once per result set. Only a set with exactly one column named by
                    ' the marker alias and typed Long (bigint) is counted, and rows from any other
                    ' result set are read and ignored.
                    Dim isInsertedIdSchema = reader.FieldCount = 1 AndAlso String.Equals(reader.GetName(0), "__SilaRoleInsertedID", StringComparison.Ordinal) AndAlso reader.GetFieldType(0) Is GetType(Long)
                    While reader.Read()
                        If isInsertedIdSchema Then
                            If reader.IsDBNull(0) Then Throw New DBConcurrencyException("تعذر تحديد هوية الدور المحفوظ.")
                            insertedIdCount += 1
                            newGroupNo = reader.GetInt64(0)
                        End If
                    End While
                Loop While reader.NextResult()
            End Using
            ' Zero or several ids, or a non-positive one, fail the save rather than guessing which
            ' row was inserted.
            If insertedIdCount <> 1 OrElse newGroupNo <= 0 Then Throw New DBConcurrencyException("تعذر تحديد هوية دور واحد محفوظ؛ لم يُحفظ شيء.")
            Return newGroupNo
        End Using
    End Function

    Private Sub ExecuteSecurityUpdate(conn As SqlConnection, transaction As SqlTransaction, values As Dictionary(Of String, Object))
        Dim columns = (From name In values.Keys Where Not String.Equals(name, "GroupNo", StringComparison.OrdinalIgnoreCase)).ToList()
        ' The index i in Select matches the @p index that AddCommandParameters assigns, because
        ' both walk the same list in the same order. The target row comes from the GroupNo text
        ' box, and the number of affected rows is not checked.
        Dim sql As String = "UPDATE TblSecurity SET " & String.Join(",", columns.Select(Function(name, i) QuoteSqlName(name) & "=@p" & i)) & " WHERE GroupNo=@GroupNo"
        Using cmd As New SqlCommand(sql, conn, transaction)
            AddCommandParameters(cmd, columns, values)
            cmd.Parameters.AddWithValue("@GroupNo", OBJ.ToDec(GroupNo.Text, Nothing))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub AddCommandParameters(cmd As SqlCommand, keys As List(Of String), values As Dictionary(Of String, Object))
        For i = 0 To keys.Count - 1
            cmd.Parameters.AddWithValue("@p" & i, If(values(keys(i)), DBNull.Value))
        Next
    End Sub

    ''' <summary>
    ''' Example: a]b becomes [a]]b].
    ''' </summary>
    Private Function QuoteSqlName(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Matches the GroupNo text box or the trimmed name. TOP(1) has no ORDER BY, so if the two
    ''' match different rows, either row may be returned. Returns 0 when nothing matches.
    ''' </summary>
    Private Function GetExistingSecurityGroupNo() As Long
        Using conn As New SqlConnection(OBJ.SQLconn.ConnectionString)
            conn.Open()
            Using cmd As New SqlCommand("SELECT TOP(1) GroupNo FROM TblSecurity WHERE GroupNo=@GroupNo OR GroupName=@GroupName", conn)
                cmd.Parameters.AddWithValue("@GroupNo", OBJ.ToDec(GroupNo.Text, Nothing))
                cmd.Parameters.AddWithValue("@GroupName", GroupName.Text.Trim())
                Dim value = cmd.ExecuteScalar()
                If value Is Nothing OrElse IsDBNull(value) Then Return 0
                Return CType(OBJ.ToDec(value, Nothing), Long)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns an empty string on success or when the number is zero or less, and otherwise the
    ''' exception message.
    ''' </summary>
    Private Function DeleteSecurityGroup(groupNoValue As Long) As String
        If groupNoValue <= 0 Then Return String.Empty
        Try
            Using conn As New SqlConnection(OBJ.SQLconn.ConnectionString)
                conn.Open()
                ' The edit stamp is asserted first. UPDLOCK,HOLDLOCK under Serializable keep the
                ' matching user and membership rows locked until commit, so no user can be
                ' attached between the check and the deletes.
                Using transaction = conn.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.AssertRoleEditStamp(conn, transaction, groupNoValue, PermissionNativeRoleStamp)
                    Using checkCmd As New SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUser WITH(UPDLOCK,HOLDLOCK) WHERE GroupNo=@group) OR EXISTS(SELECT 1 FROM dbo.TblUserSecurityRole m WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblUser u WITH(UPDLOCK,HOLDLOCK) ON u.UserNo=m.UserNo WHERE m.GroupNo=@group) THEN 1 ELSE 0 END", conn, transaction)
                        checkCmd.Parameters.AddWithValue("@group", groupNoValue)
                        If Convert.ToInt32(checkCmd.ExecuteScalar()) <> 0 Then
                            Throw New InvalidOperationException("لا يمكن حذف المجموعة لوجود مستخدمين مرتبطين بها، أساسيين أو إضافيين.")
                        End If
                    End Using

                    ' Optional tables are cleared only if OBJECT_ID finds them. Data-scope rows
                    ' whose lowercased ResourceKey starts with "__sila_perm_meta/" are kept, and
                    ' [_] makes the underscore a literal in LIKE instead of a wildcard.
                    Dim sql = "DELETE FROM TblSecurity WHERE GroupNo=@group; DELETE FROM TblGroupAndSheet WHERE GroupNo=@group; " &
                        "IF OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NOT NULL DELETE FROM dbo.TblSecurityPermission WHERE GroupNo=@group; " &
                        "IF OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NOT NULL DELETE FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group AND LOWER(ResourceKey) NOT LIKE N'[_][_]sila[_]perm[_]meta/%'; " &
                        "DELETE FROM dbo.TblUserSecurityRole WHERE GroupNo=@group; " &
                        "IF OBJECT_ID(N'dbo.TblWorkspaceGroupShortcut',N'U') IS NOT NULL DELETE FROM dbo.TblWorkspaceGroupShortcut WHERE GroupNo=@group; " &
                        "IF OBJECT_ID(N'dbo.TblWorkspaceGroupHomeSection',N'U') IS NOT NULL DELETE FROM dbo.TblWorkspaceGroupHomeSection WHERE GroupNo=@group;"
                    Using cmd As New SqlCommand(sql, conn, transaction)
                        cmd.Parameters.AddWithValue("@group", groupNoValue)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' Runs inside the transaction, so the generation change commits or rolls back
                    ' together with the deletes.
                    SilaPermissionPriorPolicyStore.AdvanceGeneration(conn, transaction)
                    transaction.Commit()
                End Using
            End Using
            ' Caches are cleared only after commit. If these calls throw, the message is returned
            ' even though the delete has already committed.
            SilaPermissionEvaluator.Invalidate()
            VelratoReadOnlyDataLoader.ClearSessionCache()
            Return String.Empty
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Clears both caches and then reloads the logged-in user's joined group and user row. A User
    ''' value of 0 skips the reload.
    ''' </summary>
    Private Sub RefreshCurrentUserSecurity(savedGroupNo As Long)
        SilaPermissionEvaluator.Invalidate()
        VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
        If Not OBJ.ToDec(User, Nothing) = 0 Then
            UserDt = OBJ.GetDataTable("SELECT * FROM TblSecurity a JOIN TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=" & CLng(OBJ.ToDec(User, Nothing)))
            If UserDt.Rows.Count > 0 Then
                For i = 0 To UserDt.Rows.Count - 1
                    For j = 0 To UserDt.Columns.Count - 1
                        ' Every DBNull cell becomes 0, so code that reads UserDr gets a value
                        ' instead of DBNull. Only the first row is used afterwards.
                        If IsDBNull(UserDt.Rows(i)(j)) Then UserDt.Rows(i)(j) = 0
                    Next
                Next
                UserDr = UserDt.Rows(0)
                SilaLegacyPermissionProjection.Apply(UserDr, CLng(OBJ.ToDec(User, Nothing)))
            Else
                XtraMessageBox.Show("بيانات المستخدم غير موجودة بالصورة السليمة، الرجاء الدخول للنظام مرة أخري", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only for a non-null definition whose BackfillVersion is one of the two listed values
    ''' while the order workflow setting is disabled.
    ''' </summary>
    Private Shared Function OrderWorkflowActionHidden(definition As VelratoPermissionDefinition) As Boolean
        Return definition IsNot Nothing AndAlso (definition.BackfillVersion = 1050 OrElse definition.BackfillVersion = 1055) AndAlso Not VelratoOrderWorkflowSettings.IsEnabled(Nothing)
    End Function

    Private Function SetupSecurityPermissionTreeV2() As Boolean
        ' A non-empty result from the schema check stops setup and returns False without building
        ' the tree.
        If SilaPermissionV2SchemaService.EnsureSchemaForSession(Nothing) <> String.Empty Then Return False
        BuildSecurityPermissionTreeV2()
        Return True
    End Function

End Class
