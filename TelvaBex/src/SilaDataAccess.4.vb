' Saves or deletes a user in dbo.TblUser inside one serializable transaction, and builds checked
' insert commands for invoice line rows. For a save, ExecutePermissionUserWrite reads the table's
' column schema and turns it into a typed row with CreateLegacyInsertTable. It fills that row from
' the stored user and then from the form controls, and checks identity, role stamps and name
' uniqueness. It then inserts through CreateLegacyInsertCommand or builds a parameterised UPDATE.
' VerifyPermissionUserControlValues re-reads the row before the audit insert and the commit, and
' permission caches are invalidated once a commit happened or may have happened. The invoice
' helpers check the target invoice first, and the entry methods hand request snapshots and open
' sessions on to other code.
Imports Tesseract
Imports System.Globalization
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO.Ports
Imports System.Management
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports DevExpress.PivotGrid.OLAP.Mdx
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraCharts.Native
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.Json
Imports EloamDllDemo
Imports DevExpress.XtraSpreadsheet.Commands
Imports ExcelDataReader
Imports System.Web.UI

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary
Private Function ExecutePermissionUserWrite(container As System.Windows.Forms.Control, company As SilaPermissionCompanyEditStamp, expected As SilaPermissionUserEditStamp, primaryRole As SilaPermissionRoleEditStamp, actorUserNo As Long, deleteUser As Boolean) As SilaPermissionUserWriteResult
        ' For a new user UserNo starts at 0 and is replaced by the generated identity after the
        ' insert; the uniqueness query at 82 uses this value.
        Dim result As New SilaPermissionUserWriteResult With {.UserNo = If(expected Is Nothing, 0, expected.UserNo)}
        Dim mutationAttempted = False
        Try
            ' Runs before the connection is opened, so a refusal here throws before any database
            ' work.
            SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
            ' A delete needs no container because it reads no form values; a save takes every
            ' column value from the controls, so it needs one.
            If actorUserNo < 0 OrElse (Not deleteUser AndAlso container Is Nothing) Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_INPUT_REQUIRED")
            Using connection As New SqlConnection(SQLconn.ConnectionString)
                connection.Open()
                ' Serializable isolation keeps the locks taken by the reads below (stamps, the
                ' user row, the name check) until Commit or rollback. Disposing without Commit
                ' rolls everything back.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' The company stamp is checked in this transaction before either branch, so
                    ' both delete and save fail early if it no longer matches.
                    SilaPermissionPriorPolicyStore.AssertCompanyEditStamp(connection, transaction, company)
                    If deleteUser Then
                        SilaPermissionPriorPolicyStore.DeleteUserNative(connection, transaction, expected, actorUserNo)
                    Else
                        Dim userSchemaRows As DataTable
                        ' TOP(0) with SchemaOnly and KeyInfo returns only column metadata
                        ' (ColumnName, DataType, ProviderType, IsIdentity, IsReadOnly and so on).
                        ' Later steps use it for the typed row, the insert column list and the
                        ' UPDATE parameter types.
                        Using command As New SqlCommand("SELECT TOP(0) * FROM dbo.TblUser", connection, transaction), reader = command.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                            userSchemaRows = reader.GetSchemaTable()
                        End Using
                        Using userSchemaRows
                            ' The row from NewRow stays detached; it only holds values in schema
                            ' column order and is never added to the table.
                            Using userInsert = CreateLegacyInsertTable(userSchemaRows)
                                Dim intendedUser = userInsert.NewRow()
                                Dim previousUserName = String.Empty
                                If expected IsNot Nothing Then
                                    ' Copies the stored row into the intended row first, so
                                    ' columns that no form control sets keep their current values
                                    ' when they are written back.
                                    Using command As New SqlCommand("SELECT * FROM dbo.TblUser WHERE UserNo=@user", connection, transaction)
                                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                                        Using adapter As New SqlDataAdapter(command), table As New DataTable()
                                            adapter.Fill(table)
                                            If table.Rows.Count <> 1 Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_NOT_FOUND")
                                            For Each column As DataColumn In userInsert.Columns
                                                intendedUser(column.ColumnName) = table.Rows(0)(column.ColumnName)
                                            Next
                                            previousUserName = Convert.ToString(intendedUser("UserName"), CultureInfo.InvariantCulture)
                                        End Using
                                    End Using
                                End If
                                ApplyLegacyControlValues(intendedUser, container, Nothing)
                                ' Convert.ToString turns DBNull into an empty string, so a missing
                                ' name fails the check below. The trimmed name is only used for
                                ' checks; the row keeps the control's value.
                                Dim userName = Convert.ToString(intendedUser("UserName"), CultureInfo.CurrentCulture).Trim
                                If userName = String.Empty OrElse IsDBNull(intendedUser("UserPassword")) OrElse Convert.ToString(intendedUser("UserPassword"), CultureInfo.CurrentCulture).Trim = String.Empty Then
                                    Throw New InvalidOperationException("PERMISSION_PRIOR_CREDENTIALS_REQUIRED")
                                End If
                                ' A null GroupNo is read as 0, which means no role is selected, so
                                ' the role-stamp branch below is skipped for a new user.
                                Dim selectedGroupNo = If(IsDBNull(intendedUser("GroupNo")), 0L, Convert.ToInt64(intendedUser("GroupNo"), CultureInfo.InvariantCulture))
                                Dim profile As SilaPermissionUserWriteContext = Nothing
                                If expected IsNot Nothing Then
                                    ' The edited row must still carry the expected UserNo and
                                    ' instance GUID after the controls are applied; a control that
                                    ' changed either one aborts the save.
                                    If IsDBNull(intendedUser("UserNo")) OrElse Convert.ToInt64(intendedUser("UserNo"), CultureInfo.InvariantCulture) <> expected.UserNo OrElse IsDBNull(intendedUser("PermissionInstanceID")) OrElse CType(intendedUser("PermissionInstanceID"), Guid) <> expected.UserInstance Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_INPUT_IDENTITY")
                                    ' BeginUserProfileEdit runs before any write, and its context
                                    ' is completed at 123 after the UPDATE; the two calls bracket
                                    ' the profile change.
                                    profile = SilaPermissionPriorPolicyStore.BeginUserProfileEdit(connection, transaction, expected, selectedGroupNo, primaryRole)
                                ElseIf selectedGroupNo > 0 Then
                                    ' A new user with a group needs a role stamp for that exact
                                    ' group, company instance and source binding. The stamp is
                                    ' then checked against the database.
                                    If primaryRole Is Nothing OrElse primaryRole.GroupNo <> selectedGroupNo OrElse primaryRole.CompanyInstance <> company.CompanyInstance OrElse primaryRole.SourceBinding <> company.SourceBinding Then Throw New InvalidOperationException("PERMISSION_PRIOR_SELECTED_ROLE_STAMP_REQUIRED")
                                    SilaPermissionPriorPolicyStore.AssertRoleEditStamp(connection, transaction, selectedGroupNo, primaryRole)
                                End If
                                If expected Is Nothing OrElse Not String.Equals(userName, previousUserName, StringComparison.Ordinal) Then
                                    ' UPDLOCK and HOLDLOCK under serializable hold a key-range
                                    ' lock on the name. A concurrent transaction inserting the
                                    ' same name waits until this one ends instead of passing the
                                    ' check too.
                                    Using command As New SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUser WITH(UPDLOCK,HOLDLOCK) WHERE UserName=@name AND UserNo<>@user) THEN 1 ELSE 0 END", connection, transaction)
                                        command.Parameters.Add("@name", SqlDbType.NVarChar, 4000).Value = userName
                                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = result.UserNo
                                        If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("PERMISSION_PRIOR_USERNAME_EXISTS")
                                    End Using
                                End If
                                If expected Is Nothing Then
                                    ' The insert schema is a copy without PermissionInstanceID, so
                                    ' that column is left out of the INSERT column list.
                                    Using insertSchema = userSchemaRows.Clone()
                                        For Each row As DataRow In userSchemaRows.Rows
                                            If Not String.Equals(CStr(row("ColumnName")), "PermissionInstanceID", StringComparison.OrdinalIgnoreCase) Then insertSchema.ImportRow(row)
                                        Next
                                        ' TblUser does not match the TblFatoraHaraka name test, so
                                        ' only the insert defaults and the INSERT text from
                                        ' CreateLegacyInsertCommand apply here.
                                        Using insert = CreateLegacyInsertCommand("dbo.TblUser", insertSchema, intendedUser, connection, transaction)
                                            ' SCOPE_IDENTITY is read in the same batch and scope
                                            ' as the INSERT, so identities generated by triggers
                                            ' are not returned.
                                            insert.CommandText &= "; SET @silaPermissionNewUser=CONVERT(bigint,SCOPE_IDENTITY());"
                                            Dim identity = insert.Parameters.Add("@silaPermissionNewUser", SqlDbType.BigInt)
                                            identity.Direction = ParameterDirection.Output
                                            insert.ExecuteNonQuery()
                                            ' A null output means no identity was generated. The
                                            ' save fails here, and the transaction rolls back on
                                            ' dispose.
                                            If identity.Value Is Nothing OrElse IsDBNull(identity.Value) Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_IDENTITY_REQUIRED")
                                            result.UserNo = Convert.ToInt64(identity.Value, CultureInfo.InvariantCulture)
                                        End Using
                                    End Using
                                    ' Verification runs before the audit and the commit, so a row
                                    ' that does not read back as the controls set it rolls back
                                    ' the whole save.
                                    VerifyPermissionUserControlValues(connection, transaction, result.UserNo, intendedUser, container)
                                    result.NativeStamp = SilaPermissionPriorPolicyStore.InitializeUserBirth(connection, transaction, result.UserNo, company, primaryRole, actorUserNo)
                                Else
                                    Using update As New SqlCommand With {.Connection = connection, .Transaction = transaction}
                                        Dim assignments As New List(Of String)
                                        ' Ordering by ColumnOrdinal keeps parameter numbering
                                        ' stable: the first writable column gets @userValue0, the
                                        ' next @userValue1, and so on.
                                        For Each row As DataRow In userSchemaRows.Select("", "ColumnOrdinal ASC")
                                            Dim columnName = CStr(row("ColumnName"))
                                            ' The key, the instance GUID and any column the server
                                            ' computes or forbids writing are left out of SET. A
                                            ' rowversion column, for example, could not be
                                            ' assigned.
                                            If String.Equals(columnName, "UserNo", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(columnName, "PermissionInstanceID", StringComparison.OrdinalIgnoreCase) OrElse SchemaBoolean(row, "IsIdentity") OrElse SchemaBoolean(row, "IsAutoIncrement") OrElse SchemaBoolean(row, "IsReadOnly") OrElse SchemaBoolean(row, "IsRowVersion") Then Continue For
                                            Dim parameterName = "@userValue" & assignments.Count.ToString(CultureInfo.InvariantCulture)
                                            assignments.Add(QuoteSqlIdentifierPath(columnName) & "=" & parameterName)
                                            ' The schema's ProviderType is cast to SqlDbType, and
                                            ' the same schema row goes to
                                            ' ApplyLegacyParameterShape, so each parameter is
                                            ' typed from the table rather than inferred from the
                                            ' value.
                                            Dim parameter = update.Parameters.Add(parameterName, CType(Convert.ToInt32(row("ProviderType"), CultureInfo.InvariantCulture), SqlDbType))
                                            ApplyLegacyParameterShape(parameter, row)
                                            parameter.Value = intendedUser(columnName)
                                        Next
                                        If assignments.Count = 0 Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_INPUT_REQUIRED")
                                        ' The WHERE clause also matches the expected instance
                                        ' GUID. The affected-row count is not read; the check that
                                        ' the save stuck is the re-read at 122.
                                        update.CommandText = "UPDATE dbo.TblUser SET " & String.Join(",", assignments) & " WHERE UserNo=@user AND PermissionInstanceID=@instance;"
                                        update.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                                        update.Parameters.Add("@instance", SqlDbType.UniqueIdentifier).Value = expected.UserInstance
                                        update.ExecuteNonQuery()
                                    End Using
                                    VerifyPermissionUserControlValues(connection, transaction, result.UserNo, intendedUser, container)
                                    result.NativeStamp = SilaPermissionPriorPolicyStore.CompleteUserProfileEdit(profile, actorUserNo)
                                End If
                            End Using
                        End Using
                        ' The audit row is written in the same transaction, so it rolls back with
                        ' the save. The delete branch writes none here.
                        Using audit As New SqlCommand("INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(@actor,N'User',@user,N'SaveUserProfile',N'NativeInstanceAndRevision')", connection, transaction)
                            audit.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                            audit.Parameters.Add("@user", SqlDbType.BigInt).Value = result.UserNo
                            audit.ExecuteNonQuery()
                        End Using
                    End If
                    ' Set just before Commit. A failure in any earlier step lands in the last
                    ' catch branch, which reports a clean failure because the transaction is
                    ' rolled back; only a failure during or after Commit can leave the outcome
                    ' unknown.
                    mutationAttempted = True
                    transaction.Commit()
                    result.Committed = True
                End Using
            End Using
        Catch ex As Exception
            ' Committed is set only after Commit returned. An exception after that point, such as
            ' while disposing, still reports the save as done but asks for a reopen.
            If result.Committed Then
                result.NeedsRefresh = True
                result.ErrorMessage = "التُزم حفظ المستخدم، لكن تعذر إنهاء تحديث البطاقة. أعد فتح المستخدم ولا تكرر الحفظ."
            ElseIf mutationAttempted Then
                ' The stamp is cleared because it may not match what the database holds, and a
                ' blind retry could apply the change twice.
                result.NativeStamp = Nothing
                result.CommitOutcomeUnknown = True
                result.NeedsRefresh = True
                result.DiagnosticCode = "PERMISSION_PRIOR_COMMIT_OUTCOME_UNKNOWN"
                result.ErrorMessage = "تعذر تحديد نتيجة الالتزام للمستخدم رقم " & result.UserNo.ToString(CultureInfo.InvariantCulture) & ". أعد قراءة هذا المستخدم قبل أي محاولة أخرى؛ لا تكرر الحفظ عمياء."
            Else
                result.NativeStamp = Nothing
                Dim sqlError As SqlException = TryCast(ex, SqlException)
                ' A SqlException becomes a code with its number; for example, Number 547 gives
                ' PERMISSION_PRIOR_SQL_547. Codes thrown by this method that match the
                ' PERMISSION_PRIOR_ pattern pass through, and any other message becomes
                ' PERMISSION_PRIOR_USER_WRITE_FAILED.
                result.DiagnosticCode = If(sqlError IsNot Nothing, "PERMISSION_PRIOR_SQL_" & (If(sqlError Is Nothing, 0, (sqlError.Number))).ToString(CultureInfo.InvariantCulture), If(System.Text.RegularExpressions.Regex.IsMatch(ex.Message, "^PERMISSION_PRIOR_[A-Z0-9_]+$"), ex.Message, "PERMISSION_PRIOR_USER_WRITE_FAILED"))
                result.ErrorMessage = If(result.DiagnosticCode = "PERMISSION_PRIOR_USERNAME_EXISTS", "اسم المستخدم موجود بالفعل؛ اختر اسمًا آخر أو افتح المستخدم الموجود لتعديله.", "لم يُحفظ تعديل المستخدم. أعد فتح البطاقة والتحقق من المجموعة والهوية والإصدار.")
            End If
        End Try
        ' Caches are invalidated even when the commit outcome is unknown, since the data may have
        ' changed. A failing invalidation only marks the result for refresh and does not throw.
        If result.Committed OrElse result.CommitOutcomeUnknown Then
            Try
                SilaPermissionEvaluator.Invalidate()
            Catch
                result.NeedsRefresh = True
            End Try
            Try
                VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
            Catch
                result.NeedsRefresh = True
            End Try
            ' Adds a message only when a committed save needed a refresh and no earlier message
            ' was set.
            If result.Committed AndAlso result.NeedsRefresh AndAlso result.ErrorMessage = String.Empty Then
                result.ErrorMessage = "التُزم حفظ المستخدم، لكن يلزم إعادة فتحه لتحديث الذاكرة المؤقتة. لا تكرر الحفظ."
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Re-reads the user inside the open transaction and compares only columns named like a
    ''' collected control whose Tag is not SKIP_Save. Byte arrays are compared element by element;
    ''' other values use Object.Equals. Two DBNull values therefore match, while differing boxed
    ''' types do not. A missing row or any mismatch throws PERMISSION_PRIOR_USER_WRITE_NOT_VERIFIED.
    ''' </summary>
    Private Shared Sub VerifyPermissionUserControlValues(connection As SqlConnection, transaction As SqlTransaction, userNo As Long, intended As DataRow, container As System.Windows.Forms.Control)
        Dim controls As New List(Of System.Windows.Forms.Control)
        CollectLegacyControls(container, controls)
        Dim eligible = New HashSet(Of String)(controls.Where(Function(item) Not String.Equals(Convert.ToString(item.Tag, CultureInfo.InvariantCulture), "SKIP_Save", StringComparison.Ordinal)).Select(Function(item) item.Name), StringComparer.Ordinal)
        Using command As New SqlCommand("SELECT * FROM dbo.TblUser WHERE UserNo=@user", connection, transaction)
            Using table As New DataTable()
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
                If table.Rows.Count <> 1 Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_WRITE_NOT_VERIFIED")
                For Each column As DataColumn In intended.Table.Columns
                    ' Columns with no matching eligible control were never set by the form, and
                    ' the key and instance columns were not written, so they are skipped.
                    If Not eligible.Contains(column.ColumnName) OrElse String.Equals(column.ColumnName, "UserNo", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(column.ColumnName, "PermissionInstanceID", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim expected = intended(column)
                    Dim observed = table.Rows(0)(column.ColumnName)
                    If TypeOf expected Is Byte() AndAlso TypeOf observed Is Byte() Then
                        If Not CType(expected, Byte()).SequenceEqual(CType(observed, Byte())) Then Throw New InvalidOperationException("PERMISSION_PRIOR_USER_WRITE_NOT_VERIFIED")
                    ElseIf Not Equals(expected, observed) Then
                        Throw New InvalidOperationException("PERMISSION_PRIOR_USER_WRITE_NOT_VERIFIED")
                    End If
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Builds an empty table with one column per schema row, in ordinal order and typed by
    ''' DataType. Nullability, keys and lengths are not copied, so the table only carries names and
    ''' types.
    ''' </summary>
    Private Shared Function CreateLegacyInsertTable(schemaRows As DataTable) As DataTable
        Dim result As New DataTable()
        For Each schemaRow As DataRow In schemaRows.Select("", "ColumnOrdinal ASC")
            result.Columns.Add(New DataColumn(CStr(schemaRow("ColumnName")), CType(schemaRow("DataType"), Type)))
        Next
        Return result
    End Function

''' <summary>
''' The request needs positive invoice and sheet numbers. When MutationStatements is supplied it
''' must be non-empty and no field snapshot is taken; otherwise LineFields are snapshotted here, on
''' the calling thread, before handing off with the company token.
''' </summary>
Friend Function BeginInvoiceLineEntryAsync(request As SilaInvoiceLineEntryRequest) As Task(Of SilaInvoiceLineEntrySession)
    If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
    If request.Invoice <= 0 OrElse request.Sheet <= 0 Then Throw New ArgumentException("INVOICE_REQUIRED")
    SilaCompanyLinkState.GuardRead(SQLconn)
    Dim companyToken = SilaCompanyLinkState.TokenFor(SQLconn)
    Dim connectionString = SQLconn.ConnectionString
    Dim culture = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo)
    Dim uiCulture = CType(CultureInfo.CurrentUICulture.Clone(), CultureInfo)
    Dim externalMutation = request.MutationStatements IsNot Nothing
    If externalMutation AndAlso request.MutationStatements.Count = 0 Then Throw New ArgumentException("MUTATIONS_REQUIRED")
    Dim fieldValues As List(Of KeyValuePair(Of String, Object)) = If(externalMutation, Nothing, SnapshotFieldValues(request.LineFields))
    Return BeginInvoiceLineEntry(request, fieldValues, companyToken)
End Function

''' <summary>
''' The session must be open and have a header. A False result from StopTimeout ends with a
''' concurrency error instead of a commit, and the header is captured before the commit runs on the
''' thread pool through Task.Run.
''' </summary>
Friend Function CommitInvoiceLineEntryAsync(session As SilaInvoiceLineEntrySession, desired As IDictionary(Of String, Object)) As Task(Of DataRow)
    If session Is Nothing OrElse Not session.TransactionOpen OrElse session.CurrentHeader Is Nothing Then Throw New InvalidOperationException("ENTRY_SESSION_CLOSED")
    Dim earlyHeader = session.CurrentHeader
    If Not session.StopTimeout() Then Throw New DBConcurrencyException("انتهت مهلة حفظ الصنف؛ أعد المحاولة.")
    Dim commit = New InvoiceLineEntryCommit With {.Session = session, .DesiredFields = desired, .EarlyHeader = earlyHeader}
    Return Task.Run(AddressOf commit.Run)
End Function

    ''' <summary>
    ''' Returns False to send the caller down the plain insert path when batching is off, when the
    ''' row lacks FatoraID or DocumentType, or when the row is for a service invoice (HospitalInfo
    ''' fat_khedma, any case). True means the guarded insert was handed off.
    ''' </summary>
    Private Shared Function TryInsertInvoiceLineWithGuard(quotedTable As String, schemaRows As DataTable, row As DataRow, connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If Not VelratoStartupPerformanceSwitches.InvoiceEntryBatch Then Return False
        If Not row.Table.Columns.Contains("FatoraID") OrElse Not row.Table.Columns.Contains("DocumentType") Then Return False
        If row.Table.Columns.Contains("HospitalInfo") AndAlso Not row.IsNull("HospitalInfo") AndAlso String.Equals(Convert.ToString(row("HospitalInfo"), CultureInfo.InvariantCulture), "fat_khedma", StringComparison.OrdinalIgnoreCase) Then Return False
        ' Defaults are applied before FatoraID and DocumentType are read, so defaults can fill
        ' them; if they are still null the save fails.
        ApplyInvoiceInsertDefaults(quotedTable, row)
        If row.IsNull("FatoraID") OrElse row.IsNull("DocumentType") Then Throw New InvalidOperationException("يلزم تحديد الفاتورة والدفتر قبل حفظ حركة الصنف.")
        Dim invoice = Convert.ToInt64(row("FatoraID"), CultureInfo.InvariantCulture)
        Dim sheet = Convert.ToInt64(row("DocumentType"), CultureInfo.InvariantCulture)
        Dim parameters As List(Of SqlParameter)
        Dim insertSql, guardedSql As String
        Using command As New SqlCommand()
            ' The INSERT text and parameters are built on a throwaway command. The parameters are
            ' copied out and the collection is cleared, because an SqlParameter can belong to only
            ' one SqlParameterCollection at a time.
            insertSql = AppendLegacyInsert(command, quotedTable, schemaRows, row, "@silaValue", Nothing)
            parameters = command.Parameters.Cast(Of SqlParameter)().ToList()
            command.Parameters.Clear()
        End Using
        ' The INSERT runs only if the invoice exists, is not deleted and has DocumentWait=1, and
        ' no finished TblQaidNo entry matches a positive @id. @invoice, @sheet and @id are not
        ' added here; the batch and parameters go to the posting service together with invoice and
        ' sheet.
        guardedSql = "IF EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo WHERE @id>0 AND QaidID=@id AND ISNULL(QaidDon,0)<>0) BEGIN " & insertSql & "; END;"
        SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowedWithTail(connection, transaction, invoice, sheet, guardedSql, parameters, True, False)
        Return True
    End Function

    ''' <summary>
    ''' The returned command belongs to the caller, who must dispose it; if building the text fails
    ''' it is disposed here before rethrowing. Only tables whose last dotted name part is
    ''' TblFatoraHaraka, once brackets are removed, get the invoice checks; for example,
    ''' [dbo].[TblFatoraHaraka] qualifies.
    ''' </summary>
    Private Shared Function CreateLegacyInsertCommand(quotedTable As String, schemaRows As DataTable, row As DataRow, connection As SqlConnection, transaction As SqlTransaction) As SqlCommand
        ApplyInvoiceInsertDefaults(quotedTable, row)
        If String.Equals(quotedTable.Replace("[", "").Replace("]", "").Split("."c).Last(), "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) AndAlso row.Table.Columns.Contains("FatoraID") AndAlso row.Table.Columns.Contains("DocumentType") Then
            If row.IsNull("FatoraID") OrElse row.IsNull("DocumentType") Then Throw New InvalidOperationException("يلزم تحديد الفاتورة والدفتر قبل حفظ حركة الصنف.")
            If row.Table.Columns.Contains("HospitalInfo") AndAlso Not row.IsNull("HospitalInfo") AndAlso String.Equals(Convert.ToString(row("HospitalInfo"), CultureInfo.InvariantCulture), "fat_khedma", StringComparison.OrdinalIgnoreCase) Then
                ' A service-invoice line needs exactly one non-deleted TblKhedma row for the
                ' invoice, joined to a sheet whose SheetID is the row's DocumentType and whose
                ' DocumentType is 22. If the sheet does not match, the count is 0 and the insert
                ' is refused. UPDLOCK and HOLDLOCK keep the counted rows locked until the
                ' transaction ends.
                Using countCommand As New SqlCommand("SELECT COUNT(*) FROM dbo.TblKhedma k WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=@sheet AND s.DocumentType=22 WHERE k.FatoraID=@invoice AND ISNULL(k.Del,0)=0", connection, transaction)
                    countCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = Convert.ToInt64(row("FatoraID"), CultureInfo.InvariantCulture)
                    countCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = Convert.ToInt64(row("DocumentType"), CultureInfo.InvariantCulture)
                    If Convert.ToInt32(countCommand.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("فاتورة الخدمة غير موجودة أو محذوفة؛ لم تُحفظ الحركة.")
                End Using
            Else
                ' Other invoice lines are checked by the posting service against the same invoice
                ' and sheet before the INSERT is built.
                SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(connection, transaction, Convert.ToInt64(row("FatoraID"), CultureInfo.InvariantCulture), Convert.ToInt64(row("DocumentType"), CultureInfo.InvariantCulture), True)
            End If
        End If
        Dim insert As New SqlCommand With {.Connection = connection, .Transaction = transaction}
        Try
            insert.CommandText = AppendLegacyInsert(insert, quotedTable, schemaRows, row, "@silaValue", Nothing)
            Return insert
        Catch
            insert.Dispose()
            Throw
        End Try
    End Function
End Class
