Imports System.Data.SqlClient

Partial Public NotInheritable Class VelratoOrderDocumentFactory

    ' The workflow books of one type on a company's connection, for callers that hold only its
    ' connection string.
    Public Shared Function OrderTargetBooks(ByVal connectionString As String, ByVal bookType As Integer, ByVal userNo As Long,
                                            Optional ByVal sheetCondition As String = "") As List(Of VelratoOrderTargetBook)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return TargetBooks(connection, Nothing, bookType, userNo, Nothing, sheetCondition)
        End Using
    End Function

    ' The order's own book facts the invoice-from-order path needs before it asks for a basis: its
    ' workflow book type (0 when the book is outside the workflow), its billing policy, and whether
    ' it works through stock permits, so its bill must go to a stop-stock book.
    Public Shared Function ReadSourceOrder(ByVal connectionString As String, ByVal sourceSheetId As Long, ByVal sourceFatoraId As Long) As SilaOrderBillSources
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return ReadOrderFacts(connection, sourceSheetId, sourceFatoraId)
        End Using
    End Function

    ' The order's facts again, and, when the bill needs a stop-stock book, the permit invoice book
    ' configured for it. Nothing when the bill needs no stop-stock book; a result without Book
    ' carries the Problem that stops the creation.
    Public Shared Function ReadSourcesForBill(ByVal connectionString As String, ByVal sourceSheetId As Long, ByVal sourceFatoraId As Long,
                                              ByVal sourceBookType As Integer, ByVal usesStopStock As Boolean) As SilaOrderBillSources
        If Not usesStopStock Then Return Nothing
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim sources = ReadOrderFacts(connection, sourceSheetId, sourceFatoraId)
            Dim invoiceType As Integer = TargetBookType(sourceBookType, SilaDocumentLinkKind.Bill)
            Dim choice = PermitInvoiceBookChoice(connection, Nothing, invoiceType, TargetBooks(connection, Nothing, invoiceType, 0, True))
            sources.Book = choice.Book
            sources.Problem = choice.Problem
            Return sources
        End Using
    End Function

    ' The workflow books the user may create a bill in: books of the target type whose stop-stock
    ' flag matches the bill, within the branch condition; a stop-stock bill keeps only the permit
    ' invoice book configured for its type, the one CreateFromSource accepts.
    Public Shared Function DiscoverTargetBooks(ByVal connectionString As String, ByVal bookType As Integer, ByVal userNo As Long,
                                               ByVal stopStock As Boolean, Optional ByVal sheetCondition As String = "") As List(Of VelratoOrderTargetBook)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim books = TargetBooks(connection, Nothing, bookType, userNo, stopStock, sheetCondition)
            If stopStock Then
                Dim configured As Long = VelratoOrderWorkflowSettings.PermitInvoiceBook(connection, Nothing, bookType)
                If configured > 0 Then books = books.Where(Function(book) book.SheetID = configured).ToList()
            End If
            Return books
        End Using
    End Function

    ' Creates the target document from the order in one transaction of its own, or, when a draft
    ' target of the same kind already stands in the chosen book, returns that one instead of a
    ' second. The chosen book must be one of the user's workflow books within the branch condition.
    Public Shared Function CreateOrFetch(ByVal connectionString As String, ByVal sourceSheetId As Long, ByVal sourceFatoraId As Long,
                                         ByVal request As VelratoOrderCreateRequest, Optional ByVal actor As Long = 0,
                                         Optional ByVal branchScope As String = "") As VelratoOrderCreateResult
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If request.SourceDocType <> sourceSheetId OrElse request.SourceFatoraID <> sourceFatoraId Then
            Throw New ArgumentException("طلب الإنشاء لا يخص المستند المصدر.", NameOf(request))
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim result As New VelratoOrderCreateResult()
                Dim sourceBook = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, sourceSheetId)
                Dim targetType As Integer = TargetBookType(sourceBook.BookType, request.Kind)
                If Not TargetBooks(connection, transaction, targetType, actor, Nothing, branchScope).Any(Function(book) book.SheetID = request.TargetSheetID) Then
                    result.Message = "دفتر المستند الهدف غير متاح لك في هذا الفرع."
                    Return result
                End If
                If Not request.BeyondRemaining AndAlso SilaDocumentLinkService.SchemaReady(connection, transaction) Then
                    Dim pending = SilaOrderWorkflowSql.Query(connection, transaction,
                        "SELECT TOP(1) f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo FROM dbo.TblDocumentLink k " &
                        "JOIN dbo.TblFatora f ON f.DocumentType=k.TargetDocType AND f.FatoraID=k.TargetFatoraID AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)=1 " &
                        "WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.LinkKind=@k AND k.Del=0 AND k.TargetDocType=@t ORDER BY f.FatoraID DESC",
                        "@d", sourceSheetId, "@f", sourceFatoraId, "@k", CInt(request.Kind), "@t", request.TargetSheetID)
                    If pending.Rows.Count = 1 Then
                        result.Created = True
                        result.TargetSheetID = request.TargetSheetID
                        result.TargetFatoraID = SilaOrderWorkflowSql.ToLong(pending.Rows(0)("FatoraID"))
                        result.DocumentNo = Convert.ToString(pending.Rows(0)("DocumentNo"), Globalization.CultureInfo.InvariantCulture)
                        Return result
                    End If
                End If
                result = CreateFromSource(connection, transaction, request, actor, AddressOf SilaOrderWorkflowHost.CanExecute)
                If result.Created Then transaction.Commit() Else transaction.Rollback()
                Return result
            End Using
        End Using
    End Function

    Private Shared Function ReadOrderFacts(ByVal connection As SqlConnection, ByVal sheetId As Long, ByVal fatoraId As Long) As SilaOrderBillSources
        Dim book = VelratoOrderWorkflowSettings.ReadBook(connection, Nothing, sheetId)
        Return New SilaOrderBillSources With {
            .SourceDocType = If(book.Exists AndAlso book.InWorkflow, book.BookType, 0),
            .BillingPolicy = book.BillingPolicy,
            .LinkStopStockAccounting = OrderUsesPermits(connection, Nothing, sheetId, fatoraId)}
    End Function

End Class
