' Reads one branch document from the source SQL database and turns it into the JSON text of an
' offline payload. BuildPayload picks the head table by family (F, E, T, Q, J) and fills a capture
' model through LineOf, FillBranchHeader, FillDroppedFields, FillReceiptReplay and the per-kind
' builders. Some built payloads are then reparsed and extended with an account transaction, a
' marble block or slab measures, and Finish stamps the document number and approval. The resolver
' delegates turn numeric ids into references, and an id that resolves is set to 0 so only the
' reference travels. The constructor reads the base currency, TreeJardType and two table flags
' once, while other probes run per call or are cached in fields that start at -1; LegacyReader
' withholds the newer fields everywhere.
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>The single reader of branch outbox rows: every payload of a row is built through
''' <see cref="BuildPayload"/>, so two readings of a row can never disagree.</summary>
Public NotInheritable Class VelratoBranchOutboxReader

    Public Const Version As Integer = 5

    ''' <summary>
    ''' When set, a purchase or purchase return with no expense rows still carries an empty expense
    ''' list and its allocation mode, but only while TreeJardType in the settings row reads 1;
    ''' FillDroppedFields checks this after finding no rows.
    ''' </summary>
    Public StateEmptyExpenses As Boolean
    ''' <summary>
    ''' When set, ClassificationOf reports 0 for every head, so no classification level travels even
    ''' when the head holds 1 or 2.
    ''' </summary>
    Public OmitClassification As Boolean

    ''' <summary>
    ''' Number, date and text conversions here use the invariant culture, so a decimal point is
    ''' written as '.' and ids spliced into SQL text carry no group separators, whatever the
    ''' machine's regional settings are.
    ''' </summary>
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Shared switch read by Finish: when False, no document_no key is added. Being Shared, it
    ''' holds for every reader instance in the process at once, not just one.
    ''' </summary>
    Public Shared SendDocumentNumber As Boolean = True

    ''' <summary>
    ''' Shared switch read by Finish: when False, no approve key is added, whatever approve value
    ''' the caller passes.
    ''' </summary>
    Public Shared SendApproveOnArrival As Boolean = True

    ''' <summary>The document kind of the offline payload, by kind value, in one place, so a
    ''' kind's transport name is never spelled twice.</summary>
    Public Shared ReadOnly KindNames As New Dictionary(Of Integer, String) From {
        {1, "sale.invoice"}, {2, "purchase.invoice"}, {3, "sale.return"}, {4, "purchase.return"},
        {5, "sale.quotation"}, {6, "stock.opening"}, {8, "receipt.collection"},
        {9, "receipt.payment"}, {10, "stock.transfer"}, {11, "journal.entry"},
        {13, "purchase.quotation"}, {15, "stock.issue"}, {16, "stock.receipt"},
        {17, "sale.supplyorder"}, {18, "purchase.order"}, {12, "receipt.transfer"},
        {21, "receipt.reservation"}, {14, "manufacturing.create"}, {19, "currency.purchase"},
        {20, "currency.sale"}, {7, "stock.jard"}}

    ''' <summary>
    ''' Reads four settings, each over its own short connection: the base currency, TreeJardType,
    ''' and whether TblSerialNumber and TblEsalAndFatora exist. Every later call reuses these
    ''' values, so a table created after construction is not seen by this instance.
    ''' </summary>
    Public Sub New(sourceConnectionString As String)
        ' A blank or whitespace connection string fails here with an ArgumentException instead of
        ' at the first query.
        If String.IsNullOrWhiteSpace(sourceConnectionString) Then Throw New ArgumentException("source")
        _src = sourceConnectionString
        ' ISNULL turns a null CurrID into 1. When TblProgSetting has no row with group 0 at all,
        ' ExecuteScalar returns Nothing and Lng yields 0, so the base currency becomes 0.
        _baseCurrency = Lng(Me.Value(
            "SELECT TOP(1) ISNULL(CurrID,1) FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0"))
        ' Only the value 1 makes CostStockAccounts leave stock and cost accounts out of the
        ' asserted journal legs; a missing settings row reads as 0.
        _jard = CInt(Lng(Me.Value(
            "SELECT TOP(1) ISNULL(TreeJardType,0) FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0")))
        ' Decides whether LineOf and ManufacturingPayload look up serial numbers at all.
        _hasSerialTable = Lng(Me.Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSerialNumber',N'U') IS NULL THEN 0 ELSE 1 END")) = 1
        ' Decides whether FillReceiptReplay lists the invoices a receipt settles; with the table
        ' absent no InvoiceLinks list is created.
        _hasLinkTable = Lng(Me.Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblEsalAndFatora',N'U') IS NULL THEN 0 ELSE 1 END")) = 1
    End Sub

    ' A voucher nobody classified has no level; a level conveyed as a number outside the two real
    ' ones is no level either.
    Private Function ClassificationOf(h As DataRow) As Integer
        ' Either switch wins over the row: with OmitClassification or LegacyReader set, no level
        ' travels even when the head stores one.
        If OmitClassification OrElse LegacyReader Then Return 0
        Return ClassificationLevelOf(h)
    End Function

    ''' <summary>
    ''' Shared so a level can be read from a row without a reader instance. It returns 1 or 2 as
    ''' stored; a Nothing row, a table without the column, a null cell, or a value such as 3 or -1
    ''' all give 0.
    ''' </summary>
    Public Shared Function ClassificationLevelOf(h As DataRow) As Integer
        If h Is Nothing OrElse Not h.Table.Columns.Contains("DocumentClassification") OrElse
           IsDBNull(h("DocumentClassification")) Then Return 0
        ' Lng goes through Convert.ToInt64, so a fractional stored number is rounded before the
        ' range check: 1.6 becomes 2 and counts as level 2.
        Dim level = Lng(h("DocumentClassification"))
        Return If(level < 1 OrElse level > 2, 0, CInt(level))
    End Function

    ''' <summary>
    ''' Connection string of the source database; every query opens and closes its own connection
    ''' with it.
    ''' </summary>
    Private ReadOnly _src As String
    ''' <summary>
    ''' Base currency id; a document currency equal to it, or 0 or less, counts as local in every
    ''' builder here.
    ''' </summary>
    Private ReadOnly _baseCurrency As Long
    Private ReadOnly _hasSerialTable As Boolean
    Private ReadOnly _hasLinkTable As Boolean
    ''' <summary>
    ''' TreeJardType read once in the constructor; CostStockAccounts tests it for 1.
    ''' </summary>
    Private ReadOnly _jard As Integer

    ''' <summary>A reader of the previous generation: every field of the current contract is
    ''' withheld.</summary>
    Public Property LegacyReader As Boolean

    ''' <summary>
    ''' Resolves a sheet id and a document id to an invoice reference. NameInvoice and the
    ''' manufacturing demand links call it; an empty answer or no resolver makes the numeric id
    ''' travel instead.
    ''' </summary>
    Public Property InvoiceRefOf As Func(Of Long, Long, String)
        Get
            Return _InvoiceRefOf
        End Get
        Set(value As Func(Of Long, Long, String))
            _InvoiceRefOf = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves an account id to an account reference. ResolveAccount asks it only after PartyRefOf
    ''' gave nothing for the same id.
    ''' </summary>
    Public Property AccountRefOf As Func(Of Long, String)
        Get
            Return _AccountRefOf
        End Get
        Set(value As Func(Of Long, String))
            _AccountRefOf = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves an account id to a party reference. ResolveAccount asks it first; for a reservation
    ''' a non-empty answer drops the whole payload.
    ''' </summary>
    Public Property PartyRefOf As Func(Of Long, String)
        Get
            Return _PartyRefOf
        End Get
        Set(value As Func(Of Long, String))
            _PartyRefOf = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves an item id and unit id to one text that LineOf, MemoPayload and NameItem split at
    ''' the first '|': the part before is the item reference and the part after is the unit line id,
    ''' so 'A7|3' gives 'A7' and '3'.
    ''' </summary>
    Public Property ItemRefOf As Func(Of Long, Long, String)
        Get
            Return _ItemRefOf
        End Get
        Set(value As Func(Of Long, Long, String))
            _ItemRefOf = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves a receipt sheet and receipt id to a reference; it is used only for the reservation
    ''' receipt linked to a driver payment in FillReceiptReplay.
    ''' </summary>
    Public Property ReceiptRefOf As Func(Of Long, Long, String)
        Get
            Return _ReceiptRefOf
        End Get
        Set(value As Func(Of Long, Long, String))
            _ReceiptRefOf = value
        End Set
    End Property

    ''' <summary>
    ''' Backing fields of the resolver properties; a field left Nothing means that resolver is never
    ''' called and the ids travel as numbers.
    ''' </summary>
    Private _InvoiceRefOf As Func(Of Long, Long, String)
    Private _AccountRefOf As Func(Of Long, String)
    Private _PartyRefOf As Func(Of Long, String)
    Private _ItemRefOf As Func(Of Long, Long, String)
    Private _ReceiptRefOf As Func(Of Long, Long, String)

    Public ReadOnly Property BaseCurrency As Long
        Get
            Return _baseCurrency
        End Get
    End Property

    Public ReadOnly Property HasSerialTable As Boolean
        Get
            Return _hasSerialTable
        End Get
    End Property

    Public ReadOnly Property HasLinkTable As Boolean
        Get
            Return _hasLinkTable
        End Get
    End Property

    ''' <summary>
    ''' Nothing and DBNull read as 0; anything else goes through Convert.ToDecimal with the
    ''' invariant culture, so a text cell '2.5' reads as 2.5.
    ''' </summary>
    Public Shared Function Dec(v As Object) As Decimal
        Return If(v Is Nothing OrElse IsDBNull(v), 0D, Convert.ToDecimal(v, Inv))
    End Function

    ''' <summary>
    ''' Nothing and DBNull read as 0. A fractional number is rounded half to even by
    ''' Convert.ToInt64, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Shared Function Lng(v As Object) As Long
        Return If(v Is Nothing OrElse IsDBNull(v), 0L, Convert.ToInt64(v, Inv))
    End Function

    ''' <summary>
    ''' Rounds to three places with Decimal.Round's default half-to-even rule, then drops trailing
    ''' zeros: 12.5 gives '12.5', 10 gives '10', 1.23456 gives '1.235' and 2.0005 gives '2'.
    ''' </summary>
    Public Shared Function D3(v As Decimal) As String
        Return Decimal.Round(v, 3).ToString("0.###", Inv)
    End Function

    ''' <summary>
    ''' Trims first and then cuts to max characters, so '  abc  ' with max 2 gives 'ab'; Nothing and
    ''' DBNull give an empty text.
    ''' </summary>
    Public Shared Function Txt(v As Object, max As Integer) As String
        Dim trimmed = If(v Is Nothing OrElse IsDBNull(v), "", Convert.ToString(v, Inv)).Trim()
        Return If(trimmed.Length <= max, trimmed, trimmed.Substring(0, max))
    End Function

    ''' <summary>The exchange rate of a foreign currency; blank for the base currency or a
    ''' missing rate.</summary>
    Public Function RateOf(currency As Long, rate As Decimal) As String
        ' A currency of 0 or less, the base currency itself, or a rate of 0 or less gives ''.
        ' Otherwise the rate is rounded to four places without trailing zeros: 3.750 gives '3.75'
        ' and 0.123456 gives '0.1235'.
        If currency = _baseCurrency OrElse currency <= 0L OrElse rate <= 0D Then Return ""
        Return Decimal.Round(rate, 4).ToString("0.####", Inv)
    End Function

    ''' <summary>
    ''' Runs one scalar query on a fresh connection. ExecuteScalar yields Nothing when no row comes
    ''' back and DBNull for a null cell, and Lng and Dec read both as 0.
    ''' </summary>
    Private Function Value(sql As String) As Object
        Using c = New SqlClient.SqlConnection(_src)
            c.Open()
            Using cmd = New SqlClient.SqlCommand(sql, c)
                ' Two minutes per command, the same in Value and Table.
                cmd.CommandTimeout = 120
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Cache of the WasteOfIDNumber column probe: -1 not yet asked, 0 column absent, 1 present. It
    ''' lives as long as the reader instance.
    ''' </summary>
    Private _wasteRowColumn As Integer = -1

    ''' <summary>The condition that keeps the waste byproduct rows of a document out of the
    ''' listed movement rows; a database without the column lists all rows.</summary>
    Private Function WasteRowExclusion() As String
        ' COL_LENGTH is null for a missing column, so the probe runs once per instance and its
        ' answer serves every later document.
        If _wasteRowColumn < 0 Then _wasteRowColumn = CInt(Lng(Value(
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'WasteOfIDNumber') IS NULL THEN 0 ELSE 1 END")))
        Return If(_wasteRowColumn = 1, " AND WasteOfIDNumber IS NULL", "")
    End Function

    ''' <summary>
    ''' Cache of the MarbleWastePercent column probe, with the same -1, 0 and 1 meaning as the waste
    ''' row cache.
    ''' </summary>
    Private _wasteItemColumn As Integer = -1

    ''' <summary>Whether the document still carries a marble item that earns a waste byproduct.</summary>
    Public Function HasMarbleWasteItems(d As VelratoBranchOutboxDocument) As Boolean
        ' Only family F documents have movement rows in TblFatoraHaraka to inspect; a Nothing
        ' document also gives False.
        If d Is Nothing OrElse d.Family <> "F" Then Return False
        If _wasteItemColumn < 0 Then _wasteItemColumn = CInt(Lng(Value(
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'MarbleWastePercent') IS NULL THEN 0 ELSE 1 END")))
        If _wasteItemColumn = 0 Then Return False
        ' Counts the visible rows whose item has a waste percent above 0; a single such row is
        ' enough for True.
        Return Lng(Value(
            "SELECT COUNT(*) FROM TblFatoraHaraka h JOIN TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=" & S(d.Id) & " AND h.DocumentType=" & S(d.Sheet) & " AND ISNULL(h.HideRow,0)=0 AND ISNULL(i.MarbleWastePercent,0)>0")) > 0
    End Function

    ''' <summary>
    ''' Loads the whole result into a DataTable and closes the connection before returning, so
    ''' callers can walk the rows while issuing further queries.
    ''' </summary>
    Private Function Table(sql As String) As DataTable
        Using c = New SqlClient.SqlConnection(_src)
            c.Open()
            Using cmd = New SqlClient.SqlCommand(sql, c)
                cmd.CommandTimeout = 120
                Dim t = New DataTable()
                Using r = cmd.ExecuteReader()
                    t.Load(r)
                End Using
                Return t
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Formats an id with the invariant culture for splicing into SQL text.
    ''' </summary>
    Private Shared Function S(number As Long) As String
        Return number.ToString(Inv)
    End Function

    ' A party reference wins over an account reference; a resolved account travels by its
    ' reference instead of its id.
    Private Sub ResolveAccount(ByRef accountId As Long, ByRef accountRef As String,
                               ByRef partyRef As String)
        ' Both references are reset first, so a caller never keeps a value from an earlier call on
        ' the same variables.
        accountRef = String.Empty
        partyRef = String.Empty
        Dim resolvePartyRef = PartyRefOf
        ' A party reference ends the lookup: the id becomes 0 and AccountRefOf is never asked.
        ' Example: id 450 that PartyRefOf maps to 'P1' leaves partyRef 'P1', accountRef empty and
        ' the id 0.
        If accountId > 0L AndAlso resolvePartyRef IsNot Nothing Then
            Dim partyIdentity = resolvePartyRef(accountId)
            If Not String.IsNullOrEmpty(partyIdentity) Then
                partyRef = partyIdentity
                accountId = 0L
                Return
            End If
        End If
        Dim resolveAccountRef = AccountRefOf
        ' Reached only when no party reference was found. An empty answer leaves the id as it was,
        ' so the account still travels by number.
        If accountId > 0L AndAlso resolveAccountRef IsNot Nothing Then
            Dim accountIdentity = resolveAccountRef(accountId)
            If Not String.IsNullOrEmpty(accountIdentity) Then
                accountRef = accountIdentity
                accountId = 0L
            End If
        End If
    End Sub

    ''' <summary>The branch document number of a voucher, whatever the kind.</summary>
    Public Function DocumentNumber(d As VelratoBranchOutboxDocument) As String
        Dim sql As String
        ' The family picks the head table: F, E, T and J each have their own, and any other
        ' family, Q included, reads TblQaidNo. J rows are keyed by the session id alone, without a
        ' sheet.
        If d.Family = "F" Then
            sql = "SELECT ISNULL(DocumentNo,N'') FROM TblFatora WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)
        ElseIf d.Family = "E" Then
            sql = "SELECT ISNULL(DocumentNo,N'') FROM TblEsal WHERE EsalID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)
        ElseIf d.Family = "T" Then
            sql = "SELECT ISNULL(DocumentNo,N'') FROM TblFinancialTxn WHERE FinancialTxnID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)
        ElseIf d.Family = "J" Then
            sql = "SELECT ISNULL(DocumentNo,N'') FROM TblItemJardMemo WHERE JardSessionID=" & S(d.Id)
        Else
            sql = "SELECT ISNULL(DocumentNo,N'') FROM TblQaidNo WHERE DocumentID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)
        End If
        ' Convert.ToString of Nothing gives an empty text, so a missing head row yields '' rather
        ' than an error.
        Return Convert.ToString(Value(sql), Inv).Trim()
    End Function

    ''' <summary>The last steps shared by every payload: the document number of the origin and,
    ''' for a voucher approved on arrival, the approval. A number outside 1..60 characters leaves
    ''' no key; a payload without the offline node comes back unchanged.</summary>
    Public Shared Function Finish(payload As String, family As String,
                                  documentNo As String, approve As Boolean,
                                  Optional kind As Integer = 0) As String
        ' Nothing is treated as empty. Only a number of 1 to 60 characters after trimming is sent,
        ' so a 61-character number leaves document_no out rather than cutting it.
        Dim number = If(documentNo, String.Empty).Trim()
        Dim sendNumber = SendDocumentNumber AndAlso number.Length >= 1 AndAlso
                             number.Length <= 60
        Dim sendApprove = SendApproveOnArrival AndAlso approve
        ' When neither key will be written, the payload text comes back as it is, with no parse or
        ' rewrite.
        If payload Is Nothing OrElse Not (sendNumber OrElse sendApprove) Then Return payload
        Dim root As JObject
        ' DateParseHandling.None keeps date texts as plain strings so the rewrite does not change
        ' their form; MaxDepth 16 makes a deeper document fail while loading.
        Using r = New JsonTextReader(New StringReader(payload)) With {
            .DateParseHandling = DateParseHandling.None, .MaxDepth = 16}
            root = JObject.Load(r)
        End Using
        Dim acceptor = TryCast(root("offline"), JObject)
        ' Only a payload whose root has an object at 'offline' is stamped; without it the approval
        ' is skipped as well.
        If acceptor Is Nothing Then Return payload
        If sendNumber Then acceptor("document_no") = JToken.FromObject(number)
        ' Approval goes on the root: every family except E and T gets it, E gets it only for kinds
        ' 19 and 20 on the next line, and T never does. Example: an F invoice passed approve True
        ' gains approve:true, a kind 8 receipt does not.
        If sendApprove AndAlso family <> "E" AndAlso family <> "T" Then root("approve") = JToken.FromObject(True)
        If sendApprove AndAlso family = "E" AndAlso (kind = 19 OrElse kind = 20) Then root("approve") = JToken.FromObject(True)
        ' The root is written back through VelratoOfflineCanonicalJson, the same writer every
        ' reparse step here uses.
        Return VelratoOfflineCanonicalJson.Write(root)
    End Function

    ''' <summary>
    ''' Cache of the TblAccountTransaction probe: -1 unknown, 0 absent, 1 present.
    ''' </summary>
    Private _hasAccountTxn As Integer = -1

    ''' <summary>
    ''' Cache of the TblFatoraExpense probe used by FillDroppedFields; ManufacturingPayload probes
    ''' the same table again on each call instead.
    ''' </summary>
    Private _expenseTable As Integer = -1

    ''' <summary>Stamps the single account-transaction row of a receipt or journal voucher into
    ''' the payload; any other count of rows, an unknown side or a missing hash leaves the payload
    ''' unstamped.</summary>
    Public Function WithAccountTxn(payload As String, d As VelratoBranchOutboxDocument) As String
        ' Only receipts (E) and journals (Q) carry an account transaction, and a legacy reader
        ' never adds one.
        If payload Is Nothing OrElse LegacyReader OrElse d Is Nothing OrElse
           (d.Family <> "E" AndAlso d.Family <> "Q") Then Return payload
        If _hasAccountTxn < 0 Then _hasAccountTxn = CInt(Lng(Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblAccountTransaction',N'U') IS NULL THEN 0 ELSE 1 END")))
        If _hasAccountTxn <> 1 Then Return payload
        ' TOP(2) is enough to tell one row from several. Journals match RowKind 11, receipts 8, 9
        ' or 12. A journal's side comes from the first live TblQaid leg of the account, debit when
        ' its local or foreign debit is non-zero; a receipt's side comes from its head, debit for
        ' TreeID_ma, credit for TreeID_da, null for neither. CONVERT style 2 writes the hash as
        ' hex without a prefix, and style 23 the date as yyyy-MM-dd.
        Dim txns = Me.Table(
            "SELECT TOP(2) a.RowUuid,CONVERT(varchar(64),a.PayloadHash,2) Hash,a.AccountTreeID," &
            "CONVERT(varchar(10),a.TxnDate,23) TxnDate,a.Amount,ISNULL(a.CurrID,0) CurrID," &
            "CASE WHEN a.RowKind=11 THEN (SELECT TOP(1) CASE WHEN ISNULL(q.ma,0)<>0 OR " &
            "ISNULL(q.Currma,0)<>0 THEN 'debit' ELSE 'credit' END FROM dbo.TblQaid q WHERE " &
            "q.QaidID=a.QaidID AND q.TreeID=a.AccountTreeID AND ISNULL(q.Del,0)=0 ORDER BY " &
            "q.IDNumber) ELSE (SELECT TOP(1) CASE WHEN e.TreeID_ma=a.AccountTreeID THEN 'debit' " &
            "WHEN e.TreeID_da=a.AccountTreeID THEN 'credit' END FROM dbo.TblEsal e WHERE " &
            "e.EsalID=a.DocumentID AND e.DocumentType=a.SheetID) END Side " &
            "FROM dbo.TblAccountTransaction a WHERE a.SheetID=" & S(d.Sheet) &
            " AND a.DocumentID=" & S(d.Id) & " AND ISNULL(a.Del,0)=0 AND a.RowKind" &
            If(d.Family = "Q", "=11", " IN(8,9,12)"))
        ' Zero rows and two rows both leave the payload as it was.
        If txns.Rows.Count <> 1 Then Return payload
        Dim row = txns.Rows(0)
        Dim side = If(IsDBNull(row("Side")), "", Convert.ToString(row("Side"), Inv))
        Dim documentHash = (If(IsDBNull(row("Hash")), "", Convert.ToString(row("Hash"), Inv))).ToLowerInvariant()
        ' Rejects a null side, where the account is on neither leg of the receipt, and any hash
        ' that is not 64 characters once lowercased.
        If (side <> "debit" AndAlso side <> "credit") OrElse documentHash.Length <> 64 Then Return payload
        Dim accountId = Lng(row("AccountTreeID"))
        Dim accountRef As String = String.Empty
        Dim partyRef As String = String.Empty
        ' ResolveAccount may set the id to 0 when it finds a reference; only the id it leaves is
        ' written into account_txn, the references are not.
        ResolveAccount(accountId, accountRef, partyRef)
        Dim root As JObject
        Using r = New JsonTextReader(New StringReader(payload)) With {
            .DateParseHandling = DateParseHandling.None, .MaxDepth = 16}
            root = JObject.Load(r)
        End Using
        ' amount rounds half away from zero, unlike D3, so 2.0005 gives '2.001' here where D3
        ' would give '2'. row_uuid uses the hyphenated 'D' form of the Guid.
        root("account_txn") = New JObject From {
            {"row_uuid", CType(row("RowUuid"), Guid).ToString("D")},
            {"account_id", accountId},
            {"side", side},
            {"amount", Decimal.Round(Dec(row("Amount")), 3, MidpointRounding.AwayFromZero).ToString("0.###", Inv)},
            {"curr_id", Lng(row("CurrID"))},
            {"txn_date", Convert.ToString(row("TxnDate"), Inv)},
            {"payload_hash", documentHash}}
        Return VelratoOfflineCanonicalJson.Write(root)
    End Function

    ''' <summary>The accounting head and the header fields both document families share.</summary>
    Private Sub FillBranchHeader(model As Object, h As DataRow, sheet As DataRow, staticRow As DataRow,
                                 kindName As String)
        ' These helpers read a head column only when the head table has it; a missing column or a
        ' null cell gives 0 or ''.
        Dim headerHas = Function(col As String) h.Table.Columns.Contains(col)
        Dim headerLng = Function(col As String) As Long
                            Return If(Not headerHas(col) OrElse IsDBNull(h(col)), 0L, Lng(h(col)))
                        End Function
        Dim headerTxt = Function(col As String, max As Integer) As String
                            Return If(Not headerHas(col) OrElse IsDBNull(h(col)), "", Txt(h(col), max))
                        End Function
        ' The price class of the document; only 0..3 travels.
        If TypeOf model Is SilaOfflineInvoiceCapture Then
            Dim invoice = CType(model, SilaOfflineInvoiceCapture)
            ' A price class outside 0 to 3, such as 4 or -1, leaves the model's own default
            ' untouched.
            If headerHas("FatoraSarType") AndAlso Lng(h("FatoraSarType")) >= 0 AndAlso
               Lng(h("FatoraSarType")) <= 3 Then invoice.PriceType = CInt(Lng(h("FatoraSarType")))
            invoice.MarkupText = headerTxt("AddSarNisba", 10)
            invoice.CashBoxId = headerLng("TreeID_Khazena")
            invoice.HeaderCardAccountId = headerLng("TreeID_Card")
            ' The expense account TreeID_2 is carried only when the sheet is flagged Fatora_Masrof
            ' and its DocumentType lies in 1 to 4.
            If sheet IsNot Nothing AndAlso Lng(sheet("Fatora_Masrof")) = 1 AndAlso
               Lng(sheet("DocumentType")) >= 1 AndAlso Lng(sheet("DocumentType")) <= 4 Then
                invoice.ExpenseAccountId = headerLng("TreeID_2")
            End If
            invoice.RepAccountId = headerLng("TreeID_Mandob")
            invoice.RepCommission = headerTxt("MandobSarNisba", 2000)
        Else
            Dim stock = CType(model, SilaOfflineStockCapture)
            ' A stock capture takes its discount from CurrFatoraAlkhasm when the head currency is
            ' positive and not the base, and from FatoraAlkhasm otherwise.
            Dim foreign = Lng(h("CurrID")) <> _baseCurrency AndAlso Lng(h("CurrID")) > 0
            stock.Discount = D3(If(foreign, Dec(h("CurrFatoraAlkhasm")), Dec(h("FatoraAlkhasm"))))
            If headerHas("FatoraSarType") AndAlso Lng(h("FatoraSarType")) >= 0 AndAlso
               Lng(h("FatoraSarType")) <= 3 Then stock.PriceType = CInt(Lng(h("FatoraSarType")))
            stock.MarkupText = headerTxt("AddSarNisba", 10)
            stock.CashBoxId = headerLng("TreeID_Khazena")
            stock.RepAccountId = headerLng("TreeID_Mandob")
            stock.RepCommission = headerTxt("MandobSarNisba", 2000)
        End If
        ' A due date before 1753 (the SQL minimum) is not carried.
        If headerHas("DocumentDateSadad") AndAlso Not IsDBNull(h("DocumentDateSadad")) Then
            Dim dueDate = CDate(h("DocumentDateSadad"))
            If dueDate.Year > 1752 Then
                SetBranch(model, "DueDate", dueDate.ToString("yyyy-MM-dd", Inv))
            End If
        End If
        SetBranch(model, "GridNote", headerTxt("FatoraGridNote", 2000))
        If headerHas("ReminderTime") AndAlso Not IsDBNull(h("ReminderTime")) Then
            ' Total hours rather than the hours part, so a reminder of 26 hours 5 minutes gives
            ' '26:05', not '02:05'.
            Dim reminder = CType(h("ReminderTime"), TimeSpan)
            SetBranch(model, "ReminderTime",
                      CInt(Math.Floor(reminder.TotalHours)).ToString("00", Inv) & ":" &
                      reminder.Minutes.ToString("00", Inv))
        End If
        ' SetBranch writes fields that only some models have; a model without the field is skipped
        ' silently, while a 0 from headerLng is still written where the field exists.
        SetBranch(model, "ShippingCompany", headerLng("ShippingComID"))
        SetBranch(model, "ShippingCustomerName", headerTxt("ShippingCustomerName", 2000))
        SetBranch(model, "ShippingCustomerMobile", headerTxt("ShippingCustomerMobile", 2000))
        SetBranch(model, "ShippingAddress", headerTxt("ShippingAdress", 2000))
        SetBranch(model, "ShippingDetails", headerTxt("ShippingItemDetails", 2000))
        SetBranch(model, "ShippingQuantity", headerTxt("ShippingKmia", 100))
        SetBranch(model, "ShippingReturn", headerTxt("ShippingRajaa", 100))
        SetBranch(model, "ShippingNote", headerTxt("ShippingNote", 2000))
        SetBranch(model, "OrderPathId", headerLng("OrderPathID"))
        ' ClassificationOf applies OmitClassification and LegacyReader before reading the row.
        SetBranch(model, "Classification", ClassificationOf(h))
        ' The asserted totals of the branch, so the receiving side can check what it books.
        Dim asserted As New SilaOfflineAssertedTotals With {
            .Total = D3(Dec(h("CurrFatoraTotal"))),
            .Discount = D3(Dec(h("CurrFatoraAlkhasm"))),
            .Net = D3(Dec(h("CurrFatoraAlsafy"))),
            .Paid = D3(Dec(h("CurrFatoraAlmadfo")) + Dec(h("CurrFatoraAlmadfoCard"))),
            .Remaining = D3(Dec(h("CurrFatoraAlbaqy")))}
        ' A stock transfer carries no price, so its totals stay blank.
        If kindName = "stock.transfer" AndAlso Not LegacyReader Then
            ' The totals are blanked after being read, so a transfer head with stored totals still
            ' sends ''; a legacy reader keeps them.
            asserted.Total = ""
            asserted.Discount = ""
            asserted.Net = ""
            asserted.Paid = ""
            asserted.Remaining = ""
        End If
        ' A head still waiting for approval asserts no journal legs.
        asserted.JournalStated = Not headerHas("DocumentWait") OrElse IsDBNull(h("DocumentWait")) OrElse Lng(h("DocumentWait")) = 0
        ' Legs are asserted only when the head is not waiting, that is DocumentWait is missing,
        ' null or 0, and has a journal id above 0.
        Dim journalId = Lng(h("QaidID"))
        If asserted.JournalStated AndAlso journalId > 0L Then
            ' The accounts the cost legs already carry are left out, so only the other accounts
            ' are compared; the set is empty unless TreeJardType is 1.
            Dim costStockAccounts = Me.CostStockAccounts(h, sheet, staticRow)
            ' A SortedDictionary keeps the asserted legs in ascending account id, so the same
            ' journal always yields the same list.
            Dim expected As New SortedDictionary(Of Long, Decimal)()
            For Each leg As DataRow In Me.Table(
                "SELECT TreeID,ISNULL(Currma,0) ma,ISNULL(Currda,0) da FROM TblQaid WHERE QaidID=" &
                S(journalId) & " AND ISNULL(Del,0)=0").Rows
                ' Legs of one account are netted in the document currency: debits 100 and 20 and a
                ' credit 30 on account 40 give a net of 90.
                If Not costStockAccounts.Contains(Lng(leg("TreeID"))) Then
                    ' Nothing for a Decimal is 0, and TryGetValue leaves it at 0 for an account
                    ' seen the first time.
                    Dim running As Decimal = Nothing
                    expected.TryGetValue(Lng(leg("TreeID")), running)
                    expected(Lng(leg("TreeID"))) = running + Dec(leg("ma")) - Dec(leg("da"))
                End If
            Next
            For Each leg As KeyValuePair(Of Long, Decimal) In expected
                ' An account whose legs cancel out to 0 is not asserted at all.
                If leg.Value <> 0D Then asserted.JournalNet.Add(
                    New SilaOfflineAssertedLeg With {.AccountId = leg.Key, .Net = D3(leg.Value)})
            Next
        End If
        ' Asserted goes through SetBranch, so a model without that field carries no totals.
        SetBranch(model, "Asserted", asserted)
    End Sub

    ''' <summary>Sets a public field of the model by name; a model without such a field is left
    ''' as it is, and an empty text is not converted.</summary>
    Private Shared Sub SetBranch(model As Object, member As String, fieldValue As Object)
        ' Nothing is never written, so the field keeps its default when the reader had no value.
        If fieldValue Is Nothing Then Return
        Dim field = model.GetType().GetField(member, Reflection.BindingFlags.Instance Or
                                                     Reflection.BindingFlags.Public)
        If field Is Nothing Then Return
        ' A value of the field's own type is assigned as is, so an empty string does reach a
        ' String field; only the conversion of '' into another type is skipped.
        If field.FieldType.IsInstanceOfType(fieldValue) Then
            field.SetValue(model, fieldValue)
        ElseIf Not (TypeOf fieldValue Is String AndAlso
                    CType(fieldValue, String) = "") Then
            ' A Nullable field converts to its underlying type: a Long 7 meant for an Integer?
            ' field becomes Integer 7. A Long too large for the target makes ChangeType throw.
            Dim target = If(Nullable.GetUnderlyingType(field.FieldType), field.FieldType)
            field.SetValue(model, Convert.ChangeType(fieldValue, target, Inv))
        End If
    End Sub

    ''' <summary>The stock accounts that the cost legs of a movement already carry; they are left
    ''' out of the asserted journal legs.</summary>
    Private Function CostStockAccounts(h As DataRow, sheet As DataRow, staticRow As DataRow) As HashSet(Of Long)
        ' An empty set means nothing is left out of the asserted legs.
        Dim accounts As New HashSet(Of Long)
        ' Only when TreeJardType is 1 are the stock and cost accounts excluded; any other value
        ' returns the empty set.
        If _jard <> 1 Then Return accounts
        ' Takes the account from the sheet when it names one, otherwise from the TblTreeStatic
        ' row, otherwise 0.
        Dim firstOf = Function(column As String) As Long
                          If sheet IsNot Nothing AndAlso Lng(sheet(column)) <> 0 Then Return Lng(sheet(column))
                          If staticRow IsNot Nothing AndAlso Lng(staticRow(column)) <> 0 Then Return Lng(staticRow(column))
                          Return 0L
                      End Function
        Dim documentType = CInt(Lng(sheet("DocumentType")))
        Dim expenses = Lng(sheet("Fatora_Masrof")) = 1
        ' Maps a store to its StoreTreeID; a store of 0 or less, or one not found, gives 0, which
        ' the final Remove drops.
        Dim storeStockAccount = Function(store As Long) As Long
                                    If store <= 0 Then Return 0
                                    Return Lng(Value(
                                        "SELECT ISNULL(MAX(StoreTreeID),0) FROM TblStore WHERE StoreID=" & S(store)))
                                End Function
        Select Case documentType
            Case 10
                ' A stock transfer involves the stocks of both stores.
                accounts.Add(storeStockAccount(Lng(h("FromStoreID"))))
                accounts.Add(storeStockAccount(Lng(h("ToStoreID"))))
            Case 1, 2, 3, 4, 6, 15, 16
                ' A sale or sale return on an expense sheet carries no stock legs, so nothing is
                ' excluded for it.
                If expenses AndAlso (documentType = 1 OrElse documentType = 3) Then Return accounts
                If documentType = 1 OrElse documentType = 3 Then
                    accounts.Add(firstOf("TreeID_CostSale"))
                End If
                ' An expense purchase or purchase return excludes its TreeID_2 account, or the
                ' head store's stock account when TreeID_2 is 0. Every other listed type excludes
                ' the head store's account and that of each store named on a line.
                If expenses AndAlso (documentType = 2 OrElse documentType = 4) Then
                    accounts.Add(If(Lng(h("TreeID_2")) <> 0, Lng(h("TreeID_2")), storeStockAccount(Lng(h("StoreID")))))
                Else
                    accounts.Add(storeStockAccount(Lng(h("StoreID"))))
                    For Each line As DataRow In Me.Table(
                        "SELECT DISTINCT ISNULL(l.StoreID,0) s FROM TblFatoraHaraka l WHERE l.FatoraID=" &
                        S(Lng(h("FatoraID"))) & " AND l.DocumentType=" & S(Lng(h("DocumentType")))).Rows
                        accounts.Add(storeStockAccount(Lng(line("s"))))
                    Next
                End If
        End Select
        ' 0 stands for "no account" in every lookup above and must not be treated as an account to
        ' exclude.
        accounts.Remove(0L)
        Return accounts
    End Function

    Private Function CommissionRows(d As VelratoBranchOutboxDocument,
                                     sentLines As HashSet(Of String)) As List(Of SilaOfflineCommissionRow)
        ' Without TblFatoraNisba the result is Nothing, so RepRows stays unset rather than empty.
        If Lng(Value("SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatoraNisba',N'U') IS NULL THEN 0 ELSE 1 END")) <> 1 Then
            Return Nothing
        End If
        ' Item-level commission needs all three columns; if any one is missing the query selects
        ' zeros, and no row counts as item-level.
        Dim hasItemCommission = Lng(Value(
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NULL OR " &
            "COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemID') IS NULL OR " &
            "COL_LENGTH(N'dbo.TblFatoraNisba',N'FatoraHarakaID') IS NULL THEN 0 ELSE 1 END")) = 1
        Dim nisba = Table(
            "SELECT ISNULL(TreeID,0) TreeID,CONVERT(nvarchar(100),NisbaQema) NisbaQema," &
            "ISNULL(CONVERT(nvarchar(500),NisbaNote),N'') NisbaNote," &
            If(hasItemCommission, "ISNULL(ItemID,0) ItemID,ISNULL(ItemNisbaID,0) ItemNisbaID,ISNULL(FatoraHarakaID,0) FatoraHarakaID",
               "0 ItemID,0 ItemNisbaID,0 FatoraHarakaID") &
            " FROM TblFatoraNisba WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet) &
            " ORDER BY IDNumber")
        Dim rows = New List(Of SilaOfflineCommissionRow)
        For Each r As DataRow In nisba.Rows
            Dim rule = Txt(r("NisbaQema"), 100)
            ' A row whose rule text is empty after trimming is not sent.
            If rule = "" Then Continue For
            Dim commission = New SilaOfflineCommissionRow With {
                .AccountId = Lng(r("TreeID")),
                .Rule = rule,
                .Note = Txt(r("NisbaNote"), 500)}
            ' Only item-level rows name an item and rule. The line id is added only when that line
            ' is among the sent lines, so a commission never points at a line absent from the
            ' payload: FatoraHarakaID 55 gives 'h55', kept only if 'h55' was sent.
            If Lng(r("ItemNisbaID")) > 0 Then
                commission.ItemId = Lng(r("ItemID"))
                commission.ItemRuleId = Lng(r("ItemNisbaID"))
                Dim lineId = "h" & S(Lng(r("FatoraHarakaID")))
                If Lng(r("FatoraHarakaID")) > 0 AndAlso sentLines.Contains(lineId) Then commission.LineId = lineId
            End If
            rows.Add(commission)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Builds the payload of one outbox row by family. It returns Nothing for a null kind name, an
    ''' unknown family, family F kinds 19 and 20, and a reservation whose account is a party.
    ''' Validation messages are appended to the given list, or to a fresh one when Nothing is
    ''' passed, which the caller then never sees.
    ''' </summary>
    Public Function BuildPayload(d As VelratoBranchOutboxDocument, kindName As String,
                                  ref As String, device As String,
                                  stamp As DateTime, localDate As String,
                                  validation As List(Of String)) As String
        If kindName Is Nothing Then Return Nothing
        If validation Is Nothing Then validation = New List(Of String)()
        Select Case d.Family
            Case "F"
                ' Currency exchange kinds 19 and 20 are built from receipts in family E, never
                ' from invoice heads.
                If d.Kind = 19 OrElse d.Kind = 20 Then Return Nothing
                ' The head, sheet and first TblTreeStatic row are read before the kind is checked,
                ' since both the count path and the regular paths need the head.
                Dim h = Me.Table(
                    "SELECT * FROM TblFatora WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
                Dim sheet = Me.Table("SELECT * FROM TblSheet WHERE SheetID=" & S(d.Sheet)).Rows(0)
                Dim staticTable = Me.Table("SELECT TOP 1 * FROM TblTreeStatic")
                Dim staticRow = If(staticTable.Rows.Count > 0, staticTable.Rows(0), Nothing)
                ' A stock count reads its own lines and returns before the movement lines below
                ' are loaded.
                If kindName = "stock.jard" Then Return JardPayload(d, h, ref, device, stamp, localDate)
                ' Hidden rows are dropped for stock transfers (kind 10) only; other kinds keep
                ' them and LineOf marks them Hidden. Lines follow LineIndex, falling back to
                ' IDNumber, with IDNumber breaking ties.
                Dim lines = Me.Table(
                    "SELECT * FROM TblFatoraHaraka WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" &
                    S(d.Sheet) & If(d.Kind = 10, " AND ISNULL(HideRow,0)=0", "") & Me.WasteRowExclusion() &
                    " ORDER BY ISNULL(LineIndex,IDNumber),IDNumber")
                Dim headerCurrency = Lng(h("CurrID"))
                ' Foreign means a positive currency other than the base; prices, discounts and
                ' card and net totals then come from the Curr columns.
                Dim foreign = headerCurrency <> _baseCurrency AndAlso headerCurrency > 0
                If kindName = "manufacturing.create" Then Return ManufacturingPayload(d, h, lines, ref, device, stamp, localDate, validation)
                ' Kinds listed in SilaOfflinePayloads.StockKinds become stock captures; every
                ' other kind reaching here becomes an invoice capture.
                If Array.IndexOf(SilaOfflinePayloads.StockKinds, kindName) >= 0 Then
                    ' A head currency of 0 or less is sent as 1.
                    Dim stock As New SilaOfflineStockCapture With {
                        .Kind = kindName,
                        .SheetId = d.Sheet,
                        .CurrencyId = CInt(Math.Max(1L, headerCurrency)),
                        .Note = Txt(h("FatoraNote"), 500),
                        .Ref = ref,
                        .Device = device,
                        .CapturedUtc = stamp,
                        .LocalDate = localDate}
                    If kindName = "stock.transfer" Then
                        ' A transfer sends from FromStoreID, or from StoreID when FromStoreID is 0
                        ' or less.
                        stock.StoreId = CInt(If(Lng(h("FromStoreID")) > 0, Lng(h("FromStoreID")), Lng(h("StoreID"))))
                        stock.ToStoreId = CInt(Lng(h("ToStoreID")))
                        ' A head store that differs from the from-store travels separately:
                        ' from-store 3 with head store 5 sends StoreId 3 and HeaderStoreId 5.
                        If Not LegacyReader AndAlso Lng(h("FromStoreID")) > 0 AndAlso Lng(h("StoreID")) > 0 AndAlso
                           Lng(h("StoreID")) <> Lng(h("FromStoreID")) Then
                            stock.HeaderStoreId = CInt(Lng(h("StoreID")))
                        End If
                    Else
                        stock.StoreId = CInt(Lng(h("StoreID")))
                        ' Stock issue and receipt carry a counterpart account.
                        If kindName = "stock.issue" OrElse kindName = "stock.receipt" Then
                            stock.AccountId = Lng(h("TreeID"))
                        End If
                    End If
                    ' Only issue and receipt set an account, so for other stock kinds
                    ' ResolveAccount sees 0 and leaves both references empty.
                    ResolveAccount(stock.AccountId, stock.AccountRef, stock.PartyRef)
                    If Not LegacyReader Then stock.Rate = RateOf(headerCurrency, Dec(h("CurrSarf")))
                    For Each l As DataRow In lines.Rows
                        ' Stock lines ask for no serials; invoice lines do below.
                        stock.Lines.Add(Me.LineOf(l, foreign))
                    Next
                    ' Runs after the lines are added; FillDroppedFields then needs those lines to
                    ' attach extras and percents by line id.
                    FillBranchHeader(stock, h, sheet, staticRow, kindName)
                    If Not LegacyReader Then FillDroppedFields(stock, h, sheet, lines, d.Kind)
                    ' Messages are collected, but the payload is built and returned whatever they
                    ' say.
                    validation.AddRange(SilaOfflinePayloads.ValidateStock(stock))
                    Return SilaOfflinePayloads.BuildStock(stock)
                Else
                    ' The invoice starts with the head account; the payment mode below may clear
                    ' it to 0.
                    Dim invoice As New SilaOfflineInvoiceCapture With {
                        .Kind = kindName,
                        .SheetId = d.Sheet,
                        .AccountId = Lng(h("TreeID")),
                        .CurrencyId = CInt(Math.Max(1L, headerCurrency)),
                        .StoreId = CInt(Lng(h("StoreID"))),
                        .Note = Txt(h("FatoraNote"), 500),
                        .Rate = RateOf(headerCurrency, Dec(h("CurrSarf"))),
                        .Discount = D3(If(foreign, Dec(h("CurrFatoraAlkhasm")), Dec(h("FatoraAlkhasm")))),
                        .Ref = ref,
                        .Device = device,
                        .CapturedUtc = stamp,
                        .LocalDate = localDate}
                    ' The payment mode follows from the head and from the account leg of its journal.
                    Dim hasQaidLeg = Lng(h("TreeID")) > 0 AndAlso Lng(h("QaidID")) > 0 AndAlso
                        Lng(Value("SELECT COUNT(*) FROM TblQaid WHERE QaidID=" & S(Lng(h("QaidID"))) &
                                  " AND TreeID=" & S(Lng(h("TreeID"))) & " AND ISNULL(Del,0)=0")) > 0
                    ' A journal leg on the head account counts as an installed counter entry even
                    ' when FatoraType is not 1.
                    Dim counterWasInstalled = Lng(h("FatoraType")) = 1 OrElse hasQaidLeg
                    ' A leg on the account while FatoraType is 0 marks a document paid through a
                    ' separate record.
                    Dim financialInWait = hasQaidLeg AndAlso Lng(h("FatoraType")) = 0
                    Dim cardTotal = If(foreign, Dec(h("CurrFatoraAlmadfoCard")), Dec(h("FatoraAlmadfoCard")))
                    Dim netTotal = If(foreign, Dec(h("CurrFatoraAlsafy")), Dec(h("FatoraAlsafy")))
                    If kindName = "sale.invoice" Then
                        ' Net 100 with card 100 gives 'card', card 40 gives 'mixed'; either way
                        ' the card account travels and the account is cleared. Without card
                        ' payment 'paid' is tested before 'credit', because financialInWait also
                        ' makes counterWasInstalled true.
                        If cardTotal > 0D Then
                            invoice.PaymentMode = If(cardTotal >= netTotal, "card", "mixed")
                            invoice.CardAmount = D3(cardTotal)
                            invoice.CardAccountId = Lng(h("TreeID_Card"))
                            invoice.AccountId = 0
                        ElseIf financialInWait AndAlso invoice.AccountId > 0 Then
                            invoice.PaymentMode = "paid"
                        ElseIf counterWasInstalled AndAlso invoice.AccountId > 0 Then
                            invoice.PaymentMode = "credit"
                        Else
                            ' A cash sale carries no account.
                            invoice.PaymentMode = "cash"
                            invoice.AccountId = 0
                        End If
                    ElseIf kindName = "sale.return" Then
                        ' 'paid' again wins first. A return with no installed counter, or without
                        ' an account, is refunded in cash; a return on credit keeps the mode the
                        ' capture starts with.
                        If financialInWait AndAlso invoice.AccountId > 0 Then
                            invoice.PaymentMode = "paid"
                        ElseIf Not counterWasInstalled OrElse invoice.AccountId <= 0 Then
                            invoice.ReturnPayment = True
                            invoice.PaymentMode = "cash"
                            invoice.AccountId = 0
                        End If
                    ElseIf kindName = "purchase.invoice" AndAlso
                        Lng(h("FatoraType")) = 3 AndAlso invoice.AccountId > 0 Then
                        ' FatoraType 3 on a purchase with an account is sent as in transit and
                        ' FatoraType 0 as paid; every other purchase keeps the starting mode.
                        invoice.PaymentMode = "in_transit"
                    ElseIf kindName = "purchase.invoice" AndAlso
                        Lng(h("FatoraType")) = 0 AndAlso invoice.AccountId > 0 Then
                        invoice.PaymentMode = "paid"
                    End If
                    ' Runs after the payment mode, so an account cleared to 0 above resolves to no
                    ' reference.
                    ResolveAccount(invoice.AccountId, invoice.AccountRef, invoice.PartyRef)
                    For Each l As DataRow In lines.Rows
                        ' Invoice lines ask LineOf for serial numbers.
                        invoice.Lines.Add(Me.LineOf(l, foreign, True))
                    Next
                    FillBranchHeader(invoice, h, sheet, staticRow, kindName)
                    If Not LegacyReader Then FillDroppedFields(invoice, h, sheet, lines, d.Kind)
                    ' Commission rows travel on a sales invoice only.
                    If d.Kind = 1 Then invoice.RepRows = CommissionRows(d,
                        New HashSet(Of String)(invoice.Lines.Select(Function(x) x.LineId)))
                    validation.AddRange(SilaOfflinePayloads.ValidateInvoice(invoice))
                    ' The built invoice is reparsed twice, first for the marble block and then for
                    ' slab measures; each step returns the text unchanged when it adds nothing.
                    Return WithSlabs(WithMarble(SilaOfflinePayloads.BuildInvoice(invoice), d, h), d)
                End If
            Case "E"
                ' Only a kind 12 transfer gets the account transaction stamp; a reservation (21)
                ' and a currency exchange (19, 20) return without it.
                If d.Kind = 12 Then Return Me.WithAccountTxn(Me.TransferPayload(d, ref, device, stamp, localDate), d)
                If d.Kind = 21 Then Return Me.ReservationPayload(d, ref, device, stamp, localDate)
                If d.Kind = 19 OrElse d.Kind = 20 Then
                    Return Me.CurrencyPayload(d, ref, device, stamp, localDate)
                End If
                Dim h = Me.Table(
                    "SELECT * FROM TblEsal WHERE EsalID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
                Dim receiptCurrency = Lng(h("CurrID"))
                ' Amount and discount come from the Curr columns for a foreign receipt and from
                ' the local columns otherwise.
                Dim foreign = receiptCurrency <> _baseCurrency AndAlso receiptCurrency > 0
                Dim receipt As New SilaOfflineReceiptCapture With {
                    .SheetId = d.Sheet,
                    .CurrencyId = CInt(Math.Max(1L, receiptCurrency)),
                    .Rate = RateOf(receiptCurrency, Dec(h("CurrSarf"))),
                    .Amount = D3(If(foreign, Dec(h("CurrEsalAlQema")), Dec(h("EsalAlQema")))),
                    .Discount = D3(If(foreign, Dec(h("CurrEsalAlkhasm")), Dec(h("EsalAlkhasm")))),
                    .Note = Txt(h("EsalNote"), 500),
                    .Ref = ref,
                    .Device = device,
                    .CapturedUtc = stamp,
                    .LocalDate = localDate}
                ' Kind 8 takes its account from the credit side TreeID_da and its cash box from
                ' the debit side TreeID_ma; every other receipt kind swaps the two.
                If d.Kind = 8 Then
                    receipt.AccountId = Lng(h("TreeID_da"))
                    receipt.CashBoxId = Lng(h("TreeID_ma"))
                Else
                    receipt.AccountId = Lng(h("TreeID_ma"))
                    receipt.CashBoxId = Lng(h("TreeID_da"))
                End If
                ResolveAccount(receipt.AccountId, receipt.AccountRef, receipt.PartyRef)
                ' A legacy reader gets no replay fields and, through ClassificationOf, no level.
                If Not LegacyReader Then FillReceiptReplay(receipt, h, d, foreign)
                receipt.Classification = ClassificationOf(h)
                Return Me.WithAccountTxn(SilaOfflinePayloads.BuildReceipt(receipt), d)
            Case "T"
                ' Family T reads the financial head and then every live leg of its journal except
                ' the header account's.
                Dim h = Me.Table(
                    "SELECT * FROM TblFinancialTxn WHERE FinancialTxnID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
                Dim currency = Lng(h("CurrID"))
                ' Unlike the other families, a currency of 0 or less is sent as 0 here, not 1, and
                ' Approve is set on this capture.
                Dim financial As New SilaOfflineFinancialCapture With {
                    .SheetId = d.Sheet,
                    .HeaderAccountId = Lng(h("HeaderTreeID")),
                    .CurrencyId = CInt(Math.Max(0L, currency)),
                    .Rate = RateOf(currency, Dec(h("CurrSarf"))),
                    .Note = Txt(h("Note"), 500),
                    .Approve = True,
                    .Ref = ref, .Device = device, .CapturedUtc = stamp, .LocalDate = localDate}
                ' The legs of the journal, without the leg of the header account.
                Dim bookIndex = 0
                For Each leg As DataRow In Me.Table(
                    "SELECT * FROM TblQaid WHERE QaidID=" & S(Lng(h("QaidID"))) &
                    " AND ISNULL(Del,0)=0 ORDER BY ISNULL(VelratoLineOrder,0),IDNumber").Rows
                    ' Legs on the header account are skipped, since HeaderAccountId already names
                    ' it; with HeaderTreeID 0 no leg is skipped.
                    If Lng(h("HeaderTreeID")) > 0 AndAlso Lng(leg("TreeID")) = Lng(h("HeaderTreeID")) Then
                        Continue For
                    End If
                    ' The counter grows only for kept legs, so ids stay contiguous: legs header,
                    ' B, C give B 'l1' and C 'l2'.
                    bookIndex += 1
                    ' A debit or credit of 0 is sent as '' rather than '0'.
                    Dim debit = If(currency <> _baseCurrency AndAlso currency > 0,
                                   Dec(leg("Currma")), Dec(leg("ma")))
                    Dim credit = If(currency <> _baseCurrency AndAlso currency > 0,
                                    Dec(leg("Currda")), Dec(leg("da")))
                    financial.Lines.Add(New SilaOfflineFinancialLine With {
                        .LineId = "l" & bookIndex.ToString(Inv),
                        .AccountId = Lng(leg("TreeID")),
                        .Debit = If(debit > 0D, D3(debit), ""),
                        .Credit = If(credit > 0D, D3(credit), ""),
                        .Note = Txt(leg("Note"), 300)})
                Next
                financial.Classification = ClassificationOf(h)
                validation.AddRange(SilaOfflinePayloads.ValidateFinancial(financial))
                Return SilaOfflinePayloads.BuildFinancial(financial)
            Case "Q"
                ' Family Q reads the journal head by document id and sheet, then all live legs in
                ' VelratoLineOrder and IDNumber order.
                Dim q = Me.Table("SELECT * FROM TblQaidNo WHERE DocumentID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
                Dim lines = Me.Table(
                    "SELECT * FROM TblQaid WHERE QaidID=" & S(Lng(q("QaidID"))) &
                    " AND ISNULL(Del,0)=0 ORDER BY ISNULL(VelratoLineOrder,0),IDNumber")
                ' The journal currency is the currency most of its lines carry.
                Dim journalCurrency = _baseCurrency
                Dim dominant = lines.Rows.Cast(Of DataRow)().GroupBy(Function(x) Lng(x("CurrID"))) _
                    .OrderByDescending(Function(g) g.Count()).FirstOrDefault()
                ' A dominant currency of 0, or no lines at all, leaves the base currency.
                If dominant IsNot Nothing AndAlso dominant.Key > 0 Then journalCurrency = dominant.Key
                Dim foreign = journalCurrency <> _baseCurrency
                ' The journal rate is the CurrSarf of the first line in the journal currency; for
                ' a local journal it is 0, and RateOf sends '' for the base currency anyway.
                Dim journalRate = If(foreign,
                    lines.Rows.Cast(Of DataRow)().Where(Function(x) Lng(x("CurrID")) = journalCurrency) _
                        .Select(Function(x) Dec(x("CurrSarf"))).DefaultIfEmpty(0D).First(),
                    0D)
                Dim journal As New SilaOfflineJournalCapture With {
                    .SheetId = d.Sheet,
                    .CurrencyId = CInt(journalCurrency),
                    .Rate = RateOf(journalCurrency, journalRate),
                    .Note = Txt(q("QaidNote"), 500),
                    .Ref = ref, .Device = device, .CapturedUtc = stamp, .LocalDate = localDate}
                Dim lineIndex = 0
                For Each leg As DataRow In lines.Rows
                    lineIndex += 1
                    ' These amounts follow the journal currency; for a non-legacy reader
                    ' FillJournalLineMoney recomputes them per line.
                    Dim debit = If(foreign, Dec(leg("Currma")), Dec(leg("ma")))
                    Dim credit = If(foreign, Dec(leg("Currda")), Dec(leg("da")))
                    Dim jl As New SilaOfflineJournalLine With {
                        .LineId = "l" & lineIndex.ToString(Inv),
                        .AccountId = Lng(leg("TreeID")),
                        .Debit = If(debit > 0D, D3(debit), ""),
                        .Credit = If(credit > 0D, D3(credit), ""),
                        .Note = Txt(leg("Note"), 300),
                        .ProjectId = Lng(leg("ProjectID")),
                        .ProjectItemId = Lng(leg("ProjectItemID"))}
                    ' A null work order type is sent as -1 and a stored one as it is; a legacy
                    ' reader or a table without the column sends none.
                    If Not LegacyReader AndAlso lines.Columns.Contains("GarmetraAmalHarakaType") Then
                        jl.WorkOrderType = CType(
                            If(IsDBNull(leg("GarmetraAmalHarakaType")), -1,
                               CInt(Lng(leg("GarmetraAmalHarakaType")))), Integer?)
                    End If
                    If Not LegacyReader Then FillJournalLineMoney(jl, leg, journalCurrency, journalRate)
                    journal.Lines.Add(jl)
                Next
                If Not LegacyReader Then
                    ' The document date comes from the outbox row, not from the head.
                    journal.DocumentDate = d.DocDate.ToString("yyyy-MM-dd", Inv)
                    ' FillReminder sets only what the head holds; a missing or null column leaves
                    ' the capture's value as it was.
                    FillReminder(q, journal.ReminderDate, journal.ReminderTime, journal.ReminderNote)
                    If q.Table.Columns.Contains("BranchID") Then journal.BranchId = Lng(q("BranchID"))
                End If
                journal.Classification = ClassificationOf(q)
                validation.AddRange(SilaOfflinePayloads.ValidateJournal(journal))
                Return Me.WithAccountTxn(SilaOfflinePayloads.BuildJournal(journal), d)
            Case "J"
                ' Family J is a count memo read from TblItemJardMemo.
                Return Me.MemoPayload(d, ref, device, stamp, localDate)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>The fields of a document that the offline payload does not carry itself: line
    ''' extras, order and source links, the hotel stay and the purchase expenses.</summary>
    Private Sub FillDroppedFields(model As Object, h As DataRow, sheet As DataRow, lines As DataTable,
                                  kind As Integer)
        Dim headerHas = Function(col As String) h.Table.Columns.Contains(col)
        Dim invoice = TryCast(model, SilaOfflineInvoiceCapture)
        Dim stock = TryCast(model, SilaOfflineStockCapture)
        ' Callers here pass only invoice or stock captures, so exactly one of the two casts
        ' succeeds.
        Dim captured = If(invoice IsNot Nothing, invoice.Lines, stock.Lines)

        ' Maps each captured line id to its line; a repeated id keeps the last line.
        Dim bySource As New Dictionary(Of String, SilaOfflineCaptureLine)(StringComparer.Ordinal)
        For Each captureLine In captured
            bySource(captureLine.LineId) = captureLine
        Next
        Dim giftLine As SilaOfflineCaptureLine = Nothing
        ' Extras reach only rows that became a captured line with id 'h' plus IDNumber; blank or
        ' null extras are skipped.
        If lines.Columns.Contains("ItemAledafat") Then
            For Each l As DataRow In lines.Rows
                If IsDBNull(l("ItemAledafat")) OrElse
                   Convert.ToString(l("ItemAledafat"), Inv).Trim().Length = 0 OrElse
                   Not bySource.TryGetValue("h" & S(Lng(l("IDNumber"))), giftLine) Then Continue For
                Dim gift = Convert.ToString(l("ItemAledafat"), Inv)
                ' The text is cut to 4000 characters but not trimmed.
                giftLine.ExtrasText = If(gift.Length > 4000, gift.Substring(0, 4000), gift)
            Next
        End If
        Dim links As New SilaOfflineLinks()
        Dim anyLink = False
        ' An order link needs both the order id and its sheet id above 0.
        If headerHas("FatoraGarmetraPayShraID") AndAlso headerHas("FatoraGarmetraDocumentType") AndAlso
           Lng(h("FatoraGarmetraPayShraID")) > 0 AndAlso Lng(h("FatoraGarmetraDocumentType")) > 0 Then
            links.OrderSheetId = Lng(h("FatoraGarmetraDocumentType"))
            Dim orderKind = Lng(Value(
                "SELECT ISNULL(MAX(DocumentType),0) FROM TblSheet WHERE SheetID=" & S(links.OrderSheetId)))
            ' A target sheet whose type is neither 17 nor 18 falls back to FatoraGarmetraPayShraType: 1
            ' gives 18, and anything else gives 17.
            If orderKind <> 17 AndAlso orderKind <> 18 Then
                orderKind = If(headerHas("FatoraGarmetraPayShraType") AndAlso Lng(h("FatoraGarmetraPayShraType")) = 1, 18, 17)
            End If
            links.OrderKind = CInt(orderKind)
            ' The order travels by reference when InvoiceRefOf knows it, otherwise by id.
            NameInvoice(links.OrderSheetId, Lng(h("FatoraGarmetraPayShraID")),
                        links.OrderDocumentRef, links.OrderDocumentId)
            anyLink = True
        End If
        ' Source document links are read only for kinds 15 and 16.
        If kind = 15 OrElse kind = 16 Then
            If headerHas("FatoraPayShraID") AndAlso headerHas("FatoraDocumentType") AndAlso
               Lng(h("FatoraPayShraID")) > 0 AndAlso Lng(h("FatoraDocumentType")) > 0 Then
                links.SourceSheetId = Lng(h("FatoraDocumentType"))
                NameInvoice(links.SourceSheetId, Lng(h("FatoraPayShraID")),
                            links.SourceDocumentRef, links.SourceDocumentId)
                anyLink = True
            End If
        End If
        ' Links are attached only when at least one was found, so a document without links carries
        ' none rather than an empty object.
        If anyLink Then
            If invoice IsNot Nothing Then
                invoice.Links = links
            Else
                stock.Links = links
            End If
        End If

        ' The hotel stay of a sales invoice on a hotel sheet.
        If invoice IsNot Nothing Then
            ' A stay needs kind 1, a sheet flagged Fatora_Hotel, a room id above 0 and both dates
            ' present.
            If kind = 1 AndAlso sheet IsNot Nothing AndAlso sheet.Table.Columns.Contains("Fatora_Hotel") AndAlso
               Lng(sheet("Fatora_Hotel")) = 1 AndAlso headerHas("RoomID") AndAlso headerHas("CheckInDate") AndAlso
               headerHas("CheckOutDate") AndAlso Lng(h("RoomID")) > 0 AndAlso
               Not IsDBNull(h("CheckInDate")) AndAlso Not IsDBNull(h("CheckOutDate")) Then
                Dim stay As New SilaOfflineHotelStay With {
                    .RoomId = Lng(h("RoomID")),
                    .CheckIn = CDate(h("CheckInDate")).ToString("yyyy-MM-dd", Inv),
                    .CheckOut = CDate(h("CheckOutDate")).ToString("yyyy-MM-dd", Inv)}
                ' A room status outside 0 to 4 is left out.
                If headerHas("RoomStatus") AndAlso Not IsDBNull(h("RoomStatus")) AndAlso
                   Lng(h("RoomStatus")) >= 0 AndAlso Lng(h("RoomStatus")) <= 4 Then
                    stay.RoomStatus = CInt(Lng(h("RoomStatus")))
                End If
                ' A booking link only when the booking is not the document itself.
                If headerHas("HajezID") AndAlso headerHas("HajezDocumentType") AndAlso
                   Lng(h("HajezID")) > 0 AndAlso Lng(h("HajezDocumentType")) > 0 Then
                    ' A booking whose id and type equal the document's own names the document
                    ' itself and is not linked.
                    If Lng(h("HajezID")) <> Lng(h("FatoraID")) OrElse
                       Lng(h("HajezDocumentType")) <> Lng(h("DocumentType")) Then
                        stay.BookingSheetId = Lng(h("HajezDocumentType"))
                        NameInvoice(stay.BookingSheetId, Lng(h("HajezID")), stay.BookingRef, stay.BookingId)
                    End If
                End If
                invoice.Hotel = stay
            End If
        End If

        ' Additional costs travel with purchases and purchase returns only.
        If invoice IsNot Nothing Then
            If kind = 2 OrElse kind = 4 Then
                ' The probe runs once per reader instance and is cached in _expenseTable.
                If _expenseTable < 0 Then _expenseTable = CInt(Lng(Value(
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatoraExpense',N'U') IS NULL THEN 0 ELSE 1 END")))
                If _expenseTable = 1 Then
                    Dim expenseRows = Me.Table(
                        "SELECT ISNULL(TreeID,0) TreeID,ISNULL(CurrID,0) CurrID,ISNULL(CurrSarf,0) CurrSarf," &
                        "ISNULL(CurrCredit,0) CurrCredit,ISNULL(CONVERT(nvarchar(300),Note),N'') Note " &
                        "FROM TblFatoraExpense WHERE FatoraID=" & S(Lng(h("FatoraID"))) & " AND DocumentType=" &
                        S(Lng(h("DocumentType"))) & " ORDER BY SortOrder,ExpenseID")
                    ' With no expense rows the list stays Nothing unless StateEmptyExpenses asks
                    ' for an empty one.
                    If expenseRows.Rows.Count > 0 Then
                        invoice.Expenses = New List(Of SilaOfflineExpenseRow)()
                        For Each e As DataRow In expenseRows.Rows
                            ' The exchange rate keeps its four decimals.
                            Dim rate = Decimal.Round(Dec(e("CurrSarf")), 4)
                            ' A rate of 0 or less is sent as ''; a rate such as 3.75004 rounds to
                            ' '3.75'.
                            invoice.Expenses.Add(New SilaOfflineExpenseRow With {
                                .AccountId = Lng(e("TreeID")),
                                .CurrencyId = Lng(e("CurrID")),
                                .Rate = If(rate > 0D, rate.ToString("0.####", Inv), ""),
                                .Amount = D3(Dec(e("CurrCredit"))),
                                .Note = Txt(e("Note"), 300)})
                        Next
                        Dim expenseMode = If(headerHas("ExpenseAllocationMode"), Lng(h("ExpenseAllocationMode")), 0L)
                        ' Only modes 0, 1 and 2 travel; any other stored mode, 5 or -1 say, is
                        ' sent as 0.
                        invoice.ExpenseMode = CInt(If(expenseMode < 0 OrElse expenseMode > 2, 0L, expenseMode))
                        ' Allocation by percentage carries the percentage of each line.
                        If invoice.ExpenseMode = 2 AndAlso lines.Columns.Contains("CostAllocationPercent") Then
                            For Each l As DataRow In lines.Rows
                                ' The percent keeps six places, 12.5 giving '12.5'; a line with 0
                                ' percent or no captured line is skipped. giftLine serves here
                                ' only as the lookup target.
                                Dim percent = Decimal.Round(Dec(l("CostAllocationPercent")), 6)
                                If percent > 0D AndAlso bySource.TryGetValue("h" & S(Lng(l("IDNumber"))), giftLine) Then
                                    giftLine.ExpensePercent = percent.ToString("0.######", Inv)
                                End If
                            Next
                        End If
                    ElseIf StateEmptyExpenses AndAlso Lng(Value(
                        "SELECT ISNULL(MAX(TreeJardType),0) FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0")) = 1 Then
                        ' Reached with no expense rows, StateEmptyExpenses set and TreeJardType,
                        ' queried again here, equal to 1; the empty list states that there are no
                        ' expenses.
                        invoice.Expenses = New List(Of SilaOfflineExpenseRow)()
                        Dim baseMode = If(headerHas("ExpenseAllocationMode"), Lng(h("ExpenseAllocationMode")), 0L)
                        invoice.ExpenseMode = CInt(If(baseMode < 0 OrElse baseMode > 2, 0L, baseMode))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one captured line from a movement row; its id 'h' plus IDNumber is what
    ''' FillDroppedFields, CommissionRows and WithSlabs use to find the line again.
    ''' </summary>
    Private Function LineOf(l As DataRow, foreign As Boolean,
                            Optional withSerials As Boolean = False) As SilaOfflineCaptureLine
        ' Foreign documents price in CurrSar; local documents use Sar, falling back to CurrSar
        ' when Sar is 0.
        Dim price = If(foreign, Dec(l("CurrSar")), Dec(l("Sar")))
        If price = 0D AndAlso Not foreign Then price = Dec(l("CurrSar"))
        ' Of two differing prices, the one closer to the line sum wins.
        If Not foreign AndAlso Dec(l("CurrSar")) <> 0D AndAlso Dec(l("CurrSar")) <> price AndAlso
           Math.Abs(Dec(l("CurrSar")) * Dec(l("FatoraKmia")) - Dec(l("Sum"))) <
           Math.Abs(price * Dec(l("FatoraKmia")) - Dec(l("Sum"))) Then
            ' Example: Sar 10, CurrSar 12, quantity 2 and Sum 24: 12 misses the sum by 0 and 10 by
            ' 4, so 12 is sent.
            price = Dec(l("CurrSar"))
        End If
        Dim line = New SilaOfflineCaptureLine With {
            .LineId = "h" & S(Lng(l("IDNumber"))),
            .ItemId = CInt(Lng(l("ItemID"))),
            .UnitId = CInt(Lng(l("UnitID"))),
            .Quantity = D3(Dec(l("FatoraKmia"))),
            .Price = D3(price),
            .Note = Txt(l("Note"), 300)}
        ' An item known to ItemRefOf travels by reference and unit line; its ids are cleared to 0
        ' so the numbers do not travel as well.
        Dim re As Func(Of Long, Long, String) = Me.ItemRefOf
        If re IsNot Nothing Then
            Dim u As String = re(Lng(l("ItemID")), Lng(l("UnitID")))
            If Not String.IsNullOrEmpty(u) Then
                Dim i = u.IndexOf("|"c)
                line.ItemRef = u.Substring(0, i)
                line.UnitLineId = u.Substring(i + 1)
                line.ItemId = 0
                line.UnitId = 0
            End If
        End If
        ' Fractions beyond three digits travel as the exact price.
        If price <> Decimal.Round(price, 3) Then
            ' A price of 1.23456 is sent as Price '1.235' plus PriceExact '1.23456'; a price
            ' already at three places sends no PriceExact.
            line.PriceExact = Decimal.Round(price, 6).ToString("0.######", Inv)
        End If
        ' A line sum that differs from price times quantity travels as it is.
        If Dec(l("Sum")) <> Decimal.Round(price * Dec(l("FatoraKmia")), 3) AndAlso Dec(l("Sum")) > 0D Then
            ' Example: price 3.333, quantity 3 and Sum 10: 9.999 differs from 10, so LineAmount
            ' '10' is sent. A Sum of 0 or less is never sent.
            line.LineAmount = D3(Dec(l("Sum")))
        End If
        ' A local price that differs from the converted price travels as it is.
        Dim exchangeRate = If(foreign AndAlso l.Table.Columns.Contains("CurrSarf") AndAlso Dec(l("CurrSarf")) > 0D, Dec(l("CurrSarf")), 1D)
        ' For a local document the rate is 1, so Sar is compared with the chosen price itself; for
        ' a foreign one with the line's CurrSarf, 0 or less counting as 1. CurrSar 10 at 3.75
        ' expects Sar 37.5, so a Sar of 37.6 is sent as LocalPrice.
        If Dec(l("Sar")) <> Decimal.Round(price * exchangeRate, 3) Then
            line.LocalPrice = Decimal.Round(Dec(l("Sar")), 6).ToString("0.######", Inv)
        End If
        ' Only a line store above 0 is sent; a line without its own store carries none.
        If Lng(l("StoreID")) > 0 Then line.StoreId = CInt(Lng(l("StoreID")))
        ' RecNote is sent whenever the cell is not null, even as ''.
        If Not IsDBNull(l("RecNote")) Then line.RecNote = Txt(l("RecNote"), 100)
        If Lng(l("HideRow")) <> 0 Then line.Hidden = True
        ' Serials are read only for invoice lines and only when TblSerialNumber existed at
        ' construction; an empty result leaves Serials unset.
        If withSerials AndAlso _hasSerialTable Then
            Dim serials = Me.Table(
                "SELECT SerialNumber FROM TblSerialNumber WHERE ItemIDNumber=" & S(Lng(l("IDNumber"))) &
                " AND FatoraID=" & S(Lng(l("FatoraID"))) & " AND DocumentType=" & S(Lng(l("DocumentType"))) &
                " ORDER BY SerialID")
            If serials.Rows.Count > 0 Then
                line.Serials = serials.Rows.Cast(Of DataRow).Select(
                    Function(x) Txt(x("SerialNumber"), 200)).ToList()
            End If
        End If
        Return line
    End Function

    Private Shared Sub FillReminder(h As DataRow, ByRef dateText As String, ByRef timeText As String,
                                     ByRef note As String)
        ' Each output is set only when the head has the column and a value; otherwise the ByRef
        ' target keeps what it held.
        If h.Table.Columns.Contains("ReminderDate") AndAlso Not IsDBNull(h("ReminderDate")) Then
            dateText = CDate(h("ReminderDate")).ToString("yyyy-MM-dd", Inv)
        End If
        If h.Table.Columns.Contains("ReminderTime") AndAlso Not IsDBNull(h("ReminderTime")) Then
            ' 'hh' takes the hours part of the TimeSpan, 0 to 23, unlike the total hours
            ' FillBranchHeader writes; 9 h 30 min gives '09:30:00'.
            timeText = CType(h("ReminderTime"), TimeSpan).ToString("hh\:mm\:ss", Inv)
        End If
        ' A blank or whitespace note is not sent; a longer one is cut to 500 characters.
        If h.Table.Columns.Contains("ReminderNote") AndAlso Not IsDBNull(h("ReminderNote")) AndAlso
           Convert.ToString(h("ReminderNote"), Inv).Trim() <> "" Then note = Txt(h("ReminderNote"), 500)
    End Sub

    ''' <summary>An invoice travels by its reference where the resolver knows one, otherwise by
    ''' its id.</summary>
    Private Sub NameInvoice(sheet As Long, id As Long, ByRef refText As String, ByRef directId As Long)
        ' Both outputs are reset first; an id of 0 or less leaves ref '' and id 0.
        refText = ""
        directId = 0
        If id <= 0 Then Return
        Dim reference As String = Nothing
        Dim resolver = Me.InvoiceRefOf
        ' The resolver is asked only with a sheet above 0; with sheet 0 or no resolver the id
        ' travels directly.
        If sheet > 0 AndAlso resolver IsNot Nothing Then reference = resolver(sheet, id)
        If Not String.IsNullOrEmpty(reference) Then
            refText = reference
        Else
            directId = id
        End If
    End Sub

    ''' <summary>
    ''' journalRate is passed by value, so reassigning it below changes only the rate this line's
    ''' local check uses, not the journal or later lines.
    ''' </summary>
    Private Sub FillJournalLineMoney(jl As SilaOfflineJournalLine, l As DataRow,
                                     journalCurrency As Long, journalRate As Decimal)
        Dim currency = Lng(l("CurrID"))
        ' A line currency of 0 or less counts as the base currency.
        If currency <= 0 Then currency = _baseCurrency
        Dim foreign = currency <> _baseCurrency
        ' Local lines use rate 1; foreign lines their own CurrSarf at four places.
        Dim lineRate = If(foreign, Decimal.Round(Dec(l("CurrSarf")), 4), 1D)
        journalRate = If(journalCurrency = _baseCurrency, 1D, Decimal.Round(journalRate, 4))
        Dim debit = If(foreign, Dec(l("Currma")), Dec(l("ma")))
        Dim credit = If(foreign, Dec(l("Currda")), Dec(l("da")))
        Dim localDebit = Decimal.Round(Dec(l("ma")), 3)
        Dim localCredit = Decimal.Round(Dec(l("da")), 3)
        ' A line whose currency or rate differs from the journal's states its own: journal
        ' currency 2 at 3.75 with a line at 3.8 sends CurrencyId 2 and CurrencyRate '3.8', and a
        ' local line in a foreign journal sends the base currency at '1'.
        If currency <> journalCurrency OrElse lineRate <> journalRate Then
            jl.CurrencyId = CInt(currency)
            jl.CurrencyRate = lineRate.ToString("0.####", Inv)
            journalRate = lineRate
        End If
        ' Debit and credit are recomputed in the line's own currency, replacing the
        ' journal-currency amounts the caller set.
        jl.Debit = If(debit > 0D, D3(debit), "")
        jl.Credit = If(credit > 0D, D3(credit), "")
        ' A local amount that differs from the converted amount travels as it is.
        Dim account = If(localDebit <> 0D, localDebit, localCredit)
        Dim amount = If(debit > 0D, debit, credit)
        ' Example: Currma 100 at 3.75 with ma 375 matches and sends nothing more; ma 376 sends
        ' LocalAmount '376'.
        If Decimal.Round(amount * journalRate, 3) <> account Then
            jl.LocalAmount = D3(account)
            ' A line with no document amount but a local one, Currma 0 with ma 5 say, sends
            ' LocalAmount '5' with Debit '0', so its side is not lost.
            If amount = 0D Then
                If localDebit <> 0D Then jl.Debit = "0" Else jl.Credit = "0"
            End If
        End If
    End Sub

    Private Sub FillReceiptReplay(m As SilaOfflineReceiptCapture, h As DataRow, d As VelratoBranchOutboxDocument, foreign As Boolean)
        If h.Table.Columns.Contains("TreeName_da") AndAlso Not IsDBNull(h("TreeName_da")) Then
            m.CreditAccountName = Convert.ToString(h("TreeName_da"), Inv)
        End If
        FillReminder(h, m.ReminderDate, m.ReminderTime, m.ReminderNote)
        ' Example: CurrEsalAlQema 100 with CurrSarf 3.7512 converts to 375.12; a stored EsalAlQema
        ' of 375.1 differs, so LocalAmount '375.1' is sent.
        If foreign AndAlso
           Decimal.Round(Dec(h("EsalAlQema")), 3) <>
           Decimal.Round(Dec(h("CurrEsalAlQema")) * Decimal.Round(Dec(h("CurrSarf")), 4), 3) AndAlso
           Dec(h("CurrEsalAlQema")) > 0D Then
            m.LocalAmount = D3(Dec(h("EsalAlQema")))
        End If
        Dim invoiceType = Lng(h("FatoraType"))
        ' FatoraType names the sheet of the linked invoice and serves as the sheet for both the
        ' invoice and the expense invoice lookups.
        m.InvoiceSheetId = invoiceType
        NameInvoice(invoiceType, Lng(h("FatoraID")), m.InvoiceRef, m.InvoiceId)
        NameInvoice(invoiceType, Lng(h("FatoraMasrofID")), m.ExpenseInvoiceRef, m.ExpenseInvoiceId)
        ' The invoices the receipt settles.
        If _hasLinkTable Then
            ' The list is created whenever the link table exists, so a receipt without links sends
            ' an empty list rather than none.
            m.InvoiceLinks = New List(Of SilaOfflineInvoiceLink)()
            For Each link As DataRow In Me.Table(
                "SELECT ISNULL(FatoraID,0) f,ISNULL(FatoraDocumentType,0) t FROM TblEsalAndFatora" &
                " WHERE EsalID=" & S(d.Id) & " AND EsalDocumentType=" & S(d.Sheet) & " ORDER BY IDNumber").Rows
                Dim reference As New SilaOfflineInvoiceLink With {.SheetId = Lng(link("t"))}
                NameInvoice(reference.SheetId, Lng(link("f")), reference.Ref, reference.Id)
                ' A link with neither a reference nor an id above 0 is dropped.
                If reference.Ref <> "" OrElse reference.Id > 0 Then m.InvoiceLinks.Add(reference)
            Next
        End If
        m.DebitCostCenterId = Lng(h("TreeCostID_ma"))
        m.CreditCostCenterId = Lng(h("TreeCostID_da"))
        If h.Table.Columns.Contains("BranchID") Then m.BranchId = Lng(h("BranchID"))
        If h.Table.Columns.Contains("ProjectID") Then m.ProjectId = Lng(h("ProjectID"))
        If h.Table.Columns.Contains("ProjectItemID") Then m.ProjectItemId = Lng(h("ProjectItemID"))
        ' A payment to a driver carries the driver and the reservation receipt it belongs to.
        If d.Kind = 9 AndAlso h.Table.Columns.Contains("WelvezoDriverID") Then
            ' Only kind 9 payments name a driver; a null cell reads as 0.
            m.DriverId = Lng(h("WelvezoDriverID"))
        End If
        If d.Kind = 9 AndAlso h.Table.Columns.Contains("EsalSarfWelvezoDriver") Then
            ' Only the first live receipt that names this payment in EsalSarfWelvezoDriver is
            ' linked. Its reference comes from ReceiptRefOf where known, otherwise its id travels.
            Dim guide = Me.Table(
                "SELECT TOP(1) EsalID, DocumentType FROM TblEsal WHERE EsalSarfWelvezoDriver=" & S(d.Id) &
                " AND EsalSarfTypeWelvezoDriver=" & S(d.Sheet) & " AND ISNULL(Del,0)<>1 ORDER BY EsalID")
            If guide.Rows.Count = 1 Then
                Dim link As New SilaOfflineInvoiceLink With {.SheetId = Lng(guide.Rows(0)("DocumentType"))}
                Dim reference As String = Nothing
                Dim resolver = Me.ReceiptRefOf
                If resolver IsNot Nothing Then reference = resolver(link.SheetId, Lng(guide.Rows(0)("EsalID")))
                If Not String.IsNullOrEmpty(reference) Then
                    link.Ref = reference
                Else
                    link.Id = Lng(guide.Rows(0)("EsalID"))
                End If
                m.DriverReservation = link
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a reservation receipt (kind 21) from its TblEsal head in local amounts only; it
    ''' returns Nothing when its account resolves to a party.
    ''' </summary>
    Private Function ReservationPayload(d As VelratoBranchOutboxDocument, ref As String,
                                         device As String, stamp As DateTime,
                                         localDate As String) As String
        Dim h = Me.Table(
            "SELECT * FROM TblEsal WHERE EsalID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
        Dim reservation As New VelratoBranchReservationCapture With {
            .SheetId = d.Sheet,
            .CashBoxId = Lng(h("TreeID_ma")),
            .AccountId = Lng(h("TreeID_da")),
            .Amount = D3(Dec(h("EsalAlQema"))),
            .Note = Txt(h("EsalNote"), 4000),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate}
        Dim unresolvedParty As String = String.Empty
        ResolveAccount(reservation.AccountId, reservation.AccountRef, unresolvedParty)
        ' A party account cannot carry a reservation.
        If unresolvedParty.Length > 0 Then Return Nothing
        ' A discount of 0 is left out.
        If Dec(h("EsalAlkhasm")) <> 0D Then reservation.Discount = D3(Dec(h("EsalAlkhasm")))
        If h.Table.Columns.Contains("TreeCostID_ma") Then reservation.CostCenterId = Lng(h("TreeCostID_ma"))
        Dim hasValue = Function(col As String) h.Table.Columns.Contains(col) AndAlso Not IsDBNull(h(col))
        ' A missing or null ChDriverCost, or 0, means no driver cost.
        reservation.DriverCost = hasValue("ChDriverCost") AndAlso Lng(h("ChDriverCost")) <> 0
        ' Without a journal the postings table is empty, so every amount below falls back to the
        ' head columns.
        Dim postings = If(Lng(h("QaidID")) > 0,
            Me.Table("SELECT ISNULL(Note,N'') Note, ISNULL(da,0) da FROM TblQaid WHERE QaidID=" &
                     S(Lng(h("QaidID"))) & " AND ISNULL(Del,0)=0 AND ISNULL(da,0)<>0"),
            New DataTable())
        ' Takes the credit of the first live credit posting whose note starts with the prefix,
        ' compared ordinally; with none it falls back to the named head column, or 0. A matching
        ' posting crediting 12.5 sends '12.5' even when the head column holds 10.
        Dim postedCredit = Function(prefix As String, column As String) As String
                               For Each p As DataRow In postings.Rows
                                   If Convert.ToString(p("Note"), Inv).StartsWith(
                                       prefix, StringComparison.Ordinal) Then Return D3(Dec(p("da")))
                               Next
                               Return D3(If(hasValue(column), Dec(h(column)), 0D))
                           End Function
        ' The three amounts are matched by fixed note prefixes and fall back to NaqabaQema,
        ' BaladyQema and DriverQema.
        reservation.NaqabaAmount = postedCredit("عوائد النقابة في إيصال حجز رقم: ", "NaqabaQema")
        reservation.BaladyAmount = postedCredit("عوائد البلدي في إيصال حجز رقم: ", "BaladyQema")
        reservation.DriverAmount = postedCredit("مستحقات السائق في إيصال حجز رقم: ", "DriverQema")
        If h.Table.Columns.Contains("TreeName_da") AndAlso
           Not IsDBNull(h("TreeName_da")) Then
            reservation.CreditAccountName = Convert.ToString(h("TreeName_da"), Inv)
        End If
        ' Each listed column that the head has and that holds a value is copied: text as text,
        ' Decimal, Double and Single as Decimal, and any other type through Convert.ToInt64.
        For Each column In SilaWebRequests.ReservationColumns
            If hasValue(column) Then
                Dim cell As Object = h(column)
                If TypeOf cell Is String Then
                    reservation.Columns(column) = Convert.ToString(cell, Inv)
                ElseIf TypeOf cell Is Decimal OrElse TypeOf cell Is Double OrElse TypeOf cell Is Single Then
                    reservation.Columns(column) = Convert.ToDecimal(cell, Inv)
                Else
                    reservation.Columns(column) = Convert.ToInt64(cell, Inv)
                End If
            End If
        Next
        ' An invoice link needs both an invoice id and its sheet above 0.
        If Lng(h("FatoraID")) > 0 AndAlso Lng(h("FatoraType")) > 0 Then
            reservation.InvoiceSheetId = Lng(h("FatoraType"))
            NameInvoice(reservation.InvoiceSheetId, Lng(h("FatoraID")),
                        reservation.InvoiceRef, reservation.InvoiceId)
        End If
        If h.Table.Columns.Contains("BranchID") Then reservation.BranchId = Lng(h("BranchID"))
        If h.Table.Columns.Contains("ProjectID") Then reservation.ProjectId = Lng(h("ProjectID"))
        If h.Table.Columns.Contains("ProjectItemID") Then reservation.ProjectItemId = Lng(h("ProjectItemID"))
        Return VelratoBranchReservationPayloads.Build(reservation)
    End Function

    ''' <summary>
    ''' Returns Nothing when TblMarbleDailyWage is absent or when not exactly one live row carries
    ''' the journal id; otherwise it builds the wage payload from that row.
    ''' </summary>
    Public Function MarbleWagePayload(qaidId As Long, ref As String, device As String,
                                      stamp As DateTime, localDate As String) As String
        If Lng(Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblMarbleDailyWage',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then Return Nothing
        Dim w = Me.Table(
            "SELECT SourceID, TechnicianTreeID, WorkDate, DayCount, DayRate, ISNULL(Note,N'') Note, " &
            "JournalSheetID FROM dbo.TblMarbleDailyWage WHERE QaidID=" & S(qaidId) & " AND ISNULL(Del,0)=0")
        If w.Rows.Count <> 1 Then Return Nothing
        Dim row = w.Rows(0)
        Return VelratoBranchMarbleWagePayloads.Build(New VelratoBranchMarbleWageCapture With {
            .SheetId = Lng(row("JournalSheetID")),
            .SourceId = CType(row("SourceID"), Guid),
            .TechnicianAccountId = Lng(row("TechnicianTreeID")),
            .WorkDate = CDate(row("WorkDate")),
            .DayCount = Dec(row("DayCount")),
            .DayRate = Dec(row("DayRate")),
            .Note = Txt(row("Note"), 1000),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate})
    End Function

    ''' <summary>
    ''' Reads every movement row of the count, hidden ones included, in IDNumber order, and states
    ''' each count in the line's unit.
    ''' </summary>
    Private Function JardPayload(d As VelratoBranchOutboxDocument, h As DataRow,
                                  ref As String, device As String, stamp As DateTime, localDate As String) As String
        Dim t = Me.Table(
            "SELECT * FROM TblFatoraHaraka WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet) & " ORDER BY IDNumber")
        Dim jard As New SilaOfflineJardCapture With {
            .SheetId = d.Sheet,
            .StoreId = CInt(Lng(h("StoreID"))),
            .CountDate = d.DocDate.ToString("yyyy-MM-dd", Inv),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate}
        For Each l As DataRow In t.Rows
            Dim unit = Dec(l("UnitKmia"))
            ' A unit factor of 0 or less counts as 1, so the count is never divided by 0.
            If unit <= 0D Then unit = 1D
            Dim counted = Dec(l("KmiaJard"))
            ' Example: KmiaJard 24 with UnitKmia 12 gives Counted '2'.
            Dim line As New SilaOfflineJardLine With {
                .LineId = "h" & S(Lng(l("IDNumber"))),
                .ItemId = CInt(Lng(l("ItemID"))),
                .UnitId = CInt(Lng(l("UnitID"))),
                .Counted = D3(Decimal.Round(counted / unit, 3))}
            If Not IsDBNull(l("SlahiaDate")) Then
                line.Expiry = CDate(l("SlahiaDate")).ToString("yyyy-MM-dd", Inv)
            End If
            ' BranchBook stays in the undivided quantity: counted 24 with KmiaPay 5 and KmiaShra 3
            ' gives '26'.
            line.BranchBook = D3(Decimal.Round(counted + Dec(l("KmiaPay")) - Dec(l("KmiaShra")), 3))
            jard.Lines.Add(line)
        Next
        Return SilaOfflinePayloads.BuildJard(jard)
    End Function

    ''' <summary>
    ''' Only lines not deleted and marked JardDone are sent, in JardSessionLineID order, with ids
    ''' 'm' plus that id; the count is sent with Approve set.
    ''' </summary>
    Private Function MemoPayload(d As VelratoBranchOutboxDocument, ref As String, device As String,
                                 stamp As DateTime, localDate As String) As String
        Dim h = Me.Table("SELECT * FROM TblItemJardMemo WHERE JardSessionID=" & S(d.Id)).Rows(0)
        Dim lines = Me.Table(
            "SELECT * FROM TblItemJardMemoLine WHERE SessionID=" & S(d.Id) &
            " AND ISNULL(Del,0)<>1 AND ISNULL(JardDone,0)=1 ORDER BY JardSessionLineID")
        Dim count As New SilaOfflineCountCapture With {
            .SheetId = Lng(h("SheetID")),
            .StoreId = CInt(Lng(h("StoreID"))),
            .Note = Txt(h("Note"), 500),
            .Approve = True,
            .Classification = ClassificationOf(h),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate}
        ' BranchBooks is always created, so a memo without done lines sends an empty list.
        count.BranchBooks = New List(Of SilaOfflineCountBook)()
        If Not IsDBNull(h("ApprovalDate")) Then
            count.BranchApprovedDate = CDate(h("ApprovalDate")).ToString("yyyy-MM-dd", Inv)
        End If
        If Not IsDBNull(h("ApprovalTime")) Then
            ' 'hh' takes the hours part of the TimeSpan, as in FillReminder.
            count.BranchApprovedTime = CType(h("ApprovalTime"), TimeSpan).ToString("hh\:mm\:ss", Inv)
        End If
        For Each l As DataRow In lines.Rows
            Dim line As New SilaOfflineCaptureLine With {
                .LineId = "m" & S(Lng(l("JardSessionLineID"))),
                .ItemId = CInt(Lng(l("ItemID"))),
                .UnitId = CInt(Lng(l("UnitID"))),
                .Quantity = D3(Dec(l("PhysicalKmia")))}
            If Not IsDBNull(l("SlahiaDate")) Then
                line.Expiry = CDate(l("SlahiaDate")).ToString("yyyy-MM-dd", Inv)
            End If
            line.BranchBook = D3(Dec(l("BookKmia")))
            ' Falls back from CountDate to SaveDate and then to today's date on this machine.
            Dim countDate = If(IsDBNull(l("CountDate")),
                               If(IsDBNull(l("SaveDate")), Date.Today, CDate(l("SaveDate"))),
                               CDate(l("CountDate")))
            Dim countTime = If(IsDBNull(l("CountTime")), TimeSpan.Zero, CType(l("CountTime"), TimeSpan))
            ' Total hours, as in FillBranchHeader: a time of 9 h 5 min 7 s gives 'T09:05:07'.
            line.CountMoment = countDate.ToString("yyyy-MM-dd", Inv) & "T" &
                CInt(Math.Floor(countTime.TotalHours)).ToString("00", Inv) & ":" &
                countTime.Minutes.ToString("00", Inv) & ":" & countTime.Seconds.ToString("00", Inv)
            ' Same '|' split as LineOf; the book below copies the reference and clears its item
            ' id.
            Dim re As Func(Of Long, Long, String) = Me.ItemRefOf
            If re IsNot Nothing Then
                Dim u As String = re(Lng(l("ItemID")), Lng(l("UnitID")))
                If Not String.IsNullOrEmpty(u) Then
                    Dim i = u.IndexOf("|"c)
                    line.ItemRef = u.Substring(0, i)
                    line.UnitLineId = u.Substring(i + 1)
                    line.ItemId = 0
                    line.UnitId = 0
                End If
            End If
            count.Lines.Add(line)
            ' The branch book of the item, including the movements after the count.
            Dim book As New SilaOfflineCountBook With {.ItemId = Lng(l("ItemID"))}
            If Not String.IsNullOrEmpty(line.ItemRef) Then
                book.ItemRef = line.ItemRef
                book.ItemId = 0
            End If
            If Not IsDBNull(l("SlahiaDate")) Then
                book.Expiry = CDate(l("SlahiaDate")).ToString("yyyy-MM-dd", Inv)
            End If
            ' The book adds the movements after the count to the book quantity: 50 and -4 give
            ' '46'.
            book.Book = D3(Decimal.Round(Dec(l("BookKmia")) + Dec(l("MovementAfterCount")), 3))
            count.BranchBooks.Add(book)
        Next
        Return SilaOfflinePayloads.BuildCount(count)
    End Function

    ''' <summary>
    ''' ToAccountId is the debit side TreeID_ma and FromAccountId the credit side TreeID_da; neither
    ''' goes through ResolveAccount, so both travel as ids.
    ''' </summary>
    Private Function TransferPayload(d As VelratoBranchOutboxDocument, ref As String, device As String,
                                     stamp As DateTime, localDate As String) As String
        Dim h = Me.Table(
            "SELECT * FROM TblEsal WHERE EsalID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
        Dim currency = Lng(h("CurrID"))
        Dim foreign = currency <> _baseCurrency AndAlso currency > 0
        Dim transfer As New VelratoBranchTransferCapture With {
            .SheetId = d.Sheet,
            .CurrencyId = CInt(Math.Max(1L, currency)),
            .Rate = RateOf(currency, Dec(h("CurrSarf"))),
            .ToAccountId = Lng(h("TreeID_ma")),
            .FromAccountId = Lng(h("TreeID_da")),
            .Amount = D3(If(foreign, Dec(h("CurrEsalAlQema")), Dec(h("EsalAlQema")))),
            .Note = Txt(h("EsalNote"), 500),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate}
        Dim discount = If(foreign, Dec(h("CurrEsalAlkhasm")), Dec(h("EsalAlkhasm")))
        ' A discount of 0 is left out.
        If discount <> 0D Then transfer.Discount = D3(discount)
        If Not LegacyReader Then
            If h.Table.Columns.Contains("TreeName_da") AndAlso Not IsDBNull(h("TreeName_da")) Then
                transfer.CreditAccountName = Convert.ToString(h("TreeName_da"), Inv)
            End If
            FillReminder(h, transfer.ReminderDate, transfer.ReminderTime, transfer.ReminderNote)
            ' Same local amount rule as FillReceiptReplay.
            If foreign AndAlso
               Decimal.Round(Dec(h("EsalAlQema")), 3) <>
               Decimal.Round(Dec(h("CurrEsalAlQema")) * Decimal.Round(Dec(h("CurrSarf")), 4), 3) AndAlso
               Dec(h("CurrEsalAlQema")) > 0D Then
                transfer.LocalAmount = D3(Dec(h("EsalAlQema")))
            End If
            transfer.DebitCostCenterId = Lng(h("TreeCostID_ma"))
            transfer.CreditCostCenterId = Lng(h("TreeCostID_da"))
            If h.Table.Columns.Contains("BranchID") Then transfer.BranchId = Lng(h("BranchID"))
            If h.Table.Columns.Contains("ProjectID") Then transfer.ProjectId = Lng(h("ProjectID"))
            If h.Table.Columns.Contains("ProjectItemID") Then transfer.ProjectItemId = Lng(h("ProjectItemID"))
        End If
        transfer.Classification = ClassificationOf(h)
        ' BuildPayload adds the account transaction to this result afterwards.
        Return SilaBranchReplayPayloads.BuildTransfer(transfer)
    End Function

    Private Function CurrencyPayload(d As VelratoBranchOutboxDocument, ref As String, device As String,
                                     stamp As DateTime, localDate As String) As String
        Dim h = Me.Table(
            "SELECT * FROM TblEsal WHERE EsalID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)).Rows(0)
        ' Kind 19 reads its leading leg from the ma columns and kind 20 from the da columns; that
        ' leg always states its amount.
        Dim purchase = d.Kind = 19
        Dim debitSuffix = If(purchase, "ma", "da")
        Dim creditSuffix = If(purchase, "da", "ma")
        Dim currency As New VelratoBranchCurrencyCapture With {
            .Kind = d.Kind,
            .SheetId = d.Sheet,
            .Note = Txt(h("EsalNote"), 500),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate}
        ' The leading leg is the Debit of a purchase and the Credit of a sale; the other leg
        ' follows from the local amount.
        Dim debit = If(purchase, currency.Debit, currency.Credit)
        Dim credit = If(purchase, currency.Credit, currency.Debit)
        debit.AccountId = Lng(h("TreeID_" & debitSuffix))
        debit.CurrencyId = CInt(Lng(h("CurrID_" & debitSuffix)))
        Dim foreignAmount = Dec(h("CurrEsalAlQema_" & debitSuffix))
        Dim localAmount = Dec(h("EsalAlQema_" & debitSuffix))
        Dim rate = Dec(h("CurrSarf_" & debitSuffix))
        debit.Amount = D3(foreignAmount)
        ' The rate is sent only for a positive currency other than the base.
        If debit.CurrencyId > 0 AndAlso debit.CurrencyId <> CInt(_baseCurrency) Then
            debit.Rate = Decimal.Round(rate, 4).ToString("0.####", Inv)
        End If
        ' Example: foreign 100 at 3.75 with local 375 sends no LocalValue; local 376 sends
        ' LocalValue '376'.
        If Decimal.Round(foreignAmount * Decimal.Round(rate, 4), 3) <> Decimal.Round(localAmount, 3) Then
            debit.LocalValue = D3(localAmount)
        End If
        debit.CostCenterId = Lng(h("TreeCostID_" & debitSuffix))
        credit.AccountId = Lng(h("TreeID_" & creditSuffix))
        credit.CurrencyId = CInt(Lng(h("CurrID_" & creditSuffix)))
        Dim creditForeignAmount = Dec(h("CurrEsalAlQema_" & creditSuffix))
        Dim creditRate = Dec(h("CurrSarf_" & creditSuffix))
        If credit.CurrencyId > 0 AndAlso credit.CurrencyId <> CInt(_baseCurrency) AndAlso
           Decimal.Round(creditRate, 4) > 0D Then
            ' The credit amount follows from the local amount and the credit rate; where it no
            ' longer does, the amount travels instead of the rate.
            If Decimal.Round(localAmount / Decimal.Round(creditRate, 4), 3) = Decimal.Round(creditForeignAmount, 3) Then
                ' Example: local 375 at a credit rate of 3.75 gives 100, so a stored 100 sends
                ' only the rate '3.75' and a stored 101 only the amount '101'. A base-currency leg
                ' or a rate of 0 sends neither.
                credit.Rate = Decimal.Round(creditRate, 4).ToString("0.####", Inv)
            Else
                credit.Amount = D3(creditForeignAmount)
            End If
        End If
        credit.CostCenterId = Lng(h("TreeCostID_" & creditSuffix))
        If Not purchase Then
            ' A sale names its customer and whether IsReEnterQema_ma is set; a purchase leaves
            ' both out.
            currency.CustomerId = Lng(h("TreeID_Customer"))
            currency.Direct = New Boolean?(Lng(h("IsReEnterQema_ma")) <> 0)
        End If
        If h.Table.Columns.Contains("BranchID") Then currency.BranchId = Lng(h("BranchID"))
        If h.Table.Columns.Contains("ProjectID") Then currency.ProjectId = Lng(h("ProjectID"))
        If h.Table.Columns.Contains("ProjectItemID") Then currency.ProjectItemId = Lng(h("ProjectItemID"))
        ' Extra charges of the exchange, where the database carries them.
        If Lng(Value("SELECT CASE WHEN OBJECT_ID(N'dbo.TblCurrencyEsalCharge',N'U') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            ' Charges keep SortOrder, then ChargeID; the list stays Nothing when there are none.
            Dim charges = Me.Table(
                "SELECT Amount,ISNULL(TreeID,0) TreeID,ISNULL(PayTreeID,0) PayTreeID," &
                "ISNULL(LoadOnCost,0) LoadOnCost,ISNULL(CONVERT(nvarchar(500),Note),N'') Note," &
                "ISNULL(CurrID,0) CurrID,ISNULL(CurrSarf,0) CurrSarf FROM TblCurrencyEsalCharge" &
                " WHERE DocumentType=" & S(d.Sheet) & " AND EsalID=" & S(d.Id) & " ORDER BY SortOrder, ChargeID")
            If charges.Rows.Count > 0 Then
                currency.Charges = New List(Of VelratoBranchCurrencyCharge)()
                For Each charge As DataRow In charges.Rows
                    Dim branchCharge As New VelratoBranchCurrencyCharge With {
                        .Amount = D3(Dec(charge("Amount"))),
                        .AccountId = Lng(charge("TreeID")),
                        .PayAccountId = Lng(charge("PayTreeID")),
                        .LoadOnCost = Lng(charge("LoadOnCost")) <> 0,
                        .CurrencyId = CInt(Lng(charge("CurrID"))),
                        .Note = Txt(charge("Note"), 500)}
                    ' A charge in the base currency or with no currency sends no rate.
                    If branchCharge.CurrencyId > 0 AndAlso branchCharge.CurrencyId <> CInt(_baseCurrency) Then
                        branchCharge.Rate = Decimal.Round(Dec(charge("CurrSarf")), 4).ToString("0.####", Inv)
                    End If
                    currency.Charges.Add(branchCharge)
                Next
            End If
        End If
        currency.Classification = ClassificationOf(h)
        Return SilaBranchReplayPayloads.BuildCurrency(currency)
    End Function

    ''' <summary>
    ''' Splits the movement lines into outputs (IsEntajRow 1, ids 'o' plus IDNumber) and raw
    ''' materials (ids 'r' plus IDNumber), then adds allocations, expenses and demand links.
    ''' </summary>
    Private Function ManufacturingPayload(d As VelratoBranchOutboxDocument, h As DataRow, lines As DataTable,
                                          ref As String, device As String, stamp As DateTime,
                                          localDate As String,
                                          validation As List(Of String)) As String
        Dim currency = Lng(h("CurrID"))
        Dim manufacturing As New VelratoOfflineManufacturingCapture With {
            .SheetId = d.Sheet,
            .CurrencyId = CInt(Math.Max(1L, currency)),
            .Rate = RateOf(currency, Dec(h("CurrSarf"))),
            .StoreId = CInt(Lng(h("StoreID"))),
            .CostCenterId = Lng(h("TreeCostID")),
            .Note = Txt(h("FatoraNote"), 500),
            .Ref = ref,
            .Device = device,
            .CapturedUtc = stamp,
            .LocalDate = localDate}
        Dim documentWhere = " WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet)

        ' The batch tables, where the database carries them, decide the allocation; otherwise the
        ' head does.
        Dim batchRows As DataTable = Nothing
        ' All four batch tables must exist for any batch data to be read; with one missing,
        ' batchRows stays Nothing and the head's ExpenseAllocationMode decides.
        If Lng(Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingBatch',N'U') IS NULL OR " &
            "OBJECT_ID(N'dbo.TblManufacturingBatchOutput',N'U') IS NULL OR " &
            "OBJECT_ID(N'dbo.TblManufacturingBatchContribution',N'U') IS NULL OR " &
            "OBJECT_ID(N'dbo.TblManufacturingDemandLink',N'U') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            batchRows = Me.Table("SELECT * FROM TblManufacturingBatch" & documentWhere)
        End If
        ' The first batch row decides the allocation mode and, where the column exists, whether
        ' allocation is by relative value.
        If batchRows IsNot Nothing AndAlso batchRows.Rows.Count > 0 Then
            manufacturing.AllocationMode = CInt(Lng(batchRows.Rows(0)("AllocationMode")))
            If batchRows.Rows(0).Table.Columns.Contains("RelativeValueAllocation") Then
                manufacturing.Relative = Lng(batchRows.Rows(0)("RelativeValueAllocation")) <> 0
            End If
        ElseIf h.Table.Columns.Contains("ExpenseAllocationMode") Then
            manufacturing.AllocationMode = CInt(Lng(h("ExpenseAllocationMode")))
        End If
        ' The discount is read from CurrFatoraAlkhasm whatever the currency, and only a positive
        ' one is sent.
        If Dec(h("CurrFatoraAlkhasm")) > 0D Then manufacturing.Discount = D3(Dec(h("CurrFatoraAlkhasm")))
        Dim outputRows = If(batchRows IsNot Nothing,
            Me.Table("SELECT * FROM TblManufacturingBatchOutput" & documentWhere & " AND ISNULL(Del,0)=0"), Nothing)
        ' Serials are looked up by line id alone; none found, or no serial table, gives Nothing.
        Dim serialsOf = Function(lineId As Long) As List(Of String)
                            If Not _hasSerialTable Then Return Nothing
                            Dim serials = Me.Table(
                                "SELECT ISNULL(SerialNumber,N'') s FROM TblSerialNumber WHERE ItemIDNumber=" &
                                S(lineId) & " ORDER BY SerialID").Rows.Cast(Of DataRow).Select(
                                Function(r) Txt(r("s"), 200)).Where(Function(x) x.Length > 0).ToList()
                            Return If(serials.Count = 0, Nothing, serials)
                        End Function
        Dim expiryOf = Function(l As DataRow) As String
                           Return If(l.Table.Columns.Contains("SlahiaDate") AndAlso
                                     Not IsDBNull(l("SlahiaDate")),
                               CDate(l("SlahiaDate")).ToString("yyyy-MM-dd", Inv), String.Empty)
                       End Function
        Dim outputLines As New List(Of DataRow)
        Dim rawLines As New List(Of DataRow)
        For Each l As DataRow In lines.Rows
            If Lng(l("IsEntajRow")) = 1 Then outputLines.Add(l) Else rawLines.Add(l)
        Next
        For Each l As DataRow In outputLines
            Dim lineIndex = Lng(l("IDNumber"))
            Dim output As New VelratoOfflineManufacturingOutput With {
                .LineId = "o" & S(lineIndex),
                .ItemId = CInt(Lng(l("ItemID"))),
                .UnitId = CInt(Lng(l("UnitID"))),
                .Quantity = D3(Dec(l("FatoraKmia"))),
                .StoreId = CInt(Lng(l("StoreID"))),
                .Expiry = expiryOf(l),
                .Serials = serialsOf(lineIndex)}
            ' A batch output row matches when its OutputLineID equals the line's IDNumber.
            Dim batchRow = If(outputRows Is Nothing, Nothing,
                outputRows.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) Lng(r("OutputLineID")) = lineIndex))
            ' The batch overhead percent wins over the line's CostAllocationPercent; a percent of
            ' 0 is not sent.
            Dim overhead As Decimal = If(batchRow IsNot Nothing,
                Dec(batchRow("OverheadPercent")), Dec(l("CostAllocationPercent")))
            If overhead <> 0D Then output.OverheadPercent = D3(overhead)
            ' A manual overhead amount is sent only when present; a null batch cell, or a line
            ' without the column or value, sends none.
            Dim manualExpense = If(batchRow IsNot Nothing, batchRow("ManualOverheadAmount"),
                If(l.Table.Columns.Contains("ManualExpenseAllocation"), l("ManualExpenseAllocation"), DBNull.Value))
            If manualExpense IsNot Nothing AndAlso Not IsDBNull(manualExpense) Then
                output.OverheadAmount = D3(Dec(manualExpense))
            End If
            If batchRow IsNot Nothing Then
                output.Sort = CInt(Lng(batchRow("SortOrder")))
                If batchRow.Table.Columns.Contains("EstimatedUnitPrice") AndAlso
                   Not IsDBNull(batchRow("EstimatedUnitPrice")) Then
                    output.EstimatedPrice = D3(Dec(batchRow("EstimatedUnitPrice")))
                End If
            End If
            ' A resolved item travels by reference, its ids cleared to 0.
            NameItem(Lng(l("ItemID")), Lng(l("UnitID")), output.ItemRef, output.UnitLineId)
            If output.ItemRef.Length > 0 Then output.ItemId = 0 : output.UnitId = 0
            manufacturing.Outputs.Add(output)
        Next
        ' Contributions are summed per raw and output pair, so several batch rows for one pair
        ' become one quantity.
        Dim contributionRows = If(batchRows IsNot Nothing,
            Me.Table("SELECT RawLineID,OutputLineID,SUM(ActualBaseQuantity) q FROM TblManufacturingBatchContribution" &
                     documentWhere & " GROUP BY RawLineID,OutputLineID ORDER BY RawLineID,OutputLineID"), Nothing)
        For Each l As DataRow In rawLines
            Dim lineIndex = Lng(l("IDNumber"))
            Dim raw As New VelratoOfflineManufacturingRaw With {
                .LineId = "r" & S(lineIndex),
                .ItemId = CInt(Lng(l("ItemID"))),
                .UnitId = CInt(Lng(l("UnitID"))),
                .Quantity = D3(Dec(l("FatoraKmia"))),
                .StoreId = CInt(Lng(l("StoreID"))),
                .Expiry = expiryOf(l),
                .Serials = serialsOf(lineIndex),
                .Note = If(l.Table.Columns.Contains("Note"), Txt(l("Note"), 300), String.Empty)}
            Dim outgoing = If(contributionRows Is Nothing, New List(Of DataRow),
                contributionRows.Rows.Cast(Of DataRow).Where(Function(r) Lng(r("RawLineID")) = lineIndex).ToList())
            ' A raw line wholly consumed by one output names that output: raw Kmia 10 giving 10 to
            ' o5 sends OutputLineId 'o5', while 6 to o5 and 4 to o6 sends two contributions.
            If outgoing.Count = 1 AndAlso Dec(outgoing(0)("q")) = Dec(l("Kmia")) Then
                raw.OutputLineId = "o" & S(Lng(outgoing(0)("OutputLineID")))
            ElseIf outgoing.Count > 0 Then
                For Each p As DataRow In outgoing
                    manufacturing.Contributions.Add(New VelratoOfflineManufacturingContribution With {
                        .OutputLineId = "o" & S(Lng(p("OutputLineID"))),
                        .RawLineId = raw.LineId,
                        .Quantity = D3(Dec(p("q")))})
                Next
            End If
            NameItem(Lng(l("ItemID")), Lng(l("UnitID")), raw.ItemRef, raw.UnitLineId)
            If raw.ItemRef.Length > 0 Then raw.ItemId = 0 : raw.UnitId = 0
            manufacturing.Raws.Add(raw)
        Next
        ' Only expense rows with a positive CurrCredit are sent; the table is probed again on
        ' every call here.
        If Lng(Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatoraExpense',N'U') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            For Each e As DataRow In Me.Table(
                "SELECT TreeID,CurrID,CurrSarf,CurrCredit,ISNULL(Note,N'') Note FROM TblFatoraExpense" &
                documentWhere & " AND ISNULL(CurrCredit,0)>0 ORDER BY SortOrder,ExpenseID").Rows
                Dim expenseCurrency = Lng(e("CurrID"))
                manufacturing.Expenses.Add(New VelratoOfflineManufacturingExpense With {
                    .AccountId = Lng(e("TreeID")),
                    .CurrencyId = CInt(Math.Max(1L, expenseCurrency)),
                    .Rate = RateOf(expenseCurrency, Dec(e("CurrSarf"))),
                    .Amount = D3(Dec(e("CurrCredit"))),
                    .Note = Txt(e("Note"), 500)})
            Next
        End If
        ' Each demand link names its source invoice by reference where the resolver knows one,
        ' otherwise by sheet, id and line.
        If batchRows IsNot Nothing Then
            For Each demandLink As DataRow In Me.Table(
                "SELECT SourceDocumentType,SourceFatoraID,SourceMovementID,OutputLineID,Quantity" &
                " FROM TblManufacturingDemandLink" & documentWhere & " AND Del=0 ORDER BY DemandLinkID").Rows
                Dim reference As New VelratoOfflineManufacturingDemand With {
                    .OutputLineId = "o" & S(Lng(demandLink("OutputLineID"))),
                    .Quantity = D3(Dec(demandLink("Quantity")))}
                Dim sourceRef As String = Nothing
                Dim resolver = Me.InvoiceRefOf
                ' A resolved source also sends the item of the source movement, 0 when that row is
                ' not found.
                If resolver IsNot Nothing Then sourceRef = resolver(Lng(demandLink("SourceDocumentType")),
                    Lng(demandLink("SourceFatoraID")))
                If Not String.IsNullOrEmpty(sourceRef) Then
                    reference.SourceRef = sourceRef
                    reference.SourceItemId = Lng(Value(
                        "SELECT ISNULL(MAX(ItemID),0) FROM TblFatoraHaraka WHERE IDNumber=" & S(Lng(demandLink("SourceMovementID")))))
                Else
                    reference.SourceSheetId = Lng(demandLink("SourceDocumentType"))
                    reference.SourceId = Lng(demandLink("SourceFatoraID"))
                    reference.SourceLineId = Lng(demandLink("SourceMovementID"))
                End If
                manufacturing.DemandLinks.Add(reference)
            Next
        End If
        ' The count of stated expense receipts already issued against the document.
        manufacturing.ExpenseReceipts = CInt(Lng(Value(
            "SELECT COUNT(*) FROM TblEsal WHERE FatoraMasrofID=" & S(d.Id) & " AND FatoraType=" &
            S(d.Sheet) & " AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)=0")))
        validation.AddRange(SilaOfflinePayloads.ValidateManufacturing(manufacturing))
        Return SilaOfflinePayloads.BuildManufacturing(manufacturing)
    End Function

    ''' <summary>The item reference and unit line of an item, where the resolver knows them;
    ''' otherwise both stay empty.</summary>
    Private Sub NameItem(item As Long, unit As Long, ByRef itemRef As String, ByRef unitLineId As String)
        ' Unlike LineOf, the ids are not cleared here; callers do that when ItemRef is non-empty.
        itemRef = String.Empty
        unitLineId = String.Empty
        Dim reference As String = Nothing
        Dim resolver = Me.ItemRefOf
        If resolver IsNot Nothing Then reference = resolver(item, unit)
        If Not String.IsNullOrEmpty(reference) Then
            Dim i = reference.IndexOf("|"c)
            itemRef = reference.Substring(0, i)
            unitLineId = reference.Substring(i + 1)
        End If
    End Sub

    ''' <summary>Adds the marble block to a sale, sale return, quotation or supply order that
    ''' carries marble details.</summary>
    Private Function WithMarble(payload As String, d As VelratoBranchOutboxDocument, h As DataRow) As String
        ' Only kinds 1, 3, 5 and 17 can carry a marble block, and only when the head has
        ' HasMarbleDetails equal to 1.
        If payload Is Nothing OrElse LegacyReader OrElse
           (d.Kind <> 1 AndAlso d.Kind <> 3 AndAlso d.Kind <> 5 AndAlso d.Kind <> 17) Then Return payload
        If Not h.Table.Columns.Contains("HasMarbleDetails") OrElse Lng(h("HasMarbleDetails")) <> 1 Then Return payload
        Dim block = MarbleBlock(d)
        ' No live groups means no block, and the payload text comes back untouched.
        If block Is Nothing Then Return payload
        Dim root As JObject
        Using r = New JsonTextReader(New StringReader(payload)) With {
            .DateParseHandling = DateParseHandling.None, .MaxDepth = 16}
            root = JObject.Load(r)
        End Using
        ' An existing marble key is replaced.
        root("marble") = block
        Return VelratoOfflineCanonicalJson.Write(root)
    End Function

    Private Function MarbleBlock(d As VelratoBranchOutboxDocument) As JObject
        ' Limits the operations to the live rows of this document.
        Dim where = " WHERE FatoraID=" & S(d.Id) & " AND DocumentType=" & S(d.Sheet) & " AND Del=0"
        ' The sketch travels only where both tables carry it.
        Dim sketchOffered = Lng(Value(
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblMarbleOperation',N'SketchMarkup') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblMarbleGroup',N'SketchMarkup') IS NOT NULL THEN 1 ELSE 0 END")) = 1
        ' Groups come ordered by material line, then GroupID; the base item type is read through
        ' the material line.
        Dim groups = Me.Table(
            "SELECT g.GroupID,g.MaterialLineID,g.LengthCm,g.WidthCm,g.ThicknessCm,g.PieceCount," &
            "ISNULL(g.ParcelReference,N'') ParcelReference,ISNULL(g.SourceBarcodeID,0) SourceBarcodeID," &
            "ISNULL(g.Version,1) Version,TRY_CONVERT(int,baseItem.ItemType) AS BaseItemType" &
            If(sketchOffered, ",g.SketchMarkup", "") &
            " FROM TblMarbleGroup g" &
            " LEFT JOIN TblFatoraHaraka baseLine ON baseLine.IDNumber=g.MaterialLineID AND" &
            " baseLine.FatoraID=g.FatoraID AND baseLine.DocumentType=g.DocumentType" &
            " LEFT JOIN TblItem baseItem ON baseItem.ItemID=baseLine.ItemID" &
            " WHERE g.FatoraID=" & S(d.Id) & " AND g.DocumentType=" & S(d.Sheet) &
            " AND g.Del=0 ORDER BY ISNULL(g.MaterialLineID,0),g.GroupID")
        ' Without groups there is no block, even when operations or cuts exist.
        If groups.Rows.Count = 0 Then Return Nothing
        Dim operations = Me.Table(
            "SELECT OperationID,GroupID,InvoiceLineID,ServiceItemID,ISNULL(ServiceName,N'') ServiceName," &
            "SalesUnit,Edges,ManualSalesQuantity,SalesQuantity,SellingPrice,TechnicianTreeID," &
            "ISNULL(TechnicianName,N'') TechnicianName,WageUnit,WageKind,WageRate," &
            "ManualWageQuantity,WageQuantity" & If(sketchOffered, ",SketchMarkup", "") &
            " FROM TblMarbleOperation" & where & " ORDER BY InvoiceLineID,OperationID")
        Dim groupBlock As New JArray()
        For Each row As DataRow In groups.Rows
            Dim g As New JObject()
            g("group_id") = CType(row("GroupID"), Guid).ToString("D")
            If Not IsDBNull(row("MaterialLineID")) AndAlso Lng(row("MaterialLineID")) > 0 Then
                ' The material line is named as 'h' plus IDNumber, matching the line ids LineOf
                ' gives.
                g("material_line_id") = "h" & S(Lng(row("MaterialLineID")))
            End If
            g("length_cm") = Six(Dec(row("LengthCm")))
            g("width_cm") = Six(Dec(row("WidthCm")))
            g("thickness_cm") = Six(Dec(row("ThicknessCm")))
            g("piece_count") = Six(Dec(row("PieceCount")))
            g("parcel_reference") = Txt(row("ParcelReference"), 300)
            If Lng(row("SourceBarcodeID")) > 0 Then g("source_barcode_id") = Lng(row("SourceBarcodeID"))
            ' A version below 1 is sent as 1; ISNULL already turns a null one into 1.
            g("version") = Math.Max(1L, Lng(row("Version")))
            ' A group is a free base when it has a material line and either its base item type is
            ' 1 or both length and width are 0; otherwise the key is left out.
            If Not IsDBNull(row("MaterialLineID")) AndAlso Lng(row("MaterialLineID")) > 0 AndAlso
               (CInt(Lng(row("BaseItemType"))) = 1 OrElse
                (Dec(row("LengthCm")) = 0D AndAlso Dec(row("WidthCm")) = 0D)) Then g("free_base") = True
            AddSketch(g, groups, row)
            groupBlock.Add(g)
        Next
        Dim operationBlock As New JArray()
        For Each row As DataRow In operations.Rows
            Dim v As New JObject()
            v("operation_id") = CType(row("OperationID"), Guid).ToString("D")
            v("group_id") = CType(row("GroupID"), Guid).ToString("D")
            v("line_id") = "h" & S(Lng(row("InvoiceLineID")))
            v("service_item_id") = Lng(row("ServiceItemID"))
            v("service_name") = Txt(row("ServiceName"), 4000)
            v("sales_unit") = CInt(Lng(row("SalesUnit")))
            v("edges") = CInt(Lng(row("Edges")))
            If Not IsDBNull(row("ManualSalesQuantity")) Then v("manual_sales_quantity") = Six(Dec(row("ManualSalesQuantity")))
            v("sales_quantity") = Six(Dec(row("SalesQuantity")))
            v("selling_price") = Six(Dec(row("SellingPrice")))
            Dim technicianAccountId = Lng(row("TechnicianTreeID"))
            Dim technicianRef As String = String.Empty
            Dim unresolvedTechnician As String = String.Empty
            ' ResolveAccount may zero technician_tree_id; technician_ref is written only for an
            ' account reference, and a party reference it returns is not used here.
            ResolveAccount(technicianAccountId, technicianRef, unresolvedTechnician)
            v("technician_tree_id") = technicianAccountId
            If technicianRef <> "" Then v("technician_ref") = technicianRef
            v("technician_name") = Txt(row("TechnicianName"), 4000)
            v("wage_unit") = CInt(Lng(row("WageUnit")))
            v("wage_kind") = CInt(Lng(row("WageKind")))
            v("wage_rate") = Six(Dec(row("WageRate")))
            If Not IsDBNull(row("ManualWageQuantity")) Then v("manual_wage_quantity") = Six(Dec(row("ManualWageQuantity")))
            v("wage_quantity") = Six(Dec(row("WageQuantity")))
            AddSketch(v, operations, row)
            operationBlock.Add(v)
        Next
        Dim result As New JObject()
        result("groups") = groupBlock
        result("operations") = operationBlock
        ' Cut wages are added only when CutBlock finds live rows.
        Dim cuts = CutBlock(d)
        If cuts IsNot Nothing Then result("cuts") = cuts
        ' The document number of the posted accrual of the document.
        Dim accrualRef = Convert.ToString(Value(
            "SELECT TOP(1) ISNULL(q.DocumentNo,N'') FROM TblMarbleAccrual a JOIN TblQaidNo q " &
            "ON q.QaidID=a.QaidID WHERE a.FatoraID=" & S(d.Id) & " AND a.DocumentType=" & S(d.Sheet) &
            " AND a.Posted=1 AND a.Del=0 AND ISNULL(q.Del,0)=0"), Inv).Trim()
        ' Only a number of 1 to 60 characters is sent; no posted accrual gives ''.
        If accrualRef.Length >= 1 AndAlso accrualRef.Length <= 60 Then result("accrual_document_no") = accrualRef
        Return result
    End Function

    ''' <summary>The cut wages of the marble groups of a document.</summary>
    Private Function CutBlock(d As VelratoBranchOutboxDocument) As JArray
        ' Without TblMarbleCutWage, or with no live cuts on live groups, the result is Nothing.
        If Lng(Value(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblMarbleCutWage',N'U') IS NULL THEN 0 ELSE 1 END")) <> 1 Then Return Nothing
        ' WageUnit, Edges and ManualQuantity are selected together, and only when WageUnit exists.
        Dim cuts = Me.Table(
            "SELECT c.GroupID,c.MaterialLineID,c.TechnicianTreeID,ISNULL(c.TechnicianName,N'') TechnicianName," &
            "c.WageKind,c.WageRate" &
            If(Lng(Value("SELECT CASE WHEN COL_LENGTH(N'dbo.TblMarbleCutWage',N'WageUnit') IS NULL THEN 0 ELSE 1 END")) = 1,
               ",c.WageUnit,c.Edges,c.ManualQuantity", "") &
            " FROM TblMarbleCutWage c JOIN TblMarbleGroup g ON g.GroupID=c.GroupID AND g.Del=0 WHERE c.FatoraID=" &
            S(d.Id) & " AND c.DocumentType=" & S(d.Sheet) & " AND c.Del=0 ORDER BY c.MaterialLineID,c.GroupID")
        If cuts.Rows.Count = 0 Then Return Nothing
        Dim block As New JArray()
        For Each row As DataRow In cuts.Rows
            Dim v As New JObject()
            v("group_id") = CType(row("GroupID"), Guid).ToString("D")
            v("material_line_id") = "h" & S(Lng(row("MaterialLineID")))
            Dim technicianAccountId = Lng(row("TechnicianTreeID"))
            Dim technicianRef As String = String.Empty
            Dim unresolvedTechnician As String = String.Empty
            ResolveAccount(technicianAccountId, technicianRef, unresolvedTechnician)
            v("technician_tree_id") = technicianAccountId
            If technicianRef <> "" Then v("technician_ref") = technicianRef
            v("technician_name") = Txt(row("TechnicianName"), 4000)
            v("wage_kind") = CInt(Lng(row("WageKind")))
            v("wage_rate") = Six(Dec(row("WageRate")))
            ' Unit, edges and manual quantity travel only where they differ from the defaults.
            If cuts.Columns.Contains("WageUnit") AndAlso
               (CInt(Lng(row("WageUnit"))) <> 1 OrElse CInt(Lng(row("Edges"))) <> 0 OrElse
                Not IsDBNull(row("ManualQuantity"))) Then
                ' Unit 1, edges 0 and no manual quantity send none of the three; edges 2 sends
                ' unit and edges.
                v("cut_unit") = CInt(Lng(row("WageUnit")))
                v("cut_edges") = CInt(Lng(row("Edges")))
                If Not IsDBNull(row("ManualQuantity")) Then v("cut_manual_quantity") = Six(Dec(row("ManualQuantity")))
            End If
            block.Add(v)
        Next
        Return block
    End Function

    Private Shared Sub AddSketch(target As JObject, source As DataTable, row As DataRow)
        ' A sketch is sent only when the table has the column and the trimmed text has 1 to 8000
        ' characters; a longer sketch is left out, not cut.
        If source.Columns.Contains("SketchMarkup") AndAlso Not IsDBNull(row("SketchMarkup")) Then
            Dim sketch = Convert.ToString(row("SketchMarkup"), Inv).Trim()
            If sketch.Length > 0 AndAlso sketch.Length <= 8000 Then target("sketch") = sketch
        End If
    End Sub

    Private Shared Function Six(v As Decimal) As String
        ' Rounds to six places half to even and drops trailing zeros: 12.5000001 gives '12.5' and
        ' 3 gives '3'.
        Return Decimal.Round(v, 6).ToString("0.######", Inv)
    End Function

    ''' <summary>Adds the barcode reference and the measures of the slab lines to the payload
    ''' lines; a slab without any measure is left out.</summary>
    Private Function WithSlabs(payload As String, d As VelratoBranchOutboxDocument) As String
        ' Only family F payloads can gain slab measures, and a legacy reader adds none.
        If payload Is Nothing OrElse LegacyReader OrElse d Is Nothing OrElse d.Family <> "F" Then
            Return payload
        End If
        ' Slab rows are movement rows whose barcode id joins to TblBarcode.
        Dim slabs = Me.Table(
            "SELECT h.IDNumber,CONVERT(nvarchar(100),b.ItemBarcode) Code,ISNULL(h.Altol,0) L," &
            "ISNULL(h.Alard,0) W,ISNULL(h.Alertefa,0) T,ISNULL(h.Aladad,0) N FROM TblFatoraHaraka h" &
            " JOIN TblBarcode b ON b.BarcodeID=h.CysarexBarcodeID WHERE h.FatoraID=" & S(d.Id) &
            " AND h.DocumentType=" & S(d.Sheet) & " AND ISNULL(h.CysarexBarcodeID,0)<>0")
        If slabs.Rows.Count = 0 Then Return payload
        Dim root As JObject
        Using r = New JsonTextReader(New StringReader(payload)) With {
            .DateParseHandling = DateParseHandling.None, .MaxDepth = 16}
            root = JObject.Load(r)
        End Using
        Dim lines = TryCast(root("lines"), JArray)
        ' A payload without a 'lines' array comes back unchanged.
        If lines Is Nothing Then Return payload
        ' Payload lines are indexed by their line_id text; a repeated id keeps the last entry.
        Dim byLine As New Dictionary(Of String, JObject)(StringComparer.Ordinal)
        For Each token As JToken In lines
            Dim entry = TryCast(token, JObject)
            If entry IsNot Nothing AndAlso entry("line_id") IsNot Nothing Then
                byLine(CStr(entry("line_id"))) = entry
            End If
        Next
        Dim used = False
        For Each slab As DataRow In slabs.Rows
            Dim reference = Txt(slab("Code"), 100)
            Dim line As JObject = Nothing
            If reference.Length = 0 OrElse
               Not byLine.TryGetValue("h" & S(Lng(slab("IDNumber"))), line) Then Continue For
            ' A slab with length, width and height all 0 is skipped; a count alone does not make
            ' it a slab.
            If Dec(slab("L")) = 0D AndAlso Dec(slab("W")) = 0D AndAlso Dec(slab("T")) = 0D Then Continue For
            line("barcode_ref") = reference
            line("length") = D3(Dec(slab("L")))
            line("width") = D3(Dec(slab("W")))
            line("height") = D3(Dec(slab("T")))
            line("count") = D3(Dec(slab("N")))
            used = True
        Next
        ' When no slab matched, the original text is returned, so the payload is not rewritten.
        If Not used Then Return payload
        Return VelratoOfflineCanonicalJson.Write(root)
    End Function

End Class
