' Answers two posting questions about invoices that are linked into the sales-order workflow, and
' performs two posting-side writes on an invoice. Each question has two overloads: one runs on a
' caller's connection and transaction, and one opens its own short-lived connection from a
' connection string and delegates with no transaction. Both checks read TblDocumentLink only when
' that table exists. They filter on its Origin column only when that column exists, so they return
' False instead of failing on a database without these objects. StampIssueCost and RemoveJournal
' require an active transaction, so their updates and deletes commit or roll back together with
' the caller's work.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

''' <summary>
''' قوانين ترحيل فواتير أمر البيع المطلوب.
''' </summary>
Public NotInheritable Class SilaOrderPermitPosting

    ''' <summary>
    ''' Private constructor, so the class is only used through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' هل هذه الفاتورة حركة "كمية فقط" (لا تأثير تكلفي)؟
    ''' صحيحة فقط لفاتورة إخراج تجهيز مخزني (equipping) لأمر البيع.
    ''' </summary>
    Public Shared Function IsQuantityOnly(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long) As Boolean
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        ' A non-positive invoice id answers False before any query is run.
        If fatoraId <= 0 Then Return False
        ' Probes for the Origin column; when it exists, only links whose Origin is 0 or null
        ' count, otherwise no Origin condition is added to the query.
        Dim originFilter As String = If(SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblDocumentLink',N'Origin') IS NULL THEN 0 ELSE 1 END")) = 1,
            " AND ISNULL(k.Origin,0)=0", "")
        ' Yields 1 only when a non-deleted link of kind 1 targets this sheet and invoice and its
        ' source sheet has document type 17 or 18; a missing link table yields 0.
        Return SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL THEN 0 ELSE CASE WHEN EXISTS(" &
            "SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType IN (17,18) " &
            "WHERE k.LinkKind=1 AND k.Del=0" & originFilter & " AND k.TargetDocType=@s AND k.TargetFatoraID=@f) THEN 1 ELSE 0 END END",
            "@s", sheetId, "@f", fatoraId)) = 1
    End Function

    Public Shared Function IsQuantityOnly(connectionString As String, sheetId As Long, fatoraId As Long) As Boolean
        ' A blank connection string or a non-positive invoice id returns False without opening a
        ' connection.
        If String.IsNullOrWhiteSpace(connectionString) OrElse fatoraId <= 0 Then Return False
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return IsQuantityOnly(connection, Nothing, sheetId, fatoraId)
        End Using
    End Function

    ''' <summary>
    ''' عند تسعير الأمر: هل فاتورة الاستلام لا تزال "إخراج قيد التسعير"
    ''' (مرحّل كحركة إدخال أخرى لم تُسعَّر بعد)؟
    ''' </summary>
    Public Shared Function IsAwaitingPricingReceipt(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long) As Boolean
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        If fatoraId <= 0 Then Return False
        Dim originFilter As String = If(SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblDocumentLink',N'Origin') IS NULL THEN 0 ELSE 1 END")) = 1,
            " AND ISNULL(k.Origin,0)=0", "")
        ' Both conditions must hold: a live kind-4 link from a type-17 sheet into this target,
        ' whose own sheet is type 16, and a zero sum of CurrSar times FatoraKmia over the invoice
        ' lines. Nulls count as zero and no lines sum to zero; lines priced 0 with quantity 5 give
        ' 0 (awaiting), while one line at 10 times 2 gives 20 (False).
        Return SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL THEN 0 ELSE CASE WHEN EXISTS(" &
            "SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=17 " &
            "JOIN dbo.TblSheet ts ON ts.SheetID=k.TargetDocType AND ts.DocumentType=16 " &
            "WHERE k.LinkKind=4 AND k.Del=0" & originFilter & " AND k.TargetDocType=@s AND k.TargetFatoraID=@f) " &
            "AND ISNULL((SELECT SUM(ISNULL(h.CurrSar,0)*ISNULL(h.FatoraKmia,0)) FROM dbo.TblFatoraHaraka h WHERE h.DocumentType=@s AND h.FatoraID=@f),0)=0 " &
            "THEN 1 ELSE 0 END END",
            "@s", sheetId, "@f", fatoraId)) = 1
    End Function

    Public Shared Function IsAwaitingPricingReceipt(connectionString As String, sheetId As Long, fatoraId As Long) As Boolean
        ' Same short-circuit as the other string overload: blank connection string or non-positive
        ' id gives False without connecting.
        If String.IsNullOrWhiteSpace(connectionString) OrElse fatoraId <= 0 Then Return False
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return IsAwaitingPricingReceipt(connection, Nothing, sheetId, fatoraId)
        End Using
    End Function

    ''' <summary>
    ''' تثبيت ItemCost من بطاقة الصنف على خطوط الفاتورة المدفوعة بمواد (KmiaPay&gt;0).
    ''' </summary>
    Public Shared Sub StampIssueCost(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long)
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Only lines with KmiaPay above zero are stamped; a null card cost stamps 0, and lines
        ' whose ItemID has no TblItem row are left unchanged by the inner join.
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "UPDATE h SET h.ItemCost=ISNULL(i.ItemCost,0) " &
            "FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID " &
            "WHERE h.DocumentType=@s AND h.FatoraID=@f AND ISNULL(h.KmiaPay,0)>0",
            "@s", sheetId, "@f", fatoraId)
    End Sub

    ''' <summary>
    ''' إزالة كل قيود الفاتورة (من جدولَي القيود وأرقام القيود).
    ''' تُعيد شجرة كل قيد مُزال (فريدة) بعد إعادة حساب أرصدتها تجميعياً.
    ''' </summary>
    Public Shared Function RemoveJournal(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, fatoraId As Long, qaidId As Long) As Long()
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Rows of this sheet and invoice are always targeted; a positive qaidId widens the filter
        ' to every row carrying that QaidID, whatever document it belongs to.
        Dim filter = "(DocumentType=@s AND DocumentID=@f)"
        Dim args() As Object = {"@s", sheetId, "@f", fatoraId}
        If qaidId > 0 Then
            filter &= " OR QaidID=@q"
            args = {"@s", sheetId, "@f", fatoraId, "@q", qaidId}
        End If
        ' Trees are read before the deletes, since the rows are gone afterwards; DISTINCT lists
        ' each tree once and non-positive ids are dropped.
        Dim trees = SilaOrderWorkflowSql.Query(connection, transaction, "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE " & filter, args)
        Dim affected As New System.Collections.Generic.List(Of Long)()
        For Each treeRow As DataRow In trees.Rows
            Dim treeId = SilaOrderWorkflowSql.ToLong(treeRow("TreeID"))
            If treeId > 0 Then affected.Add(treeId)
        Next
        ' The same filter and arguments drive both deletes, so the journal lines and the
        ' journal-number rows are removed as one set.
        SilaOrderWorkflowSql.Execute(connection, transaction, "DELETE FROM dbo.TblQaid WHERE " & filter, args)
        SilaOrderWorkflowSql.Execute(connection, transaction, "DELETE FROM dbo.TblQaidNo WHERE " & filter, args)
        ' Clears the header's journal reference so the invoice no longer points at the removed
        ' entries.
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "UPDATE dbo.TblFatora SET QaidID=0 WHERE DocumentType=@s AND FatoraID=@f",
            "@s", sheetId, "@f", fatoraId)
        ' Balances are refreshed in one batched call only when a tree was affected; an empty array
        ' is returned when nothing matched.
        If affected.Count > 0 Then SilaInventoryAtomicOperations.RefreshAccountsBatched(affected, connection, transaction)
        Return affected.ToArray()
    End Function

End Class
