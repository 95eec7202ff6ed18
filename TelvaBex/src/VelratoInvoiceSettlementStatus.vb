' Decides whether invoices are fully covered by the receipts linked to them in TblEsalAndFatora,
' and switches TblFatora.FatoraType between 1 and 0 to match. Refresh runs one SQL batch for a
' single invoice. RefreshForReceipt and RefreshForReceiptCommitted use InvoicesOfReceipt to find
' the invoices tied to a receipt, call Refresh for each, and collect the results as
' SettlementChange records. The committed variant opens its own connection, commits its
' transaction and only then logs history. StatusNote turns a list of changes into a one-line
' message.
Imports System.Data.SqlClient

''' <summary>
''' يحدد إن كانت فاتورة صارت خالص لأن الإيصالات المحمّلة عليها غطّت قيمتها أو عادت غير خالص،
''' ويحدّث TblFatora.FatoraType (0=خالص، 1=غير خالص). يُستبعد المحذوف والمعلّق.
''' </summary>
Public NotInheritable Class VelratoInvoiceSettlementStatus

    ''' <summary>أنواع المستندات التي تُحتسب حالة سدادها.</summary>
    Private Const InvoiceKinds As String = "1,2,3,4,5,13,14,15,16,17,18"

    ''' <summary>
    ''' The batch takes update and range locks on the invoice row, so concurrent refreshes of the
    ''' same invoice wait for each other. It returns -1 without changes for a non-0/1 type, a
    ''' missing tree, a pending or deleted invoice, or an unlisted sheet kind. The scope is two
    ''' hops: receipts on this invoice, other invoices sharing those receipts, then those invoices'
    ''' other receipts. Paid means value plus discount; owed means net minus paid minus card. Any
    ''' currency mismatch switches the comparison to base amounts with a 0.01 tolerance; otherwise
    ''' owed 100, paid 99.996 is covered. With no receipts, the invoice is never covered.
    ''' </summary>
    Private Const RefreshSql As String =
        "SET NOCOUNT ON; " &
        "IF OBJECT_ID(N'dbo.TblEsalAndFatora',N'U') IS NULL BEGIN SELECT CAST(-1 AS int) Result; RETURN; END; " &
        "DECLARE @type bigint,@curr bigint,@tree bigint,@wait bigint,@del int,@kind bigint; " &
        "SELECT @type=f.FatoraType,@curr=f.CurrID,@tree=f.TreeID,@wait=f.DocumentWait,@del=f.Del,@kind=s.DocumentType " &
        "FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@id AND f.DocumentType=@sheet; " &
        "IF @type IS NULL OR @type NOT IN(0,1) OR ISNULL(@tree,0)<=0 OR ISNULL(@wait,0)=1 OR ISNULL(@del,0)=1 OR ISNULL(@kind,0) NOT IN(1,2,3,4,5,13,14,15,16,17,18) " &
        "BEGIN SELECT CAST(-1 AS int) Result; RETURN; END; " &
        "DECLARE @r TABLE(EsalID bigint,Sheet bigint,PRIMARY KEY(EsalID,Sheet)); " &
        "DECLARE @g TABLE(FatoraID bigint,Sheet bigint,PRIMARY KEY(FatoraID,Sheet)); " &
        "INSERT @r SELECT DISTINCT l.EsalID,l.EsalDocumentType FROM dbo.TblEsalAndFatora l WHERE l.FatoraID=@id AND l.FatoraDocumentType=@sheet AND l.EsalID>0 AND l.EsalDocumentType>0; " &
        "INSERT @g VALUES(@id,@sheet); " &
        "INSERT @g SELECT DISTINCT l.FatoraID,l.FatoraDocumentType FROM dbo.TblEsalAndFatora l JOIN @r r ON r.EsalID=l.EsalID AND r.Sheet=l.EsalDocumentType WHERE l.FatoraID>0 AND l.FatoraDocumentType>0 AND NOT(l.FatoraID=@id AND l.FatoraDocumentType=@sheet); " &
        "INSERT @r SELECT DISTINCT l.EsalID,l.EsalDocumentType FROM dbo.TblEsalAndFatora l JOIN @g g ON g.FatoraID=l.FatoraID AND g.Sheet=l.FatoraDocumentType WHERE l.EsalID>0 AND l.EsalDocumentType>0 AND NOT EXISTS(SELECT 1 FROM @r x WHERE x.EsalID=l.EsalID AND x.Sheet=l.EsalDocumentType); " &
        "DECLARE @n int,@paidCurr decimal(19,4),@paidBase decimal(19,4),@owedCurr decimal(19,4),@owedBase decimal(19,4),@mixed int; " &
        "SELECT @n=COUNT(*),@paidCurr=ISNULL(SUM(ISNULL(e.CurrEsalAlQema,0)+ISNULL(e.CurrEsalAlkhasm,0)),0),@paidBase=ISNULL(SUM(ISNULL(e.EsalAlQema,0)+ISNULL(e.EsalAlkhasm,0)),0),@mixed=SUM(CASE WHEN ISNULL(e.CurrID,0)<>ISNULL(@curr,0) THEN 1 ELSE 0 END) " &
        "FROM dbo.TblEsal e JOIN @r r ON r.EsalID=e.EsalID AND r.Sheet=e.DocumentType WHERE ISNULL(e.Del,0)<>1 AND ISNULL(e.DocumentWait,0)<>1; " &
        "SELECT @owedCurr=ISNULL(SUM(ISNULL(f.CurrFatoraAlsafy,0)-ISNULL(f.CurrFatoraAlmadfo,0)-ISNULL(f.CurrFatoraAlmadfoCard,0)),0),@owedBase=ISNULL(SUM(ISNULL(f.FatoraAlsafy,0)-ISNULL(f.FatoraAlmadfo,0)-ISNULL(f.FatoraAlmadfoCard,0)),0),@mixed=ISNULL(@mixed,0)+SUM(CASE WHEN ISNULL(f.CurrID,0)<>ISNULL(@curr,0) THEN 1 ELSE 0 END) " &
        "FROM dbo.TblFatora f JOIN @g g ON g.FatoraID=f.FatoraID AND g.Sheet=f.DocumentType WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1; " &
        "DECLARE @covered bit=CASE WHEN ISNULL(@n,0)=0 THEN 0 WHEN ISNULL(@mixed,0)=0 THEN CASE WHEN @paidCurr>=@owedCurr-0.005 THEN 1 ELSE 0 END ELSE CASE WHEN @paidBase>=@owedBase-0.01 THEN 1 ELSE 0 END END; " &
        "IF @covered=1 AND @type=1 BEGIN " &
        "UPDATE dbo.TblFatora SET FatoraType=0,DocumentDateSadad=CAST(GETDATE() AS date) WHERE FatoraID=@id AND DocumentType=@sheet; " &
        "SELECT CAST(0 AS int) Result; RETURN; END; " &
        "IF @covered=0 AND @revert=1 AND @type=0 BEGIN " &
        "UPDATE dbo.TblFatora SET FatoraType=1,DocumentDateSadad=NULL WHERE FatoraID=@id AND DocumentType=@sheet; " &
        "SELECT CAST(1 AS int) Result; RETURN; END; " &
        "SELECT CAST(-1 AS int) Result;"

    ''' <summary>
    ''' Result codes: 0 means it became paid, 1 means it became unpaid, and -1 covers skipped
    ''' invoices, unchanged invoices and rejected arguments.
    ''' </summary>
    Public Const NoChange As Integer = -1

    ''' <summary>
    ''' Callers use only the shared members, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ── فاتورة واحدة ──

    ''' <summary>يعيد 0 عند الصيرورة خالصًا، 1 عند العودة غير خالص، -1 دون تغيير.</summary>
    Public Shared Function Refresh(connection As SqlConnection, transaction As SqlTransaction, invoiceId As Long,
                                   invoiceSheet As Long, allowRevert As Boolean) As Integer
        ' Non-positive keys return -1 without a database call. A non-null transaction must belong
        ' to this connection, or the command will not execute.
        If connection Is Nothing OrElse invoiceId <= 0 OrElse invoiceSheet <= 0 Then Return NoChange
        Using command As New SqlCommand(RefreshSql, connection, transaction)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = invoiceId
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = invoiceSheet
            ' Marking an invoice paid happens regardless of this flag. Setting an invoice back to
            ' unpaid happens only when it is true.
            command.Parameters.Add("@revert", SqlDbType.Bit).Value = allowRevert
            Dim scalar As Object = command.ExecuteScalar()
            ' Every path of the batch selects one Result row; this guard maps an empty or null
            ' scalar to -1 anyway.
            If scalar Is Nothing OrElse IsDBNull(scalar) Then Return NoChange
            Return Convert.ToInt32(scalar)
        End Using
    End Function

    ' ── الإيصالات ──

    Public Shared Function InvoicesOfReceipt(connection As SqlConnection, transaction As SqlTransaction,
                                             receiptId As Long, receiptSheet As Long) As List(Of KeyValuePair(Of Long, Long))
        Dim result As New List(Of KeyValuePair(Of Long, Long))
        If connection Is Nothing OrElse receiptId <= 0 OrElse receiptSheet <= 0 Then Return result
        ' When the link table does not exist, nothing is selected and the loop below yields an
        ' empty list.
        Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblEsalAndFatora',N'U') IS NOT NULL SELECT DISTINCT FatoraDocumentType,FatoraID FROM dbo.TblEsalAndFatora WHERE EsalID=@e AND EsalDocumentType=@s AND FatoraID>0 AND FatoraDocumentType>0", connection, transaction)
            command.Parameters.Add("@e", SqlDbType.BigInt).Value = receiptId
            command.Parameters.Add("@s", SqlDbType.BigInt).Value = receiptSheet
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Each pair holds the sheet as Key and the invoice id as Value, so callers
                    ' pass Value as the id and Key as the sheet.
                    result.Add(New KeyValuePair(Of Long, Long)(Convert.ToInt64(reader(0)), Convert.ToInt64(reader(1))))
                End While
            End Using
        End Using
        Return result
    End Function

    Public Shared Function RefreshForReceipt(connection As SqlConnection, transaction As SqlTransaction,
                                             receiptId As Long, receiptSheet As Long, allowRevert As Boolean) As List(Of SettlementChange)
        Dim changes As New List(Of SettlementChange)()
        ' All refreshes share the caller's transaction; committing or rolling back is left to the
        ' caller.
        For Each item In InvoicesOfReceipt(connection, transaction, receiptId, receiptSheet)
            Dim state As Integer = Refresh(connection, transaction, item.Value, item.Key, allowRevert)
            ' A state of 0 is recorded as BecamePaid, and a state of 1 as not paid.
            If state <> NoChange Then changes.Add(New SettlementChange(item.Key, item.Value, state = 0))
        Next
        Return changes
    End Function

    ''' <summary>يعيد التحديث في اتصال ومعاملة خاصين به ليُشغّل بعد نجاح حفظ/حذف الإيصال.</summary>
    Public Shared Function RefreshForReceiptCommitted(receiptId As Long, receiptSheet As Long, allowRevert As Boolean,
                                                      Optional extraInvoices As IEnumerable(Of KeyValuePair(Of Long, Long)) = Nothing) As List(Of SettlementChange)
        Try
            Dim changes As New List(Of SettlementChange)()
            ' A separate connection lets this run after the receipt's own save or delete
            ' transaction has finished.
            Using connection As New SqlConnection(OBJ.SQLconn.ConnectionString)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    Dim scope = InvoicesOfReceipt(connection, transaction, receiptId, receiptSheet)
                    ' فواتير أُزيلت من ربط الإيصال: يُعاد احتساب حالتها أيضًا.
                    If extraInvoices IsNot Nothing Then
                        ' Invoices whose link to the receipt was removed no longer come back from
                        ' the link query, so callers pass them here to get a recount.
                        For Each removed In extraInvoices
                            ' KeyValuePair equality compares both sheet and id, so an invoice
                            ' already in scope is not refreshed twice. Pairs with non-positive
                            ' parts are dropped.
                            If removed.Key > 0 AndAlso removed.Value > 0 AndAlso Not scope.Contains(removed) Then scope.Add(removed)
                        Next
                    End If
                    For Each item In scope
                        Dim state As Integer = Refresh(connection, transaction, item.Value, item.Key, allowRevert)
                        If state <> NoChange Then changes.Add(New SettlementChange(item.Key, item.Value, state = 0))
                    Next
                    ' If anything before this throws, disposing the uncommitted transaction rolls
                    ' it back, and the catch returns Nothing rather than an empty list.
                    transaction.Commit()
                End Using
            End Using
            ' History is written only after the commit succeeds, so it never records a change that
            ' was rolled back.
            WriteHistory(changes)
            Return changes
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each change is logged in its own try block, so one failed entry does not stop the rest. The
    ''' text records the direction of the change and the current time.
    ''' </summary>
    Private Shared Sub WriteHistory(changes As IEnumerable(Of SettlementChange))
        If changes Is Nothing Then Exit Sub
        For Each change In changes
            Try
                SetUserHistory(change.InvoiceSheet, change.InvoiceId, If(change.BecamePaid, "سداد الفاتورة", "إلغاء سداد الفاتورة"),
                               If(change.BecamePaid, "صارت الفاتورة خالص لأن الإيصالات المحمّلة عليها غطّت قيمتها", "عادت الفاتورة غير خالص لأن الإيصالات المحمّلة عليها لم تعد تغطي قيمتها") & " عند الساعة: " & Now & "  ")
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Counts each direction separately and joins the sentences with spaces. For example, 1 paid
    ''' and 3 unpaid give the single-invoice paid sentence followed by the count sentence with 3.
    ''' Null input returns an empty string, and an empty list joins to an empty string.
    ''' </summary>
    Public Shared Function StatusNote(changes As IEnumerable(Of SettlementChange)) As String
        If changes Is Nothing Then Return ""
        Dim nowPaid As Integer = changes.Count(Function(c) c.BecamePaid)
        Dim nowUnpaid As Integer = changes.Count(Function(c) Not c.BecamePaid)
        Dim parts As New List(Of String)()
        If nowPaid = 1 Then parts.Add("صارت الفاتورة خالص لأن المدفوع غطّى قيمتها.")
        If nowPaid > 1 Then parts.Add("فواتير صارت خالص: " & nowPaid & ".")
        If nowUnpaid = 1 Then parts.Add("عادت الفاتورة غير خالص لأن المدفوع لم يعد يغطي قيمتها.")
        If nowUnpaid > 1 Then parts.Add("فواتير عادت غير خالص: " & nowUnpaid & ".")
        Return String.Join(" ", parts)
    End Function

    ''' <summary>
    ''' An immutable record of one status flip, identified by sheet and invoice id.
    ''' </summary>
    Public NotInheritable Class SettlementChange
        Public ReadOnly Property InvoiceSheet As Long
        Public ReadOnly Property InvoiceId As Long
        Public ReadOnly Property BecamePaid As Boolean

        Public Sub New(sheet As Long, id As Long, paid As Boolean)
            InvoiceSheet = sheet
            InvoiceId = id
            BecamePaid = paid
        End Sub
    End Class

End Class
