Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    ' Inserts one row from the column/value pairs and returns its identity. OUTPUT goes INTO a
    ' table variable because SQL Server rejects a plain OUTPUT clause on a table with triggers.
    Private Shared Function InsertValues(con As SqlConnection, tx As SqlTransaction, table As String, values As IDictionary(Of String, Object), identity As String) As Long
        Return Convert.ToInt64(Scalar(con, tx, InsertSql(table, values, identity, False), InsertArgs(values)), CultureInfo.InvariantCulture)
    End Function

    ' As InsertValues, but exactly one row must be written, or error 51000 aborts the save.
    Private Shared Function InsertValuesExact(con As SqlConnection, tx As SqlTransaction, table As String, values As IDictionary(Of String, Object), identity As String) As Long
        Return Convert.ToInt64(Scalar(con, tx, InsertSql(table, values, identity, True), InsertArgs(values)), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function InsertSql(table As String, values As IDictionary(Of String, Object), identity As String, exact As Boolean) As String
        Dim columns As New List(Of String), tokens As New List(Of String)
        For Each pair In values
            columns.Add("[" & pair.Key.Replace("]", "]]") & "]")
            tokens.Add("@p" & tokens.Count.ToString(CultureInfo.InvariantCulture))
        Next
        Return "DECLARE @ids TABLE(ID bigint); INSERT dbo.[" & table.Replace("]", "]]") & "](" & String.Join(",", columns) & ") OUTPUT INSERTED.[" & identity.Replace("]", "]]") & "] INTO @ids VALUES(" & String.Join(",", tokens) & ");" &
            If(exact, " IF (SELECT COUNT(*) FROM @ids)<>1 THROW 51000,N'تغير المستند أثناء الحفظ.',1;", "") & " SELECT TOP(1) ID FROM @ids"
    End Function

    Private Shared Function InsertArgs(values As IDictionary(Of String, Object)) As Object()
        Dim args As New List(Of Object)
        For Each pair In values
            args.Add("@p" & (args.Count \ 2).ToString(CultureInfo.InvariantCulture)) : args.Add(pair.Value)
        Next
        Return args.ToArray()
    End Function

    ' A payload missing any named column is refused before anything is written.
    Private Shared Sub RequireEffectiveColumns(table As DataTable, columns As IEnumerable(Of String))
        For Each name In columns
            If table Is Nothing OrElse Not table.Columns.Contains(name) Then Throw New InvalidOperationException("مقترح التصحيح غير مكتمل.")
        Next
    End Sub
    ' The inventory account of a manufacturing note's own movement (event kind 1). The note is
    ' still a draft without a journal, so the account is the one its stock journal would use: the
    ' movement's store account (StoreAccount), the header store standing in for a line without a
    ' store. A failure is a binding exception, so a preview files it for review.
    Friend Shared Function EffectiveSourceInventoryAccount(con As SqlConnection, tx As SqlTransaction, origin As Long, originSheet As Long,
                                                           movement As DataRow, header As DataRow, lockRows As Boolean) As Long
        If movement Is Nothing OrElse Number(movement, "FatoraID") <> origin OrElse Number(movement, "DocumentType") <> originSheet Then
            Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "حركة المصدر لا تخص مذكرة التصنيع نفسها.")
        End If
        Dim store = CLng(Number(movement, "StoreID"))
        If store <= 0 Then
            If header Is Nothing Then
                Dim headers = Query(con, tx, "SELECT StoreID FROM dbo.TblFatora" & SnapshotLockHint(lockRows) & " WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", origin, "@sheet", originSheet)
                If headers.Rows.Count = 1 Then header = headers.Rows(0)
            End If
            If header IsNot Nothing Then store = CLng(Number(header, "StoreID"))
        End If
        Dim value = Scalar(con, tx, "SELECT s.StoreTreeID FROM dbo.TblStore s" & SnapshotLockHint(lockRows) & " JOIN dbo.TblTree t ON t.TreeID=s.StoreTreeID WHERE s.StoreID=@id AND ISNULL(t.Del,0)<>1", "@id", store)
        If store <= 0 OrElse value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt64(value) <= 0 Then
            Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "مخزن حركة المصدر غير مرتبط بحساب مالي صالح.")
        End If
        Return Convert.ToInt64(value)
    End Function

    ' A manufacturing revision may be opened (editable False) or created from the source
    ' (editable True) only when the current user's captured authority allows it for the sheet and
    ' every store of its lines; anything else refuses.
    Private Shared Function AuthorizeEditableDocument(con As SqlConnection, tx As SqlTransaction, header As DataRow, rows As DataTable, editable As Boolean) As Boolean
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse authority.Actor <= 0 Then Return False
        Return authority.AllowsManufacturingRevision(con, tx, header, rows, editable)
    End Function

    ' The withdrawal check of a revision: withdrawing the posted effect is a correction that
    ' cancels (not approves) the source, checked at the stage the lifecycle names.
    Private Shared Function TryCommitFatoraChanges(con As SqlConnection, tx As SqlTransaction, header As DataRow, book As DataRow,
                                                   stock As DataTable, journal As DataTable, stage As String) As Boolean
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse authority.Actor <= 0 Then Return False
        Return authority.AllowsManufacturingCorrection(con, tx, header, book, stock, journal, stage, False)
    End Function
    ' The legacy save of edited header fields: sql selects the rows to change, data holds their
    ' "Field=Value," pairs, converted to the columns' types under the given cultures. An invoice
    ' header (TableName TblFatora) changes only while its document may be edited, checked under
    ' the same locks as every other invoice mutation. With an audit key each changed row leaves a
    ' user-history entry naming auditTableName. Returns "" when saved, else the failure text.
    Friend Shared Function RouteHeaderChangeToStoredProcedure(sql As String, data As String, tableName As String, culture As CultureInfo, uiCulture As CultureInfo,
                                                              auditSqlKey As String, auditTableName As String) As String
        Dim callerCulture = Threading.Thread.CurrentThread.CurrentCulture, callerUiCulture = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            If culture IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = culture
            If uiCulture IsNot Nothing Then Threading.Thread.CurrentThread.CurrentUICulture = uiCulture
            Dim values = PrivaFen.MainLibalary.EvnolorLibalary.ParseLegacyFieldValues(data)
            Dim invoiceHeader = String.Equals(If(tableName, "").Replace("[", "").Replace("]", "").Split("."c).Last(), "TblFatora", StringComparison.OrdinalIgnoreCase)
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                    Using cmd As New SqlCommand(sql, con, tx), adapter As New SqlDataAdapter(cmd), rows As New DataTable()
                        adapter.Fill(rows)
                        If rows.Rows.Count = 0 Then Return "عذراً... هذا السجل غير موجود"
                        For Each row As DataRow In rows.Rows
                            If invoiceHeader Then AssertInvoiceMutationAllowed(con, tx, CLng(Number(row, "FatoraID")), CLng(Number(row, "DocumentType")), True)
                            PrivaFen.MainLibalary.EvnolorLibalary.ApplyFieldValues(row, values)
                        Next
                        Using builder As New SqlCommandBuilder(adapter)
                            adapter.Update(rows)
                        End Using
                        If Not String.IsNullOrEmpty(auditSqlKey) Then
                            For Each row As DataRow In rows.Rows
                                Execute(con, tx, "INSERT INTO dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,DayName,HarakaWasf,UserNo,ComputerName) VALUES(@sheet,@id,@kind,@date,@time,@day,@text,@user,@computer)",
                                        "@sheet", CLng(Number(row, "DocumentType")), "@id", CLng(Number(row, "FatoraID")), "@kind", "تعديل", "@date", DateTime.Today,
                                        "@time", DateTime.Now.TimeOfDay, "@day", DateTime.Today.ToString("dddd", CultureInfo.CurrentCulture), "@text", If(auditTableName, ""),
                                        "@user", VelratoWorkspaceAuthorizationService.CurrentUserNumber(), "@computer", Environment.MachineName)
                            Next
                        End If
                    End Using
                    tx.Commit()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = callerCulture
            Threading.Thread.CurrentThread.CurrentUICulture = callerUiCulture
        End Try
    End Function
End Class
