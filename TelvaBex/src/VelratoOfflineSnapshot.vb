' Holds one user's captured working set, converts it to and from a framed gzip JSON file, and
' answers offline lookups and estimates over it. Load or FromBytes checks the header and version,
' ReadJson rebuilds every field by position, and BuildIndexes fills the item, barcode, account and
' currency tables that the Find and Search methods read lazily. RefreshCaptured then replays
' qualifying journal entries through ApplyCaptured into private delta tables. The Estimated,
' TryLast, Available and CostIsCurrent queries combine those deltas with the captured figures and
' leave the captured figures unchanged. WriteJson and ReadJson must keep the same element order
' inside each positional array.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The frozen working set of one user, taken while he was online.
''' <para>
''' It holds what this user needs to carry on offline: the company profile,
''' currencies and rates, items, units and prices, stock counts, the accounts
''' and boxes he may use, his books, his settings and capabilities, and the
''' last sales and purchase prices he relies on.
''' </para>
''' <para>
''' <b>It is read, never patched.</b>  Work recorded offline stays in the
''' journal and is laid over the snapshot as separate deltas (stock,
''' balances, prices, serials), so the figures captured from the server are
''' never written into.
''' </para>
''' </summary>
Public NotInheritable Class VelratoOfflineSnapshot

    ''' <summary>Container format version.  Bump on an incompatible change.</summary>
    Public Const FormatVersion As Integer = 12
    ''' <summary>
    ''' FromBytes rejects a header version below this or above FormatVersion as UnknownVersion.
    ''' ReadJson checks the document's own "v" against the same range, and some sections are read
    ''' only from higher versions (5, 6, 7, 8, 9 and 12).
    ''' </summary>
    Private Const OldestReadableVersion As Integer = 3
    ''' <summary>
    ''' The four ASCII bytes that open every stored file, ahead of the four version bytes; FromBytes
    ''' compares them byte by byte before it decompresses anything.
    ''' </summary>
    Private Shared ReadOnly Magic As Byte() = {CByte(Asc("S")), CByte(Asc("S")), CByte(Asc("N")), CByte(Asc("P"))}

    ' ----------------------------------------------------------------------
    '  Identity and header
    ' ----------------------------------------------------------------------
    Public UserNo As Long
    Public BranchId As Long
    ''' <summary>When the server assembled it - the server's clock.</summary>
    Public BuiltUtc As DateTime
    ''' <summary>The server's "now" at the same instant.</summary>
    Public ServerUtc As DateTime

    ''' <summary>
    ''' These parts start as empty objects, so a snapshot assembled in code has no Nothing parts;
    ''' ReadJson replaces each one with a new object built from its array.
    ''' </summary>
    Public User As New SilaSnapUser()
    Public Settings As New SilaSnapSettings()
    Public Company As New SilaSnapCompany()
    Public Kitchen As New SilaSnapKitchen()
    ''' <summary>Capability flags the user held when the snapshot was built.</summary>
    Public Capabilities As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' The lists keep the order they were written in, and ReadJson refills them in file order;
    ''' FindBook returns the first book whose SheetId matches.
    ''' </summary>
    Public Books As New List(Of SilaSnapBook)()
    Public Currencies As New List(Of SilaSnapCurrency)()
    Public Stores As New List(Of SilaSnapStore)()
    Public Items As New List(Of SilaSnapItem)()
    Public Accounts As New List(Of SilaSnapAccount)()
    Public BookCashAccounts As New List(Of SilaSnapBookAccount)()
    Public Ledger As New List(Of SilaSnapLedgerAccount)()
    Public Categories As New List(Of SilaSnapCategory)()
    Public CurrencyAccounts As New List(Of SilaSnapSideAccount)()
    Public BookGroups As New Dictionary(Of Long, HashSet(Of Long))()
    ''' <summary>Print layouts carried for this user.</summary>
    Public Layouts As New List(Of SilaSnapLayout)()
    ''' <summary>
    ''' Keyed by the book's SheetId. ItemAllowedInBook consults it only for books with ScopedItems
    ''' set, and a scoped book with no entry here offers no items.
    ''' </summary>
    Public BookItems As New Dictionary(Of Long, HashSet(Of Integer))()
    ''' <summary>Stock at capture time, keyed by <see cref="StockKey"/>.</summary>
    Public Stock As New Dictionary(Of Long, Decimal)()

    ''' <summary>
    ''' Keyed by LastSaleKey: customer 15, item 230 and currency 1 give "15:230:1". WriteJson splits
    ''' the key back into its three numbers, so the key must keep that form.
    ''' </summary>
    Public LastSales As New Dictionary(Of String, SilaSnapLastSale)(StringComparer.Ordinal)
    ''' <summary>
    ''' The customers whose history was carried. TryLastSale answers False for anyone outside this
    ''' set, because a missing entry could not be told apart from a missing sale.
    ''' </summary>
    Public LastSaleCustomers As New HashSet(Of Long)()
    Public LastSalesCarried As Boolean

    ''' <summary>His purchase history, newest price per item and currency.</summary>
    Public LastPurchases As New Dictionary(Of String, SilaSnapLastPurchase)(StringComparer.Ordinal)
    ''' <summary>Whether the purchase history was carried at all.</summary>
    Public LastPurchasesCarried As Boolean
    ''' <summary>The list was capped by the operator's own setting, so it holds only the items he buys.</summary>
    Public LastPurchasesCapped As Boolean
    ''' <summary>
    ''' Consulted only while LastPurchasesCapped is set, and written to the file only then, so an
    ''' uncapped snapshot reloads with this set empty.
    ''' </summary>
    Public LastPurchaseItems As New HashSet(Of Integer)()
    ''' <summary>Whether the purchase-type list was carried whole.</summary>
    Public PurchaseTypesExact As Boolean

    ''' <summary>Items he last bought with no unit cost, so a template keeps the price blank.</summary>
    Public NullCostItems As New HashSet(Of Integer)()
    ''' <summary>
    ''' Gates every serial query and every serial move: while it is False, AvailableSerials is
    ''' empty, FindSerialItem answers 0 and ApplyCapturedSerials moves nothing.
    ''' </summary>
    Public SerialsCarried As Boolean

    ''' <summary>Whether the open-shift record was carried.</summary>
    Public ShiftCarried As Boolean
    ''' <summary>The shift he held open with the server, identity only, or nothing.</summary>
    Public OpenShift As SilaSnapShift
    Public ExpiryCarried As Boolean
    Public ExpiryEnabled As Boolean
    ''' <summary>Whether the dated stock batches below were carried at all.</summary>
    Public ExpiryStockCarried As Boolean
    ''' <summary>Each item's dated stock batches at his branch, key from <see cref="StockKey"/>.</summary>
    Public ExpiryStock As New Dictionary(Of Long, List(Of KeyValuePair(Of DateTime, Decimal)))()
    Public SerialsLicensed As Boolean
    ''' <summary>
    ''' SerialsCapped limits SerialsKnown to the items in SerialItems; like LastPurchaseItems,
    ''' SerialItems is written only when the cap is set.
    ''' </summary>
    Public SerialsCapped As Boolean
    Public SerialItems As New HashSet(Of Integer)()
    ''' <summary>
    ''' Captured serials per item id, in file order. AvailableSerials filters these against the
    ''' offline taken set, and FindSerialItem builds its reverse lookup from them.
    ''' </summary>
    Public Serials As New Dictionary(Of Integer, List(Of String))()

    ' ----------------------------------------------------------------------
    '  Lookups
    ' ----------------------------------------------------------------------
    Private _itemById As Dictionary(Of Integer, SilaSnapItem)
    ''' <summary>
    ''' The first barcode wins: when two items carry the same code, the item earlier in Items owns
    ''' it and later duplicates are ignored.
    ''' </summary>
    Private _barcode As Dictionary(Of String, SilaOfflineBarcodeHit)
    Private _accountById As Dictionary(Of Long, SilaSnapAccount)
    Private _currencyById As Dictionary(Of Integer, SilaSnapCurrency)
    ''' <summary>
    ''' One folded search string per item, at the same index as in Items. It is built on the first
    ''' search and discarded by BuildIndexes, so Items must not change unless BuildIndexes runs
    ''' again.
    ''' </summary>
    Private _hay As String()

    ''' <summary>
    ''' Taken from BuiltUtc, so it reports the server's clock at assembly time, not the moment the
    ''' file reached this machine.
    ''' </summary>
    Public ReadOnly Property LastSyncUtc As DateTime
        Get
            Return BuiltUtc
        End Get
    End Property

    ''' <summary>
    ''' Packs the item id into the high 32 bits and the store id into the low 32 bits. The store id
    ''' goes through an unsigned value so it does not sign-extend over the item bits. Item 5 at
    ''' store 7 gives 5 * 2^32 + 7 = 21474836487, and WriteJson splits the key back with a shift and
    ''' a 32-bit mask.
    ''' </summary>
    Public Shared Function StockKey(itemId As Integer, storeId As Integer) As Long
        Return (CLng(itemId) << 32) Or CLng(CUInt(storeId))
    End Function

    ''' <summary>
    ''' An exact, case-sensitive match against the flags the server granted; an unknown key answers
    ''' False.
    ''' </summary>
    Public Function Can(key As String) As Boolean
        Return Capabilities.Contains(key)
    End Function

    ''' <summary>Rebuilds the lookup tables.  Called right after the document is read.</summary>
    Public Sub BuildIndexes()
        ' A serial lookup built from an earlier state must not survive into
        ' the new tables.
        _serialOwner = Nothing

        ' Each table is replaced rather than cleared. When an item id repeats in Items, the table
        ' keeps the last item with that id.
        _itemById = New Dictionary(Of Integer, SilaSnapItem)(Items.Count)
        _barcode = New Dictionary(Of String, SilaOfflineBarcodeHit)(Items.Count * 2, StringComparer.Ordinal)
        For Each it In Items
            _itemById(it.Id) = it
            For Each b In it.Barcodes
                If Not _barcode.ContainsKey(b.Code) Then _barcode(b.Code) = New SilaOfflineBarcodeHit() With {.Item = it, .UnitId = b.UnitId}
            Next
        Next
        ' Account and currency ids follow the same rule: a repeated id keeps the later row.
        _accountById = New Dictionary(Of Long, SilaSnapAccount)(Accounts.Count)
        For Each a In Accounts
            _accountById(a.Id) = a
        Next
        _currencyById = New Dictionary(Of Integer, SilaSnapCurrency)()
        For Each c In Currencies
            _currencyById(c.Id) = c
        Next
        ' Dropping the haystack makes SearchItems rebuild it against the current Items list.
        _hay = Nothing
    End Sub

    ''' <summary>
    ''' Lets every Find method work on a snapshot built in code without an explicit BuildIndexes
    ''' call. Checking _itemById alone is enough because BuildIndexes fills all the tables together.
    ''' </summary>
    Private Sub EnsureIndexes()
        If _itemById Is Nothing Then BuildIndexes()
    End Sub

    Public Function FindItem(itemId As Integer) As SilaSnapItem
        EnsureIndexes()
        Dim it As SilaSnapItem = Nothing
        _itemById.TryGetValue(itemId, it)
        Return it
    End Function

    Public Function FindByBarcode(code As String) As SilaOfflineBarcodeHit
        EnsureIndexes()
        ' A Nothing key would make the dictionary lookup throw, so a Nothing code returns no hit
        ' before the table is touched.
        If code Is Nothing Then Return Nothing
        Dim hit As SilaOfflineBarcodeHit = Nothing
        _barcode.TryGetValue(code, hit)
        Return hit
    End Function

    Public Function FindAccount(accountId As Long) As SilaSnapAccount
        EnsureIndexes()
        Dim a As SilaSnapAccount = Nothing
        _accountById.TryGetValue(accountId, a)
        Return a
    End Function

    Public Function FindCurrency(currencyId As Integer) As SilaSnapCurrency
        EnsureIndexes()
        Dim c As SilaSnapCurrency = Nothing
        _currencyById.TryGetValue(currencyId, c)
        Return c
    End Function

    ''' <summary>
    ''' A linear scan with no index. The first book with a matching SheetId wins, and a sheet id
    ''' that was not carried gives Nothing.
    ''' </summary>
    Public Function FindBook(sheetId As Long) As SilaSnapBook
        For Each b In Books
            If b.SheetId = sheetId Then Return b
        Next
        Return Nothing
    End Function

    ' ----------------------------------------------------------------------
    '  Item search over the stored set - diacritic insensitive
    ' ----------------------------------------------------------------------

    ''' <summary>
    ''' Canonical folding for offline search: lower case, the alef, ya, waw
    ''' and ta marbuta forms unified (so <c>Fold("أحمد") = Fold("احمد")</c>),
    ''' diacritics and tatweel dropped, Arabic digits to Western, and one
    ''' space between words.  Both sides of a comparison are folded with
    ''' this, so they always agree.
    ''' </summary>
    Public Shared Function Fold(text As String) As String
        ' Nothing and the empty string both fold to the empty string, which splits into no words,
        ' so SearchItems returns an empty list for them.
        If String.IsNullOrEmpty(text) Then Return String.Empty

        Dim sb As New StringBuilder(text.Length)
        ' Starting as True drops leading white space; after that, only the first white space
        ' character of each run produces a space.
        Dim pendingSpace As Boolean = True
        ' The whole string is lower-cased first, so "ABC" and "abc" fold to the same text before
        ' the letter mappings run.
        For Each ch As Char In text.ToLowerInvariant()
            Dim code As Integer = AscW(ch)

            ' Harakat, dagger alef and tatwil do not change the word and are
            ' rarely typed the same way twice.
            If code >= &H64B AndAlso code <= &H65F Then Continue For
            If code = &H670 OrElse code = &H640 Then Continue For

            Dim c As Char = ch
            ' Each case maps a family of letter forms onto one representative, so a user typing
            ' either form finds the other.
            Select Case code
                Case &H623, &H625, &H622, &H671
                    c = "ا"c
                Case &H649, &H626
                    c = "ي"c
                Case &H624
                    c = "و"c
                Case &H629
                    c = "ه"c
                ' Both digit ranges map onto ASCII 0-9 by offset: code &H663 gives &H663 - &H660 +
                ' 48 = 51, which is the character "3".
                Case &H660 To &H669
                    c = ChrW(code - &H660 + 48)
                Case &H6F0 To &H6F9
                    c = ChrW(code - &H6F0 + 48)
            End Select

            ' Any white space, tabs included, becomes one plain space: "a \t b" folds to "a b".
            If Char.IsWhiteSpace(c) Then
                If Not pendingSpace Then sb.Append(" "c)
                pendingSpace = True
            Else
                sb.Append(c)
                pendingSpace = False
            End If
        Next
        ' A trailing run leaves one space already appended, and TrimEnd removes it, so "abc  "
        ' ends as "abc".
        Return sb.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Items whose name, item number or any barcode contains every word of
    ''' <paramref name="text"/>, matched diacritic insensitively, names that
    ''' START with the first word first, at most <paramref name="limit"/> of them.
    ''' Returns the snapshot's own <see cref="SilaSnapItem"/> objects.
    ''' </summary>
    Public Function SearchItems(text As String, limit As Integer) As List(Of SilaSnapItem)
        EnsureIndexes()
        Dim found As New List(Of SilaSnapItem)()
        ' The query goes through the same Fold as the haystack, so both sides agree: "  Tea   CUP
        ' " becomes the words "tea" and "cup".
        Dim words As String() = Fold(text).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' An empty query or a limit of zero or less returns an empty list, never Nothing.
        If words.Length = 0 OrElse limit <= 0 Then Return found

        ' The haystack depends only on the item, not on the words being
        ' looked for, so it is built once and reused on every keystroke.
        If _hay Is Nothing Then
            ' With no items the upper bound is -1, which gives an empty array, so the search finds
            ' nothing. Name, item number and every barcode are joined with spaces and folded once,
            ' so a word can match inside any of them.
            Dim hay As String() = New String(Items.Count - 1) {}
            For i As Integer = 0 To Items.Count - 1
                Dim it As SilaSnapItem = Items(i)
                Dim sb As New StringBuilder(it.Name)
                sb.Append(" "c).Append(it.Code)
                For Each b In it.Barcodes
                    sb.Append(" "c).Append(b.Code)
                Next
                hay(i) = Fold(sb.ToString())
            Next
            _hay = hay
        End If

        ' Matches whose name does not start with the first word wait here. At most limit of them
        ' are kept, since no more could ever be returned.
        Dim later As New List(Of SilaSnapItem)()
        For i As Integer = 0 To _hay.Length - 1
            Dim h As String = _hay(i)
            Dim allThere As Boolean = True
            For Each w In words
                ' An ordinal substring test: every word must appear somewhere in the item's
                ' haystack, in any order.
                If h.IndexOf(w, StringComparison.Ordinal) < 0 Then
                    allThere = False
                    Exit For
                End If
            Next
            If Not allThere Then Continue For

            Dim it As SilaSnapItem = Items(i)
            ' Only the name counts for ranking, and it is folded again here; an item matched only
            ' through its code or a barcode goes to later. With limit 2 and the word "co", items
            ' "Cola", "Hot cocoa" and "Coffee" in that order return "Cola" and "Coffee", and "Hot
            ' cocoa" is never used.
            If Fold(it.Name).StartsWith(words(0), StringComparison.Ordinal) Then
                found.Add(it)
                If found.Count >= limit Then Return found
            ElseIf later.Count < limit Then
                later.Add(it)
            End If
        Next

        ' Non-prefix matches fill whatever the limit leaves, in Items order.
        For Each it In later
            If found.Count >= limit Then Exit For
            found.Add(it)
        Next
        Return found
    End Function

    ''' <summary>
    ''' The cash accounts that may be saved against one book.  Without the
    ''' change-box permission only his own cash and card boxes; with it,
    ''' every box when <paramref name="showAll"/> and the whole-tree view are
    ''' granted, the book's own boxes when the book points into a tree, and
    ''' otherwise every cash account.
    ''' </summary>
    Public Function CashBoxIdsFor(book As SilaSnapBook, Optional showAll As Boolean = False) As HashSet(Of Long)
        Dim boxes As New HashSet(Of Long)()
        If book Is Nothing Then Return boxes
        ' A kind-9 book without the payment access flag gets an empty set before any account is
        ' examined.
        If book.Kind = 9 AndAlso Not Can("receipts.payment.access") Then Return boxes

        ' The view-all gate needs both flags, so the whole-tree flag alone changes nothing here.
        Dim userGate As Boolean = Can("receipts.changecashbox.access")
        Dim viewAllGate As Boolean = userGate AndAlso Can("accounting.showalltree.access")

        ' The accounts filed against this book in BookCashAccounts, matched by SheetId.
        Dim bookedIds As New HashSet(Of Long)()
        For Each ba In BookCashAccounts
            If ba.SheetId = book.SheetId Then bookedIds.Add(ba.AccountId)
        Next

        ' Kind-9 books test the two Da parents and every other kind tests the two Ma parents; any
        ' positive value counts as pointing into a tree.
        Dim pointed As Boolean = If(book.Kind = 9,
            book.EsalParentDa > 0 OrElse book.EsalParentDa2 > 0,
            book.EsalParentMa > 0 OrElse book.EsalParentMa2 > 0)

        For Each a In Accounts
            Dim isCash As Boolean = (a.KindMask And 4) <> 0
            ' An account qualifies through mask 28 or by being filed against the book. Without the
            ' change-box flag, only his own cash and card boxes are kept. With it, showAll plus
            ' the view-all gate keeps every qualifier, a pointed book keeps only filed boxes, and
            ' otherwise only accounts with mask bit 4 are kept.
            If (a.KindMask And 28) <> 0 OrElse bookedIds.Contains(a.Id) Then
                If Not userGate Then
                    If a.Id = User.CashBoxId OrElse a.Id = User.CardBoxId Then boxes.Add(a.Id)
                ElseIf showAll AndAlso viewAllGate Then
                    boxes.Add(a.Id)
                ElseIf pointed Then
                    If bookedIds.Contains(a.Id) Then boxes.Add(a.Id)
                ElseIf isCash Then
                    boxes.Add(a.Id)
                End If
            End If
        Next

        ' Boxes filed against the book that the account list does not carry.
        For Each booked In bookedIds
            ' A filed box missing from Accounts, or every filed box when Accounts is empty, is
            ' added only through the same gates. Without showAll with the view-all gate, or a
            ' pointed book, such a box is left out, because its mask is unknown.
            If Accounts.Count = 0 OrElse FindAccount(booked) Is Nothing Then
                If Not userGate Then
                    If booked = User.CashBoxId OrElse booked = User.CardBoxId Then boxes.Add(booked)
                ElseIf (showAll AndAlso viewAllGate) OrElse pointed Then
                    boxes.Add(booked)
                End If
            End If
        Next
        Return boxes
    End Function

    ''' <summary>
    ''' The boxes that may be OFFERED for choice while writing against a
    ''' book: his own boxes, the book's boxes and, when the book does not
    ''' point into a tree or he may view the whole tree, every account and
    ''' ledger account.
    ''' </summary>
    Public Function OfferableCashBoxIds(book As SilaSnapBook, Optional showAll As Boolean = False) As HashSet(Of Long)
        Dim boxes As New HashSet(Of Long)()
        If book Is Nothing Then Return boxes
        ' A payment book offers nothing to a user without payment access.
        If book.Kind = 9 _
            AndAlso Not Can("receipts.payment.access") Then Return boxes

        ' His own cash box is offered whenever it is set, even with the change-box flag. His card
        ' box is added here only on the path without that flag.
        If User.CashBoxId > 0 Then boxes.Add(User.CashBoxId)
        If Not Can("receipts.changecashbox.access") Then
            ' His own card box, same as above.
            If User.CardBoxId > 0 Then boxes.Add(User.CardBoxId)
            Return boxes
        End If

        ' Boxes filed against the book come next, whether or not Accounts carries them.
        For Each ba In BookCashAccounts
            If ba.SheetId = book.SheetId Then boxes.Add(ba.AccountId)
        Next

        ' A book that points into a tree offers only its own boxes unless
        ' he may view the whole tree.
        Dim pointed As Boolean = If(book.Kind = 9,
            book.EsalParentDa > 0 OrElse book.EsalParentDa2 > 0,
            book.EsalParentMa > 0 OrElse book.EsalParentMa2 > 0)
        ' For a user without the whole-tree flag, a pointed book stops here and offers his cash
        ' box plus the filed boxes.
        If pointed AndAlso Not Can("accounting.showalltree.access") Then Return boxes

        ' Otherwise every account id and every ledger id joins the set; an id found in both
        ' Accounts and Ledger becomes one entry.
        For Each a In Accounts
            boxes.Add(a.Id)
        Next
        For Each l In Ledger
            boxes.Add(l.Id)
        Next
        Return boxes
    End Function

    ''' <summary>
    ''' Whether the engine will accept <paramref name="accountId"/> as the
    ''' cash account of this book: any cash account, any box filed against
    ''' the book, or a box-like account when he may change boxes and view
    ''' the whole tree.
    ''' </summary>
    Public Function EngineAcceptsCashBox(book As SilaSnapBook, accountId As Long) As Boolean
        If book Is Nothing Then Return False
        Dim a As SilaSnapAccount = FindAccount(accountId)
        ' Any carried account with mask bit 4 passes, whatever the book. An id missing from
        ' Accounts can still pass through the book's filed boxes below.
        If a IsNot Nothing AndAlso (a.KindMask And 4) <> 0 Then Return True

        For Each ba In BookCashAccounts
            If ba.SheetId = book.SheetId AndAlso ba.AccountId = accountId Then Return True
        Next
        ' Last, a carried account with mask 24 passes only when he holds both the change-box and
        ' the whole-tree flags.
        Return a IsNot Nothing AndAlso (a.KindMask And 24) <> 0 _
            AndAlso Can("receipts.changecashbox.access") AndAlso Can("accounting.showalltree.access")
    End Function

    ''' <summary>Whether an item is offered for this user while writing against this sheet.</summary>
    Public Function ItemAllowedInBook(book As SilaSnapBook, itemId As Integer) As Boolean
        If book Is Nothing Then Return False
        ' An unscoped book allows every item id, even one that is not in Items.
        If Not book.ScopedItems Then Return True
        Dim ids As HashSet(Of Integer) = Nothing
        ' A scoped book needs both the scope view setting and a BookItems entry containing the
        ' item; without either, every item is refused.
        Return Settings.ScopeViewExists AndAlso BookItems.TryGetValue(book.SheetId, ids) AndAlso ids.Contains(itemId)
    End Function

    ''' <summary>
    ''' Whether an account may be chosen in the book's customer or supplier
    ''' column - the offline image of the server's tree and kind test.
    ''' </summary>
    Public Function AccountInBook(account As SilaSnapAccount, book As SilaSnapBook,
                                   supplierBook As Boolean) As Boolean
        If account Is Nothing OrElse book Is Nothing Then Return False
        ' Explicit trees take priority: the account must be a direct child of one of the two
        ' parents, and neither roots nor the kind mask are consulted.
        If book.FatoraTree1 > 0 OrElse book.FatoraTree2 > 0 Then
            Return account.ParentId = book.FatoraTree1 OrElse account.ParentId = book.FatoraTree2
        End If
        Dim rootId As Long = If(supplierBook, book.SupplierRoot, book.CustomerRoot)
        If rootId > 0 Then
            ' The path is searched with commas on both sides, so one id cannot match inside
            ' another: for Path ",1,40,77,", root 40 matches but root 4 does not. A root id at
            ' either end of a Path without surrounding commas cannot match.
            Return account.Path.Contains("," & rootId.ToString(CultureInfo.InvariantCulture) & ",")
        End If
        ' With neither trees nor a root, a supplier book needs mask bit 2 and any other book needs
        ' mask bit 1.
        Return (account.KindMask And If(supplierBook, 2, 1)) <> 0
    End Function

    ''' <summary>How old this snapshot is at <paramref name="nowUtc"/>, and whether the server changed since.</summary>
    Public Function AgeAt(nowUtc As DateTime,
                          Optional newestKnownServerChangeUtc As DateTime? = Nothing) _
        As SilaOfflineSnapshotAge

        ' Age is a plain subtraction, so both values should be UTC: a snapshot built at 10:00 and
        ' asked at 12:30 has an age of 2:30. A known server change at 11:00 is later than the
        ' build, so OlderThanKnownServerChange is True; with no change time given it is False.
        Return New SilaOfflineSnapshotAge() With {
            .BuiltUtc = BuiltUtc,
            .Age = nowUtc - BuiltUtc,
            .OlderThanKnownServerChange =
                newestKnownServerChangeUtc.HasValue AndAlso
                newestKnownServerChangeUtc.Value > BuiltUtc
        }
    End Function

    ''' <summary>The stock of this item at this store when the snapshot was taken.</summary>
    Public Function SnapshotQuantity(itemId As Integer, storeId As Integer) As Decimal
        ' A key missing from Stock reads as zero, so an item never counted at a store looks like
        ' empty stock.
        Dim q As Decimal = 0D
        Stock.TryGetValue(StockKey(itemId, storeId), q)
        Return q
    End Function

    ''' <summary>Records one carried dated batch of an item.</summary>
    Public Sub AddExpiryStock(itemId As Integer, storeId As Integer,
                              expiry As Date, quantity As Decimal)
        ' Batches are appended per item and store key in the order they arrive; the same date
        ' given twice makes two entries rather than one merged entry.
        Dim k As Long = StockKey(itemId, storeId)
        Dim dates As List(Of KeyValuePair(Of Date, Decimal)) = Nothing
        If Not ExpiryStock.TryGetValue(k, dates) Then
            dates = New List(Of KeyValuePair(Of Date, Decimal))(2)
            ExpiryStock(k) = dates
        End If
        ' Only the date part is kept, so a time of day never separates two batches.
        dates.Add(New KeyValuePair(Of Date, Decimal)(expiry.Date, quantity))
    End Sub

    ''' <summary>The dated batches of an item with their expiry dates; empty when none were carried.</summary>
    Public Function ExpiryDates(itemId As Integer,
                                storeId As Integer) As List(Of KeyValuePair(Of Date, Decimal))
        Dim dates As List(Of KeyValuePair(Of Date, Decimal)) = Nothing
        ' The stored list itself is returned, so a caller who adds to it changes the snapshot.
        ' When nothing was carried, each call returns a fresh empty list.
        If ExpiryStock.TryGetValue(StockKey(itemId, storeId), dates) Then Return dates
        Return New List(Of KeyValuePair(Of Date, Decimal))()
    End Function

    ' ----------------------------------------------------------------------
    '  Estimates, reading the overlay - the captured figures stay untouched.
    ' ----------------------------------------------------------------------

    Private _qtyDelta As Dictionary(Of Long, Decimal) = New Dictionary(Of Long, Decimal)()
    ''' <summary>
    ''' Offline balance changes per account id, which EstimatedBalance adds to Balance; a credit
    ''' sale adds a positive amount and a collection a negative one.
    ''' </summary>
    Private _balDelta As Dictionary(Of Long, Decimal) = New Dictionary(Of Long, Decimal)()
    ' Each offline sale, as ONE rate per customer, item and currency - latest
    ' document wins.  Kept apart from the captured history so a query reads
    ' the base except where this moved it.
    Private _saleDelta As Dictionary(Of String, SilaSnapLastSale) = New Dictionary(Of String, SilaSnapLastSale)(StringComparer.Ordinal)
    ''' <summary>
    ''' The newest offline purchase cost per LastPurchaseKey; TryLastPurchase reads it before
    ''' LastPurchases.
    ''' </summary>
    Private _purchaseDelta As Dictionary(Of String, SilaSnapLastPurchase) = New Dictionary(Of String, SilaSnapLastPurchase)(StringComparer.Ordinal)
    ''' <summary>The items an offline purchase re-priced.</summary>
    Private _costChanged As New HashSet(Of Integer)()
    ''' <summary>For each item, the serials an offline sale gave out.</summary>
    Private _serialTaken As New Dictionary(Of Integer, HashSet(Of String))()
    ''' <summary>For each item, the serials an offline return or purchase brought in.</summary>
    Private _serialBack As New Dictionary(Of Integer, HashSet(Of String))()

    ''' <summary>
    ''' Rebuilds the overlay from the journal: every captured sale, return,
    ''' collection and purchase made after the snapshot was built, or still
    ''' pending, is applied to the stock, balance, price and serial deltas.
    ''' </summary>
    ''' <param name="exceptSeq">Leave this journal entry out.</param>
    Public Sub RefreshCaptured(store As VelratoOfflineStore,
                               Optional exceptSeq As Long = 0)
        ' All overlay tables and both counters are replaced, so calling this again replays the
        ' journal from scratch instead of doubling it.
        _qtyDelta = New Dictionary(Of Long, Decimal)()
        _balDelta = New Dictionary(Of Long, Decimal)()
        _saleDelta = New Dictionary(Of String, SilaSnapLastSale)(StringComparer.Ordinal)
        _purchaseDelta = New Dictionary(Of String, SilaSnapLastPurchase)(StringComparer.Ordinal)
        _costChanged = New HashSet(Of Integer)()
        _serialTaken = New Dictionary(Of Integer, HashSet(Of String))()
        _serialBack = New Dictionary(Of Integer, HashSet(Of String))()
        CapturedCounted = 0
        CapturedNotCounted = 0
        ' Without a store, or with a store that is not provisioned, the overlay stays empty and
        ' every estimate equals the captured figure.
        If store Is Nothing OrElse Not store.IsProvisioned Then Return

        For Each s In store.ListStates()
            ' Voided entries and the excluded sequence are skipped outright.
            If s.Voided OrElse s.Seq = exceptSeq Then Continue For
            ' A purchase return or a stock issue touches only serials, and only while serials were
            ' carried. Otherwise it fails the kind filter below and is skipped.
            Dim serialsOnly As Boolean =
                SerialsCarried AndAlso
                (s.Kind = "purchase.return" OrElse s.Kind = "stock.issue")
            If Not serialsOnly _
                AndAlso s.Kind <> "sale.invoice" AndAlso s.Kind <> "sale.return" _
                AndAlso s.Kind <> "receipt.collection" _
                AndAlso s.Kind <> "purchase.invoice" Then Continue For

            ' Already in the snapshot - applying it again would count it
            ' twice, unless it is still pending.
            If s.CapturedUtc <= BuiltUtc AndAlso s.State <> "pending" Then Continue For

            ' A missing entry, or one with no body, is skipped without touching either counter;
            ' the kind and payload come from the stored entry, not from the state row.
            Dim e = store.ReadEntry(s.Seq)
            If e Is Nothing OrElse e.Entry Is Nothing Then Continue For
            If serialsOnly Then
                ApplyCapturedSerialsOnly(e.Entry.Kind, e.Entry.Payload)
            Else
                ApplyCaptured(e.Entry.Kind, e.Entry.Payload)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies only the serials of one captured entry - for kinds where only
    ''' the serials count.
    ''' </summary>
    Public Sub ApplyCapturedSerialsOnly(kind As String, payloadText As String)
        ' The indexes are made ready first, as in ApplyCaptured. A payload that fails to parse
        ' leaves both counters as they were.
        EnsureIndexes()
        Try
            ApplyCapturedSerials(kind, JObject.Parse(payloadText))
        Catch ex As JsonException
            ' An unreadable payload moves no serial.
        End Try
    End Sub

    ''' <summary>
    ''' Applies the effect of one captured entry: each item's stock, the
    ''' customer's balance, the last sale rates and the serials.  A return
    ''' brings stock back, a sale takes it.
    ''' <remarks>It marks <see cref="CapturedNotCounted"/> next to <see cref="CapturedCounted"/> when it moved nothing in his money.</remarks>
    ''' </summary>
    Public Sub ApplyCaptured(kind As String, payloadText As String)
        ' FindItem and FindCurrency below need the indexes.
        EnsureIndexes()
        Dim body As JObject
        Try
            body = JObject.Parse(payloadText)
        Catch ex As JsonException
            ' An unreadable payload adds to CapturedNotCounted and not to CapturedCounted.
            CapturedNotCounted += 1
            Return
        End Try

        ' Serials move first for every kind; ApplyCapturedSerials decides by kind whether they
        ' count.
        ApplyCapturedSerials(kind, body)
        ' A purchase invoice only moves the last purchase rates here.
        If kind = "purchase.invoice" Then
            ' This returns before the counters, so a purchase invoice adds to neither
            ' CapturedCounted nor CapturedNotCounted, and it moves no stock or balance here.
            ApplyCapturedPurchase(body)
            Return
        End If

        Dim currencyId As Integer = ToInt(body("currency_id"))
        Dim rate As Decimal = 1D
        ' The base currency always uses rate 1, whatever the payload says. Otherwise a positive
        ' payload rate such as "3.75" wins. A missing, unreadable or non-positive rate falls back
        ' to the carried currency rate rounded to four places away from zero, and an unknown
        ' currency gives 0, which blocks every balance move below.
        If currencyId <> Settings.BaseCurrencyId Then
            Dim snapRate As Decimal
            If body("rate") IsNot Nothing AndAlso
                Decimal.TryParse(CStr(body("rate")), NumberStyles.Number, CultureInfo.InvariantCulture, snapRate) AndAlso
                snapRate > 0D Then
                rate = snapRate
            Else
                Dim c = FindCurrency(currencyId)
                rate = If(c Is Nothing, 0D, Decimal.Round(c.Rate, 4, MidpointRounding.AwayFromZero))
            End If
        End If

        ' A missing or unreadable account id reads as 0, which means no customer: no balance move
        ' and no sales rates.
        Dim customerId As Long = ToLong(body("account_id"))

        ' A collection settles the customer's balance by the paid sum and
        ' the discount.  No stock, no sales history.
        If kind = "receipt.collection" Then
            Dim paid As Decimal = Dec(body("amount"))
            Dim discount As Decimal = Dec(body("discount"))
            ' Paid 100 with discount 5 at rate 2 lowers the balance by (100 + 5) * 2 = 210. A zero
            ' rate or nothing paid moves nothing, yet the entry still counts.
            If customerId > 0 AndAlso rate > 0D AndAlso paid > 0D Then
                AddBalance(customerId, -Decimal.Round((paid + discount) * rate, 3))
            End If
            CapturedCounted += 1
            Return
        End If

        ' A return brings its stock back, a sale takes it.
        Dim sign As Integer = If(kind = "sale.return", 1, -1)
        ' The store falls back from the payload to the book's store and then to his own store.
        Dim storeId As Integer = ToInt(body("store_id"))
        If storeId = 0 Then
            Dim orderBook = FindBook(ToLong(body("sheet_id")))
            If orderBook IsNot Nothing Then storeId = orderBook.StoreId
            If storeId = 0 Then storeId = User.StoreId
        End If

        ' total sums the priced lines. A single line without a price clears priced, which stops
        ' the balance from moving.
        Dim total As Decimal = 0D
        Dim priced As Boolean = True

        Dim lines = TryCast(body("lines"), JArray)
        ' The same book lookup as in the store fallback; a book that was not carried still lets
        ' rates be recorded.
        Dim salesBook = FindBook(ToLong(body("sheet_id")))
        ' A reservation book records no sale rate.
        Dim recordRates As Boolean =
            kind = "sale.invoice" AndAlso customerId > 0 AndAlso
            (salesBook Is Nothing OrElse Not salesBook.Hajez)
        ' The date he made the document, as recorded on his own machine.
        Dim [when] As Date = Date.Today
        ' Only a string in exact yyyy-MM-dd form replaces today's date; anything else dates the
        ' document on the day the overlay is rebuilt.
        Dim localTag = TryCast(body("offline"), JObject)
        Dim localDate As Date
        If localTag IsNot Nothing AndAlso localTag("local_date") IsNot Nothing _
            AndAlso localTag("local_date").Type = JTokenType.String _
            AndAlso Date.TryParseExact(CStr(localTag("local_date")), "yyyy-MM-dd",
                CultureInfo.InvariantCulture, DateTimeStyles.None, localDate) Then
            [when] = localDate
        End If
        If lines IsNot Nothing Then
            For Each jl In lines
                Dim line = TryCast(jl, JObject)
                If line Is Nothing Then Continue For
                ' An item id that is not carried still adds its priced value to total, but it
                ' moves no stock and records no rate.
                Dim it As SilaSnapItem = FindItem(ToInt(line("item_id")))
                Dim qty As Decimal = Dec(line("quantity"))

                ' The price per base unit becomes the customer's last rate
                ' for this item and currency.
                If recordRates AndAlso it IsNot Nothing AndAlso line("price") IsNot Nothing Then
                    ' The price is divided down to one base unit: 24 for a unit of factor 12
                    ' records 2, rounded to twelve places away from zero. A unit that is not
                    ' found, or has a factor of zero or less, records nothing.
                    Dim u = it.UnitById(ToInt(line("unit_id")))
                    If u IsNot Nothing AndAlso u.Factor > 0D Then
                        RecordSale(customerId, it.Id, currencyId,
                               Decimal.Round(Dec(line("price")) / u.Factor, 12,
                                             MidpointRounding.AwayFromZero), [when])
                    End If
                End If

                ' Service items and lines whose unit cannot be found move no stock. The quantity
                ' is turned into base units: a sale of 3 units of factor 12 moves -36.
                If it IsNot Nothing AndAlso Not it.IsService Then
                    Dim st = it.UnitById(ToInt(line("unit_id")))
                    If st IsNot Nothing Then
                        Dim skey As Long = StockKey(it.Id, storeId)
                        Dim cur As Decimal = 0D
                        _qtyDelta.TryGetValue(skey, cur)
                        _qtyDelta(skey) = cur + (sign * qty) * st.Factor
                    End If
                End If

                If line("price") Is Nothing Then
                    priced = False
                Else
                    ' Each line is rounded to three places before it is added, using
                    ' Decimal.Round's default half-to-even rule, so 2.0025 becomes 2.002.
                    total += Decimal.Round(Dec(line("price")) * qty, 3)
                End If
            Next
        End If

        Dim payment = TryCast(body("payment"), JObject)
        ' A missing payment object or mode means credit. Only credit moves the customer's balance;
        ' any other mode leaves it alone.
        Dim mode As String = If(payment Is Nothing OrElse payment("mode") Is Nothing,
            "credit", CStr(payment("mode")))
        If customerId > 0 AndAlso mode = "credit" Then
            ' Without a price or a rate there is no value to move, so the
            ' balance is left alone and the entry is marked as not counted.
            If priced AndAlso rate > 0D Then
                ' A sale's sign is -1, so -sign makes a sale raise the balance and a return lower
                ' it: lines of 30, discount 2 and rate 1 give net 28, which is +28 for a sale and
                ' -28 for a return.
                Dim net As Decimal = Decimal.Round(total - Dec(body("discount")), 3)
                AddBalance(customerId, (-sign) * Decimal.Round(net * rate, 3))
            Else
                CapturedNotCounted += 1
            End If
        End If

        ' This runs even when the money was not applied, so an unpriced credit sale adds one to
        ' both counters.
        CapturedCounted += 1
    End Sub

    ''' <summary>
    ''' The numbers are joined with colons in the invariant culture; WriteJson and ReadJson depend
    ''' on exactly three colon-separated numbers.
    ''' </summary>
    Public Shared Function LastSaleKey(customerId As Long, itemId As Integer, currencyId As Integer) As String
        Return customerId.ToString(CultureInfo.InvariantCulture) & ":" &
            itemId.ToString(CultureInfo.InvariantCulture) & ":" &
            currencyId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The customer's LAST rate for the item and currency, reading the
    ''' captured history with the offline sales laid over it.  Returns False
    ''' when the snapshot cannot tell (no history carried for this customer);
    ''' True with <paramref name="sale"/> Nothing means there is no earlier sale.
    ''' </summary>
    Public Function TryLastSale(customerId As Long, itemId As Integer,
                                 currencyId As Integer,
                                 ByRef sale As SilaSnapLastSale) As Boolean
        sale = Nothing
        ' No customer at all - nothing to open on.
        If customerId <= 0 Then Return True
        ' Without carried history for this customer the answer is unknown, not empty.
        If Not LastSalesCarried OrElse Not LastSaleCustomers.Contains(customerId) Then Return False

        Dim k As String = LastSaleKey(customerId, itemId, currencyId)
        ' An offline sale overrides the captured one for the same key. With neither, sale stays
        ' Nothing and True means there was no earlier sale.
        If _saleDelta.TryGetValue(k, sale) Then Return True
        LastSales.TryGetValue(k, sale)
        Return True
    End Function

    Private Sub RecordSale(customerId As Long, itemId As Integer, currencyId As Integer,
                           unitPrice As Decimal, documentDate As Date)
        Dim k As String = LastSaleKey(customerId, itemId, currencyId)
        Dim base As SilaSnapLastSale = Nothing
        ' The current value is the overlay's if one exists, otherwise the captured history's, so
        ' successive offline sales compete with each other as well as with the capture.
        If Not _saleDelta.TryGetValue(k, base) Then LastSales.TryGetValue(k, base)
        ' A document dated on or after the current one replaces it, so on equal dates the
        ' later-applied document wins and the order ListStates returns matters. An offline
        ' document dated before the captured sale leaves the captured rate in place.
        If base Is Nothing OrElse base.DocumentDate <= documentDate Then
            _saleDelta(k) = New SilaSnapLastSale() With {.UnitPrice = unitPrice, .DocumentDate = documentDate}
        End If
    End Sub

    ''' <summary>Records the rates an offline purchase invoice paid, so the next purchase opens on them.</summary>
    Private Sub ApplyCapturedPurchase(body As JObject)
        ' Only an approvable purchase book that moves stock writes the unit cost.
        Dim pardaftar As SilaSnapBook = FindBook(ToLong(body("sheet_id")))
        ' The same gate as for serials: the book must be carried, be of kind 2 and not be
        ' StopsMovement, and he must hold the approve key SilaPermissionCatalog builds for
        ' document type 2. Otherwise no cost and no rate changes.
        If pardaftar Is Nothing OrElse pardaftar.Kind <> 2 _
            OrElse pardaftar.StopsMovement _
            OrElse Not Can(SilaPermissionCatalog.DocumentPermissionKey(
                2L, "approve")) Then Return

        Dim currencyId As Integer = ToInt(body("currency_id"))
        Dim [when] As Date = Date.Today
        Dim localTag = TryCast(body("offline"), JObject)
        Dim localDate As Date
        If localTag IsNot Nothing AndAlso localTag("local_date") IsNot Nothing _
            AndAlso localTag("local_date").Type = JTokenType.String _
            AndAlso Date.TryParseExact(CStr(localTag("local_date")), "yyyy-MM-dd",
                CultureInfo.InvariantCulture, DateTimeStyles.None, localDate) Then
            [when] = localDate
        End If

        Dim lines = TryCast(body("lines"), JArray)
        ' A missing line array or a currency of zero or less returns before any item is marked, so
        ' CostIsCurrent stays True for those items.
        If lines Is Nothing OrElse currencyId <= 0 Then Return
        For Each jl In lines
            Dim line = TryCast(jl, JObject)
            If line Is Nothing Then Continue For
            Dim it As SilaSnapItem = FindItem(ToInt(line("item_id")))
            ' Any item the document moved no longer has its captured cost,
            ' whatever price the line carries.
            If it IsNot Nothing Then _costChanged.Add(it.Id)
            ' The item is marked as re-priced before any line test, so even a line skipped below
            ' makes CostIsCurrent False.
            If it Is Nothing Then Continue For
            Dim u = it.UnitById(ToInt(line("unit_id")))
            ' Lines with no usable unit, no price, or a quantity of zero or less record no rate.
            If u Is Nothing OrElse u.Factor <= 0D OrElse line("price") Is Nothing _
                OrElse Dec(line("quantity")) <= 0D Then Continue For
            ' The unit cost per base unit, to three decimals.
            Dim unitCost As Decimal = Decimal.Round(
                Decimal.Round(Dec(line("price")) / u.Factor, 20,
                              MidpointRounding.AwayFromZero),
                3, MidpointRounding.AwayFromZero)
            ' unitCost above is rounded twice away from zero, first to twenty places and then to
            ' three: price 10 for factor 3 records 3.333, and 10.0015 for factor 1 records 10.002.
            Dim k As String = LastPurchaseKey(it.Id, currencyId)
            Dim base As SilaSnapLastPurchase = Nothing
            If Not _purchaseDelta.TryGetValue(k, base) Then LastPurchases.TryGetValue(k, base)
            ' A newer or equal date replaces the overlay or captured price, just as RecordSale
            ' does for sales.
            If base Is Nothing OrElse base.DocumentDate <= [when] Then
                _purchaseDelta(k) = New SilaSnapLastPurchase() With {
                    .UnitPrice = unitCost, .DocumentDate = [when]}
            End If
        Next
    End Sub

    ''' <summary>Whether this item's serials were carried - all items, or only the listed ones when the list was capped.</summary>
    Public Function SerialsKnown(itemId As Integer) As Boolean
        ' Uncapped carrying covers every item; capped carrying covers only the items in
        ' SerialItems.
        Return SerialsCarried AndAlso (Not SerialsCapped OrElse SerialItems.Contains(itemId))
    End Function

    ''' <summary>
    ''' The serials this user can give out for the item offline - the
    ''' captured ones an offline sale did not take, plus those an offline
    ''' return or purchase brought in.
    ''' </summary>
    Public Function AvailableSerials(itemId As Integer) As List(Of String)
        ' Captured serials come first, in file order, followed by the ones brought back offline.
        Dim found As New List(Of String)()
        If Not SerialsCarried Then Return found

        ' The taken set compares ignoring case, so "ab1" taken offline also removes a captured
        ' "AB1".
        Dim taken As HashSet(Of String) = Nothing
        _serialTaken.TryGetValue(itemId, taken)
        ' Folded, so a serial written differently never counts twice.
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim old As List(Of String) = Nothing
        If Serials.TryGetValue(itemId, old) Then
            For Each s In old
                If (taken Is Nothing OrElse Not taken.Contains(s)) AndAlso seen.Add(s) _
                    Then found.Add(s)
            Next
        End If
        Dim back As HashSet(Of String) = Nothing
        If _serialBack.TryGetValue(itemId, back) Then
            For Each s In back
                If (taken Is Nothing OrElse Not taken.Contains(s)) AndAlso seen.Add(s) _
                    Then found.Add(s)
            Next
        End If
        Return found
    End Function

    ''' <summary>Whether the serial may be given out offline.</summary>
    Public Function SerialAvailable(itemId As Integer, serial As String) As Boolean
        ' The input is cleaned by VelratoOfflineSerials.Clean before comparison, and an empty
        ' result is never available.
        Dim s As String = VelratoOfflineSerials.Clean(serial)
        If s.Length = 0 Then Return False
        ' The available list is rebuilt on every call.
        For Each have In AvailableSerials(itemId)
            If String.Equals(have, s, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' A reverse index from captured serial to item id, built lazily by FindSerialItem and dropped
    ''' by BuildIndexes. It holds only captured serials, so offline moves need no reset here.
    ''' </summary>
    Private _serialOwner As Dictionary(Of String, Integer)
    ''' <summary>The item this serial belongs to, from the captured serials and those brought in offline; 0 when unknown or ambiguous.</summary>
    Public Function FindSerialItem(serial As String) As Integer
        Dim s As String = VelratoOfflineSerials.Clean(serial)
        If s.Length = 0 OrElse Not SerialsCarried Then Return 0
        If _serialOwner Is Nothing Then
            Dim m As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For Each de In Serials
                For Each have In de.Value
                    ' A serial listed under more than one item identifies
                    ' none of them.
                    Dim prior As Integer
                    If m.TryGetValue(have, prior) Then
                        ' A serial listed under two different items maps to 0 from then on, and
                        ' stays 0 even if a third item also lists it.
                        If prior <> de.Key Then m(have) = 0
                    Else
                        m(have) = de.Key
                    End If
                Next
            Next
            _serialOwner = m
        End If
        Dim owner As Integer
        ' A known owner must still have the serial available, so a serial taken offline is not
        ' reported.
        If _serialOwner.TryGetValue(s, owner) AndAlso owner > 0 _
            AndAlso SerialAvailable(owner, s) Then Return owner
        ' A serial an offline document brought back into his hands.
        For Each de In _serialBack
            ' Brought-back serials are searched in dictionary order, and the first item that holds
            ' the serial as available wins.
            If de.Value.Contains(s) AndAlso SerialAvailable(de.Key, s) Then Return de.Key
        Next
        ' 0 also covers a serial taken offline and never brought back.
        Return 0
    End Function

    ''' <summary>Moves the serials of one captured entry into the taken or brought-back sets.</summary>
    Private Sub ApplyCapturedSerials(kind As String, body As JObject)
        If Not SerialsCarried Then Return
        ' "Back" brings the serial into stock: a sale return, or a purchase
        ' in an approvable purchase book that moves stock.
        Dim isBack As Boolean
        ' Sales, purchase returns and stock issues take serials out; a sale return brings them in.
        If kind = "sale.invoice" OrElse kind = "purchase.return" _
            OrElse kind = "stock.issue" Then
            isBack = False
        ElseIf kind = "sale.return" Then
            isBack = True
        ElseIf kind = "purchase.invoice" Then
            ' A purchase invoice brings serials in only through the same book and permission gate
            ' as ApplyCapturedPurchase; otherwise its serials are ignored.
            Dim pardaftar As SilaSnapBook = FindBook(ToLong(body("sheet_id")))
            If pardaftar Is Nothing OrElse pardaftar.Kind <> 2 _
                OrElse pardaftar.StopsMovement _
                OrElse Not Can(SilaPermissionCatalog.DocumentPermissionKey(
                    2L, "approve")) Then Return
            isBack = True
        Else
            ' Any other kind moves no serial.
            Return
        End If

        Dim lines = TryCast(body("lines"), JArray)
        If lines Is Nothing Then Return
        For Each jl In lines
            Dim line = TryCast(jl, JObject)
            If line Is Nothing Then Continue For
            Dim lineSerials = TryCast(line("serials"), JArray)
            If lineSerials Is Nothing Then Continue For
            Dim itemId As Integer = ToInt(line("item_id"))
            For Each js In lineSerials
                ' Each serial is cleaned first and blank ones are dropped. The line's item id is
                ' used as written, even for an item that is not in Items.
                Dim s As String = VelratoOfflineSerials.Clean(CStr(js))
                If s.Length = 0 Then Continue For
                Dim put As Dictionary(Of Integer, HashSet(Of String)) = _
                    If(isBack, _serialBack, _serialTaken)
                Dim drop As Dictionary(Of Integer, HashSet(Of String)) = _
                    If(isBack, _serialTaken, _serialBack)
                ' A serial taken and brought back again - only the last move counts.
                Dim h As HashSet(Of String) = Nothing
                ' Example: a sale of "A1" puts it in taken; a later return takes it out of taken
                ' and puts it in back, so AvailableSerials offers it again.
                If drop.TryGetValue(itemId, h) Then h.Remove(s)
                If Not put.TryGetValue(itemId, h) Then
                    h = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    put(itemId) = h
                End If
                h.Add(s)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The last purchase rate for the item and currency offline.  Returns
    ''' False when the snapshot cannot tell - the history or the purchase
    ''' types were not carried whole, or the item is outside a capped list.
    ''' True with <paramref name="purchase"/> Nothing means there is none.
    ''' </summary>
    Public Function TryLastPurchase(itemId As Integer, currencyId As Integer,
                                     ByRef purchase As SilaSnapLastPurchase) As Boolean
        purchase = Nothing
        ' Both flags must be set; otherwise the snapshot cannot tell a missing purchase from one
        ' it never carried.
        If Not LastPurchasesCarried OrElse Not PurchaseTypesExact Then Return False
        ' A capped list: an item outside it is unknown.
        If LastPurchasesCapped AndAlso Not LastPurchaseItems.Contains(itemId) Then Return False

        Dim k As String = LastPurchaseKey(itemId, currencyId)
        ' The overlay is read first, then the captured history. True with Nothing means no
        ' purchase is known for this item and currency.
        If _purchaseDelta.TryGetValue(k, purchase) Then Return True
        LastPurchases.TryGetValue(k, purchase)
        Return True
    End Function

    ''' <summary>Whether the item's captured unit cost still holds - it does, until an offline purchase moved it.</summary>
    Public Function CostIsCurrent(itemId As Integer) As Boolean
        ' This set is reset with the overlay, so after RefreshCaptured only purchases in the
        ' current journal replay count.
        Return Not _costChanged.Contains(itemId)
    End Function

    ''' <summary>
    ''' Item and currency are joined by one colon; the writer splits on it, so a key such as "230:1"
    ''' must keep exactly two numbers.
    ''' </summary>
    Public Shared Function LastPurchaseKey(itemId As Integer, currencyId As Integer) As String
        Return itemId.ToString(CultureInfo.InvariantCulture) & ":" &
            currencyId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Accumulates per account, so several entries for one customer add up.
    ''' </summary>
    Private Sub AddBalance(accountId As Long, delta As Decimal)
        Dim cur As Decimal = 0D
        _balDelta.TryGetValue(accountId, cur)
        _balDelta(accountId) = cur + delta
    End Sub

    ''' <summary>
    ''' Captured stock plus the offline delta in base units: 50 captured and a sale of 36 base units
    ''' estimate 14.
    ''' </summary>
    Public Function EstimatedQuantity(itemId As Integer, storeId As Integer) As Decimal
        Dim d As Decimal = 0D
        _qtyDelta.TryGetValue(StockKey(itemId, storeId), d)
        Return SnapshotQuantity(itemId, storeId) + d
    End Function

    Public Function EstimatedBalance(accountId As Long) As Decimal
        Dim a = FindAccount(accountId)
        ' An account that is not in Accounts estimates 0, even when the overlay moved its balance.
        If a Is Nothing Then Return 0D
        Dim d As Decimal = 0D
        _balDelta.TryGetValue(accountId, d)
        Return a.Balance + d
    End Function

    ''' <summary>The journal entries applied by <see cref="RefreshCaptured"/>.</summary>
    Public CapturedCounted As Integer

    ''' <summary>
    ''' The journal entries whose money could not be applied - an unreadable
    ''' payload, or a credit sale without a price or rate - set by
    ''' <see cref="RefreshCaptured"/>.
    ''' </summary>
    Public CapturedNotCounted As Integer

    ' ----------------------------------------------------------------------
    '  Payload values
    ' ----------------------------------------------------------------------
    Private Shared Function ToInt(t As JToken) As Integer
        ' Goes through Long, so under VB's default overflow checking a value beyond the Integer
        ' range makes CInt throw rather than wrap.
        Return CInt(ToLong(t))
    End Function

    Private Shared Function ToLong(t As JToken) As Long
        ' Missing and null tokens read as 0.
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return 0L
        Dim v As Long
        ' The token's text must be a plain integer in invariant form: "12" gives 12, while "12.5"
        ' fails NumberStyles.Integer and gives 0.
        If Long.TryParse(CStr(t), NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then Return v
        Return 0L
    End Function

    Private Shared Function Dec(t As JToken) As Decimal
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return 0D
        Dim v As Decimal
        ' NumberStyles.Number accepts a sign, a decimal point and thousands separators, so
        ' "1,234.5" gives 1234.5; unreadable text gives 0.
        If Decimal.TryParse(CStr(t), NumberStyles.Number, CultureInfo.InvariantCulture, v) Then Return v
        Return 0D
    End Function

    ' ----------------------------------------------------------------------
    '  Storage
    ' ----------------------------------------------------------------------
    Public Shared Function FileName(userNumber As Long) As String
        ' One file per user number: user 42 gives "snapshot/u42.snap".
        Return "snapshot/u" & userNumber.ToString(CultureInfo.InvariantCulture) & ".snap"
    End Function

    ''' <summary>The stored form: magic, format version, then the gzip-compressed JSON document.</summary>
    Public Function ToBytes() As Byte()
        Using raw As New MemoryStream()
            ' leaveOpen is True so raw survives the gzip stream's disposal. The nested Using
            ' blocks close the JSON writer, then the text writer, then the gzip stream, so all
            ' compressed data is flushed before raw is read.
            Using gz As New GZipStream(raw, CompressionLevel.Optimal, True)
                Using sw As New StreamWriter(gz, New UTF8Encoding(False), 65536)
                    Using jw As New JsonTextWriter(sw)
                        jw.Formatting = Formatting.None
                        WriteJson(jw)
                    End Using
                End Using
            End Using
            Using framed As New MemoryStream()
                ' Eight header bytes come before the gzip data: the magic, then the version as
                ' BitConverter lays it out in the machine's byte order, which FromBytes reads back
                ' with BitConverter as well.
                framed.Write(Magic, 0, 4)
                framed.Write(BitConverter.GetBytes(FormatVersion), 0, 4)
                raw.Position = 0
                raw.CopyTo(framed)
                Return framed.ToArray()
            End Using
        End Using
    End Function

    Public Sub Save(store As VelratoOfflineStore)
        If store Is Nothing Then Throw New ArgumentNullException("store")
        ' Throws on a Nothing store before serialising; otherwise WriteProtected receives the
        ' whole framed array under FileName(UserNo).
        store.WriteProtected(FileName(UserNo), ToBytes())
    End Sub

    Public Shared Function Load(store As VelratoOfflineStore, userNumber As Long) As SilaOfflineSnapshotLoadResult
        Dim result As New SilaOfflineSnapshotLoadResult()
        Dim bytes As Byte()
        Try
            ' Any exception from the store except OutOfMemoryException becomes Unreadable, with
            ' the exception's type name as the detail; OutOfMemoryException propagates.
            bytes = store.ReadProtected(FileName(userNumber))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = VelratoOfflineSnapshotLoadStatus.Unreadable
            result.Detail = ex.GetType().Name
            Return result
        End Try
        ' Nothing from the store means no file for this user, which is reported as Missing rather
        ' than Unreadable.
        If bytes Is Nothing Then
            result.Status = VelratoOfflineSnapshotLoadStatus.Missing
            Return result
        End If
        Return FromBytes(bytes)
    End Function

    Public Shared Function FromBytes(bytes As Byte()) As SilaOfflineSnapshotLoadResult
        Dim result As New SilaOfflineSnapshotLoadResult()
        ' Fewer than eight bytes, or a wrong magic, is reported as a header failure without
        ' decompressing.
        If bytes Is Nothing OrElse bytes.Length < 8 OrElse bytes(0) <> Magic(0) OrElse bytes(1) <> Magic(1) _
            OrElse bytes(2) <> Magic(2) OrElse bytes(3) <> Magic(3) Then
            result.Status = VelratoOfflineSnapshotLoadStatus.Unreadable
            result.Detail = "header"
            Return result
        End If

        Dim version As Integer = BitConverter.ToInt32(bytes, 4)
        ' A version of 2 or 13 is refused here with the detail "version 2" or "version 13", and
        ' the body is never opened.
        If version < OldestReadableVersion OrElse version > FormatVersion Then
            result.Status = VelratoOfflineSnapshotLoadStatus.UnknownVersion
            result.Detail = "version " & BitConverter.ToInt32(bytes, 4).ToString(CultureInfo.InvariantCulture)
            Return result
        End If

        Try
            ' The stream starts after the eight header bytes and runs to the end of the array.
            Using ms As New MemoryStream(bytes, 8, bytes.Length - 8)
                Using gz As New GZipStream(ms, CompressionMode.Decompress)
                    Using sr As New StreamReader(gz, New UTF8Encoding(False), False, 65536)
                        Using jr As New JsonTextReader(sr)
                            ' Dates stay as strings, so the ParseExact calls in ReadJson see the
                            ' text exactly as written. Numbers with fractions load as Decimal, so
                            ' prices and quantities keep their written digits.
                            jr.DateParseHandling = DateParseHandling.None
                            jr.FloatParseHandling = FloatParseHandling.Decimal
                            Dim root As JObject = JObject.Load(jr)
                            result.Snapshot = ReadJson(root)
                        End Using
                    End Using
                End Using
            End Using
            ' Indexes are built only after the whole document has been read. Any exception in
            ' reading or indexing leaves Snapshot as Nothing and the status Unreadable.
            result.Snapshot.BuildIndexes()
            result.Status = VelratoOfflineSnapshotLoadStatus.Ok
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Snapshot = Nothing
            result.Status = VelratoOfflineSnapshotLoadStatus.Unreadable
            result.Detail = ex.GetType().Name
        End Try
        Return result
    End Function

    ' ----------------------------------------------------------------------
    '  Writing
    ' ----------------------------------------------------------------------
    Private Sub WriteJson(w As JsonTextWriter)
        ' Apart from the header fields, every section is a positional array, so each value's index
        ' here must match the index ReadJson reads. A new field has to be appended and its read
        ' guarded by row length or version.
        w.WriteStartObject()
        w.WritePropertyName("v")
        w.WriteValue(FormatVersion)
        w.WritePropertyName("user_no")
        w.WriteValue(UserNo)
        w.WritePropertyName("branch")
        w.WriteValue(BranchId)
        w.WritePropertyName("built_utc")
        ' The round-trip "o" format keeps the DateTime kind, which ReadJson restores before
        ' converting to UTC.
        w.WriteValue(BuiltUtc.ToString("o", CultureInfo.InvariantCulture))
        w.WritePropertyName("server_utc")
        w.WriteValue(ServerUtc.ToString("o", CultureInfo.InvariantCulture))

        w.WritePropertyName("user")
        ' The user row holds fourteen values; ReadJson treats the last one as optional.
        w.WriteStartArray()
        w.WriteValue(User.UserNo)
        w.WriteValue(User.Name)
        w.WriteValue(User.GroupNo)
        w.WriteValue(User.StoreId)
        w.WriteValue(User.CashBoxId)
        w.WriteValue(User.CardBoxId)
        w.WriteValue(User.TreeCostId)
        w.WriteValue(User.IsShiftEmployee)
        w.WriteValue(User.UserSarType)
        w.WriteValue(User.MaxDiscountPercent)
        w.WriteValue(User.CanChangePrice)
        w.WriteValue(User.CanSeePrice)
        w.WriteValue(User.CanSeeCost)
        w.WriteValue(User.ShowSarPay)
        w.WriteEndArray()

        w.WritePropertyName("kitchen")
        w.WriteStartArray()
        w.WriteValue(Kitchen.Enabled)
        w.WriteValue(Kitchen.GroupTickets)
        w.WriteValue(Kitchen.AllowKitchenPrint)
        w.WriteValue(Kitchen.AllowReceiptPrint)
        w.WriteEndArray()

        w.WritePropertyName("numberfmt")
        w.WriteStartArray()
        ' Null entries keep their position, so ReadJson can map each index; ReadJson accepts this
        ' row only when it holds exactly six entries.
        For Each nd As Integer? In Settings.NumberDigits
            If nd.HasValue Then
                w.WriteValue(nd.Value)
            Else
                w.WriteNull()
            End If
        Next
        w.WriteEndArray()

        w.WritePropertyName("settings")
        w.WriteStartArray()
        w.WriteValue(Settings.BaseCurrencyId)
        w.WriteValue(Settings.AllowTaqreep)
        w.WriteValue(Settings.AllowRepeatItem)
        w.WriteValue(Settings.SkipStockCheck)
        w.WriteValue(Settings.CompanySkipStockCheck)
        w.WriteValue(Settings.EnterTreeCost)
        w.WriteValue(Settings.EnterOrderLink)
        w.WriteValue(Settings.SystemType)
        w.WriteValue(Settings.GroupPaperType)
        w.WriteValue(Settings.HideBalance)
        w.WriteValue(Settings.HideInvoiceQr)
        w.WriteValue(Settings.ShowAlbaad)
        w.WriteValue(Settings.BarcodeEntry)
        w.WriteValue(Settings.Restaurant)
        w.WriteValue(Settings.ScopeViewExists)
        w.WriteValue(Settings.GroupTickets)
        w.WriteEndArray()

        w.WritePropertyName("company")
        w.WriteStartArray()
        w.WriteValue(Company.Title)
        w.WriteValue(Company.SubTitle)
        w.WriteValue(Company.Address)
        w.WriteValue(Company.Title2)
        w.WriteValue(Company.SubTitle2)
        w.WriteValue(Company.Address2)
        w.WriteValue(Company.Note)
        w.WriteValue(Company.LogoSetting)
        w.WriteValue(Company.LogoBase64)
        w.WriteEndArray()

        w.WritePropertyName("caps")
        w.WriteStartArray()
        ' Written in the set's enumeration order; the reader adds them back into a new ordinal
        ' set.
        For Each cap In Capabilities
            w.WriteValue(cap)
        Next
        w.WriteEndArray()

        w.WritePropertyName("books")
        w.WriteStartArray()
        For Each bk In Books
            w.WriteStartArray()
            w.WriteValue(bk.SheetId)
            w.WriteValue(bk.Name)
            w.WriteValue(bk.Kind)
            w.WriteValue(bk.StoreId)
            w.WriteValue(bk.CurrencyId)
            w.WriteValue(bk.PriceTypeLocked)
            w.WriteValue(bk.AddSarNisbaText)
            w.WriteValue(bk.NaqdyAjel)
            w.WriteValue(bk.TreeCostId)
            w.WriteValue(bk.FatoraTree1)
            w.WriteValue(bk.FatoraTree2)
            w.WriteValue(bk.CustomerRoot)
            w.WriteValue(bk.SupplierRoot)
            w.WriteValue(bk.ScopedItems)
            w.WriteValue(bk.SkipStockCheck)
            w.WriteValue(bk.StopsMovement)
            w.WriteValue(bk.Hajez)
            w.WriteValue(bk.Hotel)
            w.WriteValue(bk.DeviceFix)
            w.WriteValue(bk.DriverOnly)
            w.WriteValue(bk.EsalCurrencyId)
            w.WriteValue(bk.EsalParentMa)
            w.WriteValue(bk.EsalParentMa2)
            w.WriteValue(bk.EsalParentDa)
            w.WriteValue(bk.EsalParentDa2)
            w.WriteValue(bk.EsalCostMa)
            w.WriteValue(bk.EsalCostDa)
            w.WriteValue(bk.BranchId)
            w.WriteValue(bk.PaperType)
            w.WriteValue(bk.BottomNote)
            w.WriteValue(bk.Signature)
            w.WriteValue(bk.ShowAlbaad)
            w.WriteValue(bk.BarcodeEntry)
            w.WriteValue(bk.Restaurant)
            w.WriteValue(bk.JournalCurrencyId)
            w.WriteValue(bk.JournalTreeCostId)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("currencies")
        w.WriteStartArray()
        For Each cur In Currencies
            w.WriteStartArray()
            w.WriteValue(cur.Id)
            w.WriteValue(cur.Name)
            w.WriteValue(cur.Rate)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("stores")
        w.WriteStartArray()
        For Each st In Stores
            w.WriteStartArray()
            w.WriteValue(st.Id)
            w.WriteValue(st.Name)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("items")
        w.WriteStartArray()
        For Each it In Items
            w.WriteStartArray()
            w.WriteValue(it.Id)
            w.WriteValue(it.Code)
            w.WriteValue(it.Name)
            w.WriteValue(it.CategoryId)
            w.WriteValue(it.CurrencyId)
            w.WriteValue(it.ItemType)
            ' Four booleans are packed into one integer: serial 1, expiry 2, sale stopped 4,
            ' movement stopped 8. An item with serials and expiry writes 3.
            w.WriteValue(If(it.HasSerial, 1, 0) Or If(it.HasExpiry, 2, 0) Or If(it.SaleStopped, 4, 0) Or If(it.MovementStopped, 8, 0))
            ' A Nothing price is written as JSON null, which NDec reads back as Nothing rather
            ' than zero.
            WriteNullable(w, it.Cost)
            WriteNullable(w, it.SarJ)
            WriteNullable(w, it.SarJJ)
            w.WriteStartArray()
            For Each un In it.Units
                w.WriteStartArray()
                w.WriteValue(un.UnitId)
                w.WriteValue(un.Name)
                w.WriteValue(un.Factor)
                w.WriteValue(un.IsDefault)
                WriteNullable(w, un.UnitPrice)
                w.WriteEndArray()
            Next
            w.WriteEndArray()
            w.WriteStartArray()
            For Each bc In it.Barcodes
                w.WriteStartArray()
                w.WriteValue(bc.Code)
                w.WriteValue(bc.UnitId)
                w.WriteEndArray()
            Next
            w.WriteEndArray()
            ' These four strings are written as empty when Nothing. ReadJson reads them only when
            ' the row has more than fifteen elements.
            w.WriteValue(If(it.KitchenPrinter, String.Empty))
            w.WriteValue(If(it.BarPrinter, String.Empty))
            w.WriteValue(If(it.CategoryPath, String.Empty))
            w.WriteValue(If(it.DefaultBarcode, String.Empty))
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("accounts")
        w.WriteStartArray()
        For Each acc In Accounts
            w.WriteStartArray()
            w.WriteValue(acc.Id)
            w.WriteValue(acc.Number)
            w.WriteValue(acc.Name)
            w.WriteValue(acc.Mobile)
            w.WriteValue(acc.CurrencyId)
            w.WriteValue(acc.KindMask)
            w.WriteValue(acc.ParentId)
            w.WriteValue(acc.Path)
            w.WriteValue(acc.GroupId)
            w.WriteValue(acc.HasGroup)
            w.WriteValue(acc.GroupPriceType)
            w.WriteValue(acc.GroupMarkupText)
            w.WriteValue(acc.CreditLimit)
            w.WriteValue(acc.Balance)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("book_cash")
        w.WriteStartArray()
        For Each ba In BookCashAccounts
            w.WriteStartArray()
            w.WriteValue(ba.SheetId)
            w.WriteValue(ba.AccountId)
            w.WriteValue(ba.Number)
            w.WriteValue(ba.Name)
            w.WriteValue(ba.CurrencyId)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("ledger")
        w.WriteStartArray()
        For Each la In Ledger
            w.WriteStartArray()
            w.WriteValue(la.Id)
            w.WriteValue(la.Number)
            w.WriteValue(la.Name)
            w.WriteValue(la.CurrencyId)
            w.WriteValue(la.IsMa)
            w.WriteValue(la.IsDa)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("categories")
        w.WriteStartArray()
        For Each cat In Categories
            w.WriteStartArray()
            w.WriteValue(cat.Id)
            w.WriteValue(cat.Code)
            w.WriteValue(cat.Name)
            w.WriteValue(cat.ParentId)
            w.WriteValue(cat.Path)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("layouts")
        w.WriteStartArray()
        For Each lay In Layouts
            w.WriteStartArray()
            w.WriteValue(lay.ReportName)
            w.WriteValue(lay.DocumentType)
            w.WriteValue(lay.Base64)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("book_items")
        w.WriteStartArray()
        For Each kv In BookItems
            w.WriteStartArray()
            w.WriteValue(kv.Key)
            w.WriteStartArray()
            For Each itemId In kv.Value
                w.WriteValue(itemId)
            Next
            w.WriteEndArray()
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("stock")
        w.WriteStartArray()
        For Each kv In Stock
            w.WriteStartArray()
            ' The packed stock key is split back into item and store: the high 32 bits, then the
            ' low 32 bits through the mask.
            w.WriteValue(CInt(kv.Key >> 32))
            w.WriteValue(CInt(kv.Key And 4294967295L))
            w.WriteValue(kv.Value)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("last_sales_customers")
        w.WriteStartArray()
        For Each customerId In LastSaleCustomers
            w.WriteValue(customerId)
        Next
        w.WriteEndArray()

        w.WritePropertyName("last_sales")
        w.WriteStartArray()
        For Each kv In LastSales
            ' The string key is split back into its three numbers, and ReadJson rebuilds the same
            ' key with LastSaleKey.
            Dim parts As String() = kv.Key.Split(New Char() {":"c})
            w.WriteStartArray()
            w.WriteValue(Long.Parse(parts(0), CultureInfo.InvariantCulture))
            w.WriteValue(Integer.Parse(parts(1), CultureInfo.InvariantCulture))
            w.WriteValue(Integer.Parse(parts(2), CultureInfo.InvariantCulture))
            WriteNullable(w, kv.Value.UnitPrice)
            w.WriteValue(kv.Value.DocumentDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("lp_flags")
        w.WriteStartArray()
        w.WriteValue(LastPurchasesCarried)
        w.WriteValue(LastPurchasesCapped)
        w.WriteValue(PurchaseTypesExact)
        w.WriteEndArray()

        w.WritePropertyName("lp_items")
        w.WriteStartArray()
        ' The item list is written only when capped; an uncapped snapshot writes an empty array
        ' here.
        If LastPurchasesCapped Then
            For Each itemId In LastPurchaseItems
                w.WriteValue(itemId)
            Next
        End If
        w.WriteEndArray()

        w.WritePropertyName("last_purchases")
        w.WriteStartArray()
        For Each kv In LastPurchases
            Dim parts As String() = kv.Key.Split(New Char() {":"c})
            w.WriteStartArray()
            w.WriteValue(Integer.Parse(parts(0), CultureInfo.InvariantCulture))
            w.WriteValue(Integer.Parse(parts(1), CultureInfo.InvariantCulture))
            WriteNullable(w, kv.Value.UnitPrice)
            w.WriteValue(kv.Value.DocumentDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("null_cost_items")
        w.WriteStartArray()
        For Each itemId In NullCostItems
            w.WriteValue(itemId)
        Next
        w.WriteEndArray()

        w.WritePropertyName("currency_accounts")
        w.WriteStartArray()
        For Each sa In CurrencyAccounts
            w.WriteStartArray()
            w.WriteValue(sa.SheetId)
            w.WriteValue(sa.Side)
            w.WriteValue(sa.AccountId)
            w.WriteValue(sa.Number)
            w.WriteValue(sa.Name)
            w.WriteValue(sa.CurrencyId)
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("book_groups")
        w.WriteStartArray()
        For Each kv In BookGroups
            w.WriteStartArray()
            w.WriteValue(kv.Key)
            w.WriteStartArray()
            For Each groupId In kv.Value
                w.WriteValue(groupId)
            Next
            w.WriteEndArray()
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        w.WritePropertyName("serial_flags")
        w.WriteStartArray()
        w.WriteValue(SerialsCarried)
        w.WriteValue(SerialsLicensed)
        w.WriteValue(SerialsCapped)
        w.WriteEndArray()

        w.WritePropertyName("serial_items")
        w.WriteStartArray()
        If SerialsCapped Then
            For Each itemId In SerialItems
                w.WriteValue(itemId)
            Next
        End If
        w.WriteEndArray()

        w.WritePropertyName("serials")
        w.WriteStartArray()
        For Each kv In Serials
            w.WriteStartArray()
            w.WriteValue(kv.Key)
            ' Each row is the item id followed by its serials in one flat array. ReadJson takes
            ' element 0 as the id and the rest as serials.
            For Each sn In kv.Value
                w.WriteValue(sn)
            Next
            w.WriteEndArray()
        Next
        w.WriteEndArray()

        ' The property is omitted when the shift record was not carried. ReadJson sets
        ' ShiftCarried from its presence.
        If ShiftCarried Then
            w.WritePropertyName("shift")
            w.WriteStartArray()
            ' A carried shift with no open shift writes an empty array, which ReadJson reads as
            ' carried with OpenShift left as Nothing.
            If OpenShift IsNot Nothing Then
                w.WriteValue(OpenShift.ShiftId)
                w.WriteValue(OpenShift.ShiftNo)
                w.WriteValue(OpenShift.OpenLocal.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture))
            End If
            w.WriteEndArray()
        End If

        w.WritePropertyName("expiry_flags")
        w.WriteStartArray()
        w.WriteValue(ExpiryCarried)
        w.WriteValue(ExpiryEnabled)
        w.WriteEndArray()

        ' Written only when carried, one row per batch, so an item with three batches writes three
        ' rows with the same item and store.
        If ExpiryStockCarried Then
            w.WritePropertyName("expiry_stock")
            w.WriteStartArray()
            For Each kv In ExpiryStock
                For Each batch In kv.Value
                    w.WriteStartArray()
                    w.WriteValue(CInt(kv.Key >> 32))
                    w.WriteValue(CInt(kv.Key And 4294967295L))
                    w.WriteValue(batch.Key.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
                    w.WriteValue(batch.Value)
                    w.WriteEndArray()
                Next
            Next
            w.WriteEndArray()
        End If
        w.WriteEndObject()
    End Sub

    ''' <summary>
    ''' Nothing becomes JSON null, so the reader can tell a missing value from zero.
    ''' </summary>
    Private Shared Sub WriteNullable(w As JsonTextWriter, value As Decimal?)
        If value.HasValue Then
            w.WriteValue(value.Value)
            Return
        End If
        w.WriteNull()
    End Sub

    ' ----------------------------------------------------------------------
    '  Reading - the reverse of the writer, token for token
    ' ----------------------------------------------------------------------
    Private Shared Function NDec(t As JToken) As Decimal?
        ' Null or missing gives Nothing. Any other token is converted by Json.NET, and a token it
        ' cannot convert throws, which FromBytes reports as Unreadable.
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return Nothing
        Return t.Value(Of Decimal)()
    End Function

    Private Shared Function ReadJson(root As JObject) As VelratoOfflineSnapshot
        Dim version As Integer = root.Value(Of Integer)("v")
        ' The document's own version is checked again against the same range, because ReadJson
        ' does not see the header.
        If version < OldestReadableVersion OrElse version > FormatVersion Then Throw New InvalidDataException("v")

        Dim snap As New VelratoOfflineSnapshot()
        snap.UserNo = root.Value(Of Long)("user_no")
        snap.BranchId = root.Value(Of Long)("branch")
        ' RoundtripKind restores the kind written by the "o" format, and ToUniversalTime then
        ' normalises the value to UTC.
        snap.BuiltUtc = DateTime.Parse(root.Value(Of String)("built_utc"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind).ToUniversalTime()
        snap.ServerUtc = DateTime.Parse(root.Value(Of String)("server_utc"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind).ToUniversalTime()

        ' Required sections use DirectCast and fixed indexes, so a missing section or a short row
        ' throws and FromBytes reports the snapshot as Unreadable.
        Dim userRow As JArray = DirectCast(root("user"), JArray)
        snap.User = New SilaSnapUser() With {
            .UserNo = userRow(0).Value(Of Long)(),
            .Name = userRow(1).Value(Of String)(),
            .GroupNo = userRow(2).Value(Of Long)(),
            .StoreId = userRow(3).Value(Of Integer)(),
            .CashBoxId = userRow(4).Value(Of Long)(),
            .CardBoxId = userRow(5).Value(Of Long)(),
            .TreeCostId = userRow(6).Value(Of Integer)(),
            .IsShiftEmployee = userRow(7).Value(Of Boolean)(),
            .UserSarType = userRow(8).Value(Of Integer)(),
            .MaxDiscountPercent = userRow(9).Value(Of Decimal)(),
            .CanChangePrice = userRow(10).Value(Of Boolean)(),
            .CanSeePrice = userRow(11).Value(Of Boolean)(),
            .CanSeeCost = userRow(12).Value(Of Boolean)(),
            .ShowSarPay = userRow.Count > 13 AndAlso userRow(13).Value(Of Boolean)()}

        ' The kitchen row is optional as a whole and element by element: each flag is False when
        ' its position is absent.
        Dim kitchenRow As JArray = TryCast(root("kitchen"), JArray)
        snap.Kitchen = New SilaSnapKitchen() With {
            .Enabled = kitchenRow IsNot Nothing AndAlso kitchenRow.Count > 0 AndAlso kitchenRow(0).Value(Of Boolean)(),
            .GroupTickets = kitchenRow IsNot Nothing AndAlso kitchenRow.Count > 1 AndAlso kitchenRow(1).Value(Of Boolean)(),
            .AllowKitchenPrint = kitchenRow IsNot Nothing AndAlso kitchenRow.Count > 2 AndAlso kitchenRow(2).Value(Of Boolean)(),
            .AllowReceiptPrint = kitchenRow IsNot Nothing AndAlso kitchenRow.Count > 3 AndAlso kitchenRow(3).Value(Of Boolean)()}

        Dim fmtRow As JArray = TryCast(root("numberfmt"), JArray)
        Dim numberDigits As Integer?() = Nothing
        ' A row of any length other than six is ignored, leaving the NumberDigits the new settings
        ' object starts with.
        If fmtRow IsNot Nothing AndAlso fmtRow.Count = 6 Then
            Dim digits(5) As Integer?
            For i As Integer = 0 To 5
                If fmtRow(i).Type <> JTokenType.Null Then digits(i) = fmtRow(i).Value(Of Integer)()
            Next
            numberDigits = digits
        End If

        ' Element 15 is optional and reads as False when the row stops after fifteen elements.
        Dim setRow As JArray = DirectCast(root("settings"), JArray)
        snap.Settings = New SilaSnapSettings() With {
            .BaseCurrencyId = setRow(0).Value(Of Integer)(),
            .AllowTaqreep = setRow(1).Value(Of Boolean)(),
            .AllowRepeatItem = setRow(2).Value(Of Boolean)(),
            .SkipStockCheck = setRow(3).Value(Of Boolean)(),
            .CompanySkipStockCheck = setRow(4).Value(Of Boolean)(),
            .EnterTreeCost = setRow(5).Value(Of Boolean)(),
            .EnterOrderLink = setRow(6).Value(Of Boolean)(),
            .SystemType = setRow(7).Value(Of Integer)(),
            .GroupPaperType = setRow(8).Value(Of Integer)(),
            .HideBalance = setRow(9).Value(Of Boolean)(),
            .HideInvoiceQr = setRow(10).Value(Of Boolean)(),
            .ShowAlbaad = setRow(11).Value(Of Boolean)(),
            .BarcodeEntry = setRow(12).Value(Of Boolean)(),
            .Restaurant = setRow(13).Value(Of Boolean)(),
            .ScopeViewExists = setRow(14).Value(Of Boolean)(),
            .GroupTickets = setRow.Count > 15 AndAlso setRow(15).Value(Of Boolean)()}
        ' The number formats belong to the settings just read.
        If numberDigits IsNot Nothing Then snap.Settings.NumberDigits = numberDigits

        Dim compRow As JArray = DirectCast(root("company"), JArray)
        snap.Company = New SilaSnapCompany() With {
            .Title = compRow(0).Value(Of String)(),
            .SubTitle = compRow(1).Value(Of String)(),
            .Address = compRow(2).Value(Of String)(),
            .Title2 = compRow(3).Value(Of String)(),
            .SubTitle2 = compRow(4).Value(Of String)(),
            .Address2 = compRow(5).Value(Of String)(),
            .Note = compRow(6).Value(Of String)(),
            .LogoSetting = compRow(7).Value(Of Integer)(),
            .LogoBase64 = compRow(8).Value(Of String)()}

        For Each capToken As JToken In DirectCast(root("caps"), JArray)
            snap.Capabilities.Add(capToken.Value(Of String)())
        Next

        ' Books are read at fixed indexes 0 to 35, so each row must carry all 36 values.
        For Each bookToken As JToken In DirectCast(root("books"), JArray)
            Dim br As JArray = DirectCast(bookToken, JArray)
            snap.Books.Add(New SilaSnapBook() With {
                .SheetId = br(0).Value(Of Long)(),
                .Name = br(1).Value(Of String)(),
                .Kind = br(2).Value(Of Integer)(),
                .StoreId = br(3).Value(Of Integer)(),
                .CurrencyId = br(4).Value(Of Integer)(),
                .PriceTypeLocked = br(5).Value(Of Integer)(),
                .AddSarNisbaText = br(6).Value(Of String)(),
                .NaqdyAjel = br(7).Value(Of Integer)(),
                .TreeCostId = br(8).Value(Of Integer)(),
                .FatoraTree1 = br(9).Value(Of Long)(),
                .FatoraTree2 = br(10).Value(Of Long)(),
                .CustomerRoot = br(11).Value(Of Long)(),
                .SupplierRoot = br(12).Value(Of Long)(),
                .ScopedItems = br(13).Value(Of Boolean)(),
                .SkipStockCheck = br(14).Value(Of Boolean)(),
                .StopsMovement = br(15).Value(Of Boolean)(),
                .Hajez = br(16).Value(Of Boolean)(),
                .Hotel = br(17).Value(Of Boolean)(),
                .DeviceFix = br(18).Value(Of Boolean)(),
                .DriverOnly = br(19).Value(Of Boolean)(),
                .EsalCurrencyId = br(20).Value(Of Integer)(),
                .EsalParentMa = br(21).Value(Of Long)(),
                .EsalParentMa2 = br(22).Value(Of Long)(),
                .EsalParentDa = br(23).Value(Of Long)(),
                .EsalParentDa2 = br(24).Value(Of Long)(),
                .EsalCostMa = br(25).Value(Of Integer)(),
                .EsalCostDa = br(26).Value(Of Integer)(),
                .BranchId = br(27).Value(Of Long)(),
                .PaperType = br(28).Value(Of Integer)(),
                .BottomNote = br(29).Value(Of String)(),
                .Signature = br(30).Value(Of String)(),
                .ShowAlbaad = br(31).Value(Of Boolean)(),
                .BarcodeEntry = br(32).Value(Of Boolean)(),
                .Restaurant = br(33).Value(Of Boolean)(),
                .JournalCurrencyId = br(34).Value(Of Integer)(),
                .JournalTreeCostId = br(35).Value(Of Integer)()})
        Next

        For Each curToken As JToken In DirectCast(root("currencies"), JArray)
            Dim cr As JArray = DirectCast(curToken, JArray)
            snap.Currencies.Add(New SilaSnapCurrency() With {
                .Id = cr(0).Value(Of Integer)(),
                .Name = cr(1).Value(Of String)(),
                .Rate = cr(2).Value(Of Decimal)()})
        Next

        For Each storeToken As JToken In DirectCast(root("stores"), JArray)
            Dim sr As JArray = DirectCast(storeToken, JArray)
            snap.Stores.Add(New SilaSnapStore() With {
                .Id = sr(0).Value(Of Integer)(),
                .Name = sr(1).Value(Of String)()})
        Next

        Dim itemRows As JArray = DirectCast(root("items"), JArray)
        ' Items is replaced by a list sized to the row count rather than appended to; Accounts
        ' below is handled the same way.
        snap.Items = New List(Of SilaSnapItem)(itemRows.Count)
        For Each itemToken As JToken In itemRows
            Dim ir As JArray = DirectCast(itemToken, JArray)
            ' Unpacks the same bit values WriteJson packed: 3 sets HasSerial and HasExpiry.
            Dim flags As Integer = ir(6).Value(Of Integer)()
            Dim it As New SilaSnapItem() With {
                .Id = ir(0).Value(Of Integer)(),
                .Code = ir(1).Value(Of String)(),
                .Name = ir(2).Value(Of String)(),
                .CategoryId = ir(3).Value(Of Integer)(),
                .CurrencyId = ir(4).Value(Of Integer)(),
                .ItemType = ir(5).Value(Of String)(),
                .HasSerial = (flags And 1) <> 0,
                .HasExpiry = (flags And 2) <> 0,
                .SaleStopped = (flags And 4) <> 0,
                .MovementStopped = (flags And 8) <> 0,
                .Cost = NDec(ir(7)),
                .SarJ = NDec(ir(8)),
                .SarJJ = NDec(ir(9))}

            Dim unitRows As JArray = DirectCast(ir(10), JArray)
            ' An empty unit array gives an upper bound of -1 and so an empty array, not Nothing;
            ' barcodes below work the same way.
            Dim units(unitRows.Count - 1) As SilaSnapUnit
            For ui As Integer = 0 To unitRows.Count - 1
                Dim ur As JArray = DirectCast(unitRows(ui), JArray)
                units(ui) = New SilaSnapUnit() With {
                    .UnitId = ur(0).Value(Of Integer)(),
                    .Name = ur(1).Value(Of String)(),
                    .Factor = ur(2).Value(Of Decimal)(),
                    .IsDefault = ur(3).Value(Of Boolean)(),
                    .UnitPrice = NDec(ur(4))}
            Next
            it.Units = units

            Dim barcodeRows As JArray = DirectCast(ir(11), JArray)
            Dim barcodes(barcodeRows.Count - 1) As SilaSnapBarcode
            For bi As Integer = 0 To barcodeRows.Count - 1
                Dim bcr As JArray = DirectCast(barcodeRows(bi), JArray)
                barcodes(bi) = New SilaSnapBarcode() With {
                    .Code = bcr(0).Value(Of String)(),
                    .UnitId = bcr(1).Value(Of Integer)()}
            Next
            it.Barcodes = barcodes

            ' Rows with sixteen or more elements carry the four strings, and a null becomes the
            ' empty string. Shorter rows leave those fields as the new item has them.
            If ir.Count > 15 Then
                it.KitchenPrinter = If(ir(12).Value(Of String)(), String.Empty)
                it.BarPrinter = If(ir(13).Value(Of String)(), String.Empty)
                it.CategoryPath = If(ir(14).Value(Of String)(), String.Empty)
                it.DefaultBarcode = If(ir(15).Value(Of String)(), String.Empty)
            End If
            snap.Items.Add(it)
        Next

        Dim accountRows As JArray = DirectCast(root("accounts"), JArray)
        snap.Accounts = New List(Of SilaSnapAccount)(accountRows.Count)
        For Each accountToken As JToken In accountRows
            Dim ar As JArray = DirectCast(accountToken, JArray)
            snap.Accounts.Add(New SilaSnapAccount() With {
                .Id = ar(0).Value(Of Long)(),
                .Number = ar(1).Value(Of String)(),
                .Name = ar(2).Value(Of String)(),
                .Mobile = ar(3).Value(Of String)(),
                .CurrencyId = ar(4).Value(Of Integer)(),
                .KindMask = ar(5).Value(Of Integer)(),
                .ParentId = ar(6).Value(Of Long)(),
                .Path = ar(7).Value(Of String)(),
                .GroupId = ar(8).Value(Of Long)(),
                .HasGroup = ar(9).Value(Of Boolean)(),
                .GroupPriceType = ar(10).Value(Of Integer)(),
                .GroupMarkupText = ar(11).Value(Of String)(),
                .CreditLimit = ar(12).Value(Of Decimal)(),
                .Balance = ar(13).Value(Of Decimal)()})
        Next

        For Each cashToken As JToken In DirectCast(root("book_cash"), JArray)
            Dim cr As JArray = DirectCast(cashToken, JArray)
            snap.BookCashAccounts.Add(New SilaSnapBookAccount() With {
                .SheetId = cr(0).Value(Of Long)(),
                .AccountId = cr(1).Value(Of Long)(),
                .Number = cr(2).Value(Of String)(),
                .Name = cr(3).Value(Of String)(),
                .CurrencyId = cr(4).Value(Of Integer)()})
        Next

        For Each ledgerToken As JToken In DirectCast(root("ledger"), JArray)
            Dim lr As JArray = DirectCast(ledgerToken, JArray)
            ' A ledger row with fewer than six elements sets both IsMa and IsDa to True.
            snap.Ledger.Add(New SilaSnapLedgerAccount() With {
                .Id = lr(0).Value(Of Long)(),
                .Number = lr(1).Value(Of String)(),
                .Name = lr(2).Value(Of String)(),
                .CurrencyId = lr(3).Value(Of Integer)(),
                .IsMa = lr.Count < 6 OrElse lr(4).Value(Of Boolean)(),
                .IsDa = lr.Count < 6 OrElse lr(5).Value(Of Boolean)()})
        Next

        For Each catToken As JToken In DirectCast(root("categories"), JArray)
            Dim cr As JArray = DirectCast(catToken, JArray)
            snap.Categories.Add(New SilaSnapCategory() With {
                .Id = cr(0).Value(Of Long)(),
                .Code = cr(1).Value(Of String)(),
                .Name = cr(2).Value(Of String)(),
                .ParentId = cr(3).Value(Of Long)(),
                .Path = cr(4).Value(Of String)()})
        Next

        For Each layoutToken As JToken In DirectCast(root("layouts"), JArray)
            Dim lr As JArray = DirectCast(layoutToken, JArray)
            snap.Layouts.Add(New SilaSnapLayout() With {
                .ReportName = lr(0).Value(Of String)(),
                .DocumentType = lr(1).Value(Of Integer)(),
                .Base64 = lr(2).Value(Of String)()})
        Next

        For Each biToken As JToken In DirectCast(root("book_items"), JArray)
            Dim bir As JArray = DirectCast(biToken, JArray)
            Dim ids As New HashSet(Of Integer)()
            For Each idToken As JToken In DirectCast(bir(1), JArray)
                ids.Add(idToken.Value(Of Integer)())
            Next
            ' A repeated key keeps the set from the last row.
            snap.BookItems(bir(0).Value(Of Long)()) = ids
        Next

        For Each stockToken As JToken In DirectCast(root("stock"), JArray)
            Dim sr As JArray = DirectCast(stockToken, JArray)
            ' Rows are packed with StockKey; a repeated item and store pair keeps the last
            ' quantity.
            snap.Stock(StockKey(sr(0).Value(Of Integer)(), sr(1).Value(Of Integer)())) = sr(2).Value(Of Decimal)()
        Next

        Dim lsCustomers As JArray = TryCast(root("last_sales_customers"), JArray)
        Dim lsRows As JArray = TryCast(root("last_sales"), JArray)
        ' LastSalesCarried comes from both arrays being present, not from a stored flag.
        If lsCustomers IsNot Nothing AndAlso lsRows IsNot Nothing Then
            snap.LastSalesCarried = True
            For Each custToken As JToken In lsCustomers
                snap.LastSaleCustomers.Add(custToken.Value(Of Long)())
            Next
            For Each saleToken As JToken In lsRows
                Dim sr As JArray = DirectCast(saleToken, JArray)
                snap.LastSales(LastSaleKey(sr(0).Value(Of Long)(), sr(1).Value(Of Integer)(), sr(2).Value(Of Integer)())) =
                    New SilaSnapLastSale() With {
                        .UnitPrice = NDec(sr(3)),
                        .DocumentDate = DateTime.ParseExact(sr(4).Value(Of String)(), "yyyy-MM-dd", CultureInfo.InvariantCulture)}
            Next
        End If

        Dim lpFlags As JArray = TryCast(root("lp_flags"), JArray)
        Dim lpRows As JArray = TryCast(root("last_purchases"), JArray)
        ' The purchase history, its item list and the null-cost items are read only from version 5
        ' on, with a three-flag row and the price array. Otherwise the carried flags stay False
        ' and TryLastPurchase answers False.
        If version >= 5 AndAlso lpFlags IsNot Nothing AndAlso lpFlags.Count >= 3 AndAlso lpRows IsNot Nothing Then
            snap.LastPurchasesCarried = lpFlags(0).Value(Of Boolean)()
            snap.LastPurchasesCapped = lpFlags(1).Value(Of Boolean)()
            snap.PurchaseTypesExact = lpFlags(2).Value(Of Boolean)()
            Dim lpItems As JArray = TryCast(root("lp_items"), JArray)
            If lpItems IsNot Nothing Then
                For Each lpItemToken As JToken In lpItems
                    snap.LastPurchaseItems.Add(lpItemToken.Value(Of Integer)())
                Next
            End If
            For Each lpToken As JToken In lpRows
                Dim pr As JArray = DirectCast(lpToken, JArray)
                snap.LastPurchases(LastPurchaseKey(pr(0).Value(Of Integer)(), pr(1).Value(Of Integer)())) =
                    New SilaSnapLastPurchase() With {
                        .UnitPrice = NDec(pr(2)),
                        .DocumentDate = DateTime.ParseExact(pr(3).Value(Of String)(), "yyyy-MM-dd", CultureInfo.InvariantCulture)}
            Next
            Dim nullCost As JArray = TryCast(root("null_cost_items"), JArray)
            If nullCost IsNot Nothing Then
                For Each ncToken As JToken In nullCost
                    snap.NullCostItems.Add(ncToken.Value(Of Integer)())
                Next
            End If
        End If

        Dim caRows As JArray = TryCast(root("currency_accounts"), JArray)
        ' Currency accounts, and book groups below, need version 6 or later.
        If version >= 6 AndAlso caRows IsNot Nothing Then
            For Each caToken As JToken In caRows
                Dim car As JArray = DirectCast(caToken, JArray)
                snap.CurrencyAccounts.Add(New SilaSnapSideAccount() With {
                    .SheetId = car(0).Value(Of Long)(),
                    .Side = car(1).Value(Of Integer)(),
                    .AccountId = car(2).Value(Of Long)(),
                    .Number = car(3).Value(Of String)(),
                    .Name = car(4).Value(Of String)(),
                    .CurrencyId = car(5).Value(Of Integer)()})
            Next
        End If

        Dim bgRows As JArray = TryCast(root("book_groups"), JArray)
        If version >= 6 AndAlso bgRows IsNot Nothing Then
            For Each bgToken As JToken In bgRows
                Dim bgr As JArray = DirectCast(bgToken, JArray)
                Dim groupIds As New HashSet(Of Long)()
                For Each gToken As JToken In DirectCast(bgr(1), JArray)
                    groupIds.Add(gToken.Value(Of Long)())
                Next
                snap.BookGroups(bgr(0).Value(Of Long)()) = groupIds
            Next
        End If

        Dim serialFlags As JArray = TryCast(root("serial_flags"), JArray)
        Dim serialRows As JArray = TryCast(root("serials"), JArray)
        ' Serial data needs version 7 and a three-flag row. Without them SerialsCarried stays
        ' False, and every serial query answers empty or 0.
        If version >= 7 AndAlso serialFlags IsNot Nothing AndAlso serialFlags.Count >= 3 AndAlso serialRows IsNot Nothing Then
            snap.SerialsCarried = serialFlags(0).Value(Of Boolean)()
            snap.SerialsLicensed = serialFlags(1).Value(Of Boolean)()
            snap.SerialsCapped = serialFlags(2).Value(Of Boolean)()
            Dim serialItemRows As JArray = TryCast(root("serial_items"), JArray)
            If serialItemRows IsNot Nothing Then
                For Each siToken As JToken In serialItemRows
                    snap.SerialItems.Add(siToken.Value(Of Integer)())
                Next
            End If
            For Each serialToken As JToken In serialRows
                Dim sr As JArray = DirectCast(serialToken, JArray)
                ' Element 0 is the item id and each later element is one serial.
                Dim list As New List(Of String)(Math.Max(0, sr.Count - 1))
                For k As Integer = 1 To sr.Count - 1
                    list.Add(sr(k).Value(Of String)())
                Next
                snap.Serials(sr(0).Value(Of Integer)()) = list
            Next
        End If

        Dim shiftRow As JArray = TryCast(root("shift"), JArray)
        ' The shift needs version 8 or later. A row with fewer than three elements means carried
        ' with no open shift.
        If version >= 8 AndAlso shiftRow IsNot Nothing Then
            snap.ShiftCarried = True
            If shiftRow.Count >= 3 Then
                snap.OpenShift = New SilaSnapShift() With {
                    .ShiftId = shiftRow(0).Value(Of Long)(),
                    .ShiftNo = shiftRow(1).Value(Of String)(),
                    .OpenLocal = DateTime.ParseExact(shiftRow(2).Value(Of String)(), "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)}
            End If
        End If

        Dim expFlags As JArray = TryCast(root("expiry_flags"), JArray)
        ' Expiry flags need version 9 and at least two elements; otherwise both stay False.
        If version >= 9 AndAlso expFlags IsNot Nothing AndAlso expFlags.Count >= 2 Then
            snap.ExpiryCarried = expFlags(0).Value(Of Boolean)()
            snap.ExpiryEnabled = expFlags(1).Value(Of Boolean)()
        End If

        Dim expRows As JArray = TryCast(root("expiry_stock"), JArray)
        ' Dated batches need version 12. They go through AddExpiryStock, so each date loses any
        ' time part and repeated dates stay separate entries.
        If version >= 12 AndAlso expRows IsNot Nothing Then
            snap.ExpiryStockCarried = True
            For Each expToken As JToken In expRows
                Dim er As JArray = DirectCast(expToken, JArray)
                snap.AddExpiryStock(er(0).Value(Of Integer)(), er(1).Value(Of Integer)(),
                    DateTime.ParseExact(er(2).Value(Of String)(), "yyyy-MM-dd", CultureInfo.InvariantCulture),
                    er(3).Value(Of Decimal)())
            Next
        End If
        ' The snapshot comes back without indexes; FromBytes builds them once the whole read has
        ' succeeded.
        Return snap
    End Function
End Class
