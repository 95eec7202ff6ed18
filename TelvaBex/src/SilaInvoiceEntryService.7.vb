' Matches free text against invoice sheets, loads a pending invoice for approval, resolves
' accounts in the account tree and infers prices for invoice lines. Sheet matching normalizes the
' text and the sheet name, splits the name into tokens with generic words removed, and turns token
' hits into a score; sheet rows become suggestion options. Account lookups query TblTree with the
' same active-row and permission clauses and pass their rows to BuildAccountInfo or
' BuildAccountOptions. ResolveLeafAccount chooses between one resolved leaf and a list of
' suggestions. Price inference loads the item and its default unit, then picks a price source from
' the draft's form type and price tier and converts it by the draft's exchange rate.
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Scores how strongly the user text points at one specific sheet and returns the number of
    ''' matched tokens through tokenMatches. Sheet-name tokens found in the text give 0.9 plus 0.02
    ''' per match, capped at 0.98. For example, one match gives 0.92 and four or more give 0.98. The
    ''' score is 1.0 only when the whole normalized name also appears in the text. A name made only
    ''' of generic words yields no tokens, so it scores 0 even if it appears verbatim.
    ''' </summary>
    Private Shared Function ScoreSpecificSheetForText(userText As String, sheetName As String, ByRef tokenMatches As Integer) As Decimal
        tokenMatches = 0
        Dim normalizedText = NormalizeForMatch(userText)
        Dim normalizedName = NormalizeForMatch(sheetName)

        ' Empty text or an empty name after normalization cannot match, so the score is 0 and
        ' tokenMatches stays 0.
        If normalizedText = "" OrElse normalizedName = "" Then Return 0D

        For Each token In SpecificSheetTokens(sheetName)
            If token = "" Then Continue For
            If normalizedText.Contains(token) Then tokenMatches += 1
        Next

        Dim score As Decimal = 0D
        If tokenMatches > 0 Then
            score = Math.Max(score, 0.9D + Math.Min(0.08D, tokenMatches * 0.02D))
        End If

        If normalizedText.Contains(normalizedName) AndAlso tokenMatches > 0 Then
            score = Math.Max(score, 1D)
        End If

        Return score
    End Function

    ''' <summary>
    ''' Splits the normalized sheet name on whitespace into distinct tokens in first-seen order.
    ''' Words that every sheet name shares are dropped so that they cannot make unrelated sheets
    ''' look alike.
    ''' </summary>
    Private Shared Function SpecificSheetTokens(sheetName As String) As List(Of String)
        Dim result As New List(Of String)
        Dim normalizedName = NormalizeForMatch(sheetName)
        If normalizedName = "" Then Return result

        Dim stopWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "فاتورة", "الفاتورة", "فواتير", "الفواتير",
            "مبيعات", "المبيعات", "بيع", "البيع",
            "مشتريات", "المشتريات", "شراء", "الشراء",
            "مردود", "مردودات", "المردود", "المردودات",
            "مرتجع", "مرتجعات", "المرتجع", "المرتجعات"
        }

        For Each token In Regex.Split(normalizedName, "\s+")
            Dim clean = If(token, "").Trim()
            If clean = "" OrElse stopWords.Contains(clean) Then Continue For
            ' A one-character token is too weak to count unless it is a digit, so a bare sheet
            ' number like "3" is kept.
            If clean.Length < 2 AndAlso Not Regex.IsMatch(clean, "^\d+$") Then Continue For
            If Not result.Contains(clean) Then result.Add(clean)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Turns each sheet row into a suggestion with a fixed score of 0.95 and the sheet ID as the
    ''' secondary label. The table must contain the SheetID and SheetName columns.
    ''' </summary>
    Private Shared Function BuildSheetOptions(dt As DataTable) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)
        For Each row As DataRow In dt.Rows
            result.Add(New VelratoSuggestionOption With {
                .EntityType = PendingSheet,
                .EntityId = ToInt(row("SheetID")),
                .Label = Convert.ToString(row("SheetName")).Trim(),
                .SecondaryLabel = Convert.ToString(row("SheetID")).Trim(),
                .Score = 0.95D,
                .MatchMode = "document_type"
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Looks up the invoice named by draft.InvoiceNumberText in the draft's sheet and, if it is
    ''' still pending, fills the draft from it. On any failure it returns False and sets message to
    ''' the text shown to the user, and the draft's invoice fields are left untouched. On success
    ''' the draft's fields are overwritten from the database row.
    ''' </summary>
    Private Shared Function LoadApprovalInvoiceDetails(draft As SilaInvoiceApprovalDraft, ByRef message As String, logContext As SilaAiLogContext) As Boolean
        message = ""
        If draft Is Nothing OrElse draft.SheetId <= 0 OrElse draft.InvoiceNumberText = "" Then
            message = "بيانات اعتماد الفاتورة غير مكتملة."
            Return False
        End If

        Dim fatoraId As Integer = 0
        ' If the text is not a whole number, fatoraId stays 0 and the query matches on DocumentNo
        ' alone.
        Integer.TryParse(NormalizeDigits(draft.InvoiceNumberText), fatoraId)

        ' Deleted invoices are excluded. When both the internal FatoraID and a DocumentNo match,
        ' the ORDER BY puts the FatoraID row first. Otherwise the newest matching FatoraID wins.
        ' For example, input "125" returns FatoraID 125 of this sheet, if it exists, before any
        ' invoice whose DocumentNo is "125". CurrSarf is forced to 1 when it is null or zero.
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1
  f.FatoraID,
  f.DocumentNo,
  f.DocumentType,
  ISNULL(f.DocumentWait, 0) AS DocumentWait,
  ISNULL(f.QaidID, 0) AS QaidID,
  f.DocumentDate,
  ISNULL(f.TreeID, 0) AS TreeID,
  ISNULL(t.TreeNum, N'') AS TreeNum,
  ISNULL(t.TreeName, N'') AS TreeName,
  ISNULL(f.StoreID, 0) AS StoreID,
  ISNULL(st.StoreName, N'') AS StoreName,
  ISNULL(f.CurrID, 1) AS CurrID,
  ISNULL(c.CurrName, N'') AS CurrName,
  ISNULL(NULLIF(f.CurrSarf, 0), 1) AS CurrSarf,
  ISNULL(f.CurrFatoraTotal, 0) AS CurrFatoraTotal,
  ISNULL(f.CurrFatoraAlkhasm, 0) AS CurrFatoraAlkhasm,
  ISNULL(f.CurrFatoraAlsafy, 0) AS CurrFatoraAlsafy,
  s.SheetName,
  s.DocumentType AS MainFormType,
  (SELECT COUNT(1) FROM TblFatoraHaraka h WHERE h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType) AS ItemCount
FROM TblFatora f
JOIN TblSheet s ON f.DocumentType = s.SheetID
LEFT JOIN TblTree t ON f.TreeID = t.TreeID
LEFT JOIN TblStore st ON f.StoreID = st.StoreID
LEFT JOIN TblCurrency c ON f.CurrID = c.CurrID
WHERE f.DocumentType = @sheet_id
  AND ISNULL(f.Del, 0) <> 1
  AND ((@fatora_id > 0 AND f.FatoraID = @fatora_id) OR CONVERT(NVARCHAR(100), ISNULL(f.DocumentNo, N'')) = @document_no)
ORDER BY CASE WHEN @fatora_id > 0 AND f.FatoraID = @fatora_id THEN 0 ELSE 1 END, f.FatoraID DESC", {
            New SqlClient.SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = draft.SheetId},
            New SqlClient.SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = fatoraId},
            New SqlClient.SqlParameter("@document_no", SqlDbType.NVarChar, 100) With {.Value = draft.InvoiceNumberText}
        }, logContext)

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            message = "لم أجد فاتورة بهذا الرقم في الدفتر المحدد."
            Return False
        End If

        Dim row = dt.Rows(0)
        ' DocumentWait is read as a status: 0 is rejected as already approved, 1 is the only value
        ' accepted, and any other value is refused as not pending.
        If ReadInt(row, "DocumentWait") = 0 Then
            message = "الفاتورة معتمدة مسبقاً."
            Return False
        End If
        If ReadInt(row, "DocumentWait") <> 1 Then
            message = "الفاتورة ليست في حالة انتظار ولا يمكن اعتمادها من Telegram."
            Return False
        End If

        draft.FatoraID = ReadInt(row, "FatoraID")
        draft.DocumentNo = ReadString(row, "DocumentNo")
        draft.SheetId = ReadInt(row, "DocumentType")
        draft.SheetName = ReadString(row, "SheetName")
        draft.MainFormType = ReadInt(row, "MainFormType")
        draft.QaidID = ReadInt(row, "QaidID")
        draft.AccountId = ReadInt(row, "TreeID")
        draft.AccountCode = ReadString(row, "TreeNum")
        draft.AccountName = ReadString(row, "TreeName")
        draft.StoreId = ReadInt(row, "StoreID")
        draft.StoreName = ReadString(row, "StoreName")
        draft.CurrID = ReadInt(row, "CurrID")
        draft.CurrName = ReadString(row, "CurrName")
        draft.CurrSarf = ToDecimal(row("CurrSarf"))
        ' Repeats the SQL fallback for negative rates, so the later divisions by CurrSarf always
        ' use a positive value.
        If draft.CurrSarf <= 0D Then draft.CurrSarf = 1D
        draft.Total = ToDecimal(row("CurrFatoraTotal"))
        draft.Discount = ToDecimal(row("CurrFatoraAlkhasm"))
        draft.Net = ToDecimal(row("CurrFatoraAlsafy"))
        draft.ItemCount = ReadInt(row, "ItemCount")
        ' A null DocumentDate leaves whatever date the draft already held.
        If row.Table.Columns.Contains("DocumentDate") AndAlso row("DocumentDate") IsNot DBNull.Value Then
            draft.DocumentDate = Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resolves a typed account term to one leaf account, or else to a list of suggestions. If the
    ''' term names a non-leaf account exactly, that account's children are offered. Otherwise the
    ''' leaf search runs: one hit resolves, several become suggestions, and none returns an empty
    ''' result. An exact leaf match still goes through the search, so it is resolved only when the
    ''' search finds that account alone.
    ''' </summary>
    Private Shared Function ResolveLeafAccount(term As String, logContext As SilaAiLogContext) As SilaInvoiceAccountResolution
        Dim result As New SilaInvoiceAccountResolution
        Dim clean = If(term, "").Trim()
        If clean = "" Then Return result

        Dim exact = FindAccount(clean, False, logContext)
        If exact IsNot Nothing AndAlso Not exact.IsLeaf Then
            result.Suggestions = BuildAccountOptions(LoadChildAccounts(exact.TreeId, logContext))
            Return result
        End If

        Dim dt = SearchLeafAccounts(clean, logContext)
        If dt.Rows.Count = 1 Then
            result.ResolvedAccount = BuildAccountInfo(dt.Rows(0))
        ElseIf dt.Rows.Count > 1 Then
            result.Suggestions = BuildAccountOptions(dt)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Searches up to 20 active, permitted leaf accounts, meaning accounts with no active child. It
    ''' matches the raw term against the name and number and the normalized term against a
    ''' normalized name. MatchScore ranks the hits: 1.0 for an exact name or number, 0.92 for a
    ''' prefix, and 0.75 for a match anywhere inside.
    ''' </summary>
    Private Shared Function SearchLeafAccounts(term As String, logContext As SilaAiLogContext) As DataTable
        Dim activeClause = ActiveRowPredicate("TblTree", "t")
        Dim childActiveClause = ActiveRowPredicate("TblTree", "child")
        Dim normTerm = NormalizeForMatch(term)
        ' If normalization removes everything, the raw term is used so the normalized comparisons
        ' still have something to match.
        If normTerm = "" Then normTerm = term
        ' A SQL expression that lowercases TreeName after a fixed chain of character replacements,
        ' so stored names can be compared with the normalized term inside the query.
        Dim normTreeName = "LOWER(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(CONVERT(NVARCHAR(300), t.TreeName), NCHAR(1571), NCHAR(1575)), NCHAR(1573), NCHAR(1575)), NCHAR(1570), NCHAR(1575)), NCHAR(1649), NCHAR(1610)), NCHAR(1740), NCHAR(1610)), NCHAR(1577), NCHAR(1607)), NCHAR(1729), NCHAR(1607)), NCHAR(1572), NCHAR(1608)), NCHAR(1574), NCHAR(1610)), NCHAR(1600), N''))"

        ' The number prefix is only scored; the filter matches a number anywhere, so such rows
        ' fall to the 0.75 tier unless the name also matches.
        Dim whereClause = "  AND (t.TreeName = @term OR " & normTreeName & " = @norm_term OR CONVERT(NVARCHAR(100), t.TreeNum) = @term OR t.TreeName LIKE @term + N'%' OR t.TreeName LIKE N'%' + @term + N'%' OR " & normTreeName & " LIKE @norm_term + N'%' OR " & normTreeName & " LIKE N'%' + @norm_term + N'%' OR CONVERT(NVARCHAR(100), t.TreeNum) LIKE N'%' + @term + N'%')"

        Return SilaSqlExecutor.ExecuteLookup("SELECT TOP 20
  t.TreeID,
  t.TreeNum,
  t.TreeName,
  ISNULL(t.IsMa, 1) AS IsMa,
  ISNULL(t.IsDa, 1) AS IsDa,
  CAST(1 AS INT) AS IsLeaf,
  CASE
    WHEN t.TreeName = @term OR " & normTreeName & " = @norm_term OR CONVERT(NVARCHAR(100), t.TreeNum) = @term THEN 1.0
    WHEN t.TreeName LIKE @term + N'%' OR " & normTreeName & " LIKE @norm_term + N'%' OR CONVERT(NVARCHAR(100), t.TreeNum) LIKE @term + N'%' THEN 0.92
    ELSE 0.75
  END AS MatchScore
FROM TblTree t
WHERE " & activeClause & "
  " & TreePermissionClause("t", logContext) & "
  AND NOT EXISTS (
      SELECT 1 FROM TblTree child
      WHERE child.TreeParentID = t.TreeID
        AND " & childActiveClause & "
  )
" & whereClause & "
ORDER BY MatchScore DESC, t.TreeNum, t.TreeName", {
            New SqlClient.SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = term},
            New SqlClient.SqlParameter("@norm_term", SqlDbType.NVarChar, 300) With {.Value = normTerm}
        }, logContext)
    End Function

    ''' <summary>
    ''' Finds the first active, permitted account whose name or number equals the term exactly.
    ''' Among duplicates the lowest TreeID wins. It returns Nothing when no row matches. IsLeaf is
    ''' computed in every case, and leafOnly also filters out accounts that have active children.
    ''' </summary>
    Private Shared Function FindAccount(term As String, leafOnly As Boolean, logContext As SilaAiLogContext) As SilaInvoiceAccountInfo
        Dim activeClause = ActiveRowPredicate("TblTree", "t")
        Dim childActiveClause = ActiveRowPredicate("TblTree", "child")
        Dim leafClause = ""
        If leafOnly Then
            leafClause = " AND NOT EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID = t.TreeID AND " & childActiveClause & ")"
        End If

        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1
  t.TreeID,
  t.TreeNum,
  t.TreeName,
  ISNULL(t.IsMa, 1) AS IsMa,
  ISNULL(t.IsDa, 1) AS IsDa,
  CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID = t.TreeID AND " & childActiveClause & ") THEN 0 ELSE 1 END AS IsLeaf
