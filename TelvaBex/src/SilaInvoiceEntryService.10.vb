' Turns free-form invoice text, mostly Arabic, and lists of extracted items into line drafts on a
' VelratoInvoiceEntryDraft, and also reads the requested action, account and discount.
' ApplyExtractedItems chooses the item source in a fixed order: structured items first, then AI
' extraction for documents, images or table-like text, then line-by-line text parsing.
' ApplyItemsText labels each line through TemplateLineKey and TemplateLineValue. Item lines start
' new drafts, while quantity, price and note lines change the most recent one, so the order of
' lines matters. ParseItemSegment is the shared parser used by every path. It tries a fixed
' sequence of regex forms for quantity and price and keeps the leftover words as the item name.
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports ZaldaTor.Core

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Returns the value part of a template line. After the list prefix is removed, the text after
    ''' the first ':' or full-width '：' is returned trimmed. A line that ends in the colon gives "".
    ''' A line without a colon but with a recognised key has its leading label word removed; any
    ''' other line is returned whole. Example: "1. الكمية: 5" becomes "الكمية: 5" and then "5".
    ''' </summary>
    Private Shared Function TemplateLineValue(ByVal lineText As String) As String
        Dim line As String = StripListPrefix((If(lineText, "")).Trim())
        Dim cPosition As Integer = line.IndexOf(":"c)
        If cPosition < 0 Then
            ' The full-width colon is checked only when no ASCII colon is found, so an ASCII colon
            ' always takes priority.
            cPosition = line.IndexOf("："c)
        End If
        If cPosition >= 0 AndAlso cPosition < line.Length - 1 Then
            Return line.Substring(cPosition + 1).Trim()
        End If
        ' A colon in the last position means a label with no value. Returning "" here lets callers
        ' skip the line instead of parsing the label as an item.
        If cPosition >= 0 Then
            Return ""
        End If

        If TemplateLineKey(line, True) <> "" Then
            ' Only one leading label, plus the whitespace after it, is removed because the pattern
            ' is anchored at "^". Label words later in the text are left for ParseItemSegment to
            ' handle.
            Dim pattern As String = "^(?:" &
                                    "نوع\s+الفاتورة|نوع\s+الفاتوره|" &
                                    "الدفتر|دفتر|الحساب|العميل|المورد|المخزن|مخزن|" &
                                    "مركز\s+التكلفة|مركز\s+التكلفه|التكلفة|التكلفه|" &
                                    "العملة|العمله|عملة|عمله|" &
                                    "الخصم|خصم|الاجراء|الإجراء|اجراء|" &
                                    "الأصناف|الاصناف|أصناف|اصناف|الصنف|صنف|" &
                                    "الكمية|الكميه|كمية|كميه|عدد|السعر|سعر|بسعر|ملاحظات|ملاحظة|ملاحظه|بيان" &
                                    ")\s*"
            Return Regex.Replace(line, pattern, "", RegexOptions.IgnoreCase).Trim()
        End If

        Return line
    End Function

    ''' <summary>
    ''' Removes a numbering prefix such as "1.", "2-" or "3)". The lookahead "(?![0-9])" leaves
    ''' decimals alone: "3.5 kg" is unchanged, but "3. kg" becomes "kg".
    ''' </summary>
    Private Shared Function StripListPrefix(ByVal value As String) As String
        Return Regex.Replace((If(value, "")).Trim(), "^\s*[0-9]+(?:\.(?![0-9])|[\-\)])\s*", "").Trim()
    End Function

    ''' <summary>
    ''' Approval words are tested before the bare save word. A phrase that contains both words
    ''' therefore becomes "save_and_approve" and not "save_only". When no keyword matches,
    ''' RequestedAction keeps its earlier value.
    ''' </summary>
    Private Shared Sub ApplyRequestedAction(ByVal draft As VelratoInvoiceEntryDraft, ByVal value As String)
        If draft Is Nothing Then
            Return
        End If

        Dim normalized As String = NormalizeForMatch(value)
        If normalized.Contains("اعتماد") OrElse normalized.Contains("اعتمد") OrElse normalized.Contains("حفظ واعتماد") Then
            draft.RequestedAction = "save_and_approve"
        ElseIf normalized.Contains("حفظ") Then
            draft.RequestedAction = "save_only"
        End If
    End Sub

    ''' <summary>
    ''' Parses a block of items one line at a time. Quantity, price and item-note lines have no item
    ''' of their own; they change currentLine, which is the last item added. A quantity line that
    ''' appears before any item line is therefore ignored.
    ''' </summary>
    Private Shared Sub ApplyItemsText(ByVal draft As VelratoInvoiceEntryDraft,
                                      ByVal text As String,
                                      ByVal logContext As SilaAiLogContext)
        If draft Is Nothing Then
            Return
        End If
        If draft.Items Is Nothing Then
            draft.Items = New List(Of VelratoInvoiceEntryLineDraft)()
        End If

        ' Digits are normalised first, and CRLF and lone CR both become LF, so the newline split
        ' below works the same for every line-ending style.
        Dim source As String = NormalizeDigits(If(text, "")).Replace(ChrW(13) & ChrW(10), ChrW(10)).Replace(ChrW(13), ChrW(10))
        ' Removes one leading phrase that introduces the items, with its optional ':' or '.'. That
        ' phrase is not parsed as an item.
        source = Regex.Replace(source, "^(?:وفيها|فيها|بها|بالأصناف|بالاصناف|باصناف|الأصناف|الاصناف|أصناف|اصناف)\s*[:\.]?\s*", "", RegexOptions.IgnoreCase)
        ' Splitting on "\n+" merges runs of blank lines. Lines that are only whitespace are
        ' skipped inside the loop.
        Dim lines() As String = Regex.Split(source, "\n+")
        ' Starting from the draft's last existing item lets a block that begins with a quantity or
        ' price line continue an item added earlier.
        Dim currentLine As VelratoInvoiceEntryLineDraft = If(draft.Items.Count > 0, draft.Items(draft.Items.Count - 1), Nothing)

        For Each rawLine As String In lines
            Dim line As String = (If(rawLine, "")).Trim()
            If line = "" Then
                Continue For
            End If

            ' The second argument tells TemplateLineKey whether an item is already open. This can
            ' change how it labels lines such as bare quantity or price lines.
            Dim lineKey As String = TemplateLineKey(line, currentLine IsNot Nothing)
            Dim lineValue As String = TemplateLineValue(line)
            Select Case lineKey
                Case "item"
                    If lineValue = "" Then
                        Continue For
                    End If
                    Dim parsedItem As VelratoInvoiceEntryLineDraft = ParseItemSegment(lineValue, logContext)
                    ' currentLine moves to the new parse even when the item text turns out empty
                    ' and nothing is added.
                    currentLine = parsedItem
                    If parsedItem.ItemText = "" Then
                        Continue For
                    End If
                    parsedItem.LineIndex = draft.Items.Count + 1
                    draft.Items.Add(parsedItem)

                Case "quantity"
                    If currentLine Is Nothing Then
                        Continue For
                    End If
                    ApplyLineQuantity(currentLine, lineValue)

                Case "price"
                    If currentLine Is Nothing Then
                        Continue For
                    End If
                    ApplyLinePrice(currentLine, lineValue)

                Case "item_note"
                    If currentLine Is Nothing OrElse lineValue = "" Then
                        Continue For
                    End If
                    currentLine.Note = CleanNote(lineValue)

                ' Header lines for other invoice fields are ignored inside the items block. Only
                ' an "items" header that carries inline text is parsed, as a list of items.
                Case "items", "note", "action", "invoice_type", "sheet", "account", "store", "cost_center", "currency", "discount"
                    If lineKey = "items" AndAlso lineValue <> "" Then
                        AddItemTextParts(draft, lineValue, currentLine, logContext)
                    End If

                Case Else
                    ' A line with no known key is treated as free item text. AddItemTextParts
                    ' takes currentLine ByRef, so it can move currentLine to the last item it
                    ' adds.
                    AddItemTextParts(draft, line, currentLine, logContext)

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Uses only one source of items. Structured items win. AI extraction is tried next when
    ''' ShouldUseAiItemExtractionFirst allows it. Plain text parsing runs only when neither gives
    ''' any items.
    ''' </summary>
    Private Shared Sub ApplyExtractedItems(ByVal draft As VelratoInvoiceEntryDraft,
                                           ByVal extracted As VelratoInvoiceItemInputExtractionResult,
                                           ByVal logContext As SilaAiLogContext)
        If draft Is Nothing OrElse extracted Is Nothing Then
            Return
        End If
        If draft.Items Is Nothing Then
            draft.Items = New List(Of VelratoInvoiceEntryLineDraft)()
        End If

        If extracted.StructuredItems IsNot Nothing AndAlso extracted.StructuredItems.Count > 0 Then
            ApplyStructuredItems(draft, extracted.StructuredItems, logContext)
            Return
        End If

        If ShouldUseAiItemExtractionFirst(extracted) Then
            Dim aiItems As List(Of VelratoInvoiceExtractedItemLine) = VelratoInvoiceItemInputExtractor.TryExtractItemsWithAi(extracted.ExtractedText, logContext)
            ' If the AI returns Nothing or an empty list, control falls through to text parsing,
            ' so the extracted text is still used.
            If aiItems IsNot Nothing AndAlso aiItems.Count > 0 Then
                ApplyStructuredItems(draft, aiItems, logContext)
                Return
            End If
        End If

        ApplyItemsText(draft, extracted.ExtractedText, logContext)
    End Sub

    ''' <summary>
    ''' Returns True for document, photo or image sources, whatever the text says. For other sources
    ''' it checks the normalised text for several fixed strings and the raw text for English column
    ''' words, matched case-insensitively. Because "total" is a substring test, a word such as
    ''' "subtotal" also counts.
    ''' </summary>
    Private Shared Function ShouldUseAiItemExtractionFirst(ByVal extracted As VelratoInvoiceItemInputExtractionResult) As Boolean
        If extracted Is Nothing Then
            Return False
        End If

        Dim sourceType As String = (If(extracted.SourceType, "")).Trim().ToLowerInvariant()
        If sourceType = "document" OrElse sourceType = "photo" OrElse sourceType = "image" Then
            Return True
        End If

        Dim text As String = If(extracted.ExtractedText, "")
        Dim normalized As String = NormalizeForMatch(text)
        Return normalized.Contains("ط§ظ„ظƒظ…ظٹظ‡") _
            OrElse normalized.Contains("ط§ظ„ظƒظ…ظٹط©") _
            OrElse normalized.Contains("ط§ظ„ط³ط¹ط±") _
            OrElse normalized.Contains("ط§ظ„ط§ط¬ظ…ط§ظ„ظٹ") _
            OrElse normalized.Contains("ط§ظ„ط¥ط¬ظ…ط§ظ„ظٹ") _
            OrElse text.IndexOf("quantity", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse text.IndexOf("unit price", StringComparison.OrdinalIgnoreCase) >= 0 _
            OrElse text.IndexOf("total", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Decides whether free text looks like an item list. Any line break, a quantity or price word,
    ''' a trailing operator with a number ("قلم x 3"), a leading number with an operator ("3 x
    ''' قلم"), or a '|' or ';' separator is enough. Empty or whitespace-only input returns False.
    ''' </summary>
    Private Shared Function LooksLikeInvoiceItemsInputText(ByVal value As String) As Boolean
        Dim text As String = (If(value, "")).Trim()
        If text = "" Then
            Return False
        End If

        Dim source As String = NormalizeDigits(text)
        If Regex.IsMatch(source, "\r?\n") Then
            Return True
        End If

        If Regex.IsMatch(source, "(?:^|\s)(?:كمية|كميه|عدد|بسعر|سعر|qty|quantity|unit price|total)\b", RegexOptions.IgnoreCase) Then
            Return True
        End If

        If Regex.IsMatch(source, "\s[\*xX×/]\s*\d+(?:[\.,]\d+)?\s*$", RegexOptions.IgnoreCase) Then
            Return True
        End If

        If Regex.IsMatch(source, "^\d+(?:[\.,]\d+)?\s*[\*xX×]\s+\S", RegexOptions.IgnoreCase) Then
            Return True
        End If

        If source.Contains("|") OrElse source.Contains(";") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Converts extracted item records into line drafts. Records that are Nothing, or whose item
    ''' text is blank after whitespace is collapsed, are skipped. LineIndex counts on from the items
    ''' already in the draft.
    ''' </summary>
    Private Shared Sub ApplyStructuredItems(ByVal draft As VelratoInvoiceEntryDraft,
                                            ByVal items As IEnumerable(Of VelratoInvoiceExtractedItemLine),
                                            ByVal logContext As SilaAiLogContext)
        If draft Is Nothing OrElse items Is Nothing Then
            Return
        End If
        If draft.Items Is Nothing Then
            draft.Items = New List(Of VelratoInvoiceEntryLineDraft)()
        End If

        For Each source As VelratoInvoiceExtractedItemLine In items
            If source Is Nothing Then
                Continue For
            End If

            Dim itemText As String = Regex.Replace((If(source.ItemText, "")).Trim(), "\s+", " ")
            If itemText = "" Then
                Continue For
            End If

            ' A missing or non-positive quantity becomes 1, and any other quantity is rounded to
            ' three decimals.
            Dim quantity As Decimal = If(source.Quantity <= 0D, 1D, Math.Round(source.Quantity, 3))
            Dim parsedQuantity As VelratoInvoiceEntryLineDraft = Nothing
            ' When the item text itself carries quantity syntax such as "قلم x 4", it is parsed
            ' again. The parsed name replaces the raw text, and a positive parsed quantity
            ' overrides the record's quantity.
            If HasExplicitQuantitySyntax(itemText) Then
                parsedQuantity = ParseItemSegment(itemText, logContext)
                If parsedQuantity IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(parsedQuantity.ItemText) Then
                    itemText = parsedQuantity.ItemText
                    If parsedQuantity.FatoraKmia > 0D Then
                        quantity = Math.Round(parsedQuantity.FatoraKmia, 3)
                    End If
                End If
            End If

            Dim line As New VelratoInvoiceEntryLineDraft() With {
                .RawText = If(source.SourceLine, itemText),
                .OriginalLineText = If(source.SourceLine, itemText),
                .LineIndex = draft.Items.Count + 1,
                .ItemText = itemText,
                .FatoraKmia = quantity,
                .Kmia = quantity,
                .Note = CleanNote(source.Note)
            }

            ' Price priority is: a price parsed from the item text, then the record's Price, then
            ' Total divided by quantity. Example: Total 30 with quantity 4 gives 7.5.
            If parsedQuantity IsNot Nothing AndAlso parsedQuantity.Price.HasValue Then
                line.Price = Math.Round(parsedQuantity.Price.Value, 3)
            ElseIf source.Price.HasValue Then
                line.Price = Math.Round(source.Price.Value, 3)
            ElseIf source.Total.HasValue AndAlso quantity > 0D Then
                line.Price = Math.Round(source.Total.Value / quantity, 3)
            End If

            draft.Items.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' Recognises three explicit quantity forms: a label or unit word directly before a number
    ''' ("qty 3", "عدد 2"), a leading number, operator and word ("3 x قلم"), or an operator and
    ''' number at the end ("قلم * 3").
    ''' </summary>
    Private Shared Function HasExplicitQuantitySyntax(ByVal value As String) As Boolean
        Dim text As String = NormalizeDigits(If(value, "")).Trim()
        If text = "" Then
            Return False
        End If

        Dim qtyPattern As String = QuantityValuePattern()
        ' The lookahead "(?=\s|$)" stops a number that runs straight into other letters from
        ' counting as a labelled quantity.
        Dim qtyAfterLabelPattern As String = "(?:^|\s)(?:عدد|كمية|كميه|الكمية|الكميه|حبة|حبات|قطعة|قطع|pcs|pc|qty|quantity|q)\s*" & qtyPattern & "(?=\s|$)"
        If Regex.IsMatch(text, qtyAfterLabelPattern, RegexOptions.IgnoreCase) Then
            Return True
        End If

        If Regex.IsMatch(text, "^(?:" & qtyPattern & ")\s*[\*xX×]\s+\S", RegexOptions.IgnoreCase) Then
            Return True
        End If

        If Regex.IsMatch(text, "\s+[\*xX×/]\s*(?:" & qtyPattern & ")\s*$", RegexOptions.IgnoreCase) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Splits a free-text segment into item drafts and adds each one whose item text is not empty.
    ''' currentLine is ByRef and ends on the last item added, so later quantity, price or note lines
    ''' in ApplyItemsText attach to it.
    ''' </summary>
    Private Shared Sub AddItemTextParts(ByVal draft As VelratoInvoiceEntryDraft,
                                        ByVal segment As String,
                                        ByRef currentLine As VelratoInvoiceEntryLineDraft,
                                        Optional ByVal logContext As SilaAiLogContext = Nothing)
        If draft Is Nothing Then
            Return
        End If

        Dim value As String = StripListPrefix((If(segment, "")).Trim())
        ' Removes one leading conjunction or items-introducing phrase, so "وفيها: قلم" is parsed
        ' as "قلم".
        value = Regex.Replace(value, "^(?:و\s+|وفيها\s*[:\.]?|فيها\s*[:\.]?|بها\s*[:\.]?|بالأصناف\s*[:\.]?|بالاصناف\s*[:\.]?|باصناف\s*[:\.]?|الأصناف\s*[:\.]?|الاصناف\s*[:\.]?)\s*", "", RegexOptions.IgnoreCase).Trim()
        value = value.Trim(" "c, "."c, "،"c, ","c, ";"c)
        If value = "" Then
            Return
        End If

        ' The first split is on Arabic comma, comma or semicolon, with the whitespace around them.
        Dim stageParts As String() = Regex.Split(value, "\s*(?:،|,|;)\s*")
        For Each stagePart As String In stageParts
            Dim text As String = (If(stagePart, "")).Trim()
            If text = "" Then
                Continue For
            End If

            ' The second split is on the conjunction "و", either standing alone between spaces or
            ' stuck to the start of the next word after a space.
            Dim parts As String() = Regex.Split(text, "\s+و\s+|\s+و(?=\S)")
            For Each partValue As String In parts
                Dim part As String = (If(partValue, "")).Trim()
                part = Regex.Replace(part, "^و\s*", "", RegexOptions.IgnoreCase).Trim()
                part = part.Trim(" "c, "."c, "،"c, ","c, ";"c)
                If part = "" Then
                    Continue For
                End If

                ' Parts that TemplateLineKey labels as another field are dropped. An "item" label
                ' is reduced to its value before parsing.
                Dim headline As String = TemplateLineKey(part, True)
                If headline <> "" AndAlso headline <> "item" Then
                    Continue For
                End If

                Dim partText As String = If(headline = "item", TemplateLineValue(part), part)
                Dim parsed As VelratoInvoiceEntryLineDraft = ParseItemSegment(partText, logContext)
                If parsed.ItemText = "" Then
                    Continue For
                End If

                parsed.LineIndex = draft.Items.Count + 1
                draft.Items.Add(parsed)
                currentLine = parsed
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the quantity only for a value that parses and is positive. Kmia is kept equal to
    ''' FatoraKmia, and zero, negative or unparsable text leaves the line unchanged.
    ''' </summary>
    Private Shared Sub ApplyLineQuantity(ByVal line As VelratoInvoiceEntryLineDraft,
                                         ByVal value As String)
        If line Is Nothing Then
            Return
        End If

        Dim quantity As Decimal = 0D
        If TryParseFirstDecimal(value, quantity) AndAlso quantity > 0D Then
            line.FatoraKmia = Math.Round(quantity, 3)
            line.Kmia = line.FatoraKmia
        End If
    End Sub

    ''' <summary>
    ''' Unlike quantity, a zero price is accepted. Only negative or unparsable values leave the
    ''' price as it was.
    ''' </summary>
    Private Shared Sub ApplyLinePrice(ByVal line As VelratoInvoiceEntryLineDraft,
                                      ByVal value As String)
        If line Is Nothing Then
            Return
        End If

        Dim price As Decimal = 0D
        If TryParseFirstDecimal(value, price) AndAlso price >= 0D Then
            line.Price = Math.Round(price, 3)
        End If
    End Sub

    ''' <summary>
    ''' Uses whole-string equality after NormalizeForMatch, not a substring search. A longer
    ''' sentence that contains a delete word returns False.
    ''' </summary>
    Private Shared Function IsDeletePendingItemCommand(ByVal value As String) As Boolean
        Dim normalized As String = NormalizeForMatch(value)
        If normalized = "" Then
            Return False
        End If

        Return normalized = "حذف" OrElse
               normalized = "احذف" OrElse
               normalized = "حذف الصنف" OrElse
               normalized = "الغاء الصنف" OrElse
               normalized = "إلغاء الصنف" OrElse
               normalized = "delete" OrElse
               normalized = "remove"
    End Function

    ''' <summary>
    ''' Reads the account name from the words after a customer or supplier preposition, up to the
    ''' start of the items phrase or the end of the text. "من\s+المورد" comes before the bare "من"
    ''' in the alternation, so the supplier word is consumed and not captured.
    ''' </summary>
    Private Shared Sub ExtractAccountText(ByVal draft As VelratoInvoiceEntryDraft, ByVal text As String)
        Dim match As Match = Regex.Match(text, "(?:باسم|للعميل|لعميل|للزبون|لزبون|من\s+المورد|من)\s+(.+?)(?=\s+(?:وفيها|فيها|بها|الأصناف|الاصناف|أصناف|اصناف|صنف)\b|$)", RegexOptions.IgnoreCase)
        If match.Success Then
            draft.AccountText = CleanAccountPhrase(match.Groups(1).Value)
        End If

        ' The fallback runs only while AccountText is still blank. It collapses whitespace and
        ' looks for an invoice-type phrase followed by "ل". It stops at store, cost-centre, items,
        ' discount or note keywords.
        If String.IsNullOrWhiteSpace(draft.AccountText) Then
            Dim simple As String = Regex.Replace(If(text, ""), "\s+", " ").Trim()
            match = Regex.Match(simple, "(?:فاتورة\s+(?:مبيعات|مشتريات)\s+ل)\s*(.+?)(?=\s+(?:من\s+المخزن|المخزن|مخزن|مركز|وفيها|فيها|بها|الأصناف|الاصناف|أصناف|اصناف|صنف|خصم|بيان|ملاحظة)\b|$)", RegexOptions.IgnoreCase)
            If match.Success Then
                draft.AccountText = CleanAccountPhrase(match.Groups(1).Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the items part of a whole request and parses it. With Singleline, the first pattern
    ''' captures everything after the keyword, including newlines, and hands it to ApplyItemsText.
    ''' </summary>
    Private Shared Sub ExtractItems(ByVal draft As VelratoInvoiceEntryDraft,
                                    ByVal text As String,
                                    ByVal logContext As SilaAiLogContext)
        Dim match As Match = Regex.Match(If(text, ""), "(?:وفيها|فيها|بها|بالأصناف|بالاصناف|باصناف|الأصناف|الاصناف|أصناف|اصناف|صنف)\s*[:\.]?\s*(.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If match.Success Then
            ApplyItemsText(draft, match.Groups(1).Value, logContext)
            Return
        End If

        Dim itemsBlock As String = ""
        match = Regex.Match(text, "(?:وفيها|فيها|بها|الأصناف|الاصناف|أصناف|اصناف|صنف)\s+(.+)$", RegexOptions.IgnoreCase)
        If match.Success Then
            itemsBlock = match.Groups(1).Value.Trim()
        End If
        If itemsBlock = "" Then
            Return
        End If

        ' A "و" before a quantity or price word is removed, so "قلم و كمية 3" stays one segment
        ' and the quantity is not split off as its own item.
        itemsBlock = Regex.Replace(itemsBlock, "\s+و\s*((?:كمية|كميه|عدد|بسعر|سعر)\s+)", " $1", RegexOptions.IgnoreCase)
        ' Whitespace before a word that starts with "و" becomes one space. The split below breaks
        ' only on a "و" that stands alone between spaces.
        itemsBlock = Regex.Replace(itemsBlock, "\s+و(?=\S)", " و", RegexOptions.IgnoreCase)
        Dim segments() As String = Regex.Split(itemsBlock, "\s*(?:،|,|;|\s+و\s+)\s*")
        For Each segmentValue As String In segments
            Dim segment As String = (If(segmentValue, "")).Trim()
            If segment = "" Then
                Continue For
            End If

            Dim parsed As VelratoInvoiceEntryLineDraft = ParseItemSegment(segment, logContext)
            If parsed.ItemText = "" Then
                Continue For
            End If
            parsed.LineIndex = draft.Items.Count + 1
            draft.Items.Add(parsed)
        Next
    End Sub

    ''' <summary>
    ''' Parses one item segment into a line draft. The note is removed first. Then come the operator
    ''' forms: item, quantity, operator and price; item, operator and quantity; quantity, operator
    ''' and item. After that a price word is handled, and then quantity forms from most to least
    ''' specific. Example: "سكر 3 x 12" gives price 12, quantity 3 and item "سكر".
    ''' </summary>
    Private Shared Function ParseItemSegment(ByVal segment As String, Optional ByVal logContext As SilaAiLogContext = Nothing) As VelratoInvoiceEntryLineDraft
        Dim line As New VelratoInvoiceEntryLineDraft() With {
            .RawText = segment
        }
        line.OriginalLineText = segment

        Dim value As String = NormalizeDigits(segment).Trim()
        Dim originalItemValue As String = value
        Dim detectedQuantity As Decimal = 1D
        Dim detectedPrice As Decimal = 0D
        ' The note runs from the note word to the end. It is cut out before quantity parsing so
        ' that digits inside the note are not read as a quantity.
        Dim noteMatch As Match = Regex.Match(value, "(?:ملاحظة|ملاحظه|بيان)\s+(.+)$", RegexOptions.IgnoreCase)
        If noteMatch.Success Then
            line.Note = CleanNote(noteMatch.Groups(1).Value)
            value = value.Replace(noteMatch.Value, " ")
        End If

        Dim qtyPattern As String = QuantityValuePattern()

        ' The compact form needs whitespace between the item and the quantity, and it keeps any
        ' tail text after the price as part of the item name.
        Dim compactMatch As Match = Regex.Match(value, "^(?<item>.+?)\s+(?<qty>" & qtyPattern & ")\s*[\*xX×]\s*(?<price>[0-9]+(?:[.,][0-9]+)?)(?:\s+(?<tail>.*))?$", RegexOptions.IgnoreCase)
        If compactMatch.Success AndAlso
           TryParseQuantityValue(compactMatch.Groups("qty").Value, detectedQuantity, logContext) AndAlso
           TryParseDecimal(compactMatch.Groups("price").Value, detectedPrice) Then
            line.Price = Math.Round(detectedPrice, 3)
            value = (compactMatch.Groups("item").Value & " " & compactMatch.Groups("tail").Value).Trim()
            LogInvoiceItemQuantityPattern(logContext, "item_qty_price_operator", originalItemValue, detectedQuantity)
        Else
            Dim operatorQuantityMatch As Match = Regex.Match(value, "^(?<item>.+?)\s*[\*xX×/]\s*(?<qty>" & qtyPattern & ")\s*$", RegexOptions.IgnoreCase)
            If operatorQuantityMatch.Success AndAlso
               TryParseQuantityValue(operatorQuantityMatch.Groups("qty").Value, detectedQuantity, logContext) Then
                value = operatorQuantityMatch.Groups("item").Value.Trim()
                LogInvoiceItemQuantityPattern(logContext, "item_operator_qty", originalItemValue, detectedQuantity)
            Else
                Dim quantityFirstOperatorMatch As Match = Regex.Match(value, "^(?<qty>" & qtyPattern & ")\s*[\*xX×]\s*(?<item>.+?)\s*$", RegexOptions.IgnoreCase)
                If quantityFirstOperatorMatch.Success AndAlso
                   TryParseQuantityValue(quantityFirstOperatorMatch.Groups("qty").Value, detectedQuantity, logContext) Then
                    value = quantityFirstOperatorMatch.Groups("item").Value.Trim()
                    LogInvoiceItemQuantityPattern(logContext, "qty_operator_item", originalItemValue, detectedQuantity)
                End If
            End If
        End If

        ' The price word is removed before the quantity patterns run. In "قلم سعر 5", the 5 is
        ' then not taken as a trailing quantity. A price found here replaces a price from the
        ' compact form.
        Dim priceMatch As Match = Regex.Match(value, "(?:بسعر|سعر)\s*([0-9]+(?:[.,][0-9]+)?)", RegexOptions.IgnoreCase)
        If priceMatch.Success AndAlso TryParseDecimal(priceMatch.Groups(1).Value, detectedPrice) Then
            line.Price = Math.Round(detectedPrice, 3)
            value = value.Replace(priceMatch.Value, " ")
        End If

        ' An explicit quantity word wins over the positional forms below. Only one quantity
        ' pattern from this chain is applied.
        Dim qtyWordMatch As Match = Regex.Match(value, "(?:عدد|كمية|كميه|الكمية|الكميه|qty|quantity|q)\s*(?<qty>" & qtyPattern & ")", RegexOptions.IgnoreCase)
        If qtyWordMatch.Success AndAlso TryParseQuantityValue(qtyWordMatch.Groups("qty").Value, detectedQuantity, logContext) Then
            value = value.Replace(qtyWordMatch.Value, " ")
            LogInvoiceItemQuantityPattern(logContext, "quantity_word", originalItemValue, detectedQuantity)
        Else
            Dim itemQuantityUnitMatch As Match = Regex.Match(value, "^(?<item>.+?)\s+(?<qty>" & qtyPattern & ")\s*(?:حبة|حبات|قطعة|قطع|pcs|pc)\s*$", RegexOptions.IgnoreCase)
            If itemQuantityUnitMatch.Success AndAlso TryParseQuantityValue(itemQuantityUnitMatch.Groups("qty").Value, detectedQuantity, logContext) Then
                value = itemQuantityUnitMatch.Groups("item").Value
                LogInvoiceItemQuantityPattern(logContext, "item_qty_unit", originalItemValue, detectedQuantity)
            Else
                Dim leadingQuantityMatch As Match = Regex.Match(value, "^(?<qty>" & qtyPattern & ")\s+(.+)$", RegexOptions.IgnoreCase)
                If leadingQuantityMatch.Success AndAlso TryParseQuantityValue(leadingQuantityMatch.Groups("qty").Value, detectedQuantity, logContext) Then
                    ' Groups(1) is the unnamed "(.+)" capture, because .NET numbers unnamed groups
                    ' before named ones.
                    value = leadingQuantityMatch.Groups(1).Value
                    LogInvoiceItemQuantityPattern(logContext, "leading_qty", originalItemValue, detectedQuantity)
                Else
                    ' Last resort: a number at the end of the text. Example: "قلم 4" gives item
                    ' "قلم" and quantity 4.
                    Dim trailingQuantityMatch As Match = Regex.Match(value, "(.+?)\s+(?<qty>" & qtyPattern & ")$", RegexOptions.IgnoreCase)
                    If trailingQuantityMatch.Success AndAlso TryParseQuantityValue(trailingQuantityMatch.Groups("qty").Value, detectedQuantity, logContext) Then
                        value = trailingQuantityMatch.Groups(1).Value
                        LogInvoiceItemQuantityPattern(logContext, "trailing_qty", originalItemValue, detectedQuantity)
                    End If
                End If
            End If
        End If

        ' TryParseQuantityValue sets its ByRef output to 0 when parsing fails, and a zero or
        ' negative result is shown as 1 here. Kmia mirrors FatoraKmia.
        line.FatoraKmia = If(detectedQuantity <= 0D, 1D, Math.Round(detectedQuantity, 3))
        line.Kmia = line.FatoraKmia
        Dim itemTextValue As String = CleanItemTextAfterQuantityParse(value)
        line.ItemText = itemTextValue
        Return line
    End Function

    ''' <summary>
    ''' A quantity is either digits with an optional '.' or ',' decimal part, or one of a fixed set
    ''' of Arabic number words. TryParseQuantityValue turns the words into numbers.
    ''' </summary>
    Private Shared Function QuantityValuePattern() As String
        Dim numericPattern As String = "[0-9]+(?:[.,][0-9]+)?"
        Dim arabicNumberPattern As String = "صفر|واحد|واحدة|واحده|اثنين|اثنان|اثنتين|اثنتان|ثلاثة|ثلاثه|اربعة|أربعة|اربعه|خمسة|خمسه|ستة|سته|سبعة|سبعه|ثمانية|ثمانيه|تسعة|تسعه|عشرة|عشره"
        Return "(?:" & numericPattern & "|" & arabicNumberPattern & ")"
    End Function

    Private Shared Function TryParseQuantityValue(ByVal value As String,
                                                  ByRef quantity As Decimal,
                                                  ByVal logContext As SilaAiLogContext) As Boolean
        quantity = 0D
        Dim rawValue As String = (If(value, "")).Trim()
        If rawValue = "" Then
            Return False
        End If

        ' Digits are tried first. Number words go through
        ' VelratoCanonicalTerms.TryExtractLeadingNumber. On failure the quantity is left at 0.
        If TryParseDecimal(rawValue, quantity) Then
            Return True
        End If

        Dim outQuantity As Decimal = 0D
        If VelratoCanonicalTerms.TryExtractLeadingNumber(rawValue, outQuantity) Then
            quantity = outQuantity
            Return True
        End If

        Return False
    End Function

    Private Shared Sub LogInvoiceItemQuantityPattern(ByVal logContext As SilaAiLogContext,
                                                     ByVal patternName As String,
                                                     ByVal source As String,
                                                     ByVal quantity As Decimal)
    End Sub

    ''' <summary>
    ''' Removes leftover standalone quantity or unit words and the operators '*', '×' and '/', then
    ''' collapses whitespace. Letter 'x' is left alone because it can be part of a name. Example:
    ''' "قلم ×" becomes "قلم".
    ''' </summary>
    Private Shared Function CleanItemTextAfterQuantityParse(ByVal value As String) As String
        Dim result As String = (If(value, "")).Trim()
        result = Regex.Replace(result, "(?:^|\s)(?:عدد|كمية|كميه|الكمية|الكميه|حبة|حبات|قطعة|قطع|pcs|pc|qty|quantity|q)(?=\s|$)", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "[\*×/]+", " ")
        result = Regex.Replace(result, "\s+", " ").Trim()
        Return result
    End Function

    ''' <summary>
    ''' Digits are normalised first. The first number after a discount word is rounded to three
    ''' decimals, and Discount changes only when that number parses.
    ''' </summary>
    Private Shared Sub ExtractDiscount(ByVal draft As VelratoInvoiceEntryDraft, ByVal text As String)
        Dim match As Match = Regex.Match(NormalizeDigits(text), "(?:خصم|الخصم)\s*([0-9]+(?:[.,][0-9]+)?)", RegexOptions.IgnoreCase)
        Dim discount As Decimal = 0D
        If match.Success AndAlso TryParseDecimal(match.Groups(1).Value, discount) Then
            draft.Discount = Math.Round(discount, 3)
        End If
    End Sub

End Class
