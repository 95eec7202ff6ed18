' Builds SQL Server text for invoice reports. A loose field key is first mapped to a canonical key
' by NormalizeInvoiceMovementColumnKey, and BuildInvoiceMovementColumnExpressionPatched then turns
' that key into one aliased select-list expression, with its alias text built by U. AddJoin and
' ContainsIgnoreCase maintain string lists without case-insensitive duplicates. BuildInvoiceDetail
' and BuildInvoiceDetailForHeader each prepare a condition list and hand it to
' BuildInvoiceDetailSql. The column expressions name the table aliases a, s, t, st, tc, mandob,
' ship, u, nativeCommission and nativeMargin, so the caller's FROM clause must define every alias
' a chosen column uses.
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaSqlSelectBuilder
    ''' <summary>
    ''' An empty string is the "no column" result. It is returned for unrecognised keys and for the
    ''' profit column when includeProfit is False, so callers must skip empty results rather than
    ''' add them to the select list.
    ''' </summary>
    Private Shared Function BuildInvoiceMovementColumnExpressionPatched(fieldKey As String, includeProfit As Boolean, hasSpecificDocumentScope As Boolean) As String
        ' Synonyms such as "total" or "fatora_total" are normalized first, so each of them reaches
        ' the same case below.
        Dim key As String = NormalizeInvoiceMovementColumnKey(fieldKey)
        Select Case key
            Case "invoice_id"
                Return "a.FatoraID AS [" & U("0631064742064830603406450020") & "]"
            Case "invoice_no"
                ' A NULL or empty document number falls back to the invoice ID, in the same way as
                ' the DocumentNo column of the detail query.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(100), a.DocumentNo), N" & ChrW(39) & ChrW(39) & "), CONVERT(NVARCHAR(100), a.FatoraID)) AS [" & U("06310633062706410645003206" & "27064506440633002006440641064A0629") & "]"
            Case "document_type"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), s.SheetName), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("0646064806390629002006310646002006390645") & "]"
            Case "account_name"
                ' If either TreeNum or TreeName is NULL, the concatenation is NULL and the column
                ' becomes empty text.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N" & ChrW(39) & "-" & ChrW(39) & " + t.TreeName), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("062F002006440662062A") & "]"
            Case "invoice_total"
                Return "ISNULL(a.FatoraTotal, 0) AS [" & U("0625062C062C0627064A0629") & "]"
            Case "invoice_discount"
                Return "ISNULL(a.FatoraAlkhasm, 0) AS [" & U("062E0635") & "]"
            Case "invoice_net"
                Return "ISNULL(a.FatoraAlsafy, 0) AS [" & U("0627064406380627064506280622") & "]"
            Case "invoice_paid"
                Return "ISNULL(a.FatoraAlmadfo, 0) AS [" & U("062706440645062F") & "]"
            Case "invoice_remaining"
                Return "ISNULL(a.FatoraAlbaqy, 0) AS [" & U("0628062706440628") & "]"
            Case "mandob_value"
                ' This expression depends on the caller joining a source aliased nativeCommission
                ' that exposes TotalBaseQema.
                Return "" & "nativeCommission.TotalBaseQema" & " AS [" & U("06310633064506280644") & "]"
            Case "invoice_profit"
                If Not includeProfit Then
                    Return ""
                End If
                ' The value comes from a source aliased nativeMargin, which the caller must join
                ' whenever profit is included.
                Return "nativeMargin.TotalMargin AS [" & U("0631064A06310648064A402061140461EA1485554C7665") & "]"
            Case "store_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), st.StoreName), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("0633064406440637") & "]"
            Case "cost_center_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), tc.TreeCostName), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("0645064506410644003200640CC46C00640008076A") & "]"
            Case "mandob_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), mandob.TreeNum + N" & ChrW(39) & "-" & ChrW(39) & " + mandob.TreeName), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("0645064506410644003200640CC46C00640008076A") & "]"
            Case "shipping_company_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), ship.ShippingComName), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("0634063206A81EA5844C") & "]"
            Case "work_order"
                Return "a.GarmetraAmalID AS [" & U("06310643062" & "706440633") & "]"
            Case "save_user_name"
                ' The user name is used first, then the raw SaveUser value as text, and otherwise
                ' empty text.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), u.UserName), N" & ChrW(39) & ChrW(39) & "), CONVERT(NVARCHAR(50), a.SaveUser), N" & ChrW(39) & ChrW(39) & ") AS [" & U("064606310627064406C8") & "]"
            Case "invoice_note"
                ' The first non-empty value among the detail note, the note and the receipt note
                ' is used.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(MAX), a.FatoraDetailsNote), N" & ChrW(39) & ChrW(39) & "), NULLIF(CONVERT(NVARCHAR(MAX), a.Note), N" & ChrW(39) & ChrW(39) & "), NULLIF(CONVERT(NVARCHAR(MAX), a.RecNote), N" & ChrW(39) & ChrW(39) & "), N" & ChrW(39) & ChrW(39) & ") AS [" & U("0645002006421641066706299337") & "]"
            Case "document_date"
                Return "CAST(a.DocumentDate AS date) AS [" & U("062A064706556106") & "]"
            Case "document_datetime"
                ' DATEDIFF from 0 counts the seconds since the base date, and that count is added
                ' to midnight of DocumentDate. For example, when SaveTime holds 14:07:33 on the
                ' base date, 50853 seconds are added, which gives DocumentDate at 14:07:33.
                Return "DATEADD(SECOND, DATEDIFF(SECOND, 0, a.SaveTime), CAST(a.DocumentDate AS DATETIME)) AS [" & U("06220650062A") & "]"
            Case "days_overdue"
                ' The result is positive once the due date has passed, negative before it, and
                ' NULL when EstehqaqDate is NULL.
                Return "DATEDIFF(DAY, a.EstehqaqDate, GETDATE()) AS [" & U("0638064802310627") & "]"
            Case "invoice_status"
                ' The WHEN branches are tested in order. A deleted row takes the first label even
                ' if it is also waiting, and only rows matching none of the three tests take the
                ' ELSE label.
                Return "CASE WHEN ISNULL(a.Del, 0) = 1 THEN N" & ChrW(39) & U("0645068106557208") & ChrW(39) & " WHEN ISNULL(a.DocumentWait, 0) = 1 THEN N" & ChrW(39) & U("064506780642") & ChrW(39) & " WHEN ISNULL(a.FatoraType, 0) = 2 THEN N" & ChrW(39) & U("06110644") & ChrW(39) & " ELSE N" & ChrW(39) & U("062A0645") & ChrW(39) & " END AS [" & U("064806110639088F") & "]"
            Case "payment_type"
                ' A non-zero card payment is tested before the account, so a row with both takes
                ' the first label.
                Return "CASE WHEN ISNULL(a.FatoraAlmadfoCard, 0) <> 0 THEN N" & ChrW(39) & U("0645068706650628064A2020641DA17B4303") & ChrW(39) & " WHEN ISNULL(a.TreeID, 0) <> 0 THEN N" & ChrW(39) & U("0622063406A10641") & ChrW(39) & " ELSE N" & ChrW(39) & U("0646064406363641") & ChrW(39) & " END AS [" & U("062307410639") & "]"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Each token separated by spaces or tabs is read as a hexadecimal UTF-16 code unit and
    ''' appended. For example, "0041 0042" gives "AB". A null input gives an empty string.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim parts() As String = (If(hexText, "")).Trim().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New System.Text.StringBuilder()
        For Each part In parts
            Dim code As Integer
            ' A token that does not parse as a hexadecimal Integer is skipped without raising an
            ' error.
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, code) Then
                builder.Append(ChrW(code))
            End If
        Next
        Return builder.ToString()
    End Function

    Private Shared Function NormalizeInvoiceMovementColumnKey(fieldKey As String) As String
        ' Null becomes "". Every key is trimmed and lower-cased, and an unknown key passes through
        ' unchanged, which then falls into Case Else in the builder above.
        Dim key As String = (If(fieldKey, "")).Trim().ToLowerInvariant()
        Select Case key
            Case "fatora_id", "invoice_id", "internal_invoice_id"
                Return "invoice_id"
            Case "invoice_no", "document_no", "invoice_number"
                Return "invoice_no"
            Case "document_type", "sheet_name", "document_type_name"
                Return "document_type"
            Case "account_name", "tree_name", "customer_name", "supplier_name"
                Return "account_name"
            Case "invoice_total", "fatora_total", "total"
                Return "invoice_total"
            Case "invoice_discount", "fatora_discount", "discount"
                Return "invoice_discount"
            Case "invoice_net", "fatora_net", "net"
                Return "invoice_net"
            Case "invoice_paid", "paid"
                Return "invoice_paid"
            Case "invoice_remaining", "remaining"
                Return "invoice_remaining"
            Case "save_user_name", "user_name", "save_user"
                Return "save_user_name"
            Case "invoice_note", "note"
                Return "invoice_note"
            Case "document_date", "invoice_date"
                Return "document_date"
            Case "document_datetime"
                Return "document_datetime"
            Case "days_overdue"
                Return "days_overdue"
            Case "payment_type", "sadad_type"
                Return "payment_type"
            Case "store_name"
                Return "store_name"
            Case "cost_center_name", "tree_cost_name"
                Return "cost_center_name"
            Case "mandob_name"
                Return "mandob_name"
            Case "shipping_company_name"
                Return "shipping_company_name"
            Case "work_order"
                Return "work_order"
            Case "invoice_profit", "profit"
                Return "invoice_profit"
            Case "mandob_value"
                Return "mandob_value"
            ' Several raw status fields are mapped to the one combined status column.
            Case "invoice_status", "status", "document_wait", "del", "fatora_type"
                Return "invoice_status"
            Case Else
                Return key
        End Select
    End Function
    ''' <summary>
    ''' The comparison ignores case but not surrounding spaces, and the first occurrence keeps its
    ''' place. A null list or blank join text is ignored.
    ''' </summary>
    Private Shared Sub AddJoin(joins As List(Of String), joinSql As String)
        If joins Is Nothing OrElse String.IsNullOrWhiteSpace(joinSql) Then
            Return
        End If

        For Each existing In joins
            If String.Equals(existing, joinSql, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If
        Next

        joins.Add(joinSql)
    End Sub

    Private Shared Function ContainsIgnoreCase(values As List(Of String), value As String) As Boolean
        If values Is Nothing Then
            Return False
        End If

        For Each item In values
            ' Both sides are trimmed, and a null is treated as "". As a result, a null value
            ' matches a null or blank item.
            If String.Equals((If(item, "")).Trim(), (If(value, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        Return False
    End Function
    Public Shared Function BuildInvoiceDetail(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        ' The filter builder is given the aliases "a" and "s", which are the header and sheet
        ' aliases that BuildInvoiceDetailSql uses in its FROM clause.
        Return BuildInvoiceDetailSql(SilaSqlFilterBuilder.BuildInvoiceMovementWhere(plan, "a", "s", logContext), plan, logContext)
    End Function

    Public Shared Function BuildInvoiceDetailForHeader(invoiceId As Integer, documentTypeId As Integer, Optional logContext As SilaAiLogContext = Nothing) As String
        ' The IDs are written with invariant culture so they form plain integer literals. Deleted
        ' headers are excluded, and because no plan is passed, the select prefix receives Nothing.
        Return BuildInvoiceDetailSql(New List(Of String) From {
            "ISNULL(a.Del, 0) <> 1",
            "a.FatoraID = " & invoiceId.ToString(CultureInfo.InvariantCulture),
            "a.DocumentType = " & documentTypeId.ToString(CultureInfo.InvariantCulture)
        }, Nothing, logContext)
    End Function

End Class