FROM TblTree t
WHERE " & activeClause & "
  " & TreePermissionClause("t", logContext) & "
  AND (t.TreeName = @term OR CONVERT(NVARCHAR(100), t.TreeNum) = @term)" & leafClause & "
ORDER BY t.TreeID", {
            New SqlClient.SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = term}
        }, logContext)

        If dt.Rows.Count = 0 Then Return Nothing
        Return BuildAccountInfo(dt.Rows(0))
    End Function

    ''' <summary>
    ''' Lists up to 20 direct children of an account, ordered by number and name, each with a fixed
    ''' MatchScore of 0.8. Children that have children of their own are included and report IsLeaf =
    ''' 0.
    ''' </summary>
    Private Shared Function LoadChildAccounts(parentId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim activeClause = ActiveRowPredicate("TblTree", "t")
        Dim childActiveClause = ActiveRowPredicate("TblTree", "child")
        Return SilaSqlExecutor.ExecuteLookup("SELECT TOP 20
  t.TreeID,
  t.TreeNum,
  t.TreeName,
  ISNULL(t.IsMa, 1) AS IsMa,
  ISNULL(t.IsDa, 1) AS IsDa,
  CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID = t.TreeID AND " & childActiveClause & ") THEN 0 ELSE 1 END AS IsLeaf,
  CAST(0.8 AS DECIMAL(9,2)) AS MatchScore
FROM TblTree t
WHERE " & activeClause & "
  " & TreePermissionClause("t", logContext) & "
  AND t.TreeParentID = @parent_id
ORDER BY t.TreeNum, t.TreeName", {
            New SqlClient.SqlParameter("@parent_id", SqlDbType.Int) With {.Value = parentId}
        }, logContext)
    End Function

    ''' <summary>
    ''' Returns the account only if exactly one active row visible under the permission clause has
    ''' this ID. Otherwise, including when the account is inactive or hidden, it returns Nothing.
    ''' </summary>
    Private Shared Function LoadAccountById(treeId As Integer, logContext As SilaAiLogContext) As SilaInvoiceAccountInfo
        Dim activeClause = ActiveRowPredicate("TblTree", "t")
        Dim childActiveClause = ActiveRowPredicate("TblTree", "child")
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1
  t.TreeID,
  t.TreeNum,
  t.TreeName,
  ISNULL(t.IsMa, 1) AS IsMa,
  ISNULL(t.IsDa, 1) AS IsDa,
  CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID = t.TreeID AND " & childActiveClause & ") THEN 0 ELSE 1 END AS IsLeaf
FROM TblTree t
WHERE " & activeClause & "
  " & TreePermissionClause("t", logContext) & "
  AND t.TreeID = @id", {
            New SqlClient.SqlParameter("@id", SqlDbType.Int) With {.Value = treeId}
        }, logContext)
        If dt.Rows.Count <> 1 Then Return Nothing
        Return BuildAccountInfo(dt.Rows(0))
    End Function

    ''' <summary>
    ''' Expects the TreeID, TreeNum, TreeName, IsMa, IsDa and IsLeaf columns, which every account
    ''' query here selects. A nonzero value means true. Because the queries map null IsMa and IsDa
    ''' to 1, those flags default to true.
    ''' </summary>
    Private Shared Function BuildAccountInfo(row As DataRow) As SilaInvoiceAccountInfo
        Return New SilaInvoiceAccountInfo With {
            .TreeId = ToInt(row("TreeID")),
            .TreeNum = Convert.ToString(row("TreeNum")).Trim(),
            .TreeName = Convert.ToString(row("TreeName")).Trim(),
            .IsMa = ToInt(row("IsMa")) <> 0,
            .IsDa = ToInt(row("IsDa")) <> 0,
            .IsLeaf = ToInt(row("IsLeaf")) <> 0
        }
    End Function

    ''' <summary>
    ''' Builds account suggestions from any account table. It uses the row's MatchScore when the
    ''' table has that column and 0.8 otherwise. A null table gives an empty list.
    ''' </summary>
    Private Shared Function BuildAccountOptions(dt As DataTable) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)
        If dt Is Nothing Then Return result

        For Each row As DataRow In dt.Rows
            result.Add(New VelratoSuggestionOption With {
                .EntityType = PendingAccount,
                .EntityId = ToInt(row("TreeID")),
                .Label = Convert.ToString(row("TreeName")).Trim(),
                .SecondaryLabel = Convert.ToString(row("TreeNum")).Trim(),
                .Score = If(row.Table.Columns.Contains("MatchScore"), ToDecimal(row("MatchScore")), 0.8D),
                .MatchMode = "account"
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Checks only whether the ID has an active child row. The account itself is not checked for
    ''' being active, permitted or existing, so an unknown ID reports True. An empty result reports
    ''' False.
    ''' </summary>
    Private Shared Function IsLeafAccount(treeId As Integer) As Boolean
        Dim childActiveClause = ActiveRowPredicate("TblTree", "child")

        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT CASE WHEN EXISTS (
    SELECT 1 FROM TblTree child
    WHERE child.TreeParentID = @tree_id
      AND " & childActiveClause & "
) THEN 0 ELSE 1 END", {
            New SqlClient.SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}
        }, Nothing)
        If dt.Rows.Count = 0 OrElse dt.Columns.Count = 0 Then Return False
        Return ToInt(dt.Rows(0)(0)) = 1
    End Function

    ''' <summary>
    ''' Loads a non-deleted item together with one unit: the unit flagged as default, or else the
    ''' lowest UnitID. An item with no unit rows still returns a row, with null unit ID and name,
    ''' UnitKmia 1 and UnitSar 0.
    ''' </summary>
    Private Shared Function LoadItemById(itemId As Integer, logContext As SilaAiLogContext) As SilaInvoiceItemInfo
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1
  i.ItemID,
  i.ItemCode AS ItemNo,
  i.ItemName,
  ISNULL(i.ItemCost, 0) AS ItemCost,
  ISNULL(i.ItemSar, 0) AS ItemSar,
  ISNULL(i.ItemSarJ, 0) AS ItemSarJ,
  ISNULL(i.ItemSarJJ, 0) AS ItemSarJJ,
  ISNULL(i.ItemCurrID, 0) AS ItemCurrID,
  ISNULL(i.ItemType, N'') AS ItemType,
  u.UnitID,
  u.UnitName,
  ISNULL(NULLIF(u.UnitKmia, 0), 1) AS UnitKmia,
  ISNULL(u.UnitSar, 0) AS UnitSar
FROM TblItem i
OUTER APPLY (
    SELECT TOP 1 UnitID, UnitName, UnitKmia, UnitSar
    FROM TblUnity
    WHERE ItemID = i.ItemID
    ORDER BY CASE WHEN ISNULL(UnitDefult, 0) = 1 THEN 0 ELSE 1 END, UnitID
) u
WHERE ISNULL(i.Del, 0) <> 1
  AND i.ItemID = @id", {
            New SqlClient.SqlParameter("@id", SqlDbType.Int) With {.Value = itemId}
        }, logContext)
        If dt.Rows.Count <> 1 Then Return Nothing
        Dim row = dt.Rows(0)
        Return New SilaInvoiceItemInfo With {
            .ItemId = ToInt(row("ItemID")),
            .ItemNo = Convert.ToString(row("ItemNo")).Trim(),
            .ItemName = Convert.ToString(row("ItemName")).Trim(),
            .ItemCost = ToDecimal(row("ItemCost")),
            .ItemSar = ToDecimal(row("ItemSar")),
            .ItemSarJ = ToDecimal(row("ItemSarJ")),
            .ItemSarJJ = ToDecimal(row("ItemSarJJ")),
            .ItemCurrID = ToInt(row("ItemCurrID")),
            .ItemType = Convert.ToString(row("ItemType")).Trim(),
            .UnitID = ReadInt(row, "UnitID"),
            .UnitName = ReadString(row, "UnitName"),
            .UnitKmia = ToDecimal(row("UnitKmia")),
            .UnitSar = ToDecimal(row("UnitSar"))
        }
    End Function

    ''' <summary>
    ''' Suggests a unit price for a line in the draft's currency and sets priceSource to the source
    ''' used. It returns Nothing, with priceSource empty, when the item is missing or no positive
    ''' price exists. Item-level prices are divided by the exchange rate and multiplied by the unit
    ''' factor; unit prices are only divided. Rates below 1 count as 1. Results are rounded to 3
    ''' decimals. Example: ItemCost 12, CurrSarf 3, UnitKmia 6 gives 12 / 3 * 6 = 24.
    ''' </summary>
    Private Shared Function InferPrice(draft As VelratoInvoiceEntryDraft, line As VelratoInvoiceEntryLineDraft, logContext As SilaAiLogContext, ByRef priceSource As String) As Decimal?
        priceSource = ""

        Dim itemInfo = LoadItemById(line.ItemId, logContext)
        If itemInfo Is Nothing Then Return Nothing

        ' For form type 1, FatoraSarType selects the price tier. A tier with no positive price
        ' falls through to the unit sale price and then to the item sale price below.
        If draft.MainFormType = 1 Then
            Select Case draft.FatoraSarType
                Case 4
                    ' The last sale price is looked up for this item, account, currency and unit
                    ' factor, and is returned without conversion or rounding.
                    Dim lastSale = LoadLastSalePrice(line.ItemId, draft.AccountId, draft.CurrID, line.UnitKmia, logContext)
                    If lastSale.HasValue AndAlso lastSale.Value > 0D Then
                        priceSource = "last_sale_price"
                        Return lastSale.Value
                    End If
                    If itemInfo.UnitSar > 0D Then
                        priceSource = "unit_sale_price"
                        ' Example: UnitSar 50 with CurrSarf 2.5 gives 20.000.
                        Return Math.Round(itemInfo.UnitSar / Math.Max(1D, draft.CurrSarf), 3)
                    End If
                Case 3
                    If itemInfo.ItemCost > 0D Then
                        priceSource = "item_cost"
                        Return Math.Round((itemInfo.ItemCost / Math.Max(1D, draft.CurrSarf)) * Math.Max(1D, line.UnitKmia), 3)
                    End If
                Case 2
                    If itemInfo.ItemSarJJ > 0D Then
                        priceSource = "item_sale_price_3"
                        Return Math.Round((itemInfo.ItemSarJJ / Math.Max(1D, draft.CurrSarf)) * Math.Max(1D, line.UnitKmia), 3)
                    End If
                Case 1
                    If itemInfo.ItemSarJ > 0D Then
                        priceSource = "item_sale_price_2"
                        Return Math.Round((itemInfo.ItemSarJ / Math.Max(1D, draft.CurrSarf)) * Math.Max(1D, line.UnitKmia), 3)
                    End If
                Case Else
                    If itemInfo.UnitSar > 0D Then
                        priceSource = "unit_sale_price"
                        Return Math.Round(itemInfo.UnitSar / Math.Max(1D, draft.CurrSarf), 3)
                    End If
                    If itemInfo.ItemSar > 0D Then
                        priceSource = "item_sale_price"
                        Return Math.Round((itemInfo.ItemSar / Math.Max(1D, draft.CurrSarf)) * Math.Max(1D, line.UnitKmia), 3)
                    End If
            End Select
            If itemInfo.UnitSar > 0D Then
                priceSource = "unit_sale_price"
                Return Math.Round(itemInfo.UnitSar / Math.Max(1D, draft.CurrSarf), 3)
            End If
            If itemInfo.ItemSar > 0D Then
                priceSource = "item_sale_price"
                Return Math.Round((itemInfo.ItemSar / Math.Max(1D, draft.CurrSarf)) * Math.Max(1D, line.UnitKmia), 3)
            End If
            Return Nothing
        End If

        ' For form type 2, the last purchase price for the item in this currency is returned
        ' unchanged. Failing that, the item cost is converted to the draft's currency and unit.
        If draft.MainFormType = 2 Then
            Dim lastBuy = LoadLastPurchasePrice(line.ItemId, draft.CurrID, logContext)
            If lastBuy.HasValue AndAlso lastBuy.Value > 0D Then
                priceSource = "last_purchase_price"
                Return lastBuy.Value
            End If
            If itemInfo.ItemCost > 0D Then
                priceSource = "item_cost"
                Return Math.Round((itemInfo.ItemCost / Math.Max(1D, draft.CurrSarf)) * Math.Max(1D, line.UnitKmia), 3)
            End If
            Return Nothing
        End If

        ' Any other form type has no pricing rule, so no price is suggested.
        Return Nothing
    End Function

End Class
