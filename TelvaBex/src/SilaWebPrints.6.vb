Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' Renders the sales summary (one row per day with sales, returns and
    ''' payments) for a date range to a PDF byte stream, using native
    ''' DevExpress grid printing.
    ''' </summary>
    Friend Shared Function RenderSalesSummary(cs As String, user As PrintUser,
                                            fromDate As Date, toDate As Date,
                                            Optional session As Guid = Nothing) As Byte()
        Dim rows As DataTable = LoadSalesSummaryRows(cs, user, fromDate, toDate, session)
        Dim table As New DataTable
        table.Columns.Add("اليوم", GetType(String))
        table.Columns.Add("فواتير البيع", GetType(Integer))
        table.Columns.Add("صافي المبيعات", GetType(Decimal))
        table.Columns.Add("المرتجعات", GetType(Integer))
        table.Columns.Add("صافي المرتجعات", GetType(Decimal))
        table.Columns.Add("المقبوض", GetType(Decimal))
        Dim totSales As Decimal = 0D, totReturns As Decimal = 0D, totPaid As Decimal = 0D
        Dim dfmt As String = DateFormat()
        For Each r As DataRow In rows.Rows
            ' Rows with no day get a fixed label but still count in the totals below.
            Dim day As String = If(IsDBNull(r("Day")), "حركات أخرى", CDate(r("Day")).ToString(dfmt, CultureInfo.InvariantCulture))
            table.Rows.Add(day, CInt(Num(r, "Sales")), Num(r, "SalesNet"),
                           CInt(Num(r, "Returns")), Num(r, "ReturnsNet"), Num(r, "Paid"))
            ' Totals come from the same values as the rows, so the subtitle matches the grid.
            totSales += Num(r, "SalesNet")
            totReturns += Num(r, "ReturnsNet")
            totPaid += Num(r, "Paid")
        Next

        NativeWebPrints.ReportTitle = "تقرير ملخص المبيعات" & vbCrLf &
                                    "  من تاريخ: " & fromDate.ToString(dfmt, CultureInfo.InvariantCulture) & _
                                    " -  إلى تاريخ: " & toDate.ToString(dfmt, CultureInfo.InvariantCulture)
        NativeWebPrints.ReportSubTitle = "صافي المبيعات: " & totSales.ToString("N3", CultureInfo.CurrentCulture) & _
                                       "   |   صافي المرتجعات: " & totReturns.ToString("N3", CultureInfo.CurrentCulture) & _
                                       "   |   المقبوض: " & totPaid.ToString("N3", CultureInfo.CurrentCulture) & "   " & user.SysCurrName

        Using ps As New PrintingSystem
            Using grd As New GridControl
                Dim view As New GridView(grd)
                grd.MainView = view
                grd.DataSource = table
                grd.RightToLeft = Windows.Forms.RightToLeft.Yes
                ' A grid not placed on a form has no inherited BindingContext, and without one the
                ' data source would not bind.
                grd.BindingContext = New BindingContext
                ' This creates the columns from the table so the loop below can format them.
                grd.ForceInitialize()
                view.OptionsView.ShowGroupPanel = False
                view.OptionsPrint.AutoWidth = True
                For Each c As GridColumn In view.Columns
                    c.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    c.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    ' Only money columns get three decimals, matching the N3 subtitle. Count
                    ' columns keep the default format.
                    If c.ColumnType Is GetType(Decimal) Then
                        c.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        c.DisplayFormat.FormatString = "n3"
                    End If
                Next
                Dim printer As PrintableComponentLink = New PrintableComponentLink(ps) With {.Component = grd}
                ps.Links.Add(printer)
                SilaGridPrint.PrepareRightToLeft(printer)
                AddHandler printer.CreateReportHeaderArea, AddressOf NativeWebPrints.CreateHeaderArea
                AddHandler printer.CreateReportFooterArea, AddressOf NativeWebPrints.CreateFooterArea
                NativeWebPrints.printDate = Date.Now
                AddHandler printer.CreateMarginalFooterArea, AddressOf NativeWebPrints.ShowDateTimeForPrint
                printer.PaperKind = DXPaperKind.A4
                printer.Landscape = True
                printer.Margins.Bottom = 40
                printer.Margins.Top = 5
                printer.Margins.Left = 5
                printer.Margins.Right = 5
                printer.RightToLeftLayout = True
                Dim pgh As PageHeaderFooter = TryCast(printer.PageHeaderFooter, PageHeaderFooter)
                If pgh IsNot Nothing Then
                    pgh.Header.Content.Clear()    'delete default header text
                End If
                printer.CreateDocument()        'create document
                '============================================
                'below get the PDf text by stream and sent
                '============================================
                Using ms As New MemoryStream()
                    ps.ExportToPdf(ms)
                    ' ToArray copies the whole buffer whatever the stream position.
                    Return ms.ToArray()          ' ToArray() ready to send with API
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' JSON cell -> trimmed text. Nothing, JSON null and undefined become
    ''' Nothing. JSON true / false are returned as "true" / "false". An ARRAY
    ''' or OBJECT means a malformed envelope and is rejected; any other value
    ''' is returned as its invariant text.
    ''' </summary>
    Private Shared Function JsonText(token As JToken) As String
        If token Is Nothing OrElse token.Type = JTokenType.Null OrElse
           token.Type = JTokenType.Undefined Then Return Nothing
        If token.Type = JTokenType.Boolean Then
            Return If(CBool(CType(token, JValue).Value), "true", "false")
        End If
        If token.Type = JTokenType.Array OrElse token.Type = JTokenType.Object Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        End If
        ' Invariant text keeps numbers as "1.5" whatever the server culture is.
        Dim text As String = Convert.ToString(CType(token, JValue).Value, CultureInfo.InvariantCulture)
        Return If(text Is Nothing, Nothing, text.Trim())
    End Function

    ''' <summary>
    ''' A report date as Gregorian "yyyy-MM-dd" text -> calendar day,
    ''' REJECTED (never coerced) when malformed.
    ''' </summary>
    Private Shared Function ReportDate(text As String) As Date
        Dim result As Date
        ' The format is exact: "2024-2-5" or a value with a time part is rejected.
        If DateTime.TryParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture,
            DateTimeStyles.None, result) Then Return result
        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
    End Function

    ''' <summary>
    ''' Validates the requested report <c>params</c> object AGAINST the command's
    ''' params_catalog and RETURNS the SQL argument array - one value per catalog
    ''' param, in catalog order, Nothing when neither a value nor a default is
    ''' given. `today`/`monthStart`/`yearStart`/`yyyy-MM-dd` defaults resolve to
    ''' Dates, int-kinded params are validated and bound as Int64, a `select`
    ''' value must be one of its option values, and a `hidden` param ignores the
    ''' requested value. Sets <paramref name="shown"/> to every resolved value
    ''' by name. A from/to range is sanity-checked (to >= from, <= ~2 years).
    ''' Every invalid value is a WEB_INVALID_ENVELOPE rejection.
    ''' </summary>
    Friend Shared Function ResolveReportParams(catalogParams As JArray, requested As JObject,
                                              today As Date, ByRef shown As Dictionary(Of String, Object)) As List(Of Object)
        Dim args As New List(Of Object)
        ' Ordinal keys make "From" and "from" different names, and the range check below looks
        ' only for lowercase names.
        shown = New Dictionary(Of String, Object)(StringComparer.Ordinal)
        For Each tok As JToken In catalogParams
            Dim p As JObject = TryCast(tok, JObject)
            If p Is Nothing Then Continue For
            Dim nm As String = JsonText(p("name"))
            ' An unnamed or badly named entry is skipped silently, with no rejection.
            If nm Is Nothing OrElse Not ReportNamePattern.IsMatch(nm) Then Continue For
            Dim kind As String = If(JsonText(p("kind")), "text")
            ' A hidden param always falls through to its default. Only the exact text "true" or a
            ' JSON true marks it hidden.
            Dim value As String = If(JsonText(p("hidden")) = "true", Nothing, JsonText(requested(nm)))
            ' An empty request value counts as absent, so the default applies.
            If value = "" Then value = Nothing
            Dim typed As Object = Nothing
            Dim options As JArray
            If value Is Nothing Then
                Dim def As String = JsonText(p("default"))
                If Not String.IsNullOrEmpty(def) Then
                    If kind = "date" Then
                        Select Case def
                            Case "today" : typed = today
                            ' Relative defaults use the caller's today, not the clock. With today
                            ' 2024-03-17, monthStart is 2024-03-01 and yearStart is 2024-01-01.
                            Case "monthStart" : typed = New Date(today.Year, today.Month, 1)
                            Case "yearStart" : typed = New Date(today.Year, 1, 1)
                            ' A malformed date default rejects the whole request, not just this
                            ' param.
                            Case Else : typed = ReportDate(def)
                        End Select
                    ElseIf kind = "bool" Then
                        ' Any default other than "1" or "true" is False, with no rejection.
                        typed = (def = "1" OrElse def = "true")
                    ElseIf ReportIntKinds.Contains(kind) Then
                        ' An int default that fails the pattern becomes Nothing instead of
                        ' rejecting the request, unlike a requested value.
                        typed = If(ReportIntPattern.IsMatch(def), CType(Int64.Parse(def, CultureInfo.InvariantCulture), Object), Nothing)
                    Else
                        typed = def
                    End If
                End If
            Else
                If kind = "date" Then
                    typed = ReportDate(value)
                ElseIf kind = "bool" Then
                    If value <> "0" AndAlso value <> "1" AndAlso value <> "true" AndAlso value <> "false" Then
                        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", nm)
                    End If
                    typed = (value = "1" OrElse value = "true")
                ElseIf ReportIntKinds.Contains(kind) Then
                    If Not ReportIntPattern.IsMatch(value) Then
                        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", nm)
                    End If
                    typed = Int64.Parse(value, CultureInfo.InvariantCulture)
                Else
                    ' Free text is cut to 200 characters, not rejected.
                    typed = If(value.Length > 200, value.Substring(0, 200), value)
                End If
            End If
            '   chosen value must be PRESENT in the option set
            options = TryCast(p("options"), JArray)
            ' The match compares invariant text ordinally against the option values. Options that
            ' are not objects never match, so an array holding none yields a rejection.
            If Not typed Is Nothing AndAlso (kind = "select" OrElse kind = "select_int" OrElse kind = "root") AndAlso options IsNot Nothing AndAlso options.Count > 0 Then
                If Not options.OfType(Of JObject).Select(Function(o) JsonText(o("value"))).ToList.
                       Contains(Convert.ToString(typed, CultureInfo.InvariantCulture)) Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", nm)
                End If
            ElseIf typed Is Nothing AndAlso p("required") IsNot Nothing AndAlso p("required").Type = JTokenType.Boolean AndAlso
                   CBool(CType(p("required"), JValue).Value) Then
                '   a REQUIRED param with neither a value nor a default is rejected
                '   instead of running the query with a NULL filter
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", nm)
            End If
            ' Catalog entries skipped above add no argument, so positions count only the kept
            ' params. A kept param with no value still takes its slot as Nothing.
            args.Add(typed)
            ' A duplicated name adds two arguments but keeps only the last value here.
            shown(nm) = typed
        Next
        '   the range filters are a PERIOD: reject a reversed or runaway range
        If shown.ContainsKey("from") AndAlso shown.ContainsKey("to") AndAlso
           TypeOf shown("from") Is Date AndAlso TypeOf shown("to") Is Date Then
            Dim pFrom As Date = CDate(shown("from")), pTo As Date = CDate(shown("to"))
            ' Both ends are whole days and the limit is inclusive. From 2023-01-01, 2025-01-02 is
            ' 732 days and passes, while 2025-01-03 is 733 and is rejected. The check is skipped
            ' when either end resolved to Nothing.
            If pTo < pFrom OrElse (pTo - pFrom).TotalDays > 732 Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "to")
            End If
        End If
        Return args
    End Function

    ''' <summary>
    ''' The whitelisted report sort as the SQL ORDER BY suffix:
    ''' `[col] DIR` when the requested sort names a catalog column, otherwise
    ''' the catalog's default sort (`start_date ASC, invo_no DESC`) honoured
    ''' PER COMPONENT: only components whose column matches the identifier
    ''' pattern are re-emitted, bracketed. When no component is valid the
    ''' first column is used, and `(SELECT NULL)` when there are no columns.
    ''' </summary>
    Friend Shared Function ReportOrder(columnKeys As IList(Of String), defaultSort As String,
                                      sort As String, direction As String) As String
        ' Sort text reaches SQL only when it equals a catalog key exactly. Any direction other
        ' than lowercase "desc" sorts ascending.
        If Not String.IsNullOrEmpty(sort) AndAlso columnKeys.Contains(sort) Then
            Return "[" & sort & "] " & If(direction = "desc", "DESC", "ASC")
        End If
        Dim parts As New List(Of String)
        For Each component As String In If(defaultSort, "").Split(","c)
            Dim comp As String() = component.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' Components whose first word fails the pattern are dropped, and words after the
            ' direction are ignored. "start_date ASC, invo_no DESC" gives "[start_date] ASC,
            ' [invo_no] DESC" when both names match.
            If comp.Length > 0 AndAlso ReportColumnPattern.IsMatch(comp(0)) Then
                parts.Add("[" & comp(0) & "] " &
                          If(comp.Length > 1 AndAlso comp(1).Equals("DESC", StringComparison.OrdinalIgnoreCase), "DESC", "ASC"))
            End If
        Next
        If parts.Count > 0 Then Return String.Join(", ", parts)
        ' The first column is emitted without a direction, so SQL sorts it ascending. "(SELECT
        ' NULL)" keeps the ORDER BY valid when there is nothing to sort on.
        Return If(columnKeys.Count > 0, "[" & columnKeys(0) & "]", "(SELECT NULL)")
    End Function

End Class
