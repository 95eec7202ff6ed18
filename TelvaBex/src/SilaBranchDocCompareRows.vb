' Compares a company copy and a branch copy of one document, each supplied as Section/Field/Value
' rows, and builds two parallel display tables with a Differs flag on each row plus a count of
' flagged rows. Build reads both inputs into a header dictionary and per-line dictionaries. It
' fills a missing branch total from its lines, then compares header fields in a fixed order.
' Finally it pairs lines by item id and occurrence and compares each pair field by field.
' SameValue decides equality per field kind, ShowValue formats each side through a caller-supplied
' resolver for id fields, and every row added to one output table is matched by a row at the same
' position in the other.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization

Friend NotInheritable Class SilaBranchDocCompareRows

    Friend Const HeaderSection As String = "بيانات المستند"
    Friend Const DecisionSection As String = "القرار"
    Friend Const DecisionField As String = "الإجراء"
    Friend Const DeleteText As String = "حذف هذا المستند"
    Friend Const KeepText As String = "يبقى المستند"
    Friend Const NewCardText As String = "بطاقة جديدة من الفرع"
    Friend Const ServiceHeaderSection As String = "رأس المستند"
    Friend Const AsCompanyText As String = "كما في الشركة"

    ''' <summary>
    ''' Fixed order in which header fields are compared and emitted; any other header field read
    ''' from the input is kept in the Doc but never produces an output row.
    ''' </summary>
    Private Shared ReadOnly HeaderFields() As String =
        {"date", "number", "account_id", "store_id", "currency_id", "rate", "discount", "total",
         "note", "deleted", "name", "cost"}

    ''' <summary>
    ''' Fixed order of line fields; as with HeaderFields, unlisted line fields are ignored in the
    ''' output.
    ''' </summary>
    Private Shared ReadOnly LineFields() As String =
        {"item_id", "unit_id", "quantity", "price", "note"}

    ''' <summary>
    ''' Maps incoming captions back to field keys so that rows labelled by caption or by key
    ''' compare as the same field. Several captions share one key: both number captions map to
    ''' "number", and all note captions map to "note".
    ''' </summary>
    Private Shared ReadOnly FromCaption As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"التاريخ", "date"},
        {"الرقم", "number"},
        {"رقم المستند", "number"},
        {"الحساب", "account_id"},
        {"المخزن", "store_id"},
        {"العملة", "currency_id"},
        {"سعر الصرف", "rate"},
        {"الخصم", "discount"},
        {"ملاحظة", "note"},
        {"البيان", "note"},
        {"ملاحظة السطر", "note"},
        {"الإجمالي", "total"},
        {"محذوف", "deleted"},
        {"اسم أمر العمل", "name"},
        {"تكلفة أمر العمل", "cost"},
        {"الصنف", "item_id"},
        {"الوحدة", "unit_id"},
        {"الكمية", "quantity"},
        {"السعر", "price"}
    }

    ''' <summary>
    ''' Inverse of FromCaption for display: "note" gets a different caption on lines than in the
    ''' header, but both captions map back to "note", so rows built here can be read again and
    ''' compare as the same field; unknown keys pass through unchanged.
    ''' </summary>
    Friend Shared Function FieldCaption(ByVal field As String, ByVal line As Boolean) As String
        Select Case field
            Case "date" : Return "التاريخ"
            Case "number" : Return "رقم المستند"
            Case "account_id" : Return "الحساب"
            Case "store_id" : Return "المخزن"
            Case "currency_id" : Return "العملة"
            Case "rate" : Return "سعر الصرف"
            Case "discount" : Return "الخصم"
            Case "total" : Return "الإجمالي"
            Case "note" : Return If(line, "ملاحظة السطر", "البيان")
            Case "deleted" : Return "محذوف"
            Case "name" : Return "اسم أمر العمل"
            Case "cost" : Return "تكلفة أمر العمل"
            Case "item_id" : Return "الصنف"
            Case "unit_id" : Return "الوحدة"
            Case "quantity" : Return "الكمية"
            Case "price" : Return "السعر"
            Case Else : Return field
        End Select
    End Function


    ''' <summary>
    ''' Differences equals the number of rows whose Differs is True in either table, including the
    ''' decision row when deleting, because every flagged row increments it exactly once.
    ''' </summary>
    Friend NotInheritable Class Result
        Public Company As DataTable
        Public Branch As DataTable
        Public Differences As Integer
    End Class

    ''' <summary>
    ''' Parsed form of an input table: header fields in one dictionary, and each distinct non-header
    ''' section value as one line dictionary, in order of first appearance.
    ''' </summary>
    Private NotInheritable Class Doc
        Public ReadOnly Header As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Public ReadOnly Lines As New List(Of Dictionary(Of String, String))()
    End Class

    ''' <summary>
    ''' Pairs a company line with a branch line; either side stays Nothing when no counterpart was
    ''' found.
    ''' </summary>
    Private NotInheritable Class LineSlot
        Public Company As Dictionary(Of String, String)
        Public Branch As Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' Expects Section, Field and Value columns; a Nothing table yields an empty Doc. Any section
    ''' other than the two header names is treated as a line identifier, and rows sharing it merge
    ''' into one line, with a repeated field overwriting the earlier value.
    ''' </summary>
    Private Shared Function Read(ByVal table As DataTable) As Doc
        Dim doc As New Doc()
        If table Is Nothing Then Return doc
        Dim lines As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.Ordinal)
        For Each row As DataRow In table.Rows
            Dim section As String = Convert.ToString(row("Section"), CultureInfo.InvariantCulture)
            ' Canonicalizing here lets a row labelled by caption and one labelled by key land on
            ' the same dictionary entry.
            Dim field As String = CanonicalField(Convert.ToString(row("Field"), CultureInfo.InvariantCulture))
            Dim value As String = Convert.ToString(row("Value"), CultureInfo.InvariantCulture)
            If section = "header" OrElse section = ServiceHeaderSection Then
                doc.Header(field) = value
                Continue For
            End If
            Dim current As Dictionary(Of String, String) = Nothing
            If Not lines.TryGetValue(section, current) Then
                current = New Dictionary(Of String, String)(StringComparer.Ordinal)
                lines(section) = current
                doc.Lines.Add(current)
            End If
            current(field) = value
        Next
        Return doc
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string, and text is trimmed before lookup; unknown text is returned
    ''' trimmed rather than as given.
    ''' </summary>
    Private Shared Function CanonicalField(ByVal field As String) As String
        Dim canonical As String = Nothing
        Dim key As String = If(field, "").Trim()
        If FromCaption.TryGetValue(key, canonical) Then Return canonical
        Return key
    End Function

    Private Shared Function IsNumberField(ByVal field As String) As Boolean
        Return field = "rate" OrElse field = "discount" OrElse field = "total" _
            OrElse field = "cost" OrElse field = "quantity" OrElse field = "price"
    End Function

    Private Shared Function IsIdField(ByVal field As String) As Boolean
        Return field = "account_id" OrElse field = "store_id" OrElse field = "currency_id" _
            OrElse field = "item_id" OrElse field = "unit_id"
    End Function

    ''' <summary>
    ''' For id fields "0" means no selection, so "0", blank and Nothing all compare equal and
    ''' display as empty.
    ''' </summary>
    Private Shared Function NoChoice(ByVal text As String) As String
        Dim value As String = If(text, "").Trim()
        Return If(value = "0", "", value)
    End Function

    Private Shared Function TryDecimal(ByVal text As String, ByRef value As Decimal) As Boolean
        Return Decimal.TryParse(If(text, "").Trim(), NumberStyles.Number,
            CultureInfo.InvariantCulture, value)
    End Function

    Private Shared Function TryDate(ByVal text As String, ByRef value As Date) As Boolean
        Return Date.TryParse(If(text, "").Trim(), CultureInfo.InvariantCulture,
            DateTimeStyles.None, value)
    End Function

    ''' <summary>
    ''' Only "1" or "True" in any case count as yes; blank, "0", "False" and anything else count as
    ''' no.
    ''' </summary>
    Private Shared Function IsYes(ByVal text As String) As Boolean
        Dim value As String = If(text, "").Trim()
        Return value = "1" OrElse String.Equals(value, "True", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Numeric fields compare as decimals, so "2.50" equals "2.5"; dates compare by day only,
    ''' ignoring time; deleted compares as yes/no; ids treat "0" as blank. When either side of a
    ''' number or date fails to parse, control falls through to a trimmed ordinal text comparison,
    ''' so "abc" vs "abc " is equal.
    ''' </summary>
    Friend Shared Function SameValue(ByVal field As String, ByVal a As String, ByVal b As String) As Boolean
        Dim decA As Decimal, decB As Decimal, dateA As Date, dateB As Date
        If IsNumberField(field) Then
            If TryDecimal(a, decA) AndAlso TryDecimal(b, decB) Then Return decA = decB
        ElseIf field = "date" Then
            If TryDate(a, dateA) AndAlso TryDate(b, dateB) Then Return dateA.Date = dateB.Date
        ElseIf field = "deleted" Then
            Return IsYes(a) = IsYes(b)
        ElseIf IsIdField(field) Then
            Return String.Equals(NoChoice(a), NoChoice(b), StringComparison.Ordinal)
        End If
        Return String.Equals(If(a, "").Trim(), If(b, "").Trim(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Blank input shows as blank. Dates become yyyy/MM/dd, ids go through resolve(field, value),
    ''' and numbers drop trailing zeros with at most four decimals ("12.50000" shows "12.5", "3.00"
    ''' shows "3"). Unparseable values and other fields are returned trimmed.
    ''' </summary>
    Friend Shared Function ShowValue(ByVal field As String, ByVal raw As String,
                                     ByVal resolve As Func(Of String, String, String)) As String
        Dim value As String = If(raw, "").Trim()
        If value = "" Then Return ""
        Select Case field
            Case "date"
                Dim parsedDate As Date
                If TryDate(value, parsedDate) Then
                    Return parsedDate.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
                End If
            ' Without a resolver, a non-zero id falls through and is shown as its raw trimmed
            ' text.
            Case "account_id", "store_id", "currency_id", "item_id", "unit_id"
                If NoChoice(value) = "" Then Return ""
                If resolve IsNot Nothing Then Return resolve(field, value)
            Case "deleted"
                Return If(IsYes(value), "نعم", "لا")
            Case Else
                Dim number As Decimal
                If IsNumberField(field) AndAlso TryDecimal(value, number) Then
                    Return number.ToString("0.####", CultureInfo.InvariantCulture)
                End If
        End Select
        Return value
    End Function

    ''' <summary>
    ''' Gives a branch cell the AsCompanyText marker when the branch lacks a field the company has a
    ''' non-empty value for, so the cell reads as inherited instead of blank.
    ''' </summary>
    Private Shared Function AsCompany(ByVal companyStates As Boolean, ByVal companyShown As String) As String
        If Not companyStates OrElse companyShown = "" Then Return ""
        Return AsCompanyText
    End Function

    ''' <summary>
    ''' Both output tables share this schema, the input columns plus Differs, so an output table can
    ''' itself be passed back through Read.
    ''' </summary>
    Private Shared Function NewRows() As DataTable
        Dim table As New DataTable("rows")
        table.Columns.Add("Section", GetType(String))
        table.Columns.Add("Field", GetType(String))
        table.Columns.Add("Value", GetType(String))
        table.Columns.Add("Differs", GetType(Boolean))
        Return table
    End Function

    Private Shared Sub Add(ByVal table As DataTable, ByVal section As String,
                           ByVal field As String, ByVal value As String, ByVal differs As Boolean)
        table.Rows.Add(section, field, value, differs)
    End Sub

    Friend Shared Function Build(ByVal company As DataTable, ByVal branch As DataTable,
                                 ByVal deleting As Boolean,
                                 ByVal resolve As Func(Of String, String, String)) As Result
        Dim companyDoc As Doc = Read(company)
        Dim branchDoc As Doc = Read(branch)
        Dim result As New Result() With {.Company = NewRows(), .Branch = NewRows()}

        ' In deletion mode the decision row comes first in both tables and counts as one
        ' difference. The flag also disables the total backfill, the AsCompany marker and the
        ' flagging of unpaired lines.
        If deleting Then
            Add(result.Company, DecisionSection, DecisionField, KeepText, True)
            Add(result.Branch, DecisionSection, DecisionField, DeleteText, True)
            result.Differences = 1
        End If

        ' When the branch header has no total, it is derived as the sum of quantity times price
        ' over lines where both parse; lines (2, 5.5) and (1, 10) give 21. Lines missing either
        ' value are skipped, and if none qualify the total stays absent. This runs before the
        ' header loop so the derived total is compared with the company's.
        If Not deleting AndAlso Not branchDoc.Header.ContainsKey("total") Then
            Dim total As Decimal = 0D
            Dim counted As Boolean = False
            For Each line In branchDoc.Lines
                Dim qtyText As String = Nothing
                Dim priceText As String = Nothing
                Dim qty, price As Decimal
                If line.TryGetValue("quantity", qtyText) AndAlso line.TryGetValue("price", priceText) _
                   AndAlso TryDecimal(qtyText, qty) AndAlso TryDecimal(priceText, price) Then
                    total += qty * price
                    counted = True
                End If
            Next
            If counted Then
                ' Written with the invariant culture so TryDecimal in SameValue and ShowValue
                ' parses it back.
                branchDoc.Header("total") = total.ToString(CultureInfo.InvariantCulture)
            End If
        End If

        For Each field In HeaderFields
            Dim companyValue As String = Nothing
            Dim branchValue As String = Nothing
            Dim hasCompany As Boolean = companyDoc.Header.TryGetValue(field, companyValue)
            Dim hasBranch As Boolean = branchDoc.Header.TryGetValue(field, branchValue)
            ' A field absent on both sides produces no row; a header field present on only one
            ' side is shown but not flagged, since differs needs both values.
            If hasCompany OrElse hasBranch Then
                Dim differs As Boolean = hasCompany AndAlso hasBranch AndAlso
                    Not SameValue(field, companyValue, branchValue)
                Add(result.Company, HeaderSection, FieldCaption(field, False),
                    If(hasCompany, ShowValue(field, companyValue, resolve), ""), differs)
                Add(result.Branch, HeaderSection, FieldCaption(field, False),
                    If(hasBranch, ShowValue(field, branchValue, resolve),
                       AsCompany(hasCompany AndAlso Not deleting, ShowValue(field, companyValue, resolve))),
                    differs)
                If differs Then result.Differences += 1
            End If
        Next

        ' Company lines become slots first, in order. Each branch line then claims the slot with
        ' the same key if it is still unpaired, otherwise it is appended, so output lists company
        ' order followed by unmatched branch lines.
        Dim slots As New List(Of LineSlot)()
        Dim unmatched As New Dictionary(Of String, LineSlot)(StringComparer.Ordinal)
        ' Occurrence counts per item id, cleared between sides so that the second line for item X
        ' on each side gets the same key "X#2".
        Dim seen As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        For Each companyLine In companyDoc.Lines
            Dim slot As New LineSlot() With {.Company = companyLine}
            slots.Add(slot)
            ' slots.Count here equals the one-based position of this company line, matching the
            ' position counter used for branch lines.
            unmatched(KeyOf(companyLine, seen, slots.Count)) = slot
        Next
        seen.Clear()
        Dim position As Integer = 0
        For Each branchLine In branchDoc.Lines
            position += 1
            Dim key As String = KeyOf(branchLine, seen, position)
            Dim slot As LineSlot = Nothing
            If unmatched.TryGetValue(key, slot) AndAlso slot.Branch Is Nothing Then
                slot.Branch = branchLine
            Else
                slot = New LineSlot() With {.Branch = branchLine}
                slots.Add(slot)
            End If
        Next

        Dim lineNumber As Integer = 0
        For Each slot In slots
            lineNumber += 1
            Dim itemId As String = ""
            ' TryGetValue leaves itemId as Nothing when absent, which compares equal to "" in
            ' Visual Basic, so a line without a company item id falls back to the branch's.
            If slot.Company IsNot Nothing Then slot.Company.TryGetValue("item_id", itemId)
            If itemId = "" AndAlso slot.Branch IsNot Nothing Then slot.Branch.TryGetValue("item_id", itemId)
            Dim itemName As String = ShowValue("item_id", itemId, resolve)
            ' Section label is a fixed prefix, the slot number and, when resolvable, the item
            ' name, e.g. slot 3 with item shown as X gives the prefix, 3, then ": X".
            Dim section As String = "السطر " & lineNumber.ToString(CultureInfo.InvariantCulture) &
                If(itemName = "", "", ": " & itemName)
            ' A slot with only one side flags every field it has as different (outside deletion
            ' mode) and suppresses the AsCompany marker, so a line the branch lacks shows blank
            ' cells.
            Dim missing As Boolean = Not deleting AndAlso (slot.Company Is Nothing OrElse slot.Branch Is Nothing)
            For Each field In LineFields
                Dim companyValue As String = Nothing
                Dim branchValue As String = Nothing
                Dim hasCompany As Boolean = slot.Company IsNot Nothing AndAlso slot.Company.TryGetValue(field, companyValue)
                Dim hasBranch As Boolean = slot.Branch IsNot Nothing AndAlso slot.Branch.TryGetValue(field, branchValue)
                If hasCompany OrElse hasBranch Then
                    Dim differs As Boolean = missing OrElse (hasCompany AndAlso hasBranch AndAlso
                                                             Not SameValue(field, companyValue, branchValue))
                    Add(result.Company, section, FieldCaption(field, True),
                        If(hasCompany, ShowValue(field, companyValue, resolve), ""), differs)
                    Add(result.Branch, section, FieldCaption(field, True),
                        If(hasBranch, ShowValue(field, branchValue, resolve),
                           AsCompany(hasCompany AndAlso Not missing AndAlso Not deleting,
                                     ShowValue(field, companyValue, resolve))),
                        differs)
                    If differs Then result.Differences += 1
                End If
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Lines with a blank or absent item id are keyed by position as "#n", so they pair only with a
    ''' same-position blank-item line on the other side. Other lines are keyed by trimmed item id
    ''' plus occurrence count: item 7 appearing twice gives "7#1" then "7#2".
    ''' </summary>
    Private Shared Function KeyOf(ByVal line As Dictionary(Of String, String),
                                  ByVal seen As Dictionary(Of String, Integer),
                                  ByVal position As Integer) As String
        Dim itemId As String = Nothing
        If Not line.TryGetValue("item_id", itemId) OrElse String.IsNullOrWhiteSpace(itemId) Then
            Return "#" & position.ToString(CultureInfo.InvariantCulture)
        End If
        itemId = itemId.Trim()
        Dim count As Integer = 0
        seen.TryGetValue(itemId, count)
        count += 1
        seen(itemId) = count
        Return itemId & "#" & count.ToString(CultureInfo.InvariantCulture)
    End Function

End Class
