' Turns an incoming payload (a local file path plus optional text and caption) into normalized
' text and, where possible, a list of item lines with quantity, price and total. Extract chooses a
' reader by extension: text and CSV are read directly, Excel is flattened to pipe-separated rows,
' PDF text comes from the DevExpress viewer, and images go through Tesseract OCR. Short lists go
' to the delimiter and quantity-phrase parsers. Invoice-shaped text goes to a table parser that
' groups lines between a header row and the first summary or footer row. Table rows are then
' reconciled by re-reading the raw source line through the loose column parser so that quantity ×
' price matches total. Failures come back as a result with an Arabic user message instead of
' items.
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.XtraPdfViewer
Imports ExcelDataReader
Imports Newtonsoft.Json.Linq
Imports Tesseract

''' <summary>
''' Holds only Shared members; the private constructor stops callers from creating instances.
''' </summary>
Public NotInheritable Class VelratoInvoiceItemInputExtractor

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Entry point. Success is set only when the normalized text is non-empty, and StructuredItems
    ''' only when some parser produced at least one row. A null payload, a missing image file, or an
    ''' unknown extension with no caption each return early with only a user message filled in.
    ''' </summary>
    Public Shared Function Extract(payload As VelratoInvoiceItemInputPayload, logContext As SilaAiLogContext) As VelratoInvoiceItemInputExtractionResult
        Dim result As New VelratoInvoiceItemInputExtractionResult()

        If payload Is Nothing Then
            result.UserMessage = UnsupportedMessage()
            Return result
        End If

        ' Kept lowercased because IsImageSource compares it to "photo" and "image", so an image
        ' with no usable extension is still reported as an image failure.
        result.SourceType = (If(payload.SourceType, "")).Trim().ToLowerInvariant()
        ' JoinText puts the caption before the text, one per line. This combined string is the
        ' fallback content whenever the file cannot be read or yields nothing.
        Dim directCaptionText As String = JoinText(payload.Text, payload.Caption)
        Dim filePath As String = (If(payload.LocalFilePath, "")).Trim()
        If filePath <> "" Then
            Try
                If File.Exists(filePath) Then
                    Dim counted As Long = New FileInfo(filePath).Length
                End If
            Catch
            End Try
        End If

        Dim extractedText As String = ""
        Dim extractedStructuredItems As List(Of VelratoInvoiceExtractedItemLine) = Nothing
        ' Filled by ExtractItemsFromImages through ByRef, or set directly for weak PDF text. It
        ' reaches result.FailureReason only when the extracted text ends up empty and the source
        ' counts as an image.
        Dim imageFailureReason As String = ""

        If filePath <> "" AndAlso File.Exists(filePath) Then
            ' The extension comes from FileName first, because the local path may not carry a
            ' meaningful one. When FileName is Nothing the path is used here. When FileName exists
            ' but has no extension, the next line falls back to the path.
            Dim ext As String = Path.GetExtension(If(payload.FileName, filePath)).ToLowerInvariant()
            If ext = "" Then ext = Path.GetExtension(filePath).ToLowerInvariant()

            Select Case ext
                ' Plain text and CSV go through the list parsers (delimited rows plus quantity
                ' phrases), not the invoice-table parser.
                Case ".txt", ".csv"
                    extractedText = ReadTextFile(filePath)
                    extractedStructuredItems = ParseTextItemRows(extractedText, logContext)
                Case ".xls", ".xlsx"
                    ' The Excel reader joins cells with " | ", so ParseDelimitedLines can split
                    ' each row on the pipe.
                    extractedText = ExtractExcelText(filePath)
                    extractedStructuredItems = ParseTextItemRows(extractedText, logContext)
                Case ".pdf"
                    extractedText = TryExtractPdfText(filePath, logContext)
                    LogRawTextCaptured("pdf_text", extractedText, logContext)
                    ' Weak PDF text gets the ocr_failed reason and no items, but the text itself
                    ' is kept. If it is non-empty after normalization, Extract still succeeds with
                    ' text only.
                    If IsWeakPdfText(extractedText) Then
                        imageFailureReason = "ocr_failed"
                    Else
                        extractedStructuredItems = ParseInvoiceTableText(extractedText, logContext)
                    End If
                ' Image items are rendered back into pipe-separated text so the result carries
                ' readable text. If OCR produced nothing and a caption exists, the caption is
                ' parsed instead and replaces the empty item list.
                Case ".jpg", ".jpeg", ".png", ".bmp", ".webp"
                    extractedStructuredItems = ExtractItemsFromImages(New List(Of String) From {filePath}, logContext, imageFailureReason)
                    If extractedStructuredItems IsNot Nothing AndAlso extractedStructuredItems.Count > 0 Then
                        extractedText = BuildTextFromStructuredItems(extractedStructuredItems)
                    End If
                    If extractedText = "" AndAlso directCaptionText <> "" Then
                        extractedText = directCaptionText
                        extractedStructuredItems = ParseTextItemRows(extractedText, logContext)
                    End If
                ' Unknown extensions keep the caption text as the result but run no parser, so
                ' StructuredItems stays unset.
                Case Else
                    If directCaptionText <> "" Then
                        extractedText = directCaptionText
                    Else
                        result.UserMessage = UnsupportedMessage()
                        Return result
                    End If
            End Select
        Else
            ' No readable file but an image source means the picture never arrived locally, so
            ' this is reported as a download failure before any caption is considered.
            If IsImageSource(result.SourceType, payload.FileName, filePath) Then
                result.FailureReason = "download_failed"
                result.UserMessage = ImageFailureMessage(result.FailureReason)
                Return result
            End If

            If directCaptionText <> "" Then
                extractedText = directCaptionText
                extractedStructuredItems = ParseTextItemRows(extractedText, logContext)
            Else
                result.UserMessage = UnsupportedMessage()
                Return result
            End If
        End If

        ' Collapses repeated spaces and long blank runs. An empty string after this means there
        ' was nothing usable in any source.
        extractedText = NormalizeExtractedText(extractedText)

        If extractedText = "" Then
            If IsImageSource(result.SourceType, payload.FileName, filePath) Then
                ' For images the reason is ocr_failed or empty. ImageFailureMessage maps both of
                ' these, like any other unknown reason, to its generic image message.
                result.FailureReason = (If(imageFailureReason, "")).Trim()
                result.UserMessage = ImageFailureMessage(result.FailureReason)
            Else
                result.UserMessage = UnsupportedMessage()
            End If
            Return result
        End If

        result.Success = True
        result.ExtractedText = extractedText
        If extractedStructuredItems IsNot Nothing AndAlso extractedStructuredItems.Count > 0 Then
            result.StructuredItems = extractedStructuredItems
        End If
        Return result
    End Function

    Public Shared Function TryExtractItemsWithAi(text As String, logContext As SilaAiLogContext) As List(Of VelratoInvoiceExtractedItemLine)
        Dim inputText As String = (If(text, "")).Trim()
        If inputText = "" Then
            Return New List(Of VelratoInvoiceExtractedItemLine)()
        End If
        Return New List(Of VelratoInvoiceExtractedItemLine)()
    End Function

    Private Shared Function ParseAiJson(response As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoInvoiceExtractedItemLine)
        Dim items As New List(Of VelratoInvoiceExtractedItemLine)()
        Dim json As String = (If(response, "")).Trim()
        If json = "" OrElse json.StartsWith("ERR:", StringComparison.OrdinalIgnoreCase) Then
            Return items
        End If

        Dim firstBracket As Integer = json.IndexOf("["c)
        Dim lastBracket As Integer = json.LastIndexOf("]"c)
        If firstBracket >= 0 AndAlso lastBracket > firstBracket Then
            json = json.Substring(firstBracket, lastBracket - firstBracket + 1)
        End If

        Dim root As JArray = Nothing
        Try
            root = JArray.Parse(json)
        Catch
            Return items
        End Try

        For Each token As JToken In root
            Dim item As New VelratoInvoiceExtractedItemLine()
            item.ItemText = CleanItemText(CStr(If(token("item_text"), "")))
            item.ItemCode = CleanItemText(CStr(If(token("item_code"), If(token("code"), ""))))
            item.Description = CleanNote(CStr(If(token("description"), "")))
            If item.ItemText = "" AndAlso item.Description <> "" Then item.ItemText = item.Description
            If item.ItemText = "" OrElse IsSummaryLine(item.ItemText) OrElse IsSummaryLine(item.Description) Then Continue For

            item.Quantity = ReadDecimal(token("quantity"), 1D)
            Dim unitPriceToken As JToken = If(token("unit_price"), token("price"))
            Dim totalToken As JToken = token("total")
            If unitPriceToken IsNot Nothing AndAlso unitPriceToken.Type <> JTokenType.Null Then
                item.Price = Decimal.Round(ReadDecimal(unitPriceToken, 0D), 3)
            End If
            If totalToken IsNot Nothing AndAlso totalToken.Type <> JTokenType.Null Then
                item.Total = Decimal.Round(ReadDecimal(totalToken, 0D), 3)
            End If

            If Not item.Price.HasValue AndAlso item.Total.HasValue AndAlso item.Quantity > 0D Then
                item.Price = Decimal.Round(item.Total.Value / item.Quantity, 3)
            End If

            item.Note = CleanNote(JoinText(CStr(If(token("note"), "")), item.Description))
            item.SourceLine = CStr(If(token("source_line"), item.ItemText))
            item.Confidence = ReadDecimal(token("confidence"), 0D)
            ApplyInvoiceRowColumnInference(item, logContext)
            items.Add(item)
        Next

        Return items
    End Function

    ''' <summary>
    ''' Works as a small state machine. Nothing is collected until a header line is seen, and each
    ''' later header discards pending lines and starts over. Non-header lines accumulate into a row
    ''' group until the group looks complete. The first summary or footer line after a header
    ''' flushes the group and stops the scan. With no header at all, the result is an empty list.
    ''' </summary>
    Private Shared Function ParseInvoiceTableText(text As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoInvoiceExtractedItemLine)
        Dim items As New List(Of VelratoInvoiceExtractedItemLine)()
        Dim normalized As String = NormalizeExtractedText(text)
        If normalized = "" Then Return items

        Dim rowLines As New List(Of String)()
        Dim inItemsTable As Boolean = False
        For Each rawLine As String In Regex.Split(normalized, "\r?\n+")
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" Then Continue For

            If IsInvoiceTableHeader(line) Then
                inItemsTable = True
                rowLines.Clear()
                Continue For
            End If
            If Not inItemsTable Then Continue For

            ' Exit For ends parsing at the first summary or footer inside the table, so any rows
            ' or second table below it are ignored.
            If IsSummaryLine(line) OrElse IsInvoiceFooterLine(line) Then
                If rowLines.Count > 0 Then
                    Dim summaryStartItem As VelratoInvoiceExtractedItemLine = ParseInvoiceTableRowGroup(rowLines, logContext)
                    If summaryStartItem IsNot Nothing Then items.Add(summaryStartItem)
                    rowLines.Clear()
                End If
                Exit For
            End If
            If IsIgnorableInvoiceTableLine(line) Then Continue For

            rowLines.Add(line)
            ' AndAlso binds tighter than OrElse. A group therefore closes when it already has two
            ' or more lines and the current line carries two decimal amounts, or when the current
            ' line alone looks like a finished row. For example, "1 Cable 5.00 10.00" closes at
            ' once through its leading number and two amounts.
            If rowLines.Count > 1 AndAlso ExtractInvoiceMoneyNumbers(line).Count >= 2 OrElse LooksLikeCompletedInvoiceRowLine(line) Then
                Dim item As VelratoInvoiceExtractedItemLine = ParseInvoiceTableRowGroup(rowLines, logContext)
                If item IsNot Nothing Then items.Add(item)
                rowLines.Clear()
            End If
        Next

        ' Text that ends without a summary line still emits its last pending group.
        If rowLines.Count > 0 Then
            Dim lastItem As VelratoInvoiceExtractedItemLine = ParseInvoiceTableRowGroup(rowLines, logContext)
            If lastItem IsNot Nothing Then items.Add(lastItem)
        End If

        Return items
    End Function

    ''' <summary>
    ''' Joins the group's lines with spaces into one source line and tries three strategies in
    ''' order: the loose column parse, the fixed trailing-amount layout, and generic inference over
    ''' decimal amounts. The item name comes from the column parse if it found one, otherwise from
    ''' ExtractInvoiceTableItemName. Returns Nothing for an empty group, a summary or header line,
    ''' or an empty name. Confidence is fixed at 0.78.
    ''' </summary>
    Private Shared Function ParseInvoiceTableRowGroup(lines As IEnumerable(Of String), Optional logContext As SilaAiLogContext = Nothing) As VelratoInvoiceExtractedItemLine
        If lines Is Nothing Then Return Nothing

        Dim rowLines As New List(Of String)()
        For Each line As String In lines
            Dim cleanLine As String = (If(line, "")).Trim()
            If cleanLine <> "" Then rowLines.Add(cleanLine)
        Next
        If rowLines.Count = 0 Then Return Nothing

        Dim sourceLine As String = String.Join(" ", rowLines.ToArray())
        If IsSummaryLine(sourceLine) OrElse IsInvoiceTableHeader(sourceLine) Then Return Nothing

        Dim itemText As String = ""
        Dim itemCode As String = ""
        ' Only numbers with two or three decimals after a period are collected. Bare integers such
        ' as a quantity of 2 are invisible to TryInferQuantityPriceTotal.
        Dim moneyNumbers As List(Of Decimal) = ExtractInvoiceMoneyNumbers(sourceLine)
        Dim quantity As Decimal = 1D
        Dim price As Decimal = 0D
        Dim total As Decimal = 0D
        Dim hasColumnRecoveredValues As Boolean = TryParseLooseInvoiceRowColumns(sourceLine, itemText, itemCode, quantity, price, total, logContext)
        ' The loose parse has already reset quantity, price and total to 1, 0 and 0, so this
        ' second strategy starts from defaults. It does not touch itemCode.
        If Not hasColumnRecoveredValues Then hasColumnRecoveredValues = TryParseTrailingItemAmountRow(sourceLine, itemText, quantity, price, total)

        If Not hasColumnRecoveredValues Then
            hasColumnRecoveredValues = TryInferQuantityPriceTotal(moneyNumbers, quantity, price, total)
        End If

        ' The column parse strips codes and amounts from the whole joined line. The line-by-line
        ' picker is used only when that left no name.
        Dim preferredItemText As String = If(itemText <> "", itemText, ExtractInvoiceTableItemName(rowLines))
        itemText = CleanInferredItemText(preferredItemText, itemCode, quantity, logContext)
        If itemText = "" OrElse IsSummaryLine(itemText) OrElse IsInvoiceFooterLine(itemText) Then
            Return Nothing
        End If

        ' The note is made from group lines whose text differs from the chosen name, such as a
        ' description on its own line.
        Dim note As String = ExtractInvoiceTableNote(rowLines, itemText)
        Dim item As New VelratoInvoiceExtractedItemLine() With {
            .ItemText = itemText,
            .ItemCode = itemCode,
            .Description = note,
            .Quantity = If(quantity <= 0D, 1D, Decimal.Round(quantity, 3)),
            .Note = note,
            .SourceLine = sourceLine,
            .Confidence = 0.78D
        }

        ' Price and total are copied only when a strategy succeeded and the value is positive;
        ' otherwise they stay unset. A missing price is then derived, for example total 30 over
        ' quantity 4 gives 7.5.
        If hasColumnRecoveredValues AndAlso price > 0D Then item.Price = Decimal.Round(price, 3)
        If hasColumnRecoveredValues AndAlso total > 0D Then item.Total = Decimal.Round(total, 3)
        If Not item.Price.HasValue Then
            If item.Total.HasValue AndAlso item.Quantity > 0D Then
                item.Price = Decimal.Round(item.Total.Value / item.Quantity, 3)
            End If
        End If

        ' A final pass re-reads SourceLine and may replace the name, code, quantity, price or
        ' total chosen above.
        ApplyInvoiceRowColumnInference(item, logContext)
        Return item
    End Function

    ''' <summary>
    ''' The ByRef outputs are reset first, so on failure the caller sees name "", code "", quantity
    ''' 1 and zero amounts. Steps: split amounts glued to letters, tokenize numbers, find a 5+ digit
    ''' code with its quantity, otherwise take a small whole number as quantity, collect amounts,
    ''' pick price and total, then strip the line down to a name. Returns True only when a name
    ''' remains and at least one of quantity, price or total was recovered.
    ''' </summary>
    Private Shared Function TryParseLooseInvoiceRowColumns(sourceLine As String, ByRef itemText As String, ByRef itemCode As String, ByRef quantity As Decimal, ByRef price As Decimal, ByRef total As Decimal, logContext As SilaAiLogContext) As Boolean
        itemText = ""
        itemCode = ""
        quantity = 1D
        price = 0D
        total = 0D

        ' Splits amounts glued to words, so "Cable12.50" becomes "Cable 12.50" and the number
        ' tokenizer can see it.
        Dim normalizedLine As String = NormalizeInvoiceColumnSpacing(sourceLine)
        If normalizedLine = "" Then Return False

        Dim numberTokens As List(Of InvoiceRowNumberToken) = ExtractInvoiceRowNumberTokens(normalizedLine)
        Dim hasQuantity As Boolean = False

        ' First layout: a code of five or more digits followed by a quantity at the very end. For
        ' example, "Mouse 12.00 24.00 123456 2" gives code 123456 and quantity 2.
        Dim qtyPriceMatch As Match = Regex.Match(normalizedLine, "(?<![A-Za-z0-9])(?<code>\d{5,})(?:\s+(?<qty>\d{1,4}(?:[\.,]\d+)?))\s*$")
        If qtyPriceMatch.Success Then
            itemCode = qtyPriceMatch.Groups("code").Value
            Dim parsedQuantity As Decimal
            If TryParseDecimal(qtyPriceMatch.Groups("qty").Value, parsedQuantity) AndAlso parsedQuantity > 0D Then
                quantity = Decimal.Round(parsedQuantity, 3)
                hasQuantity = True
            End If
        Else
            ' Second layout: code and quantity followed by an amount. For example, "Mouse 123456 2
            ' 12.00 24.00" gives code 123456 and quantity 2.
            Dim itemCodeMatch As Match = Regex.Match(normalizedLine, "(?<![A-Za-z0-9])(?<code>\d{5,})\s+(?<qty>\d{1,4}(?:[\.,]\d+)?)(?=\s+\d[\d,]*(?:[\.,]\d{2,3}))")
            If itemCodeMatch.Success Then
                itemCode = itemCodeMatch.Groups("code").Value
                Dim parsedCodeQuantity As Decimal
                If TryParseDecimal(itemCodeMatch.Groups("qty").Value, parsedCodeQuantity) AndAlso parsedCodeQuantity > 0D Then
                    quantity = Decimal.Round(parsedCodeQuantity, 3)
                    hasQuantity = True
                End If
            End If
        End If

        ' Without a code, the rightmost whole number from 1 to 1000 becomes the quantity. Amounts
        ' with decimals and long codes cannot qualify because IsSmallInteger excludes them.
        If Not hasQuantity Then
            For index As Integer = numberTokens.Count - 1 To 0 Step -1
                Dim token As InvoiceRowNumberToken = numberTokens(index)
                If token.IsSmallInteger AndAlso Not token.IsMoney AndAlso token.Value > 0D AndAlso token.Value <= 1000D Then
                    quantity = Decimal.Round(token.Value, 3)
                    hasQuantity = True
                    Exit For
                End If
            Next
        End If

        ' Amounts are deduplicated within 0.001 for the price and total search. moneyTokens keeps
        ' every occurrence because it is used later to strip their text from the name.
        Dim moneyCandidates As New List(Of Decimal)()
        Dim moneyTokens As New List(Of InvoiceRowNumberToken)()
        For Each token As InvoiceRowNumberToken In numberTokens
            If token.Value > 0D AndAlso token.IsMoney Then
                Dim value As Decimal = Decimal.Round(token.Value, 3)
                If Not moneyCandidates.Any(Function(existing As Decimal) Math.Abs(existing - value) < 0.001D) Then
                    moneyCandidates.Add(value)
                End If
                moneyTokens.Add(token)
            End If
        Next

        ' With three or more numbers but fewer than two decimal amounts, plain integers may be
        ' amounts. IsLikelyPlainInvoiceAmountToken screens out the item code, a small leading
        ' serial, long numbers and values up to 20.
        If numberTokens.Count >= 3 AndAlso moneyCandidates.Count < 2 Then
            For index As Integer = 0 To numberTokens.Count - 1
                Dim token As InvoiceRowNumberToken = numberTokens(index)
                If token.Value > 0D AndAlso Not token.IsMoney AndAlso IsLikelyPlainInvoiceAmountToken(numberTokens, index, itemCode) Then
                    Dim value As Decimal = Decimal.Round(token.Value, 3)
                    If Not moneyCandidates.Any(Function(existing As Decimal) Math.Abs(existing - value) < 0.001D) Then
                        moneyCandidates.Add(value)
                    End If
                    moneyTokens.Add(token)
                End If
            Next
        End If

        Dim hasPrice As Boolean = False
        Dim hasTotal As Boolean = False
        ' If a pair fits quantity × price ≈ total, it wins. Otherwise, with two or more amounts,
        ' the largest becomes the total and price = total / quantity; for example [10.00, 45.00]
        ' with quantity 2 gives total 45 and price 22.5. A single amount is taken as the price,
        ' and total = price × quantity.
        If moneyCandidates.Count > 0 Then
            Dim qtyForAmounts As Decimal = If(quantity <= 0D, 1D, quantity)
            Dim pickedPrice As Decimal = 0D
            Dim pickedTotal As Decimal = 0D
            If TryPickMatchingPriceAndTotal(moneyCandidates, qtyForAmounts, pickedPrice, pickedTotal) Then
                price = Decimal.Round(pickedPrice, 3)
                total = Decimal.Round(pickedTotal, 3)
                hasPrice = price > 0D
                hasTotal = total > 0D
            ElseIf moneyCandidates.Count >= 2 Then
                total = moneyCandidates.Max()
                If qtyForAmounts > 0D Then
                    price = Decimal.Round(total / qtyForAmounts, 3)
                Else
                    price = moneyCandidates(0)
                End If
                hasPrice = price > 0D
                hasTotal = total > 0D
            Else
                price = moneyCandidates(0)
                total = Decimal.Round(price * If(quantity <= 0D, 1D, quantity), 3)
                hasPrice = price > 0D
                hasTotal = total > 0D
            End If
        End If

        ' The name is whatever remains after removing the code, quantity, amounts, unit words and
        ' serial numbers; it is then cleaned of any code left at the edges.
        Dim rawItemText As String = ExtractItemTextFromLooseRow(normalizedLine, itemCode, moneyTokens)
        itemText = CleanInferredItemText(rawItemText, itemCode, quantity, logContext)

        Return itemText <> "" AndAlso (hasQuantity OrElse hasPrice OrElse hasTotal)
    End Function

    ''' <summary>
    ''' Decides whether a whole number without decimals should count as money. Money-style tokens
    ''' simply return True. A token is rejected when it equals the item code, when it is the first
    ''' token and a small integer up to 200 (a serial or quantity), when it has five or more digits,
    ''' or when its value is 20 or less.
    ''' </summary>
    Private Shared Function IsLikelyPlainInvoiceAmountToken(tokens As List(Of InvoiceRowNumberToken), index As Integer, itemCode As String) As Boolean
        If tokens Is Nothing OrElse index < 0 OrElse index >= tokens.Count Then Return False

        Dim token As InvoiceRowNumberToken = tokens(index)
        If token Is Nothing Then Return False
        If token.Value <= 0D OrElse token.IsMoney Then Return token.IsMoney

        Dim digits As String = Regex.Replace(If(token.Text, ""), "\D", "")
        If digits = "" Then Return False
        If itemCode <> "" AndAlso String.Equals(digits, itemCode, StringComparison.OrdinalIgnoreCase) Then Return False
        If index = 0 AndAlso token.IsSmallInteger AndAlso token.Value <= 200D Then Return False
        If digits.Length >= 5 Then Return False
        If token.Value <= 20D Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Tries every ordered pair of amounts, including an amount paired with itself, which covers
    ''' quantity 1 where price equals total. A pair fits when |quantity × price − total| is within
    ''' max(0.01, 1.5% of total). A pair whose total sits before its price in the list scores 0.05
    ''' worse. On equal scores the larger total wins, so quantity 1 with [12.50, 25.00] picks 25.00
    ''' for both price and total.
    ''' </summary>
    Private Shared Function TryPickMatchingPriceAndTotal(values As List(Of Decimal), quantity As Decimal, ByRef price As Decimal, ByRef total As Decimal) As Boolean
        price = 0D
        total = 0D
        If values Is Nothing OrElse values.Count = 0 OrElse quantity <= 0D Then Return False

        Dim bestScore As Decimal = Decimal.MaxValue
        Dim found As Boolean = False
        For priceIndex As Integer = 0 To values.Count - 1
            For totalIndex As Integer = 0 To values.Count - 1
                Dim candidatePrice As Decimal = values(priceIndex)
                Dim candidateTotal As Decimal = values(totalIndex)
                If candidatePrice <= 0D OrElse candidateTotal <= 0D Then Continue For

                Dim mismatch As Decimal = Math.Abs(Decimal.Round(quantity * candidatePrice, 3) - candidateTotal)
                Dim tolerance As Decimal = Math.Max(0.01D, Math.Abs(candidateTotal) * 0.015D)
                If mismatch <= tolerance Then
                    Dim orderPenalty As Decimal = If(totalIndex >= priceIndex, 0D, 0.05D)
                    Dim score As Decimal = mismatch + orderPenalty
                    If score < bestScore OrElse (score = bestScore AndAlso candidateTotal > total) Then
                        bestScore = score
                        price = candidatePrice
                        total = candidateTotal
                        found = True
                    End If
                End If
            Next
        Next
        Return found
    End Function

    ''' <summary>
    ''' Strips decimal amounts, the code (with its following quantity), plain-integer amount tokens,
    ''' English unit words and Arabic unit text. It then drops a leading serial of one to three
    ''' digits, and also a trailing one-to-three-digit quantity, but only when there is no code,
    ''' since the code removal already took that quantity. For example, "1 Mouse pcs 123456 2 12.00
    ''' 24.00" becomes "Mouse".
    ''' </summary>
    Private Shared Function ExtractItemTextFromLooseRow(value As String, itemCode As String, Optional amountTokens As List(Of InvoiceRowNumberToken) = Nothing) As String
        Dim normalized As String = NormalizeInvoiceColumnSpacing(value)
        If normalized = "" Then Return ""

        normalized = Regex.Replace(normalized, "(?<![A-Za-z0-9])\d{1,9}(?:,\d{3})*(?:[\.,]\d{2,3})(?![A-Za-z0-9])", " ")

        If itemCode <> "" Then
            normalized = Regex.Replace(normalized, "(?<![A-Za-z0-9])" & Regex.Escape(itemCode) & "\s+\d{1,4}(?:[\.,]\d+)?(?![A-Za-z0-9])", " ")
            normalized = Regex.Replace(normalized, "(?<![A-Za-z0-9])" & Regex.Escape(itemCode) & "(?![A-Za-z0-9])", " ")
        End If
        If amountTokens IsNot Nothing Then
            For Each amountToken As InvoiceRowNumberToken In amountTokens
                ' Decimal amounts were already removed by the regex above, so only plain integers
                ' accepted as amounts need removing here, matched as standalone words by their
                ' original text.
                If amountToken Is Nothing OrElse amountToken.IsMoney Then Continue For
                normalized = Regex.Replace(normalized, "(?<![A-Za-z0-9])" & Regex.Escape(amountToken.Text) & "(?![A-Za-z0-9])", " ")
            Next
        End If

        normalized = Regex.Replace(normalized, "\b(?:pcs?|piece|unit)\b", " ", RegexOptions.IgnoreCase)
        normalized = RemoveArabicUnitQuantityText(normalized)

        normalized = Regex.Replace(normalized, "\s+", " ").Trim()
        normalized = Regex.Replace(normalized, "^\d{1,3}\s+", " ")
        If itemCode = "" Then
            normalized = Regex.Replace(normalized, "\s+\d{1,3}\s*$", " ")
        End If
        normalized = Regex.Replace(normalized, "\s+", " ").Trim()

        Return CleanItemText(normalized)
    End Function

    ''' <summary>
    ''' Inserts a space wherever a decimal amount touches a Latin or Arabic letter on either side,
    ''' then collapses whitespace. For example, "12.50Cable" becomes "12.50 Cable".
    ''' </summary>
    Private Shared Function NormalizeInvoiceColumnSpacing(value As String) As String
        Dim normalized As String = (If(value, "")).Trim()
        normalized = Regex.Replace(normalized, "(\d[\d,]*\.\d{2,3})(?=[A-Za-z\p{IsArabic}])", "$1 ")
        normalized = Regex.Replace(normalized, "([A-Za-z\p{IsArabic}])(?=\d[\d,]*\.\d{2,3})", "$1 ")
        Return Regex.Replace(normalized, "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Finds every standalone number of up to 12 digits, with optional thousands groups and up to
    ''' three decimals, that does not touch letters or digits. IsMoney is set when it ends in a
    ''' separator plus two or three digits, so "1,500" is money-like and parses to 1500.
    ''' IsSmallInteger is set only for non-money whole values from 1 to 1000.
    ''' </summary>
    Private Shared Function ExtractInvoiceRowNumberTokens(value As String) As List(Of InvoiceRowNumberToken)
        Dim result As New List(Of InvoiceRowNumberToken)()
        Dim line As String = If(value, "")
        For Each match As Match In Regex.Matches(line, "(?<![A-Za-z0-9])\d{1,12}(?:,\d{3})*(?:[\.,]\d{1,3})?(?![A-Za-z0-9])")
            Dim parsed As Decimal
            If TryParseDecimal(match.Value, parsed) Then
                Dim moneyLike As Boolean = Regex.IsMatch(match.Value.Trim(), "[\.,]\d{2,3}$")
                Dim smallInteger As Boolean = Not moneyLike AndAlso parsed > 0D AndAlso parsed <= 1000D AndAlso Math.Abs(parsed - Decimal.Round(parsed, 0)) < 0.001D
                result.Add(New InvoiceRowNumberToken() With {
                    .Text = match.Value.Trim(),
                    .Value = Decimal.Round(parsed, 3),
                    .IsMoney = moneyLike,
                    .IsSmallInteger = smallInteger
                })
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Collapses whitespace, then removes the given code when it sits at the end (optionally
    ''' followed by a quantity) or at the start followed by a quantity. It also removes any trailing
    ''' run of five or more digits with an optional short number after it, so codes do not leak into
    ''' item names.
    ''' </summary>
    Private Shared Function CleanInferredItemText(value As String, itemCode As String, quantity As Decimal, logContext As SilaAiLogContext) As String
        Dim result As String = CleanItemText(value)
        If result = "" Then Return ""

        If itemCode <> "" Then
            result = Regex.Replace(result, "\s+" & Regex.Escape(itemCode) & "\s+\d{1,4}(?:[\.,]\d+)?\s*$", " ", RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "\s+" & Regex.Escape(itemCode) & "\s*$", " ", RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "^\s*" & Regex.Escape(itemCode) & "\s+\d{1,4}(?:[\.,]\d+)?\s*", " ", RegexOptions.IgnoreCase)
        End If

        result = Regex.Replace(result, "\s+\d{5,}\s+\d{1,4}(?:[\.,]\d+)?\s*$", " ")
        result = Regex.Replace(result, "\s+\d{5,}\s*$", " ")
        result = Regex.Replace(result, "\s+", " ").Trim()
        Return result
    End Function

    ''' <summary>
    ''' Re-parses SourceLine (or the name when there is no source line) and merges the result into
    ''' the line. If the loose parse fails, it only cleans the name and applies quantity syntax.
    ''' Otherwise it keeps the existing name cleaned of the inferred code, unless that name still
    ''' holds explicit quantity syntax, in which case the column-derived name is used.
    ''' </summary>
    Private Shared Sub ApplyInvoiceRowColumnInference(line As VelratoInvoiceExtractedItemLine, logContext As SilaAiLogContext)
        If line Is Nothing Then Return

        Dim currentItemText As String = CleanItemText(line.ItemText)
        Dim sourceLine As String = (If(line.SourceLine, "")).Trim()
        If sourceLine = "" Then sourceLine = currentItemText

        Dim inferredItemText As String = ""
        Dim inferredCode As String = ""
        Dim inferredQuantity As Decimal = 1D
        Dim inferredPrice As Decimal = 0D
        Dim inferredTotal As Decimal = 0D
        If Not TryParseLooseInvoiceRowColumns(sourceLine, inferredItemText, inferredCode, inferredQuantity, inferredPrice, inferredTotal, logContext) Then
            line.ItemText = CleanInferredItemText(currentItemText, line.ItemCode, line.Quantity, logContext)
            ApplyQuantitySyntaxCleanup(line, logContext)
            Return
        End If

        Dim rowItemText As String = CleanInferredItemText(currentItemText, inferredCode, inferredQuantity, logContext)
        If rowItemText <> "" AndAlso Not HasExplicitQuantitySyntax(rowItemText) Then
            line.ItemText = rowItemText
        ElseIf inferredItemText <> "" Then
            line.ItemText = inferredItemText
        Else
            line.ItemText = rowItemText
        End If
        ' An inferred code fills an empty ItemCode but never replaces one that is already set.
        If inferredCode <> "" AndAlso String.IsNullOrWhiteSpace(line.ItemCode) Then
            line.ItemCode = inferredCode
        End If
        ' The parse defaults quantity to 1, so a successful parse normally overwrites the line's
        ' quantity here.
        If inferredQuantity > 0D Then line.Quantity = Decimal.Round(inferredQuantity, 3)

        ' Checked after the quantity was replaced, so the mismatch test uses the inferred quantity
        ' against the existing price and total.
        Dim amountsMismatch As Boolean = HasInvoiceLineAmountMismatch(line)
        If inferredPrice > 0D AndAlso ShouldApplyInferredPrice(line, inferredPrice, amountsMismatch) Then
            line.Price = Decimal.Round(inferredPrice, 3)
        End If
        ' The inferred total replaces the existing one only when that one is missing, zero or
        ' negative, or inconsistent with quantity × price.
        If inferredTotal > 0D AndAlso (Not line.Total.HasValue OrElse line.Total.Value <= 0D OrElse amountsMismatch) Then
            line.Total = Decimal.Round(inferredTotal, 3)
        End If
        If Not line.Price.HasValue AndAlso line.Total.HasValue AndAlso line.Quantity > 0D Then
            line.Price = Decimal.Round(line.Total.Value / line.Quantity, 3)
        End If
        ApplyQuantitySyntaxCleanup(line, logContext)
    End Sub

    ''' <summary>
    ''' True only when quantity, price and total are all present and positive and quantity × price
    ''' falls outside the FitsInvoiceAmounts tolerance.
    ''' </summary>
    Private Shared Function HasInvoiceLineAmountMismatch(line As VelratoInvoiceExtractedItemLine) As Boolean
        If line Is Nothing OrElse Not line.Price.HasValue OrElse Not line.Total.HasValue Then Return False
        If line.Quantity <= 0D OrElse line.Price.Value <= 0D OrElse line.Total.Value <= 0D Then Return False

        Return Not FitsInvoiceAmounts(line.Quantity, line.Price.Value, line.Total.Value)
    End Function

    ''' <summary>
    ''' The inferred price is taken when no positive price exists or the amounts disagree. It is
    ''' also taken when the existing price is 20 or less, the inferred one is at least 50 and more
    ''' than ten times larger. For example, existing 2 and inferred 150 is replaced, while existing
    ''' 15 and inferred 120 is kept because 120 is not above 150.
    ''' </summary>
    Private Shared Function ShouldApplyInferredPrice(line As VelratoInvoiceExtractedItemLine, inferredPrice As Decimal, amountMismatch As Boolean) As Boolean
        If line Is Nothing OrElse inferredPrice <= 0D Then Return False
        If Not line.Price.HasValue OrElse line.Price.Value <= 0D Then Return True
        If amountMismatch Then Return True

        If line.Price.Value <= 20D AndAlso inferredPrice >= 50D AndAlso inferredPrice > line.Price.Value * 10D Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Checks ItemText first and then SourceLine. The first one that shows explicit quantity syntax
    ''' and parses to a name replaces the name and quantity. Its price is used only when the line
    ''' has no positive price, and a missing price is then derived from the total. Processing stops
    ''' after the first source that applies.
    ''' </summary>
    Private Shared Sub ApplyQuantitySyntaxCleanup(line As VelratoInvoiceExtractedItemLine, logContext As SilaAiLogContext)
        If line Is Nothing Then Return

        Dim quantitySources As New List(Of String)()
        If Not String.IsNullOrWhiteSpace(line.ItemText) Then quantitySources.Add(line.ItemText)
        If Not String.IsNullOrWhiteSpace(line.SourceLine) Then quantitySources.Add(line.SourceLine)

        For Each source As String In quantitySources
            If Not HasExplicitQuantitySyntax(source) Then Continue For

            Dim parsed As VelratoInvoiceExtractedItemLine = ParseFlexibleQuantityLine(source, logContext)
            If parsed Is Nothing OrElse String.IsNullOrWhiteSpace(parsed.ItemText) Then Continue For

            Dim previousItemText As String = line.ItemText
            line.ItemText = parsed.ItemText
            If parsed.Quantity > 0D Then line.Quantity = Decimal.Round(parsed.Quantity, 3)
            If Not line.Price.HasValue OrElse line.Price.Value <= 0D Then
                If parsed.Price.HasValue Then line.Price = Decimal.Round(parsed.Price.Value, 3)
            End If
            If Not line.Price.HasValue AndAlso line.Total.HasValue AndAlso line.Quantity > 0D Then
                line.Price = Decimal.Round(line.Total.Value / line.Quantity, 3)
            End If

            Return
        Next
    End Sub

    ''' <summary>
    ''' Recognizes three shapes after converting digits to Western: a quantity or unit keyword
    ''' followed by a value ("qty 3"), a value plus operator at the start ("3 x Mouse"), or an
    ''' operator plus value at the end ("Mouse x 3", "Mouse / 3"). Values may be digits or the
    ''' number words from QuantityValuePattern.
    ''' </summary>
    Private Shared Function HasExplicitQuantitySyntax(value As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, "")).Trim()
        If normalized = "" Then Return False

        Dim qtyPattern As String = QuantityValuePattern()
        If Regex.IsMatch(normalized, "(?:^|\s)(?:عدد|كمية|كميه|الكمية|الكميه|حبة|حبات|قطعة|قطع|pcs|pc|qty|quantity|q)\s*" & qtyPattern & "(?=\s|$)", RegexOptions.IgnoreCase) Then
            Return True
        End If
        If Regex.IsMatch(normalized, "^(?:" & qtyPattern & ")\s*[\*xX×]\s+\S", RegexOptions.IgnoreCase) Then
            Return True
        End If
        If Regex.IsMatch(normalized, "\s+[\*xX×/]\s*(?:" & qtyPattern & ")\s*$", RegexOptions.IgnoreCase) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Matches a fixed layout: quantity, two skipped amounts, price, total, then the item name
    ''' starting right after the total with no space between. For example, "3 0.00 0.00 5.00
    ''' 15.00Cable" gives quantity 3, price 5, total 15 and item "Cable". A summary-looking name
    ''' rejects the match.
    ''' </summary>
    Private Shared Function TryParseTrailingItemAmountRow(sourceLine As String, ByRef itemText As String, ByRef quantity As Decimal, ByRef price As Decimal, ByRef total As Decimal) As Boolean
        itemText = ""
        Dim line As String = (If(sourceLine, "")).Trim()
        If line = "" Then Return False

        Dim match As Match = Regex.Match(line, "(?<qty>\d+(?:[\.,]\d+)?)\s+\d[\d,]*\.\d{2,3}\s+\d[\d,]*\.\d{2,3}\s+(?<price>\d[\d,]*\.\d{2,3})\s+(?<total>\d[\d,]*\.\d{2,3})(?<item>\S.*)$", RegexOptions.IgnoreCase)
        If Not match.Success Then Return False

        Dim parsedQuantity As Decimal
        Dim parsedPrice As Decimal
        Dim parsedTotal As Decimal
        If Not TryParseDecimal(match.Groups("qty").Value, parsedQuantity) Then Return False
        If Not TryParseDecimal(match.Groups("price").Value, parsedPrice) Then Return False
        If Not TryParseDecimal(match.Groups("total").Value, parsedTotal) Then Return False

        Dim parsedItemText As String = CleanItemText(match.Groups("item").Value)
        If parsedItemText = "" OrElse IsSummaryLine(parsedItemText) Then Return False

        quantity = If(parsedQuantity <= 0D, 1D, Decimal.Round(parsedQuantity, 3))
        price = Decimal.Round(parsedPrice, 3)
        total = Decimal.Round(parsedTotal, 3)
        itemText = parsedItemText
        Return True
    End Function

    ''' <summary>
    ''' Collects standalone numbers with a period and two or three decimals, so "1,250.00" gives
    ''' 1250. A comma decimal such as "12,50" is not collected.
    ''' </summary>
    Private Shared Function ExtractInvoiceMoneyNumbers(value As String) As List(Of Decimal)
        Dim numbers As New List(Of Decimal)()
        Dim line As String = If(value, "")
        For Each match As Match In Regex.Matches(line, "(?<![A-Za-z0-9])\d{1,9}(?:,\d{3})*(?:\.\d{2,3})(?![A-Za-z0-9])")
            Dim parsed As Decimal
            If TryParseDecimal(match.Value, parsed) Then numbers.Add(Decimal.Round(parsed, 3))
        Next
        Return numbers
    End Function

    ''' <summary>
    ''' Works in order. First it tests the first three numbers as quantity, price, total, then the
    ''' same three reversed. Next it scores every ordered triple that fits: the mismatch, plus 0.5
    ''' for a non-integer quantity, plus 10 above 100 and a further 50 above 1000, plus 0.02 per
    ''' position the quantity sits away from index 1. For example, [5.00, 3.00, 100.00, 15.00] picks
    ''' quantity 3, price 5, total 15 with score 0.
    ''' </summary>
    Private Shared Function TryInferQuantityPriceTotal(numbers As List(Of Decimal), ByRef quantity As Decimal, ByRef price As Decimal, ByRef total As Decimal) As Boolean
        If numbers Is Nothing OrElse numbers.Count = 0 Then Return False

        If numbers.Count >= 3 Then
            If FitsInvoiceAmounts(numbers(0), numbers(1), numbers(2)) Then
                quantity = numbers(0)
                price = numbers(1)
                total = numbers(2)
                Return True
            End If
            If FitsInvoiceAmounts(numbers(2), numbers(1), numbers(0)) Then
                quantity = numbers(2)
                price = numbers(1)
                total = numbers(0)
                Return True
            End If

            Dim bestScore As Decimal = Decimal.MaxValue
            Dim foundMatch As Boolean = False
            For qtyIndex As Integer = 0 To numbers.Count - 1
                For priceIndex As Integer = 0 To numbers.Count - 1
                    If priceIndex = qtyIndex Then Continue For
                    For totalIndex As Integer = 0 To numbers.Count - 1
                        If totalIndex = qtyIndex OrElse totalIndex = priceIndex Then Continue For

                        Dim candidateQuantity As Decimal = numbers(qtyIndex)
                        Dim candidatePrice As Decimal = numbers(priceIndex)
                        Dim candidateTotal As Decimal = numbers(totalIndex)
                        If candidateQuantity <= 0D OrElse candidatePrice <= 0D OrElse candidateTotal <= 0D Then Continue For

                        Dim mismatch As Decimal = Math.Abs(candidateQuantity * candidatePrice - candidateTotal)
                        Dim tolerance As Decimal = Math.Max(0.01D, Math.Abs(candidateTotal) * 0.015D)
                        If mismatch <= tolerance Then
                            Dim intPenalty As Decimal = If(Math.Abs(candidateQuantity - Decimal.Round(candidateQuantity, 0)) < 0.001D, 0D, 0.5D)
                            If candidateQuantity > 100D Then intPenalty = intPenalty + 10D
                            If candidateQuantity > 1000D Then intPenalty = intPenalty + 50D
                            Dim orderPenalty As Decimal = Math.Abs(qtyIndex - 1) * 0.02D
                            Dim score As Decimal = mismatch + intPenalty + orderPenalty
                            If score < bestScore Then
                                bestScore = score
                                quantity = candidateQuantity
                                price = candidatePrice
                                total = candidateTotal
                                foundMatch = True
                            End If
                        End If
                    Next
                Next
            Next
            If foundMatch Then Return True
        End If

        ' Reached with fewer than three numbers, or when no triple fits. The first two numbers
        ' become quantity and price, with quantity 1 if the first is not positive, and the total
        ' is their product.
        If numbers.Count >= 2 AndAlso numbers(1) > 0D Then
            quantity = If(numbers(0) <= 0D, 1D, numbers(0))
            price = numbers(1)
            total = Decimal.Round(quantity * price, 3)
            Return True
        End If

        ' A lone positive amount is read as one unit whose price equals the total.
        If numbers(0) > 0D Then
            quantity = 1D
            price = numbers(0)
            total = numbers(0)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Uses a tolerance of max(0.01, 1.5% of total). For example, 3 × 33.33 = 99.99 against 100.00
    ''' differs by 0.01, well under 1.50, so it fits. Any non-positive input fails.
    ''' </summary>
    Private Shared Function FitsInvoiceAmounts(quantity As Decimal, price As Decimal, total As Decimal) As Boolean
        If quantity <= 0D OrElse price <= 0D OrElse total <= 0D Then Return False

        Dim mismatch As Decimal = Math.Abs(quantity * price - total)
        Dim tolerance As Decimal = Math.Max(0.01D, Math.Abs(total) * 0.015D)
        Return mismatch <= tolerance
    End Function

    ''' <summary>
    ''' Ranks name candidates from the group's lines after numbers are stripped. Strong names from
    ''' lines with no decimal amount come first, then any Latin text from such lines, then strong
    ''' names from lines with amounts, then any text with Latin letters, and last text without Latin
    ''' letters. The first non-empty tier is joined with spaces.
    ''' </summary>
    Private Shared Function ExtractInvoiceTableItemName(lines As IEnumerable(Of String)) As String
        Dim strongNameParts As New List(Of String)()
        Dim textOnlyParts As New List(Of String)()
        Dim moneyLineTextParts As New List(Of String)()
        Dim anyAlphaParts As New List(Of String)()
        Dim codeOnlyParts As New List(Of String)()

        For Each rawLine As String In lines
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" OrElse IsSummaryLine(line) OrElse IsInvoiceTableHeader(line) Then Continue For

            Dim textWithoutNumbers As String = StripInvoiceTableNumbers(line)
            If textWithoutNumbers = "" Then Continue For

            ' Only Latin letters are tested here, so Arabic-only text lands in the last tier.
            If Regex.IsMatch(textWithoutNumbers, "[A-Za-z]") Then
                anyAlphaParts.Add(textWithoutNumbers)
                If IsStrongInvoiceItemNameLine(textWithoutNumbers) Then moneyLineTextParts.Add(textWithoutNumbers)
                If ExtractInvoiceMoneyNumbers(line).Count = 0 Then
                    textOnlyParts.Add(textWithoutNumbers)
                    If IsStrongInvoiceItemNameLine(textWithoutNumbers) Then strongNameParts.Add(textWithoutNumbers)
                End If
            Else
                codeOnlyParts.Add(textWithoutNumbers)
            End If
        Next

        Dim itemName As String = ""
        If strongNameParts.Count > 0 Then
            itemName = String.Join(" ", strongNameParts.ToArray())
        ElseIf textOnlyParts.Count > 0 Then
            itemName = String.Join(" ", textOnlyParts.ToArray())
        ElseIf moneyLineTextParts.Count > 0 Then
            itemName = String.Join(" ", moneyLineTextParts.ToArray())
        ElseIf anyAlphaParts.Count > 0 Then
            itemName = String.Join(" ", anyAlphaParts.ToArray())
        ElseIf codeOnlyParts.Count > 0 Then
            itemName = String.Join(" ", codeOnlyParts.ToArray())
        End If

        Return CleanItemText(itemName)
    End Function

    ''' <summary>
    ''' Strong when the text starts with a Latin letter or digit followed by more name characters.
    ''' Otherwise it is strong when at least 45% of its non-space characters are Latin letters or
    ''' digits. For example, "(HP-200)" fails the first test but has 5 of 8, about 0.63, so it is
    ''' strong.
    ''' </summary>
    Private Shared Function IsStrongInvoiceItemNameLine(value As String) As Boolean
        Dim text As String = (If(value, "")).Trim()
        If text = "" Then Return False
        If Regex.IsMatch(text, "^[A-Za-z0-9][A-Za-z0-9\-/\.\+\s]+") Then Return True

        Dim lettersOrNumbers As Integer = Regex.Matches(text, "[A-Za-z0-9]").Count
        Dim nonSpace As Integer = Regex.Matches(text, "\S").Count
        Return nonSpace > 0 AndAlso lettersOrNumbers / nonSpace >= 0.45
    End Function

    ''' <summary>
    ''' Keeps each group line whose stripped text is neither equal to nor contained in the item
    ''' name, joined with spaces. CleanNote then turns commas and apostrophes into spaces.
    ''' </summary>
    Private Shared Function ExtractInvoiceTableNote(lines As IEnumerable(Of String), itemText As String) As String
        Dim parts As New List(Of String)()
        For Each rawLine As String In lines
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" OrElse IsSummaryLine(line) OrElse IsInvoiceTableHeader(line) Then Continue For

            Dim textWithoutNumbers As String = StripInvoiceTableNumbers(line)
            If textWithoutNumbers = "" Then Continue For
            If CleanItemText(textWithoutNumbers) = CleanItemText(itemText) Then Continue For
            If itemText <> "" AndAlso CleanItemText(itemText).Contains(CleanItemText(textWithoutNumbers)) Then Continue For
            parts.Add(textWithoutNumbers)
        Next

        Return CleanNote(String.Join(" ", parts.ToArray()))
    End Function

    ''' <summary>
    ''' A line that is only a code followed by a quantity returns "" so it cannot become a name.
    ''' Otherwise it removes period-decimal amounts, a trailing code with optional quantity, unit
    ''' words, and one-to-three-digit numbers at either end. Finally it trims spaces, pipes, dashes
    ''' and colons from the edges.
    ''' </summary>
    Private Shared Function StripInvoiceTableNumbers(value As String) As String
        Dim normalized As String = NormalizeInvoiceColumnSpacing(value)
        If Regex.IsMatch(normalized, "^\s*\d{5,}\s+\d{1,4}(?:[\.,]\d+)?\s*$") Then Return ""

        normalized = Regex.Replace(normalized, "(?<![A-Za-z0-9])\d{1,9}(?:,\d{3})*(?:\.\d{2,3})(?![A-Za-z0-9])", " ")
        normalized = Regex.Replace(normalized, "\s+\d{5,}\s+\d{1,4}(?:[\.,]\d+)?\s*$", " ")
        normalized = Regex.Replace(normalized, "\s+\d{5,}\s*$", " ")
        normalized = Regex.Replace(normalized, "\b(?:pcs?|piece|unit)\b", " ", RegexOptions.IgnoreCase)
        normalized = RemoveArabicUnitQuantityText(normalized)
        normalized = Regex.Replace(normalized, "\s+\d{1,3}\s*$", " ")
        normalized = Regex.Replace(normalized, "^\d{1,3}\s+", " ")
        normalized = Regex.Replace(normalized, "\s+", " ").Trim()
        Return normalized.Trim(" "c, "|"c, "-"c, ":"c)
    End Function

    ''' <summary>
    ''' Removes one fixed Arabic unit word, built from code points, along with its nearby quantity
    ''' in four placements. It can be followed by an optional "new" and a number with an optional
    ''' trailing dash, glued directly to Latin text, followed by a number, or preceded by a leading
    ''' number at the start of the line.
    ''' </summary>
    Private Shared Function RemoveArabicUnitQuantityText(value As String) As String
        Dim result As String = If(value, "")
        Dim unitWord As String = ArabicWord(&H642, &H637, &H639, &H629)
        result = Regex.Replace(result, "(^|\s)" & Regex.Escape(unitWord) & "\s*(?:new)?\s*\d{1,4}(?:[\.,]\d+)?-?(?=\s|$)", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(^|\s)" & Regex.Escape(unitWord) & "(?=[A-Za-z])", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "(^|\s)" & Regex.Escape(unitWord) & "\s+\d{1,4}(?:[\.,]\d+)?(?=\s|$)", " ")
        result = Regex.Replace(result, "^\d{1,4}\s+" & Regex.Escape(unitWord) & "\s+\d{1,4}(?:[\.,]\d+)?(?=\s|$)", " ")
        Return result
    End Function

    ''' <summary>
    ''' A line counts as a finished row when it has a Latin or Arabic letter and at least one
    ''' decimal amount, and either ends in a standalone one-to-three-digit number that is not part
    ''' of a decimal, or starts with such a number and has two or more amounts. For example, "Mouse
    ''' 12.50 25.00 2" qualifies and "Mouse 12.50 25.00" does not.
    ''' </summary>
    Private Shared Function LooksLikeCompletedInvoiceRowLine(value As String) As Boolean
        Dim line As String = (If(value, "")).Trim()
        If line = "" OrElse IsSummaryLine(line) OrElse IsInvoiceTableHeader(line) Then Return False
        If Not Regex.IsMatch(line, "[A-Za-z\p{IsArabic}]") Then Return False

        Dim moneyCount As Integer = ExtractInvoiceMoneyNumbers(line).Count
        If moneyCount = 0 Then Return False

        Return Regex.IsMatch(line, "(?<![\d.,])\d{1,3}\s*$") OrElse (Regex.IsMatch(line, "^\d{1,3}\s+") AndAlso moneyCount >= 2)
    End Function

    ''' <summary>
    ''' Uses plain substring tests on the lowercased line. A header needs an item word plus a
    ''' quantity or price word, or quantity, price and "total" together. Words that merely contain
    ''' these, such as "items" or "prices", also count.
    ''' </summary>
    Private Shared Function IsInvoiceTableHeader(value As String) As Boolean
        Dim line As String = (If(value, "")).Trim().ToLowerInvariant()
        If line = "" Then Return False

        Dim hasItem As Boolean = line.Contains("الصنف") OrElse line.Contains("item")
        Dim hasQuantity As Boolean = line.Contains("الكمية") OrElse line.Contains("qty") OrElse line.Contains("quantity")
        Dim hasPrice As Boolean = line.Contains("السعر") OrElse line.Contains("price")
        Return (hasItem AndAlso (hasQuantity OrElse hasPrice)) OrElse (hasQuantity AndAlso hasPrice AndAlso line.Contains("total"))
    End Function

    ''' <summary>
    ''' Blank lines and header lines are treated as ignorable.
    ''' </summary>
    Private Shared Function IsIgnorableInvoiceTableLine(value As String) As Boolean
        Dim line As String = (If(value, "")).Trim()
        If line = "" Then Return True
        If IsInvoiceTableHeader(line) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Removes spaces and common separators, then tests for one fixed Arabic word together with one
    ''' of two others, all built from code points. Otherwise it matches an English header that
    ''' starts with item, product or description followed by a separator and a quantity or price
    ''' word, such as "Item, Qty, Price".
    ''' </summary>
    Private Shared Function IsSimpleInvoiceItemsHeaderLine(value As String) As Boolean
        Dim line As String = (If(value, "")).Trim().ToLowerInvariant()
        If line = "" Then Return False

        Dim compact As String = Regex.Replace(line, "[\s,|؛;:\-_/]+", "")
        Dim itemArabic As String = ArabicWord(&H627, &H644, &H635, &H646, &H641)
        Dim codeArabic As String = ArabicWord(&H627, &H644, &H643, &H645, &H64A, &H629)
        Dim priceArabic As String = ArabicWord(&H627, &H644, &H633, &H639, &H631)
        If compact.Contains(itemArabic) AndAlso (compact.Contains(codeArabic) OrElse compact.Contains(priceArabic)) Then Return True

        Return Regex.IsMatch(line, "^\s*(item|item\s*name|product|description)\s*[,|;\t]\s*(qty|quantity|price|unit\s*price)", RegexOptions.IgnoreCase)
    End Function

    Private Shared Function IsInvoiceFooterLine(value As String) As Boolean
        Dim line As String = (If(value, "")).Trim().ToLowerInvariant()
        If line = "" Then Return False

        Return line.Contains("www.") OrElse line.Contains("@") OrElse line.Contains("تاريخ الاستحقاق") OrElse line.Contains("ملاحظة") OrElse line.Contains("ملاحظه") OrElse line.Contains("ضمان") OrElse line.Contains("signature")
    End Function

    ''' <summary>
    ''' Both parsers run over the same text and their results are appended without merging, so a
    ''' line matched by both yields two items.
    ''' </summary>
    Private Shared Function ParseTextItemRows(text As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoInvoiceExtractedItemLine)
        Dim items As List(Of VelratoInvoiceExtractedItemLine) = ParseDelimitedLines(text)
        Dim quantityItems As List(Of VelratoInvoiceExtractedItemLine) = ParseSimpleQuantityList(text, logContext)
        If quantityItems.Count > 0 Then items.AddRange(quantityItems)
        Return items
    End Function

    ''' <summary>
    ''' The delimiter is chosen per line: pipe, then tab, then comma when there are at least two.
    ''' The first field is the item name. Later fields that parse as numbers fill quantity, price
    ''' and total in that order, and the rest become the note. For example, "Mouse | 2 | 12.50 |
    ''' 25.00 | black" gives 2, 12.5, 25 and note "black".
    ''' </summary>
    Private Shared Function ParseDelimitedLines(text As String) As List(Of VelratoInvoiceExtractedItemLine)
        Dim items As New List(Of VelratoInvoiceExtractedItemLine)()
        Dim normalized As String = NormalizeExtractedText(text)
        If normalized = "" Then Return items

        For Each rawLine As String In Regex.Split(normalized, "\r?\n+")
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" OrElse IsSimpleInvoiceItemsHeaderLine(line) Then Continue For

            Dim delimiter As String = ""
            If line.Contains("|") Then
                delimiter = "\|"
            ElseIf line.Contains(vbTab) Then
                delimiter = "\t"
            ElseIf Regex.Matches(line, ",").Count >= 2 Then
                delimiter = ","
            End If
            If delimiter = "" Then Continue For

            Dim parts() As String = Regex.Split(line, "\s*" & delimiter & "\s*")
            If parts.Length < 2 Then Continue For

            Dim itemText As String = CleanItemText(parts(0))
            If itemText = "" OrElse IsSimpleInvoiceItemsHeaderLine(itemText) OrElse IsSummaryLine(itemText) OrElse IsSummaryLine(line) Then Continue For

            Dim item As New VelratoInvoiceExtractedItemLine() With {
                .ItemText = itemText,
                .SourceLine = line
            }

            Dim numbers As New List(Of Decimal)()
            Dim noteParts As New List(Of String)()
            For index As Integer = 1 To parts.Length - 1
                Dim number As Decimal
                ' NormalizeNumberText drops every non-numeric character first, so any field
                ' containing a digit, such as "Model X5", is read as a number (5).
                If TryParseDecimal(parts(index), number) Then
                    numbers.Add(number)
                ElseIf Not String.IsNullOrWhiteSpace(parts(index)) Then
                    noteParts.Add(parts(index).Trim())
                End If
            Next

            ' A non-positive first number becomes quantity 1.
            If numbers.Count > 0 Then item.Quantity = If(numbers(0) <= 0D, 1D, Decimal.Round(numbers(0), 3))
            If numbers.Count > 1 Then item.Price = Decimal.Round(numbers(1), 3)
            If numbers.Count > 2 Then item.Total = Decimal.Round(numbers(2), 3)
            If Not item.Price.HasValue AndAlso item.Total.HasValue AndAlso item.Quantity > 0D Then
                item.Price = Decimal.Round(item.Total.Value / item.Quantity, 3)
            End If
            If noteParts.Count > 0 Then item.Note = CleanNote(String.Join(" ", noteParts.ToArray()))
            items.Add(item)
        Next

        Return items
    End Function

    ''' <summary>
    ''' The flexible parser runs first, and its items are returned as-is when there are any. Only if
    ''' it finds nothing do two older patterns run: "N x item" with optional list numbering, or
    ''' "item &lt;quantity keyword&gt; N" with an optional "&lt;price keyword&gt; N". For example,
    ''' "2) 3 x Mouse" gives quantity 3 and item "Mouse". Confidence is 0.7.
    ''' </summary>
    Private Shared Function ParseSimpleQuantityList(text As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoInvoiceExtractedItemLine)
        Dim items As New List(Of VelratoInvoiceExtractedItemLine)()
        Dim normalized As String = NormalizeExtractedText(text)
        If normalized = "" Then Return items

        Dim flexibleItems As List(Of VelratoInvoiceExtractedItemLine) = ParseFlexibleQuantityList(normalized, logContext)
        If flexibleItems IsNot Nothing AndAlso flexibleItems.Count > 0 Then
            Return flexibleItems
        End If

        ' Arabic alternatives built from code points sit next to the English keywords in each
        ' pattern.
        Dim qty As String = "(?:" & Regex.Escape(ArabicWord(&H639, &H62F, &H62F)) & "|" & Regex.Escape(ArabicWord(&H643, &H645, &H64A, &H629)) & "|qty|quantity)"
        Dim price As String = "(?:" & Regex.Escape(ArabicWord(&H628, &H633, &H639, &H631)) & "|" & Regex.Escape(ArabicWord(&H633, &H639, &H631)) & "|price|unit\s*price)"

        For Each rawLine As String In Regex.Split(normalized, "\r?\n+")
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" OrElse IsSummaryLine(line) OrElse IsSimpleInvoiceItemsHeaderLine(line) Then Continue For

            Dim match As Match = Regex.Match(line, "^\s*(?:\d+[\)\.\-]\s*)?(?<qty>\d+(?:[\.,]\d+)?)\s*[xX×\*]\s*(?<item>.+?)\s*$", RegexOptions.IgnoreCase)
            If Not match.Success Then
                Dim trailingPattern As String = "^\s*(?:\d+[\)\.\-]\s*)?(?<item>.+?)\s+" & qty & "\s*(?<qty>\d+(?:[\.,]\d+)?)(?:\s+" & price & "\s*(?<price>\d+(?:[\.,]\d+)?))?\s*$"
                match = Regex.Match(line, trailingPattern, RegexOptions.IgnoreCase)
            End If
            If Not match.Success Then Continue For

            Dim itemText As String = CleanItemText(match.Groups("item").Value)
            ' The first pattern captures everything after the operator, so a trailing price phrase
            ' is cut from the name here.
            itemText = Regex.Replace(itemText, "\s+" & price & "\s+\d+(?:[\.,]\d+)?\s*$", "", RegexOptions.IgnoreCase).Trim()
            If itemText = "" OrElse IsSummaryLine(itemText) Then Continue For

            Dim quantity As Decimal = 1D
            If Not TryParseDecimal(match.Groups("qty").Value, quantity) OrElse quantity <= 0D Then
                quantity = 1D
            End If

            Dim item As New VelratoInvoiceExtractedItemLine() With {
                .ItemText = itemText,
                .Quantity = Decimal.Round(quantity, 3),
                .SourceLine = line,
                .Confidence = 0.7D
            }

            ' The price is searched across the whole line, not just the matched part.
            Dim priceMatch As Match = Regex.Match(line, price & "\s*(?<price>\d+(?:[\.,]\d+)?)", RegexOptions.IgnoreCase)
            If priceMatch.Success Then
                Dim parsedPrice As Decimal
                If TryParseDecimal(priceMatch.Groups("price").Value, parsedPrice) AndAlso parsedPrice >= 0D Then
                    item.Price = Decimal.Round(parsedPrice, 3)
                End If
            End If

            items.Add(item)
        Next

        Return items
    End Function

    ''' <summary>
    ''' Converts digits to Western, then turns a word-initial و into a line break when the next word
    ''' is followed by a quantity cue, an operator plus value, or a value near the end. It then
    ''' splits on newlines, Arabic commas and semicolons, so "Mouse x 2; Cable 3" gives two items. A
    ''' plain comma is not a separator here.
    ''' </summary>
    Private Shared Function ParseFlexibleQuantityList(text As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoInvoiceExtractedItemLine)
        Dim items As New List(Of VelratoInvoiceExtractedItemLine)()
        Dim normalized As String = NormalizeExtractedText(text)
        If normalized = "" Then Return items

        normalized = VelratoCanonicalTerms.NormalizeDigitsToWestern(normalized)
        normalized = Regex.Replace(normalized, "\s+و(?=\S+\s+(?:عدد|كمية|كميه|الكمية|الكميه|qty|quantity|q)\b)", vbLf, RegexOptions.IgnoreCase)
        normalized = Regex.Replace(normalized, "\s+و(?=\S+\s*[\*xX×/]\s*" & QuantityValuePattern() & ")", vbLf, RegexOptions.IgnoreCase)
        normalized = Regex.Replace(normalized, "\s+و(?=\S+(?:\s+\S+){0,4}\s+" & QuantityValuePattern() & "(?:\s*$|\s*[،,;]))", vbLf, RegexOptions.IgnoreCase)

        For Each rawLine As String In Regex.Split(normalized, "\r?\n+|[،;]+")
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" OrElse IsSummaryLine(line) OrElse IsSimpleInvoiceItemsHeaderLine(line) Then Continue For

            Dim item As VelratoInvoiceExtractedItemLine = ParseFlexibleQuantityLine(line, logContext)
            If item Is Nothing Then Continue For
            items.Add(item)
        Next

        Return items
    End Function

    ''' <summary>
    ''' Tries patterns in a fixed order: item, quantity, operator, price ("Mouse 2 x 12.5"); item,
    ''' operator, quantity ("Mouse x 2"); quantity, operator, item ("2 x Mouse"); a quantity keyword
    ''' ("Mouse qty 2"); a unit word ("Mouse 2 pcs"); and a trailing bare value ("Mouse 2"). With
    ''' only a price found, the quantity defaults to 1. With neither, it returns Nothing. Confidence
    ''' is 0.74.
    ''' </summary>
    Private Shared Function ParseFlexibleQuantityLine(lineText As String, Optional logContext As SilaAiLogContext = Nothing) As VelratoInvoiceExtractedItemLine
        Dim line As String = (If(lineText, "")).Trim()
        If line = "" Then Return Nothing

        Dim normalizedLine As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(line)
        Dim qty As String = QuantityValuePattern()
        Dim quantity As Decimal = 1D
        Dim price As Decimal = 0D
        Dim itemText As String = ""
        Dim hasPrice As Boolean = False
        Dim hasQuantity As Boolean = False

        Dim itemQuantityPriceMatch As Match = Regex.Match(normalizedLine, "^(?<item>.+?)\s+(?<qty>" & qty & ")\s*[\*xX×]\s*(?<price>[0-9]+(?:[\.,][0-9]+)?)\s*$", RegexOptions.IgnoreCase)
        If itemQuantityPriceMatch.Success AndAlso TryParseQuantityValue(itemQuantityPriceMatch.Groups("qty").Value, quantity, logContext) AndAlso TryParseDecimal(itemQuantityPriceMatch.Groups("price").Value, price) Then
            itemText = itemQuantityPriceMatch.Groups("item").Value
            hasQuantity = True
            hasPrice = True
            LogInvoiceItemQuantityPattern(logContext, "item_qty_price_operator", line, quantity)
        End If

        If Not hasQuantity Then
            Dim itemOperatorQuantityMatch As Match = Regex.Match(normalizedLine, "^(?<item>.+?)\s*[\*xX×/]\s*(?<qty>" & qty & ")\s*$", RegexOptions.IgnoreCase)
            If itemOperatorQuantityMatch.Success AndAlso TryParseQuantityValue(itemOperatorQuantityMatch.Groups("qty").Value, quantity, logContext) Then
                itemText = itemOperatorQuantityMatch.Groups("item").Value
                hasQuantity = True
                LogInvoiceItemQuantityPattern(logContext, "item_operator_qty", line, quantity)
            End If
        End If

        If Not hasQuantity Then
            Dim leadingQuantityMatch As Match = Regex.Match(normalizedLine, "^(?<qty>" & qty & ")\s*[\*xX×]\s*(?<item>.+?)\s*$", RegexOptions.IgnoreCase)
            If leadingQuantityMatch.Success AndAlso TryParseQuantityValue(leadingQuantityMatch.Groups("qty").Value, quantity, logContext) Then
                itemText = leadingQuantityMatch.Groups("item").Value
                hasQuantity = True
                LogInvoiceItemQuantityPattern(logContext, "qty_operator_item", line, quantity)
            End If
        End If

        ' The price phrase is cut out of the working line before the later quantity patterns run,
        ' so its number is not taken as a quantity and does not stay in the name.
        Dim priceMatch As Match = Regex.Match(normalizedLine, "(?:بسعر|سعر|price|unit\s*price)\s*(?<price>[0-9]+(?:[\.,][0-9]+)?)", RegexOptions.IgnoreCase)
        If priceMatch.Success AndAlso TryParseDecimal(priceMatch.Groups("price").Value, price) Then
            hasPrice = True
            normalizedLine = normalizedLine.Replace(priceMatch.Value, " ")
        End If

        If Not hasQuantity Then
            Dim quantityWordMatch As Match = Regex.Match(normalizedLine, "^(?<item>.+?)\s+(?:عدد|كمية|كميه|الكمية|الكميه|qty|quantity|q)\s*(?<qty>" & qty & ")", RegexOptions.IgnoreCase)
            If quantityWordMatch.Success AndAlso TryParseQuantityValue(quantityWordMatch.Groups("qty").Value, quantity, logContext) Then
                itemText = quantityWordMatch.Groups("item").Value
                hasQuantity = True
                LogInvoiceItemQuantityPattern(logContext, "quantity_word", line, quantity)
            End If
        End If

        If Not hasQuantity Then
            Dim quantityUnitMatch As Match = Regex.Match(normalizedLine, "^(?<item>.+?)\s+(?<qty>" & qty & ")\s*(?:حبة|حبات|قطعة|قطع|pcs|pc)\s*$", RegexOptions.IgnoreCase)
            If quantityUnitMatch.Success AndAlso TryParseQuantityValue(quantityUnitMatch.Groups("qty").Value, quantity, logContext) Then
                itemText = quantityUnitMatch.Groups("item").Value
                hasQuantity = True
                LogInvoiceItemQuantityPattern(logContext, "item_qty_unit", line, quantity)
            End If
        End If

        If Not hasQuantity Then
            Dim trailingQuantityMatch As Match = Regex.Match(normalizedLine, "^(?<item>.+?)\s+(?<qty>" & qty & ")\s*$", RegexOptions.IgnoreCase)
            If trailingQuantityMatch.Success AndAlso TryParseQuantityValue(trailingQuantityMatch.Groups("qty").Value, quantity, logContext) Then
                itemText = trailingQuantityMatch.Groups("item").Value
                hasQuantity = True
                LogInvoiceItemQuantityPattern(logContext, "trailing_qty", line, quantity)
            End If
        End If

        If Not hasQuantity Then
            If hasPrice Then
                itemText = normalizedLine
                quantity = 1D
                hasQuantity = True
                LogInvoiceItemQuantityPattern(logContext, "default_qty_with_price", line, quantity)
            End If
        End If
        If Not hasQuantity Then Return Nothing

        ' If no pattern captured a name, the whole working line (already without its price phrase)
        ' is used.
        If itemText = "" Then itemText = normalizedLine
        itemText = CleanItemTextAfterQuantityParse(itemText)
        If itemText = "" OrElse IsSummaryLine(itemText) Then Return Nothing

        Dim item As New VelratoInvoiceExtractedItemLine() With {
            .ItemText = itemText,
            .Quantity = If(quantity <= 0D, 1D, Decimal.Round(quantity, 3)),
            .SourceLine = line,
            .Confidence = 0.74D
        }
        If hasPrice AndAlso price >= 0D Then item.Price = Decimal.Round(price, 3)
        Return item
    End Function

    ''' <summary>
    ''' Matches digits with an optional decimal part, or a closed list of Arabic number words.
    ''' TryParseQuantityValue hands the words to VelratoCanonicalTerms.TryExtractLeadingNumber.
    ''' </summary>
    Private Shared Function QuantityValuePattern() As String
        Return "(?:[0-9]+(?:[\.,][0-9]+)?|صفر|واحد|واحدة|واحده|اثنين|اثنان|اثنتين|اثنتان|ثلاثة|ثلاثه|اربعة|أربعة|اربعه|خمسة|خمسه|ستة|سته|سبعة|سبعه|ثمانية|ثمانيه|تسعة|تسعه|عشرة|عشره)"
    End Function

    ''' <summary>
    ''' Digits are tried first through TryParseDecimal, then the shared number-word reader. On
    ''' failure the quantity is left at 0.
    ''' </summary>
    Private Shared Function TryParseQuantityValue(value As String, ByRef quantity As Decimal, Optional logContext As SilaAiLogContext = Nothing) As Boolean
        quantity = 0D
        Dim quantityText As String = (If(value, "")).Trim()
        If quantityText = "" Then Return False

        If TryParseDecimal(quantityText, quantity) Then Return True

        Dim normalizedNumber As Decimal
        If VelratoCanonicalTerms.TryExtractLeadingNumber(quantityText, normalizedNumber) Then
            quantity = normalizedNumber
            Return True
        End If

        Return False
    End Function

    Private Shared Sub LogInvoiceItemQuantityPattern(logContext As SilaAiLogContext, patternName As String, source As String, quantity As Decimal)
    End Sub

    ''' <summary>
    ''' Removes standalone quantity and unit keywords and the characters *, × and /, then collapses
    ''' whitespace. The letter x is left alone because it can be part of a name.
    ''' </summary>
    Private Shared Function CleanItemTextAfterQuantityParse(value As String) As String
        Dim result As String = (If(value, "")).Trim()
        result = Regex.Replace(result, "(?:^|\s)(?:عدد|كمية|كميه|الكمية|الكميه|حبة|حبات|قطعة|قطع|pcs|pc|qty|quantity|q)(?=\s|$)", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "[\*×/]+", " ")
        Return CleanItemText(result)
    End Function

    ''' <summary>
    ''' Reads every sheet through the NextResult loop; the Do form reads the first result before
    ''' advancing. Each row's non-empty cells are joined with " | " and empty rows are skipped.
    ''' Invariant culture keeps decimals written with a period for TryParseDecimal.
    ''' FileShare.ReadWrite allows reading a file another process still has open.
    ''' </summary>
    Private Shared Function ExtractExcelText(filePath As String) As String
        Dim rows As New List(Of String)()
        Using stream As FileStream = File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using reader As IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
                Do
                    While reader.Read()
                        Dim parts As New List(Of String)()
                        For index As Integer = 0 To reader.FieldCount - 1
                            Dim value As Object = reader.GetValue(index)
                            Dim cell As String = (If(value Is Nothing, "", Convert.ToString(value, CultureInfo.InvariantCulture))).Trim()
                            If cell <> "" Then parts.Add(cell)
                        Next
                        If parts.Count > 0 Then rows.Add(String.Join(" | ", parts.ToArray()))
                    End While
                Loop While reader.NextResult()
            End Using
        End Using
        Return String.Join(Environment.NewLine, rows.ToArray())
    End Function

    ''' <summary>
    ''' Keeps only paths that exist. With none, it returns an empty list with an empty reason rather
    ''' than ocr_failed. When the OCR text is not weak, it tries the quantity-list parser first,
    ''' then the table parser, then TryExtractItemsWithAi, returning the first non-empty result.
    ''' Otherwise the reason becomes ocr_failed.
    ''' </summary>
    Private Shared Function ExtractItemsFromImages(imagePaths As IEnumerable(Of String), logContext As SilaAiLogContext, ByRef failureReason As String) As List(Of VelratoInvoiceExtractedItemLine)
        failureReason = ""
        Dim paths As New List(Of String)()
        If imagePaths IsNot Nothing Then
            For Each path As String In imagePaths
                If Not String.IsNullOrWhiteSpace(path) AndAlso File.Exists(path) Then
                    paths.Add(path)
                End If
            Next
        End If
        If paths.Count = 0 Then
            Return New List(Of VelratoInvoiceExtractedItemLine)()
        End If

        For Each imagePath As String In paths
            LogImageFileDetails(imagePath, logContext)
        Next

        Dim ocrText As String = TryExtractImagesTextWithTesseract(paths, logContext)
        If Not IsWeakPdfText(ocrText) Then
            Dim simpleItems As List(Of VelratoInvoiceExtractedItemLine) = ParseSimpleQuantityList(ocrText, logContext)
            If simpleItems IsNot Nothing AndAlso simpleItems.Count > 0 Then
                Return simpleItems
            End If

            Dim tableItems As List(Of VelratoInvoiceExtractedItemLine) = ParseInvoiceTableText(ocrText, logContext)
            If tableItems IsNot Nothing AndAlso tableItems.Count > 0 Then
                Return tableItems
            End If

            Dim aiItems As List(Of VelratoInvoiceExtractedItemLine) = TryExtractItemsWithAi(ocrText, logContext)
            If aiItems IsNot Nothing AndAlso aiItems.Count > 0 Then
                Return aiItems
            End If
        End If
        failureReason = "ocr_failed"
        Return New List(Of VelratoInvoiceExtractedItemLine)()
    End Function

    Private Shared Sub LogImageFileDetails(imagePath As String, logContext As SilaAiLogContext)
        Dim exists As Boolean = File.Exists(imagePath)
        Dim length As Long = 0
        Try
            If exists Then length = New FileInfo(imagePath).Length
            If exists AndAlso length > 0 Then
                Using img As Image = Image.FromFile(imagePath)
                    Dim width As Integer = img.Width
                    Dim height As Integer = img.Height
                End Using
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when no tessdata folder or language file is found. One engine is reused across
    ''' all images and non-empty page texts are joined by newlines. Any exception returns "",
    ''' discarding pages already read.
    ''' </summary>
    Private Shared Function TryExtractImagesTextWithTesseract(imagePaths As IEnumerable(Of String), logContext As SilaAiLogContext) As String
        Dim tessDataPath As String = FindTessDataPath()
        If tessDataPath = "" Then Return ""

        Dim language As String = ResolveTesseractLanguage(tessDataPath)
        If language = "" Then Return ""

        Dim texts As New List(Of String)()
        Try
            Using engine As New TesseractEngine(tessDataPath, language, EngineMode.[Default])
                For Each imagePath As String In imagePaths
                    If String.IsNullOrWhiteSpace(imagePath) OrElse Not File.Exists(imagePath) Then Continue For
                    Using pix As Pix = Pix.LoadFromFile(imagePath)
                        Using page As Page = engine.Process(pix)
                            Dim text As String = (If(page.GetText(), "")).Trim()
                            If text <> "" Then texts.Add(text)
                        End Using
                    End Using
                Next
            End Using
        Catch ex As Exception
            Return ""
        End Try

        Return NormalizeExtractedText(String.Join(Environment.NewLine, texts.ToArray()))
    End Function

    ''' <summary>
    ''' Checks candidate folders in order: the TESSDATA_PREFIX environment variable, tessdata
    ''' folders at and above the application base directory, a packages folder, then a default
    ''' install folder. The first existing folder holding eng or ara trained data wins. Invalid
    ''' paths are skipped.
    ''' </summary>
    Private Shared Function FindTessDataPath() As String
        Dim candidates As New List(Of String)()
        Try
            Dim envPath As String = Environment.GetEnvironmentVariable("TESSDATA_PREFIX")
            If Not String.IsNullOrWhiteSpace(envPath) Then candidates.Add(envPath)
        Catch
        End Try
        candidates.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tessdata"))
        candidates.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..\tessdata"))
        candidates.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..\..\tessdata"))
        candidates.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..\..\packages\Tesseract.5.2.0\tessdata"))
        candidates.Add("C:\Program Files\Tesseract-OCR\tessdata")

        For Each candidate As String In candidates
            Try
                Dim fullPath As String = Path.GetFullPath(candidate)
                If Directory.Exists(fullPath) AndAlso (File.Exists(Path.Combine(fullPath, "eng.traineddata")) OrElse File.Exists(Path.Combine(fullPath, "ara.traineddata"))) Then Return fullPath
            Catch
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Uses the combined "ara+eng" when both trained files are present, otherwise whichever one
    ''' exists.
    ''' </summary>
    Private Shared Function ResolveTesseractLanguage(tessDataPath As String) As String
        Dim hasEng As Boolean = File.Exists(Path.Combine(tessDataPath, "eng.traineddata"))
        Dim hasAra As Boolean = File.Exists(Path.Combine(tessDataPath, "ara.traineddata"))
        If hasAra AndAlso hasEng Then Return "ara+eng"
        If hasEng Then Return "eng"
        If hasAra Then Return "ara"
        Return ""
    End Function

    ''' <summary>
    ''' Loads the PDF into a DevExpress PdfViewer, selects all text and returns the selection. Any
    ''' failure returns "", which the caller then treats as weak text.
    ''' </summary>
    Private Shared Function TryExtractPdfText(filePath As String, logContext As SilaAiLogContext) As String
        Try
            Using viewer As New PdfViewer()
                viewer.LoadDocument(filePath)
                viewer.SelectAllText()
                Dim content = viewer.GetSelectionContent()
                Return If(content.Text, "")
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function RenderPdfPagesToImages(filePath As String, maxPages As Integer, logContext As SilaAiLogContext) As List(Of String)
        Dim result As New List(Of String)()
        Try
            Dim folder As String = Path.Combine(Path.GetTempPath(), "VelratoInvoicePdfPages", Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Using viewer As New PdfViewer()
                viewer.RenderingEngine = PdfViewerRenderingEngine.GDIPlus
                viewer.LoadDocument(filePath)
                Dim pageCount As Integer = Math.Min(Math.Max(1, maxPages), Math.Max(1, viewer.PageCount))
                For pageNumber As Integer = 1 To pageCount
                    Using bitmap As Bitmap = viewer.CreateBitmap(pageNumber, 1800)
                        Dim imagePath As String = Path.Combine(folder, "page_" & pageNumber.ToString(CultureInfo.InvariantCulture) & ".jpg")
                        SaveJpeg(bitmap, imagePath, 90)
                        result.Add(imagePath)
                    End Using
                Next
            End Using
        Catch ex As Exception
        End Try
        Return result
    End Function

    Private Shared Sub SaveJpeg(image As Image, filePath As String, quality As Long)
        Dim encoder As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().FirstOrDefault(Function(c) String.Equals(c.MimeType, "image/jpeg", StringComparison.OrdinalIgnoreCase))
        If encoder Is Nothing Then
            image.Save(filePath, System.Drawing.Imaging.ImageFormat.Jpeg)
            Return
        End If
        Dim parameters As New EncoderParameters(1)
        parameters.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality)
        image.Save(filePath, encoder, parameters)
    End Sub

    Private Shared Function BuildExtractionSystemPrompt() As String
        Return "You extract invoice item rows from Arabic/English mixed invoices. Return strict JSON array only. No markdown, no comments, no SQL. Each object must contain: item_text, description, quantity, unit_price, total, note, source_line, confidence. If there is an item/code column and a description/statement column, use the item/code as item_text and description as note/description. If item_text is empty but description exists, use description as item_text. If quantity is missing use 1. If unit_price is missing but total and quantity exist, calculate unit_price = total / quantity. Ignore subtotal, total, discount, net, tax, paid, remaining, signature, footer and header rows. Keep model numbers exactly, preserve English item names, and use decimal numbers only."
    End Function

    Private Shared Function BuildVisionExtractionSystemPrompt() As String
        Return "You are reading invoice item images for an accounting bot. Return strict JSON array only; no markdown and no explanations. Each object must have exactly these keys: item_text, description, quantity, unit_price, total, note, confidence, source_line. For clear invoice tables, columns may be Arabic or English: ر.م, الصنف, البيان, الكمية, السعر الفردي, السعر الإجمالي, item, description, qty, unit price, total. Use the الصنف/item column as item_text. Use البيان/description as description or note. Extract quantity, unit_price, and total from their columns. For simple handwritten or typed lists such as '1 x طابعة', '4 x mouse', or '10 * keyboard', set quantity to the number before x/* and item_text to the text after it; unit_price and total should be null if absent. If handwriting is uncertain, return the best visible candidates with low confidence, not an empty array, but do not invent hidden items. Ignore subtotal, invoice total, discount, net, tax, paid, remaining, signature, footer, page number, customer data, dates, and headers. If quantity is missing use 1. If unit_price is missing but total and quantity exist, calculate unit_price = total / quantity. Preserve model numbers and original item spelling."
    End Function

    Private Shared Function BuildVisionExtractionUserPrompt() As String
        Return "Extract invoice item rows from this image. Return JSON array only in this shape: [{""item_text"":"""",""description"":"""",""quantity"":1,""unit_price"":null,""total"":null,""note"":"""",""confidence"":0.0,""source_line"":""""}]. For tables, read item, description, quantity, unit price, and total. For handwritten simple lists, extract quantity before x/* and item text after it. Do not include totals/discount/net rows."
    End Function

    ''' <summary>
    ''' An image when the source type is "photo" or "image", or when the file name's extension (or
    ''' the path's, if the name has none) is one of the supported image types.
    ''' </summary>
    Private Shared Function IsImageSource(sourceType As String, fileName As String, filePath As String) As Boolean
        Dim normalized As String = (If(sourceType, "")).Trim().ToLowerInvariant()
        If normalized = "photo" OrElse normalized = "image" Then Return True
        Dim ext As String = Path.GetExtension(If(fileName, "")).ToLowerInvariant()
        If ext = "" Then ext = Path.GetExtension(If(filePath, "")).ToLowerInvariant()
        Return ext = ".jpg" OrElse ext = ".jpeg" OrElse ext = ".png" OrElse ext = ".bmp" OrElse ext = ".webp"
    End Function

    ''' <summary>
    ''' Text is weak when it is under 40 characters after trimming, has fewer than 3 digits, or is a
    ''' single line. For example, "Invoice 1 Mouse 2 pcs total 25.00 paid now" is long enough and
    ''' has digits, but fails as a single line.
    ''' </summary>
    Private Shared Function IsWeakPdfText(text As String) As Boolean
        Dim inputText As String = (If(text, "")).Trim()
        If inputText.Length < 40 Then Return True
        Dim digitCount As Integer = Regex.Matches(inputText, "\d").Count
        Dim lineCount As Integer = Regex.Split(inputText, "\r?\n+").Length
        Return digitCount < 3 OrElse lineCount < 2
    End Function

    ''' <summary>
    ''' Writes one "name | quantity | price | total | note" line per item with a name. Missing
    ''' amounts are left blank and numbers use invariant "0.###", so 12.500 prints as 12.5.
    ''' </summary>
    Private Shared Function BuildTextFromStructuredItems(items As IEnumerable(Of VelratoInvoiceExtractedItemLine)) As String
        Dim lines As New List(Of String)()
        If items Is Nothing Then Return ""

        For Each item As VelratoInvoiceExtractedItemLine In items
            If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.ItemText) Then Continue For
            Dim price As String = If(item.Price.HasValue, item.Price.Value.ToString("0.###", CultureInfo.InvariantCulture), "")
            Dim total As String = If(item.Total.HasValue, item.Total.Value.ToString("0.###", CultureInfo.InvariantCulture), "")
            lines.Add(item.ItemText & " | " & item.Quantity.ToString("0.###", CultureInfo.InvariantCulture) & " | " & price & " | " & total & " | " & item.Note)
        Next

        Return String.Join(Environment.NewLine, lines.ToArray())
    End Function

    ''' <summary>
    ''' UTF-8 is tried first, and the system default encoding is used only if that read throws.
    ''' </summary>
    Private Shared Function ReadTextFile(filePath As String) As String
        Try
            Return File.ReadAllText(filePath, Encoding.UTF8)
        Catch
            Return File.ReadAllText(filePath, Encoding.Default)
        End Try
    End Function

    ''' <summary>
    ''' Despite the parameter order, the caption comes first and the text second; blank parts are
    ''' dropped.
    ''' </summary>
    Private Shared Function JoinText(text As String, caption As String) As String
        Dim parts As New List(Of String)()
        If Not String.IsNullOrWhiteSpace(caption) Then parts.Add(caption.Trim())
        If Not String.IsNullOrWhiteSpace(text) Then parts.Add(text.Trim())
        Return String.Join(Environment.NewLine, parts.ToArray()).Trim()
    End Function

    ''' <summary>
    ''' Turns CRLF and CR into LF, shrinks runs of two or more spaces (not tabs) to one, caps blank
    ''' runs at one empty line, and trims. Tabs survive so tab-delimited rows still split.
    ''' </summary>
    Private Shared Function NormalizeExtractedText(text As String) As String
        Dim value As String = (If(text, "")).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
        value = Regex.Replace(value, "[ ]{2,}", " ")
        value = Regex.Replace(value, "\n{3,}", vbLf & vbLf)
        Return value.Trim()
    End Function

    ''' <summary>
    ''' Trims and collapses any whitespace run to a single space; Nothing gives "".
    ''' </summary>
    Private Shared Function CleanItemText(value As String) As String
        Return Regex.Replace((If(value, "")).Trim(), "\s+", " ")
    End Function

    ''' <summary>
    ''' Matches Arabic summary words by substring, plus English subtotal, total, discount, net and
    ''' signature as whole words between spaces or line ends. "Total 25.00" matches, while "Totals"
    ''' and "total:" do not.
    ''' </summary>
    Private Shared Function IsSummaryLine(value As String) As Boolean
        Dim line As String = (If(value, "")).Trim().ToLowerInvariant()
        If line = "" Then Return False
        If ContainsAnyArabicSummaryToken(line) Then Return True

        Return line.Contains("مجموع") OrElse line.Contains("الاجمالي") OrElse line.Contains("الإجمالي") OrElse line.Contains("اجمالي") OrElse Regex.IsMatch(line, "(^|\s)(subtotal|total)(\s|$)") OrElse line.Contains("الخصم") OrElse line.Contains("خصم") OrElse Regex.IsMatch(line, "(^|\s)discount(\s|$)") OrElse line.Contains("الصافي") OrElse Regex.IsMatch(line, "(^|\s)net(\s|$)") OrElse line.Contains("توقيع") OrElse Regex.IsMatch(line, "(^|\s)signature(\s|$)")
    End Function

    ''' <summary>
    ''' The words are built from code points and matched as substrings of the already lowercased
    ''' line.
    ''' </summary>
    Private Shared Function ContainsAnyArabicSummaryToken(text As String) As Boolean
        If String.IsNullOrWhiteSpace(text) Then Return False

        Dim tokens As String() = {
            ArabicWord(&H645, &H62C, &H645, &H648, &H639),
            ArabicWord(&H62C, &H645, &H627, &H644, &H64A),
            ArabicWord(&H627, &H644, &H62E, &H635, &H645),
            ArabicWord(&H62E, &H635, &H645),
            ArabicWord(&H627, &H644, &H635, &H627, &H641, &H64A),
            ArabicWord(&H635, &H627, &H641, &H64A),
            ArabicWord(&H627, &H644, &H642, &H64A, &H645, &H629),
            ArabicWord(&H645, &H644, &H627, &H62D, &H638, &H629),
            ArabicWord(&H62A, &H648, &H642, &H64A, &H639)
        }

        For Each token As String In tokens
            If token <> "" AndAlso text.Contains(token) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Appends each code as a UTF-16 character; Nothing gives "". It is Friend so other types in
    ''' the assembly can build the same words.
    ''' </summary>
    Friend Shared Function ArabicWord(ParamArray codes As Integer()) As String
        Dim builder As New StringBuilder()
        If codes IsNot Nothing Then
            For Each code As Integer In codes
                builder.Append(ChrW(code))
            Next
        End If
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Replaces commas and apostrophes with spaces and collapses whitespace.
    ''' </summary>
    Private Shared Function CleanNote(value As String) As String
        Return Regex.Replace((If(value, "")).Trim().Replace(",", " ").Replace("'", " "), "\s+", " ")
    End Function

    ''' <summary>
    ''' Normalizes the text first, then parses with NumberStyles.Any under invariant culture, so an
    ''' empty result simply fails.
    ''' </summary>
    Private Shared Function TryParseDecimal(value As String, ByRef number As Decimal) As Boolean
        Return Decimal.TryParse(NormalizeNumberText(value), NumberStyles.Any, CultureInfo.InvariantCulture, number)
    End Function

    ''' <summary>
    ''' Converts digits to Western and keeps only digits, periods, commas, Arabic separators and
    ''' minus. An Arabic decimal mark removes Arabic thousands marks and becomes a period. With both
    ''' comma and period, commas are dropped as thousands separators. A lone comma followed by
    ''' exactly three digits is a thousands separator ("1,500" becomes 1500); otherwise it is a
    ''' decimal mark ("12,5" becomes 12.5).
    ''' </summary>
    Private Shared Function NormalizeNumberText(value As String) As String
        Dim normalized As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(value, "")).Trim()
        normalized = Regex.Replace(normalized, "[^\d\.,٫٬\-]", "")
        If normalized.Contains("٫") Then normalized = normalized.Replace("٬", "").Replace("٫", ".")
        If normalized.Contains(",") AndAlso normalized.Contains(".") Then
            normalized = normalized.Replace(",", "")
        ElseIf normalized.Contains(",") Then
            Dim commaIndex As Integer = normalized.LastIndexOf(","c)
            If normalized.Length - commaIndex - 1 = 3 Then
                normalized = normalized.Replace(",", "")
            Else
                normalized = normalized.Replace(",", ".")
            End If
        End If
        Return normalized
    End Function

    Private Shared Function ReadDecimal(token As JToken, fallback As Decimal) As Decimal
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return fallback
        Dim result As Decimal = fallback
        If TryParseDecimal(token.ToString(), result) Then
            If result <= 0D AndAlso fallback > 0D Then Return fallback
            Return Decimal.Round(result, 3)
        End If
        Return fallback
    End Function

    ''' <summary>
    ''' The Arabic message returned whenever no readable content or supported file was found.
    ''' </summary>
    Private Shared Function UnsupportedMessage() As String
        Return "لم أستطع قراءة هذا الملف. أرسل الأصناف كنص أو صورة مع شرح، أو ملف TXT/CSV/Excel، أو اكتبها سطراً لكل صنف."
    End Function

    ''' <summary>
    ''' Maps reason codes to Arabic user messages. Unknown and empty reasons, including ocr_failed,
    ''' get the generic could-not-extract message.
    ''' </summary>
    Private Shared Function ImageFailureMessage(reason As String) As String
        Select Case (If(reason, "")).Trim().ToLowerInvariant()
            Case "download_failed"
                Return "لم أستطع تحميل الصورة من Telegram. حاول إرسالها كملف أو أعد الإرسال."
            Case "vision_not_configured"
                Return "وصلت الصورة، لكن خدمة قراءة الصور غير مفعّلة. أرسل الأصناف كنص أو فعّل Vision."
            Case "vision_failed"
                Return "وصلت الصورة، لكن فشلت خدمة قراءة الصور. أرسل صورة أوضح أو اكتب الأصناف."
            Case Else
                Return "وصلت الصورة، لكن لم أستطع استخراج الأصناف منها. أرسل صورة أوضح أو اكتب الأصناف."
        End Select
    End Function

    Private Shared Sub LogRawTextCaptured(sourceType As String, text As String, logContext As SilaAiLogContext)
    End Sub

    ''' <summary>
    ''' Text holds the trimmed match so ExtractItemTextFromLooseRow can remove it from the line.
    ''' Value is rounded to three decimals. IsMoney and IsSmallInteger are the flags set in
    ''' ExtractInvoiceRowNumberTokens.
    ''' </summary>
    Private Class InvoiceRowNumberToken
        Public Property Text As String = ""
        Public Property Value As Decimal
        Public Property IsMoney As Boolean
        Public Property IsSmallInteger As Boolean
    End Class

End Class
