''' <summary>
''' Posts a waiting sales invoice in two phases inside a transaction the caller owns. The caller
''' first sets HeaderValues, ExpectedStamp, Authority and the flags. Prepare checks that the invoice
''' is unchanged since it was read, snapshots header, book and lines, authorizes, and rewrites the
''' header. It then aligns the lines, applies sub-pack state and, unless the journal is suppressed,
''' creates or reuses a journal entry. ValidateBeforeCommit re-reads the written rows, authorizes
''' again, closes a linked record and records the new stamp. The snapshot fields carry state between
''' the two calls, so Prepare must run first on the same instance.
''' </summary>
Public NotInheritable Class VelratoSalesInvoicePosting
    ''' <summary>
    ''' New header values keyed by column name; QaidID is dropped and some keys are overwritten
    ''' before the update.
    ''' </summary>
    Friend HeaderValues As Dictionary(Of String, Object)
    ''' <summary>
    ''' Stamp read when the invoice was shown; it must equal the stamp read under lock, compared
    ''' ordinally.
    ''' </summary>
    Friend ExpectedStamp As String
    Friend Authority As SilaQaidDocumentCommandService.CurrentAuthority
    Friend QaidNote As String
    ''' <summary>
    ''' Set only when a journal entry is written.
    ''' </summary>
    Friend CommittedQaidID As Long
    Friend CommittedStamp As String
    ''' <summary>
    ''' Must agree with the book's StopFatoraQaid setting, or Prepare refuses to post.
    ''' </summary>
    Friend SuppressJournal As Boolean

    Friend AllowSubPackSplit As Boolean

    ''' <summary>
    ''' Snapshots taken in Prepare and reused by ValidateBeforeCommit's authorization.
    ''' </summary>
    Private _authorizedHeader As DataRow
    Private _authorizedBook As DataRow
    Private _authorizedLines As DataTable

    Friend Function Prepare(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal kind As Integer) As Long
        ' Kind must be 1 to 4.
        If kind < 1 OrElse kind > 4 OrElse HeaderValues Is Nothing OrElse Authority Is Nothing OrElse String.IsNullOrWhiteSpace(ExpectedStamp) Then Throw New InvalidOperationException("لم تكتمل قراءة الفاتورة قبل الترحيل. أعد عرضها ثم حاول مجددًا.")
        SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(connection, transaction, invoice, sheet, True)
        If Not String.Equals(ExpectedStamp, SilaInvoiceLineOrderService.ReadOpeningStampWithLockHeld(connection, transaction, invoice, sheet), StringComparison.Ordinal) Then Throw New DBConcurrencyException("تغيرت الفاتورة منذ عرضها. أعد قراءتها قبل الترحيل.")
        Using scope As New DataSet()
            ' The three result sets fill tables 0 to 2 in order. Rows(0) throws if the invoice or
            ' the sheet is absent, and copies keep the snapshot apart from the scoped DataSet.
            Using command As New SqlClient.SqlCommand("SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet; SELECT * FROM dbo.TblSheet WHERE SheetID=@sheet; SELECT * FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet", connection, transaction)
                Using adapter As New SqlClient.SqlDataAdapter(command)
                    command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                    adapter.Fill(scope)
                    _authorizedHeader = scope.Tables(0).Copy().Rows(0)
                    _authorizedBook = scope.Tables(1).Copy().Rows(0)
                    _authorizedLines = scope.Tables(2).Copy()
                End Using
            End Using
        End Using
        ' Compares as (flag = 1) <> SuppressJournal; for example, StopFatoraQaid 1 with
        ' SuppressJournal False throws.
        If Number(_authorizedBook, "StopFatoraQaid") = 1D <> SuppressJournal Then Throw New DBConcurrencyException("تغير إعداد القيد في دفتر الفاتورة. أعد قراءتها قبل الترحيل.")
        If Not Authority.AllowsInvoicePosting(connection, transaction, _authorizedHeader, _authorizedBook, _authorizedLines, kind) Then Throw New UnauthorizedAccessException("لا تتوفر صلاحية ترحيل هذه الفاتورة.")
        ' The existing journal id is read before the header is overwritten; null counts as 0.
        Dim oldQaid As Decimal = Number(_authorizedHeader, "QaidID")
        ' The dictionary is copied case-insensitively; the original SaveUser is kept and edit
        ' fields are set only where those columns exist.
        Dim submission As New Dictionary(Of String, Object)(HeaderValues, StringComparer.OrdinalIgnoreCase)
        submission.Remove("QaidID")
        submission("DocumentWait") = 0
        submission("Del") = 0
        submission("SaveUser") = _authorizedHeader("SaveUser")
        If _authorizedHeader.Table.Columns.Contains("EditUser") Then submission("EditUser") = Authority.Actor
        If _authorizedHeader.Table.Columns.Contains("EditDate") Then submission("EditDate") = DateTime.Now.Date
        If _authorizedHeader.Table.Columns.Contains("EditTime") Then submission("EditTime") = DateTime.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Using command As New SqlClient.SqlCommand()
            command.Connection = connection
            command.Transaction = transaction
            Dim assignments As New List(Of String)()
            For Each item In submission
                ' Key columns are never assigned, and any other key that is not a header column
                ' aborts. Names are bracket-quoted with ] doubled, and values are bound as @v0,
                ' @v1 and so on, with Nothing sent as DBNull.
                If item.Key.Equals("FatoraID", StringComparison.OrdinalIgnoreCase) OrElse item.Key.Equals("DocumentType", StringComparison.OrdinalIgnoreCase) Then Continue For
                If Not _authorizedHeader.Table.Columns.Contains(item.Key) Then Throw New InvalidOperationException("بيانات رأس الفاتورة غير متوافقة.")
                Dim parameter = "@v" & assignments.Count.ToString(Globalization.CultureInfo.InvariantCulture)
                assignments.Add("[" & item.Key.Replace("]", "]]") & "]=" & parameter)
                command.Parameters.AddWithValue(parameter, If(item.Value, DBNull.Value))
            Next
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            ' The WHERE clause lets this succeed only once per waiting, undeleted invoice; any row
            ' count other than 1 raises error 51000.
            command.CommandText = "UPDATE dbo.TblFatora SET " & String.Join(",", assignments) & " WHERE FatoraID=@invoice AND DocumentType=@sheet AND DocumentWait=1 AND ISNULL(Del,0)=0; IF @@ROWCOUNT<>1 THROW 51000,N'تغيرت حالة الفاتورة قبل الترحيل.',1;"
            command.ExecuteNonQuery()
        End Using
        ' Lines take the header's cost center, project and branch, but keep their own store unless
        ' it is null or 0.
        Using moveLines As New SqlClient.SqlCommand("UPDATE h SET StoreID=CASE WHEN ISNULL(h.StoreID,0)=0 THEN f.StoreID ELSE h.StoreID END,TreeCostID=f.TreeCostID,ProjectID=f.ProjectID,BranchID=f.BranchID FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", connection, transaction)
            moveLines.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            moveLines.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            moveLines.ExecuteNonQuery()
        End Using
        ' Applied before the journal check, so it happens even when the journal is suppressed.
        VelratoSlabSubPacks.ApplyApprovedState(connection, transaction, invoice, sheet, kind, Number(_authorizedHeader, "FatoraType"), AllowSubPackSplit)
        If SuppressJournal Then Return 0L
        ' With @q = 0 a new entry is inserted from the invoice and its identity taken; otherwise
        ' the old id is reused. Either way the entry is refreshed from the invoice and linked to
        ' it, so old id 0 gives a new id, while 57 stays 57.
        Using command As New SqlClient.SqlCommand("DECLARE @q bigint=@qaid; IF @q=0 BEGIN INSERT dbo.TblQaidNo(DocumentID,DocumentType,DocumentNo,DocumentDate,QaidNote,SaveUser,SaveDate,SaveTime,Del,DocumentWait,QaidDon,ShiftID) SELECT FatoraID,DocumentType,DocumentNo,DocumentDate,@note,@actor,GETDATE(),CONVERT(time,GETDATE()),0,0,0,ShiftID FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet; SET @q=CONVERT(bigint,SCOPE_IDENTITY()); END; UPDATE q SET DocumentNo=f.DocumentNo,DocumentDate=f.DocumentDate,QaidNote=@note,DocumentWait=0,Del=0,ShiftID=f.ShiftID,ProjectID=f.ProjectID,ProjectItemID=f.ProjectItemID,BranchID=f.BranchID FROM dbo.TblQaidNo q JOIN dbo.TblFatora f ON f.FatoraID=q.DocumentID AND f.DocumentType=q.DocumentType WHERE q.QaidID=@q AND f.FatoraID=@invoice AND f.DocumentType=@sheet; UPDATE dbo.TblFatora SET QaidID=@q WHERE FatoraID=@invoice AND DocumentType=@sheet; SELECT @q;", connection, transaction)
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = CLng(oldQaid)
            command.Parameters.Add("@actor", SqlDbType.BigInt).Value = Authority.Actor
            command.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = If(QaidNote, String.Empty)
            CommittedQaidID = Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        Return CommittedQaidID
    End Function

    Friend Sub ValidateBeforeCommit(ByVal connection As SqlClient.SqlConnection, ByVal transaction As SqlClient.SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal kind As Integer)
        ' Authorization is checked again with Prepare's snapshot, in case rights changed during
        ' the save.
        If Not Authority.AllowsInvoicePosting(connection, transaction, _authorizedHeader, _authorizedBook, _authorizedLines, kind) Then Throw New UnauthorizedAccessException("تغيرت صلاحية الترحيل أثناء الحفظ.")
        Using scope As New DataSet()
            Using command As New SqlClient.SqlCommand("SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet; SELECT * FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet", connection, transaction)
                Using adapter As New SqlClient.SqlDataAdapter(command)
                    command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                    adapter.Fill(scope)
                    Dim committedHeader = scope.Tables(0).Rows(0)
                    ' Only the in-memory row is marked waiting again, so the check sees the
                    ' written store and branch values in the same state as in Prepare; nothing
                    ' writes it back.
                    committedHeader("DocumentWait") = 1
                    If Not Authority.AllowsInvoicePosting(connection, transaction, committedHeader, _authorizedBook, scope.Tables(1), kind) Then Throw New UnauthorizedAccessException("لا تتوفر صلاحية ترحيل الفاتورة إلى المخزن أو الفرع المحدد.")
                    ' The linked record is closed only for a positive id.
                    If Number(committedHeader, "GarmetraAmalID") > 0D Then
                        Using close As New SqlClient.SqlCommand("UPDATE dbo.TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=@id AND DocumentType=7777", connection, transaction)
                            close.Parameters.Add("@id", SqlDbType.BigInt).Value = CLng(Number(committedHeader, "GarmetraAmalID"))
                            close.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
        End Using
        ' Read after every write, so the stamp reflects the posted invoice.
        CommittedStamp = SilaInvoiceLineOrderService.ReadOpeningStampWithLockHeld(connection, transaction, invoice, sheet)
    End Sub
    ''' <summary>
    ''' Null fields read as 0, and values are converted with the invariant culture.
    ''' </summary>
    Private Shared Function Number(ByVal row As DataRow, ByVal field As String) As Decimal
        Return If(row.IsNull(field), 0D, Convert.ToDecimal(row(field), Globalization.CultureInfo.InvariantCulture))
    End Function
End Class
