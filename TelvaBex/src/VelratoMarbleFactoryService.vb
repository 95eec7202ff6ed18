' These are helpers of the marble-factory service class. They round invoice amounts, classify
' document forms, resolve the category of a service operation, and keep invoice lines in their
' displayed positions when saved operations replace existing lines. KeepReplacedLinePlaces takes a
' line order captured earlier and swaps each replaced line ID for the new ID from the save result.
' It reconciles that list with the sheet's current lines and rewrites the order only if it
' differs. CloneInvoiceDetails runs a connection-level overload inside a serializable transaction,
' then an optional callback and a context check, and commits last.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>
    ''' Magnitudes of 10^15 or more are rejected. Anything smaller is rounded to three decimals with
    ''' midpoints away from zero, so 1.2345 becomes 1.235 and -1.2345 becomes -1.235.
    ''' </summary>
    Private Shared Function Money3(ByVal value As Decimal) As Decimal
        If Math.Abs(value) >= 1000000000000000D Then Throw New ArgumentException("قيمة سطر الفاتورة تتجاوز الحد المسموح.")
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function IsOutgoingForm(ByVal header As DataRow) As Boolean
        Dim form As Decimal = N(header, "DocumentFormType")
        ' Only form codes 1, 5 and 17 count as outgoing.
        Return form = 1D OrElse form = 5D OrElse form = 17D
    End Function

    Private Shared Function ResolveCatalogCategory(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal operation As VelratoMarbleOperationDraft) As String
        Dim rows As DataTable = Query(con, tx, "SELECT i.ItemName,s.Category FROM dbo.TblItem i LEFT JOIN dbo.TblMarbleService s ON s.ServiceItemID=i.ItemID WHERE i.ItemID=@item", "@item", operation.ServiceItemID)
        ' Anything other than exactly one item row falls back to the operation-based category
        ' resolution.
        If rows.Rows.Count <> 1 Then Return ResolveOperationCategory(con, tx, operation)
        ' A null Category is passed as an empty string, together with the item name.
        Return SilaMarbleCategories.Effective(If(rows.Rows(0).IsNull("Category"), "", T(rows.Rows(0), "Category")), T(rows.Rows(0), "ItemName"))
    End Function

    Private Shared Function ReadDisplayLineOrder(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long) As List(Of Long)
        ' When line ordering isn't available, the empty list makes KeepReplacedLinePlaces compare
        ' two empty orders and write nothing.
        If Not VelratoDocumentLineOrder.IsReady(con, tx, True) Then Return New List(Of Long)()
        ' UPDLOCK and HOLDLOCK hold the sheet's lines until the transaction ends, so the order
        ' read here can't change before ApplyWithin writes.
        Dim sql As String = "SELECT h.IDNumber FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet ORDER BY " & VelratoDocumentLineOrder.OrderSql(True, "h")
        Return (From r As DataRow In Query(con, tx, sql, "@invoice", invoice, "@sheet", sheet).AsEnumerable() Select L(r, "IDNumber")).ToList()
    End Function

    Private Sub KeepReplacedLinePlaces(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal draft As VelratoMarbleGroupDraft, ByVal result As VelratoMarbleSaveResult, ByVal before As List(Of Long))
        If before.Count = 0 Then Return
        Dim displayedOriginalLines As List(Of Long) = ReadDisplayLineOrder(con, tx, draft.FatoraID, draft.SheetID)
        Dim order As New List(Of Long)(before)
        For Each operation As VelratoMarbleOperationDraft In draft.Operations
            Dim newLine As Long
            If operation.ReplacesInvoiceLineID > 0 AndAlso result.OperationLineIDs.TryGetValue(operation.OperationID, newLine) Then
                Dim index As Integer = order.IndexOf(operation.ReplacesInvoiceLineID)
                If index >= 0 Then order(index) = newLine
            End If
        Next
        Dim originalLines As New HashSet(Of Long)(displayedOriginalLines)
        ' This drops IDs no longer on the sheet, as well as duplicates.
        order = order.Where(Function(line As Long) originalLines.Contains(line)).Distinct().ToList()
        Dim orderedLines As New HashSet(Of Long)(order)
        ' Current lines missing from the captured order are appended in their displayed sequence.
        For Each line As Long In displayedOriginalLines
            If orderedLines.Add(line) Then order.Add(line)
        Next
        If Not order.SequenceEqual(displayedOriginalLines) Then VelratoDocumentLineOrder.ApplyWithin(con, tx, True, draft.SheetID, draft.FatoraID, order)
    End Sub

    Public Function CloneInvoiceDetails(ByVal sourceInvoice As Long, ByVal sourceSheet As Long, ByVal targetInvoice As Long, ByVal targetSheet As Long, ByVal lineMap As IDictionary(Of Long, Long), Optional ByVal beforeCommit As Action = Nothing) As SilaMarbleCloneResult
        ' Every ID must be positive.
        If sourceInvoice <= 0 OrElse sourceSheet <= 0 OrElse targetInvoice <= 0 OrElse targetSheet <= 0 Then Throw New ArgumentException("هوية الفاتورة غير صحيحة.")
        Using con As SqlConnection = OpenConnection()
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Dim cloneResult As SilaMarbleCloneResult = CloneInvoiceDetails(con, tx, sourceInvoice, sourceSheet, targetInvoice, targetSheet, lineMap)
                ' If the callback or AssertContext throws, Commit is skipped and disposing the
                ' transaction rolls back the clone.
                If beforeCommit IsNot Nothing Then beforeCommit()
                AssertContext()
                tx.Commit()
                Return cloneResult
            End Using
        End Using
    End Function

End Class
