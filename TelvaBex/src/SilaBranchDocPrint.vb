' Builds SHA-256 fingerprints of stored documents that do not change with row order, thread
' culture or trivial formatting differences. Compute reads one header row by family (invoice F,
' receipt E, journal Q, voucher T) and renders chosen columns through Row and ValueText. It
' gathers child and linked rows as prefixed text lines, sorts them ordinally, and hashes the
' joined canonical text. Every query runs through Read on the caller's connection and optional
' transaction. Optional tables and columns are probed first with TableExists or ColumnExists, so
' most absent schema simply adds no lines. OfWorkOrder and ComputeWorkOrder hash a work order the
' same way from fields and cost lines supplied by VelratoWorkOrderCardService.
Option Strict On

Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

''' <summary>
''' Canonical deep-print digest of a document's content.
'''
''' <para>The digest covers a document's header columns plus its posting lines
''' and dependent rows, in a stable canonical form. Values are normalised
''' (numbers rounded to 6 decimals, zero/empty written as "~"), the lines are
''' sorted by ordinal string order, and the digest is lowercase hex SHA-256.</para>
''' </summary>
Public NotInheritable Class SilaBranchDocPrint
    ''' <summary>
    ''' All numeric, date and hex formatting goes through the invariant culture, so the same data
    ''' yields the same digest whatever culture the calling thread uses.
    ''' </summary>
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ' Header columns per branch. The document number is only included when
    ' includeNumber is set.
    Private Shared ReadOnly InvoiceHeader() As String = {"DocumentNo", "DocumentType", "DocumentDate", "EstehqaqDate", "DocumentDateSadad", "TreeID", "TreeCostID", "FatoraSarType", "FatoraType", "FatoraNote", "FatoraDetailsNote", "Note", "FatoraTotal", "FatoraAlkhasm", "FatoraAlsafy", "CurrFatoraTotal", "CurrFatoraAlkhasm", "CurrFatoraAlsafy", "CurrID", "CurrSarf", "DocumentWait", "StoreID", "FromStoreID", "ToStoreID", "TreeID_Mandob", "MandobSarNisba", "ShippingComID", "ShippingCustomerName", "ShippingCustomerMobile", "ShippingAdress", "ShippingItemDetails", "ShippingKmia", "ShippingRajaa", "ShippingNote", "FatoraGridNote", "TreeID_Card", "AddSarNisba", "TreeID_2", "TreeID_Khazena", "GarmetraAmalID", "Del", "FatoraAlmadfo", "FatoraAlmadfoCard", "CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard", "BranchID", "ProjectID", "ProjectItemID", "DocumentDateTaslem", "ExpenseAllocationMode", "ManualExpenseAllocation", "FatoraGarmetraPayShraID", "FatoraGarmetraPayShraType", "FatoraGarmetraDocumentType", "FatoraPayShraID", "FatoraPayShraType", "FatoraDocumentType"}
    ' Invoice line columns.
    Private Shared ReadOnly InvoiceLine() As String = {"ItemID", "ItemName", "UnitID", "UnitKmia", "FatoraKmia", "Kmia", "Sar", "CurrSar", "Sum", "MontajItemNisba", "ItemAlKhasm", "CurrID", "CurrSarf", "StoreID", "Note", "ItemAledafat", "RecNote", "SlahiaDate", "HideRow", "CysarexBarcode", "Alhozma", "Aladad", "Alertefa", "Alard", "Altol", "KmiaNisba", "TreeCostID", "GarmetraAmalID", "ItemBayan", "IsEntajRow", "CostAllocationPercent", "ManualExpenseAllocation", "BranchID", "ProjectID", "ProjectItemID"}

    ''' <summary>
    ''' Column order here, not schema order, fixes the order of pairs in the header text, because
    ''' Row walks this array. DocumentNo comes first in every header array so that includeNumber can
    ''' drop it.
    ''' </summary>
    Private Shared ReadOnly ReceiptHeader() As String = {"DocumentNo", "DocumentType", "FatoraID", "FatoraType", "DocumentDate", "TreeID_ma", "TreeID_da", "TreeCostID", "TreeCostID_ma", "TreeCostID_da", "EsalAlQema", "EsalAlkhasm", "CurrEsalAlQema", "CurrEsalAlkhasm", "EsalNote", "CurrID", "CurrSarf", "EsalAlQema_da", "CurrEsalAlQema_da", "CurrID_da", "CurrSarf_da", "EsalAlQema_ma", "CurrEsalAlQema_ma", "CurrID_ma", "CurrSarf_ma", "TreeID_Customer", "DocumentWait", "GarmetraAmalID", "Del", "BranchID", "ProjectID", "ProjectItemID"}

    ' Reservation fields on a receipt header. The full reservation fragment
    ' adds TreeName_da and is written as "~H|..." only when any of the own
    ' fields carries a value.
    Private Shared ReadOnly ReservationOwn() As String = {"WelvezoHajezType", "WelvezoAlsefa", "WelvezoHajezKmia", "WelvezoNaqlCityID", "WelvezoNaqlListID", "WelvezoNaqlListPrice", "WelvezoNaqlQema", "WelvezoFactory", "WelvezoFatoraNo", "TreeMobile1", "TreeMobile2", "TreeNote", "TreeID_DriverNisba", "NaqabaQema", "BaladyQema", "DriverQema", "ChDriverCost"}
    ''' <summary>
    ''' Adds TreeName_da to the reservation fields for the written fragment only; the emptiness test
    ''' in AddReceiptExtras looks at ReservationOwn alone.
    ''' </summary>
    Private Shared ReadOnly ReservationHeader() As String = ReservationOwn.Concat({"TreeName_da"}).ToArray()

    ''' <summary>
    ''' Journal header columns, keyed by QaidID in Compute.
    ''' </summary>
    Private Shared ReadOnly JournalHeader() As String = {"DocumentNo", "DocumentType", "DocumentDate", "QaidNote", "DocumentWait", "Del", "BranchID", "ProjectID", "ProjectItemID"}
    ''' <summary>
    ''' Each journal line is rendered with these columns, both for journals and for the journal a
    ''' voucher points to.
    ''' </summary>
    Private Shared ReadOnly JournalLine() As String = {"DocumentType", "TreeID", "TreeCostID", "GarmetraAmalID", "GarmetraAmalHarakaType", "ma", "da", "Currma", "Currda", "CurrID", "CurrSarf", "Note", "RecNote", "BranchID", "ProjectID", "ProjectItemID"}

    ''' <summary>
    ''' Voucher header columns; the voucher's lines come from the journal named by its QaidID
    ''' column, which is not hashed itself.
    ''' </summary>
    Private Shared ReadOnly VoucherHeader() As String = {"DocumentNo", "DocumentType", "DocumentDate", "HeaderTreeID", "HeaderTreeCostID", "CurrID", "CurrSarf", "Note", "BranchID", "ProjectID", "ProjectItemID", "DocumentWait", "Del"}

    ' Child rows of an invoice (manufacturing batch, marble work, expenses).
    Private Shared ReadOnly BatchColumns() As String = {"AllocationMode", "DiscountPercent"}
    ''' <summary>
    ''' Batch output columns. OutputLineID is left out so that outputs are identified by SortOrder,
    ''' which contribution lines also use.
    ''' </summary>
    Private Shared ReadOnly BatchOutputColumns() As String = {"SortOrder", "OverheadPercent", "ManualOverheadAmount", "RecipeLoaded", "Del"}
    ''' <summary>
    ''' Contribution columns; the owning output is added separately as its SortOrder prefix.
    ''' </summary>
    Private Shared ReadOnly BatchContributionColumns() As String = {"RawItemID", "RawUnitID", "RawUnitFactor", "RawStoreID", "SlahiaDate", "PlannedBaseQuantity", "ActualBaseQuantity", "IsManual"}
    Private Shared ReadOnly MarbleGroupColumns() As String = {"LengthCm", "WidthCm", "ThicknessCm", "PieceCount", "ParcelReference", "SourceBarcodeID"}
    ''' <summary>
    ''' Includes the G-prefixed aliases that the operation query joins in from the parent marble
    ''' group, so edits to a group's dimensions also change its operation lines.
    ''' </summary>
    Private Shared ReadOnly MarbleOperationColumns() As String = {"ServiceItemID", "SalesUnit", "Edges", "ManualSalesQuantity", "SalesQuantity", "SellingPrice", "TechnicianTreeID", "WageUnit", "WageKind", "WageRate", "ManualWageQuantity", "WageQuantity", "GLength", "GWidth", "GThick", "GPieces"}
    ''' <summary>
    ''' Cut wage rows carry the same G-prefixed group dimensions as operations.
    ''' </summary>
    Private Shared ReadOnly MarbleCutColumns() As String = {"TechnicianTreeID", "WageKind", "WageRate", "GLength", "GWidth", "GThick", "GPieces"}
    ''' <summary>
    ''' Used only for the batch expense fragment; the dependent-table pass renders TblFatoraExpense
    ''' with all columns instead.
    ''' </summary>
    Private Shared ReadOnly InvoiceExpenseColumns() As String = {"TreeID", "CurrID", "CurrSarf", "CurrCredit", "CurrDebit", "Note", "SortOrder", "Del"}

    ''' <summary>
    ''' Private constructor; the class only exposes shared functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Canonical deep digest of one document: family F (invoice), E (receipt),
    ''' Q (journal), T (voucher). Returns lowercase hex SHA-256 (64 chars), or
    ''' an empty string when the document is not found.
    ''' </summary>
    Public Shared Function Compute(c As SqlConnection, tx As SqlTransaction,
                                   family As Char, headerKey As Long,
                                   Optional includeNumber As Boolean = True) As String
        ' A null connection fails at once, before any query. An unknown family is rejected further
        ' down, after the connection check.
        If c Is Nothing Then Throw New ArgumentNullException("c")

        Dim headerText As String = Nothing
        Dim lines As New List(Of String)()

        ' headerKey is the header row's IDNumber for F, E and T, and the QaidID for Q. Child rows
        ' are then found through other keys read from that header.
        Select Case family
            Case "F"c
                ' A missing header yields an empty string, not an exception; callers can treat an
                ' empty string as "document not found".
                Dim head As DataTable = Read(c, tx, "SELECT * FROM dbo.TblFatora WHERE IDNumber = @k", headerKey)
                If head.Rows.Count = 0 Then Return String.Empty
                headerText = Row(head.Rows(0), InvoiceHeader, includeNumber)
                ' Item lines are keyed by the header's FatoraID and DocumentType, not by
                ' headerKey. A header lacking either value gives 0 through Num and matches no
                ' lines.
                Dim items As DataTable = Read(c, tx, "SELECT * FROM dbo.TblFatoraHaraka WHERE FatoraID = @a AND DocumentType = @b", Num(head.Rows(0), "FatoraID"), Num(head.Rows(0), "DocumentType"))
                For Each r As DataRow In items.Rows
                    ' Item lines always pass True; InvoiceLine has no DocumentNo, so includeNumber
                    ' has no effect here.
                    lines.Add(Row(r, InvoiceLine, True))
                Next
                ' In-document content beyond the item lines: settlements,
                ' marble work, manufacturing batches — all FatoraID-scoped.
                AddInvoiceExtras(c, tx, Num(head.Rows(0), "FatoraID"), Num(head.Rows(0), "DocumentType"), lines)
                ' Dependent rows scoped to the header by FatoraID + document type.
                For Each depTable As String In {"TblFatoraExpense", "TblFatoraNisba", "TblSerialNumber"}
                    ' Each dependent table is optional; if it is absent, it adds no lines.
                    If TableExists(c, tx, depTable) Then
                        Dim dep As DataTable = Read(c, tx, "SELECT * FROM dbo." & depTable & " WHERE FatoraID = @a AND DocumentType = @b", Num(head.Rows(0), "FatoraID"), Num(head.Rows(0), "DocumentType"))
                        For Each r As DataRow In dep.Rows
                            ' The table-name prefix keeps rows from different dependent tables
                            ' apart, even if their column text happened to match.
                            lines.Add(depTable & ":" & AllColumns(r, c, tx, depTable))
                        Next
                    End If
                Next
            Case "E"c
                Dim head As DataTable = Read(c, tx, "SELECT * FROM dbo.TblEsal WHERE IDNumber = @k", headerKey)
                If head.Rows.Count = 0 Then Return String.Empty
                ' The receipt's charges, links and reservation fragment are keyed by its EsalID
                ' and DocumentType.
                headerText = Row(head.Rows(0), ReceiptHeader, includeNumber)
                If TableExists(c, tx, "TblCurrencyEsalCharge") Then
                    Dim charges As DataTable = Read(c, tx, "SELECT * FROM dbo.TblCurrencyEsalCharge WHERE EsalID = @a AND DocumentType = @b", Num(head.Rows(0), "EsalID"), Num(head.Rows(0), "DocumentType"))
                    For Each r As DataRow In charges.Rows
                        ' Charge rows have no prefix, so they sort in among any other unprefixed
                        ' lines.
                        lines.Add(AllColumns(r, c, tx, "TblCurrencyEsalCharge"))
                    Next
                End If
                ' In-document content beyond charges: invoice links and the
                ' reservation fragment.
                AddReceiptExtras(c, tx, Num(head.Rows(0), "EsalID"), Num(head.Rows(0), "DocumentType"), head.Rows(0), lines)
            Case "Q"c
                Dim head As DataTable = Read(c, tx, "SELECT * FROM dbo.TblQaidNo WHERE QaidID = @k", headerKey)
                If head.Rows.Count = 0 Then Return String.Empty
                headerText = Row(head.Rows(0), JournalHeader, includeNumber)
                ' For a journal, the header key is itself the QaidID that its lines carry.
                AddJournalLines(c, tx, headerKey, lines)
            Case "T"c
                ' The voucher table is optional; if it is missing, the result is empty, the same
                ' as a missing document.
                If Not TableExists(c, tx, "TblFinancialTxn") Then Return String.Empty
                Dim head As DataTable = Read(c, tx, "SELECT * FROM dbo.TblFinancialTxn WHERE IDNumber = @k", headerKey)
                If head.Rows.Count = 0 Then Return String.Empty
                headerText = Row(head.Rows(0), VoucherHeader, includeNumber)
                ' A voucher with no QaidID gives 0 through Num, and AddJournalLines then adds
                ' nothing.
                AddJournalLines(c, tx, Num(head.Rows(0), "QaidID"), lines)
            Case Else
                Throw New ArgumentException("family")
        End Select

        ' Ordinal sorting makes the digest independent of the order in which the database returns
        ' rows or the code adds them. Lines starting with "~" (0x7E) sort after ones starting with
        ' letters.
        lines.Sort(StringComparer.Ordinal)
        ' The family letter sits in the first line, so identical header text under two families
        ' still hashes differently. With no lines, the text simply ends with "--" and a line feed.
        Dim canonical As String = "SILA-DOCPRINT-V1|" & family & vbLf & headerText & vbLf & "--" & vbLf & String.Join(vbLf, lines)
        Using sha As SHA256 = SHA256.Create()
            Dim digest As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(canonical))
            Dim sb As New StringBuilder(64)
            For Each b As Byte In digest
                sb.Append(b.ToString("x2", Inv))
            Next
            ' Assigning to the function name sets the return value, which is returned after the
            ' Using block disposes the hasher.
            Compute = sb.ToString()
        End Using
    End Function

    ''' <summary>Self-contained convenience overload.</summary>
    Public Shared Function Compute(connectionString As String, family As Char,
                                   headerKey As Long,
                                   Optional includeNumber As Boolean = True) As String
        ' Opens and disposes its own connection and runs without a transaction, so each call reads
        ' committed data independently of any caller transaction.
        Using c As New SqlConnection(connectionString)
            c.Open()
            Return Compute(c, Nothing, family, headerKey, includeNumber)
        End Using
    End Function

    ''' <summary>
    ''' Work-order canonical string: "SILA-WORKORDER-PRINT-V1", then one LF +
    ''' "Column=value" for each non-empty value of
    ''' VelratoWorkOrderCardService.CarriedFields, then "--" and the cost lines
    ''' sorted by ordinal string order, hashed and rendered as lowercase hex
    ''' SHA-256.
    ''' </summary>
    Public Shared Function OfWorkOrder(fields As IDictionary(Of String, String),
                                       costLines As IEnumerable(Of String)) As String
        ' Field pairs are written in the enumeration order of CarriedFields, not the dictionary's
        ' order. Fields absent from that list are ignored even when present in the dictionary.
        Dim sb As New StringBuilder("SILA-WORKORDER-PRINT-V1")
        For Each carried As VelratoWorkOrderCardField In VelratoWorkOrderCardService.CarriedFields
            Dim v As String = Nothing
            ' A missing key, a null value and an empty string all leave the field out, so they
            ' hash alike. Values are appended as they are, without ValueText escaping.
            If fields IsNot Nothing AndAlso fields.TryGetValue(carried.Column, v) AndAlso Not String.IsNullOrEmpty(v) Then
                sb.Append(vbLf).Append(carried.Column).Append("="c).Append(v)
            End If
        Next
        sb.Append(vbLf).Append("--")
        ' Copying into a new list keeps the caller's sequence unsorted. A null sequence is treated
        ' as empty, leaving just the marker, the fields and "--".
        Dim sortedCosts As New List(Of String)(If(costLines, Enumerable.Empty(Of String)()))
        sortedCosts.Sort(StringComparer.Ordinal)
        For Each line As String In sortedCosts
            sb.Append(vbLf).Append(line)
        Next
        Using sha As SHA256 = SHA256.Create()
            Dim digest As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(sb.ToString()))
            Dim hex As New StringBuilder(64)
            For Each b As Byte In digest
                hex.Append(b.ToString("x2", Inv))
            Next
            OfWorkOrder = hex.ToString()
        End Using
    End Function

    ''' <summary>Work-order digest read from a connection through
    ''' VelratoWorkOrderCardService.CurrentState.</summary>
    Public Shared Function ComputeWorkOrder(c As SqlConnection, tx As SqlTransaction,
                                            workOrderId As Long) As String
        Dim fields As Dictionary(Of String, String) = Nothing
        Dim costLines As List(Of String) = Nothing
        ' A False result from CurrentState gives an empty string without hashing. Otherwise the
        ' fields and cost lines it fills in are passed unchanged to OfWorkOrder.
        If Not VelratoWorkOrderCardService.CurrentState(c, tx, workOrderId, fields, costLines) Then
            Return String.Empty
        End If
        Return OfWorkOrder(fields, costLines)
    End Function

    ' ── per-branch content lines ──────

    ' In-document invoice lines beyond the item grid: "~R|" settlement,
    ' "~X|" linked expense settlement, "~G|"/"~O|"/"~C|" marble group,
    ' operation and cut wage, "~M|" batch fragments ("~M|batch|",
    ' "~M|output|", "~M|contribution|{outputSort}|", "~M|expense|").
    Private Shared Sub AddInvoiceExtras(c As SqlConnection, tx As SqlTransaction,
                                        documentId As Long, sheetId As Long, lines As List(Of String))
        ' FatoraID comes through Num, so a missing or NULL value arrives as 0. In that case no
        ' settlement, marble or batch lines are added.
        If documentId <= 0 Then Return ' the graph is anchored on the FatoraID
        ' Settlements: saved directly on the invoice or via TblEsalAndFatora;
        ' deleted settlements are skipped.
        Dim resv As New HashSet(Of String)(StringComparer.Ordinal)
        ' The HashSet removes duplicates when the same receipt is linked both directly and through
        ' TblEsalAndFatora. For example, receipt 5 of type 2 linked both ways still yields one
        ' "~R|2:5" line.
        Dim rc As DataTable = Read(c, tx, "SELECT EsalID, DocumentType FROM dbo.TblEsal WHERE FatoraID = @a AND FatoraType = @b AND ISNULL(Del, 0) <> 1", documentId, sheetId)
        For Each r As DataRow In rc.Rows
            resv.Add("~R|" & Num(r, "DocumentType").ToString(Inv) & ":" & Num(r, "EsalID").ToString(Inv))
        Next
        If TableExists(c, tx, "TblEsalAndFatora") Then
            ' The join repeats the deleted-row filter on TblEsal, so links to deleted receipts do
            ' not count.
            rc = Read(c, tx, "SELECT x.EsalID, x.EsalDocumentType FROM dbo.TblEsalAndFatora x JOIN dbo.TblEsal e ON e.EsalID = x.EsalID AND e.DocumentType = x.EsalDocumentType AND ISNULL(e.Del, 0) <> 1 WHERE x.FatoraID = @a AND x.FatoraDocumentType = @b", documentId, sheetId)
            For Each r As DataRow In rc.Rows
                resv.Add("~R|" & Num(r, "EsalDocumentType").ToString(Inv) & ":" & Num(r, "EsalID").ToString(Inv))
            Next
        End If
        lines.AddRange(resv)
        ' Expense settlements linked to this invoice, as identity rows.
        rc = Read(c, tx, "SELECT EsalID, DocumentType FROM dbo.TblEsal WHERE FatoraMasrofID = @a AND FatoraType = @b AND ISNULL(Del, 0) <> 1", documentId, sheetId)
        For Each r As DataRow In rc.Rows
            ' Expense settlements point at the invoice through FatoraMasrofID rather than
            ' FatoraID, and are not deduplicated.
            lines.Add("~X|" & Num(r, "DocumentType").ToString(Inv) & ":" & Num(r, "EsalID").ToString(Inv))
        Next

        ' Marble lines need both the group and operation tables. If either is missing, cut wages
        ' are skipped as well.
        If TableExists(c, tx, "TblMarbleGroup") AndAlso TableExists(c, tx, "TblMarbleOperation") Then
            For Each r As DataRow In Read(c, tx, "SELECT * FROM dbo.TblMarbleGroup WHERE FatoraID = @a AND DocumentType = @b AND ISNULL(Del, 0) = 0", documentId, sheetId).Rows
                lines.Add("~G|" & Row(r, MarbleGroupColumns, True))
            Next
            ' Operations filter out their own deleted rows but join the group without a Del
            ' condition.
            For Each r As DataRow In Read(c, tx, "SELECT o.*, g.LengthCm AS GLength, g.WidthCm AS GWidth, g.ThicknessCm AS GThick, g.PieceCount AS GPieces FROM dbo.TblMarbleOperation o JOIN dbo.TblMarbleGroup g ON g.GroupID = o.GroupID WHERE o.FatoraID = @a AND o.DocumentType = @b AND ISNULL(o.Del, 0) = 0", documentId, sheetId).Rows
                lines.Add("~O|" & Row(r, MarbleOperationColumns, True))
            Next
            If TableExists(c, tx, "TblMarbleCutWage") Then
                ' Cut wages exclude rows whose own group is deleted, as well as their own deleted
                ' rows.
                For Each r As DataRow In Read(c, tx, "SELECT w.*, g.LengthCm AS GLength, g.WidthCm AS GWidth, g.ThicknessCm AS GThick, g.PieceCount AS GPieces FROM dbo.TblMarbleCutWage w JOIN dbo.TblMarbleGroup g ON g.GroupID = w.GroupID WHERE w.FatoraID = @a AND w.DocumentType = @b AND ISNULL(w.Del, 0) = 0 AND ISNULL(g.Del, 0) = 0", documentId, sheetId).Rows
                    lines.Add("~C|" & Row(r, MarbleCutColumns, True))
                Next
            End If
        End If

        If TableExists(c, tx, "TblManufacturingBatch") Then
            Dim bt As DataTable = Read(c, tx, "SELECT * FROM dbo.TblManufacturingBatch WHERE FatoraID = @a AND DocumentType = @b", documentId, sheetId)
            If bt.Rows.Count <> 0 Then
                ' Only the first batch row returned is hashed, with no ORDER BY, so a second batch
                ' row for the same invoice would not be counted.
                lines.Add("~M|batch|" & Row(bt.Rows(0), BatchColumns, True))
                Dim ot As DataTable = Read(c, tx, "SELECT * FROM dbo.TblManufacturingBatchOutput WHERE FatoraID = @a AND DocumentType = @b", documentId, sheetId)
                Dim outputSort As New Dictionary(Of Long, String)()
                For Each r As DataRow In ot.Rows
                    ' Records each output's SortOrder under its OutputLineID, so contribution
                    ' lines can name their output without hashing its identity. A NULL SortOrder
                    ' becomes "0" here.
                    outputSort(Num(r, "OutputLineID")) = Num(r, "SortOrder").ToString(Inv)
                    lines.Add("~M|output|" & Row(r, BatchOutputColumns, True))
                Next
                If TableExists(c, tx, "TblManufacturingBatchContribution") Then
                    For Each r As DataRow In Read(c, tx, "SELECT * FROM dbo.TblManufacturingBatchContribution WHERE FatoraID = @a AND DocumentType = @b", documentId, sheetId).Rows
                        Dim sortOf As String = Nothing
                        outputSort.TryGetValue(Num(r, "OutputLineID"), sortOf)
                        ' A contribution whose OutputLineID matches no output gets "~" in place of
                        ' the sort order.
                        lines.Add("~M|contribution|" & If(sortOf, "~") & "|" & Row(r, BatchContributionColumns, True))
                    Next
                End If
                If TableExists(c, tx, "TblFatoraExpense") Then
                    For Each r As DataRow In Read(c, tx, "SELECT * FROM dbo.TblFatoraExpense WHERE FatoraID = @a AND DocumentType = @b", documentId, sheetId).Rows
                        ' When a batch exists, expense rows appear twice: here with the fixed
                        ' columns, and in Compute's dependent-table pass as "TblFatoraExpense:"
                        ' lines.
                        lines.Add("~M|expense|" & Row(r, InvoiceExpenseColumns, True))
                    Next
                End If
            End If
        End If
    End Sub

    ' In-document receipt content beyond charges: "~L|" invoice link and
    ' "~H|" reservation fragment (written only when any reservation field of
    ' the header carries a value).
    Private Shared Sub AddReceiptExtras(c As SqlConnection, tx As SqlTransaction,
                                        receiptId As Long, sheetId As Long, header As DataRow, lines As List(Of String))
        ' Links are read only when the receipt has an EsalID and the link table exists. The set
        ' removes duplicate pairs from repeated link rows.
        If receiptId > 0 AndAlso TableExists(c, tx, "TblEsalAndFatora") Then
            Dim links As New HashSet(Of String)(StringComparer.Ordinal)
            Dim rc As DataTable = Read(c, tx, "SELECT FatoraID, FatoraDocumentType FROM dbo.TblEsalAndFatora WHERE EsalID = @a AND EsalDocumentType = @b", receiptId, sheetId)
            For Each r As DataRow In rc.Rows
                links.Add("~L|" & Num(r, "FatoraDocumentType").ToString(Inv) & ":" & Num(r, "FatoraID").ToString(Inv))
            Next
            lines.AddRange(links)
        End If

        ' Every field that is empty, zero or NULL renders as "Name=~;". With "~" and ";" stripped,
        ' a header whose reservation fields are all empty leaves only "Name=" pairs. For example,
        ' "WelvezoAlsefa=~;WelvezoFactory=~;" becomes "WelvezoAlsefa=WelvezoFactory=".
        Dim resv As String = Row(header, ReservationOwn, True).Replace("~", "").Replace(";", "")
        ' The expected text lists only the columns the header table actually has, matching Row's
        ' skipping of absent columns. If none exist, both sides are empty and no fragment is
        ' written.
        If resv <> String.Concat(ReservationOwn.Where(Function(name) header.Table.Columns.Contains(name)).Select(Function(name) name & "=")) Then
            lines.Add("~H|" & Row(header, ReservationHeader, True))
        End If
    End Sub

    ' Journal lines (TblQaid.QaidID = header), skipping deleted rows when the
    ' table has a Del column.
    Private Shared Sub AddJournalLines(c As SqlConnection, tx As SqlTransaction, qaidId As Long, lines As List(Of String))
        If qaidId <= 0 Then Return
        ' The Del filter is added only when TblQaid has that column, so the same query works on
        ' schemas without it.
        Dim rc As DataTable = Read(c, tx, "SELECT * FROM dbo.TblQaid WHERE QaidID = @k" &
            If(ColumnExists(c, tx, "TblQaid", "Del"), " AND ISNULL(Del, 0) = 0", ""), qaidId)
        For Each r As DataRow In rc.Rows
            lines.Add(Row(r, JournalLine, True))
        Next
    End Sub

    Private Shared Function TableExists(c As SqlConnection, tx As SqlTransaction, table As String) As Boolean
        ' The 'U' type restricts the check to user tables in the dbo schema. The name is
        ' concatenated into the SQL text, and the callers here only pass literal names.
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo." & table & "', N'U') IS NULL THEN 0 ELSE 1 END", c, tx)
            Return Convert.ToInt32(cmd.ExecuteScalar(), Inv) = 1
        End Using
    End Function

    Private Shared Function ColumnExists(c As SqlConnection, tx As SqlTransaction, table As String, column As String) As Boolean
        ' COL_LENGTH returns NULL for a missing table or column, so either case reports False.
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo." & table & "', N'" & column & "') IS NULL THEN 0 ELSE 1 END", c, tx)
            Return Convert.ToInt32(cmd.ExecuteScalar(), Inv) = 1
        End Using
    End Function

    Private Shared Function Read(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray values As Long()) As DataTable
        Using cmd As New SqlCommand(sql, c, tx)
            ' Allows each query 60 seconds.
            cmd.CommandTimeout = 60
            If values.Length > 0 Then cmd.Parameters.Add(If(values.Length = 1, "@k", "@a"), SqlDbType.BigInt).Value = values(0)
            If values.Length > 1 Then cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = values(1)
            Dim dt As New DataTable
            Using rd As SqlDataReader = cmd.ExecuteReader()
                ' Loading through a reader keeps the provider's column types (Decimal, DateTime,
                ' byte arrays), which ValueText dispatches on.
                dt.Load(rd)
            End Using
            Return dt
        End Using
    End Function

    Private Shared Function Num(r As DataRow, column As String) As Long
        ' Missing columns and NULLs both map to 0, which the callers treat as "no key".
        If Not r.Table.Columns.Contains(column) OrElse IsDBNull(r(column)) Then Return 0
        Return Convert.ToInt64(r(column), Inv)
    End Function

    ''' <summary>
    ''' Produces "Name=value;" for each wanted column that exists, in the order of the wanted array.
    ''' Absent columns leave no trace, so adding a column to the schema changes the digest only once
    ''' it holds data in a listed position.
    ''' </summary>
    Private Shared Function Row(r As DataRow, wanted As String(), includeNumber As Boolean) As String
        Dim sb As New StringBuilder()
        For Each column As String In wanted
            If Not includeNumber AndAlso
                String.Equals(column, "DocumentNo", StringComparison.Ordinal) Then Continue For
            If Not r.Table.Columns.Contains(column) Then Continue For
            sb.Append(column).Append("="c).Append(ValueText(r(column))).Append(";"c)
        Next
        Return sb.ToString()
    End Function

    ' Dependent tables: every current column, minus identity, rowversion and
    ' audit-prefixed columns, in schema order.
    Private Shared Function AllColumns(r As DataRow, c As SqlConnection, tx As SqlTransaction, table As String) As String
        Dim skip As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Type 189 is SQL Server's timestamp/rowversion type. Identity and rowversion values are
        ' skipped because they differ between copies of otherwise equal rows. This query runs
        ' again on every call, once per dependent row.
        Using cmd As New SqlCommand("SELECT name FROM sys.columns WHERE object_id = OBJECT_ID(N'dbo." & table & "', N'U') AND (is_identity = 1 OR system_type_id = 189)", c, tx)
            Using rd As SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    skip.Add(rd.GetString(0))
                End While
            End Using
        End Using
        Dim wanted As New List(Of String)
        For Each column As DataColumn In r.Table.Columns
            If skip.Contains(column.ColumnName) Then Continue For
            ' The prefix match is case-sensitive and anchored at the start. For example,
            ' "CreatedBy" is skipped, but "RecCreated" is kept.
            If Regex.IsMatch(column.ColumnName, "^(Save|Edit|Delete|Created|Updated|Modified)") Then Continue For
            wanted.Add(column.ColumnName)
        Next
        ' Columns follow the DataTable's order, which for SELECT * is the table's schema order.
        Return Row(r, wanted.ToArray(), True)
    End Function

    Friend Shared Function ValueText(value As Object) As String
        ' NULL and missing values become "~", the same marker used for zero and empty text, so
        ' NULL and zero hash alike.
        If value Is Nothing OrElse IsDBNull(value) Then Return "~"
        ' Decimal.Round uses banker's rounding by default. For example, 2.5000005 rounds to 2.5,
        ' and 1.23456789 rounds to 1.234568.
        If TypeOf value Is Decimal Then value = Decimal.Round(CDec(value), 6)
        ' The "0.######" format drops trailing zeros, so a stored 12.340000 renders as "12.34"
        ' whatever its scale. Zero renders as "~".
        If TypeOf value Is Decimal Then Return If(CDec(value) = 0, "~", CDec(value).ToString("0.######", Inv))
        If TypeOf value Is Double OrElse TypeOf value Is Single Then
            ' Floating values are converted to Decimal before rounding, so float and decimal
            ' columns holding the same amount render identically.
            Dim d As Decimal = Decimal.Round(Convert.ToDecimal(value, Inv), 6)
            Return If(d = 0, "~", d.ToString("0.######", Inv))
        End If
        If TypeOf value Is Int32 OrElse TypeOf value Is Int64 OrElse TypeOf value Is Int16 OrElse TypeOf value Is Byte Then
            ' Integers of any listed width print the same way; 0 becomes "~" and 7 becomes "7".
            Return If(Convert.ToInt64(value, Inv) = 0, "~", Convert.ToInt64(value, Inv).ToString(Inv))
        End If
        If TypeOf value Is DateTime Then
            Dim d As DateTime = CDate(value)
            ' A value at midnight renders as a date only, and any other time adds seconds
            ' precision. Fractions of a second are not shown.
            Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("yyyy-MM-dd", Inv), d.ToString("yyyy-MM-dd'T'HH:mm:ss", Inv))
        End If
        If TypeOf value Is TimeSpan Then Return CType(value, TimeSpan).ToString("c", Inv)
        ' False and NULL both render as "~", and True renders as "1".
        If TypeOf value Is Boolean Then Return If(CBool(value), "1", "~")
        ' Binary values become lowercase hex without separators; for example, bytes AB and 01 give
        ' "ab01".
        If TypeOf value Is Byte() Then Return BitConverter.ToString(CType(value, Byte())).Replace("-", "").ToLowerInvariant()
        If TypeOf value Is String Then
            Dim txt As String = CStr(value).Trim()
            If txt.Length = 0 Then Return "~"
            ' The text is trimmed, so surrounding spaces do not change the digest. Backslashes are
            ' escaped first so that later escapes are not doubled: "a;b\c" becomes "a\;b\\c".
            ' Escaping ";" and line breaks keeps values from posing as separators or extra lines.
            Return txt.Replace("\", "\\").Replace(";", "\;").Replace(vbCr, "\r").Replace(vbLf, "\n")
        End If
        ' Any remaining type, such as a Guid, falls back to its invariant string form.
        Return Convert.ToString(value, Inv)
    End Function
End Class
