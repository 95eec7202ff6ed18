' Collects what a report frame prints around a report: the company letterhead and logo, read from
' the first row of a company table, and a title, filter lines and totals held on a frame info
' object. Filter lines come from pipe-separated snapshots, from single captions and values, from a
' date period, or from the search text and column filters of a DevExpress grid view. Captions are
' compared after tatweel and trailing colons are stripped. AddFilter skips a label that is already
' present, so the first call for a caption decides its printed value. Totals come one at a time or
' from an inventory footer model, each optionally tied to a grid field.
Imports System.IO
Imports System.Globalization

''' <summary>
''' One total printed by the report frame.
''' </summary>
Public NotInheritable Class VelratoReportFrameTotal
    ''' <summary>
    ''' Line, Caption and Value start as empty strings, and AddTotal also turns Nothing into "".
    ''' GridField can stay Nothing.
    ''' </summary>
    Public Property Line As String = ""
    Public Property Caption As String = ""
    Public Property Value As String = ""

    ''' <summary>
    ''' Grid field this total belongs to, if any.
    ''' </summary>
    Public Property GridField As String
End Class

''' <summary>
''' The company the frame letterheads with, read from the first row of a company table.
''' </summary>
Public NotInheritable Class VelratoReportFrameCompany
    Public Property Title As String = ""
    Public Property SubTitle As String = ""
    Public Property Address As String = ""
    Public Property TitleLatin As String = ""
    Public Property SubTitleLatin As String = ""
    Public Property AddressLatin As String = ""
    Public Property LogoSetting As Integer
    Public Property LogoBytes As Byte()

    ''' <summary>
    ''' FromTable stores trimmed cell values, so a cell holding only spaces counts as no text here.
    ''' </summary>
    Public ReadOnly Property HasText As Boolean
        Get
            Return Title.Length > 0 OrElse SubTitle.Length > 0 OrElse Address.Length > 0 OrElse
                   TitleLatin.Length > 0 OrElse SubTitleLatin.Length > 0 OrElse AddressLatin.Length > 0
        End Get
    End Property

    Public ReadOnly Property HasLogo As Boolean
        Get
            Return LogoBytes IsNot Nothing AndAlso LogoBytes.Length > 0
        End Get
    End Property

    ''' <summary>
    ''' IsEmpty is true only when all six text fields are empty and no logo bytes were loaded.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Not HasText AndAlso Not HasLogo
        End Get
    End Property

    Public Shared Function FromTable(table As DataTable, logoDirectory As String) As VelratoReportFrameCompany
        Dim result As New VelratoReportFrameCompany
        ' A missing or empty table gives a company whose IsEmpty is true.
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return result
        Dim row As DataRow = table.Rows(0)
        result.Title = ValueOf(row, "Titel")
        result.SubTitle = ValueOf(row, "SubTitel")
        result.Address = ValueOf(row, "Adress")
        result.TitleLatin = ValueOf(row, "Titel_2")
        result.SubTitleLatin = ValueOf(row, "SubTitel_2")
        result.AddressLatin = ValueOf(row, "Adress_2")
        Dim logoSetting As Decimal
        ' The setting is parsed as an invariant decimal and then rounded by CInt, which uses
        ' banker's rounding, so "2.0" gives 2 and "2.5" also gives 2. Unparseable text leaves
        ' LogoSetting at 0.
        If Decimal.TryParse(ValueOf(row, "LogoSetting"), NumberStyles.Any, CultureInfo.InvariantCulture, logoSetting) Then
            result.LogoSetting = CInt(logoSetting)
        End If
        Dim imagePath As String = ValueOf(row, "ImagePath")
        If imagePath.Length > 0 Then
            Try
                ' The image name is resolved against logoDirectory, or against an rsc folder under
                ' the startup path when that is blank. Path.Combine returns imagePath unchanged
                ' when it is already rooted.
                Dim imageFile As String = Path.Combine(
                    If(String.IsNullOrWhiteSpace(logoDirectory), Path.Combine(Application.StartupPath, "rsc"), logoDirectory),
                    imagePath)
                ' A missing file leaves LogoBytes as Nothing, and any read error is caught with
                ' the same result, so the company still loads without a logo.
                If File.Exists(imageFile) Then result.LogoBytes = File.ReadAllBytes(imageFile)
            Catch
                result.LogoBytes = Nothing
            End Try
        End If
        Return result
    End Function

    Private Shared Function ValueOf(row As DataRow, column As String) As String
        ' A missing column or a DBNull cell gives "". Other values are converted with the
        ' invariant culture and trimmed.
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return ""
        Return Convert.ToString(row(column), CultureInfo.InvariantCulture).Trim()
    End Function
End Class

''' <summary>
''' Everything the frame draws around a report: title, filter lines, totals and page data.
''' </summary>
Public NotInheritable Class VelratoReportFrameInfo
    Public Property Title As String = ""
    ''' <summary>
    ''' FilterLines and Totals are created with the instance. Callers add to them but cannot replace
    ''' them.
    ''' </summary>
    Public ReadOnly Property FilterLines As New List(Of String)()
    Public ReadOnly Property Totals As New List(Of VelratoReportFrameTotal)()
    Public Property BranchId As Object
    Public Property ConnectionString As String
    Public Property PrintedBy As String = ""
    Public Property PrintedAt As DateTime = DateTime.MinValue
    Public Property Kind As VelratoReportFrameKind = VelratoReportFrameKind.Report
    Public Property FooterNote As String = ""
    Public Property SignatureText As String = ""
    Public Property Company As VelratoReportFrameCompany
    Public Property BrandText As String
    Public Property LogoDirectory As String

    ''' <summary>
    ''' The snapshot is split on "|", and each piece is trimmed with empty pieces dropped, so "A: 1|
    ''' |B: 2" adds two lines. Unlike AddFilter, this does no check against lines already present.
    ''' </summary>
    Public Sub AddFilters(snapshot As String)
        If String.IsNullOrWhiteSpace(snapshot) Then Return
        For Each part As String In snapshot.Split("|"c)
            Dim line As String = part.Trim()
            If line.Length > 0 Then FilterLines.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' Adds one filter line, unless a line with the same label (ignoring tatweel) is already there.
    ''' </summary>
    Public Sub AddFilter(caption As String, value As String)
        ' Both the new caption and every existing label pass through PlainLabel, so "الفـترة:" and
        ' "الفترة" count as the same label.
        Dim label As String = PlainLabel(caption)
        Dim filterValue As String = If(value, "").Trim()
        If label.Length = 0 OrElse filterValue.Length = 0 Then Return
        For Each existing As String In FilterLines
            ' The first line with a matching label wins, and a later call with the same caption is
            ' dropped even if its value differs.
            If PlainLabel(LabelOf(existing)) = label Then Return
        Next
        ' The line is stored as "label: value" so that LabelOf can recover the label at the first
        ' colon.
        FilterLines.Add(label & ": " & filterValue)
    End Sub

    ''' <summary>
    ''' The selected period in words.
    ''' </summary>
    Public Sub AddPeriod(fromDate As Date?, toDate As Date?)
        ' Dates are written invariantly as yyyy-MM-dd. A missing end gets open-ended wording
        ' instead, and both halves go into a single line under the period caption.
        Dim fromText As String = If(fromDate.HasValue, "من " & fromDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "منذ البداية")
        Dim toText As String = If(toDate.HasValue, "إلى " & toDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "حتى اليوم")
        AddFilter("الفترة", fromText & " " & toText)
    End Sub

    ''' <summary>
    ''' AddFilters, but it leaves out the lines whose caption is among the given captions.
    ''' </summary>
    Public Sub AddFiltersExcept(snapshot As String, ParamArray skipCaptions As String())
        If String.IsNullOrWhiteSpace(snapshot) Then Return
        ' Skip captions are normalised the same way as labels, and a Nothing array is treated as
        ' empty.
        Dim skip As New HashSet(Of String)(If(skipCaptions, New String() {}).Select(Function(label As String) PlainLabel(label)))
        For Each part As String In snapshot.Split("|"c)
            Dim line As String = part.Trim()
            If line.Length = 0 Then Continue For
            ' Each line is tested against the skip set by its label. As in AddFilters, nothing is
            ' deduplicated against existing lines.
            If skip.Contains(PlainLabel(LabelOf(line))) Then Continue For
            FilterLines.Add(line)
        Next
    End Sub

    ''' <summary>
    ''' Turns off the grid's own printed filter info on every grid view and reads the main view's filters.
    ''' </summary>
    Public Sub AddGridFilter(grid As DevExpress.XtraGrid.GridControl)
        If grid Is Nothing Then Return
        ' Every grid view in the collection, detail views included, stops printing its own filter
        ' panel, so the filters are not printed twice alongside the frame's lines.
        For Each view As DevExpress.XtraGrid.Views.Grid.GridView In grid.ViewCollection.OfType(Of DevExpress.XtraGrid.Views.Grid.GridView)()
            view.OptionsPrint.PrintFilterInfo = False
        Next
        ' Only the main view's filters become lines. A main view that is not a GridView casts to
        ' Nothing and is ignored by the overload.
        AddGridFilter(TryCast(grid.MainView, DevExpress.XtraGrid.Views.Grid.GridView))
    End Sub

    ''' <summary>
    ''' Reads the search text and the active column filters of a grid view into filter lines.
    ''' </summary>
    Public Sub AddGridFilter(view As DevExpress.XtraGrid.Views.Grid.GridView)
        If view Is Nothing Then Return
        view.OptionsPrint.PrintFilterInfo = False
        Try
            ' The search text is added before the ActiveFilterEnabled check, so it is kept even
            ' when column filters are switched off.
            If Not String.IsNullOrWhiteSpace(view.FindFilterText) Then AddFilter("بحث", view.FindFilterText)
            If Not view.ActiveFilterEnabled Then Return
            ' This counts the rules that yielded text. When none did, the raw filter string is
            ' used below instead.
            Dim described As Integer = 0
            Dim filters As DevExpress.XtraGrid.Views.Base.ViewFilter = view.ActiveFilter
            If filters IsNot Nothing Then
                For ruleIndex As Integer = 0 To filters.Count - 1
                    Dim rule As DevExpress.XtraGrid.Views.Base.ViewColumnFilterInfo = filters(ruleIndex)
                    ' Rules lacking a column or a filter are skipped rather than failing the whole
                    ' read.
                    If rule Is Nothing OrElse rule.Column Is Nothing OrElse rule.Filter Is Nothing Then Continue For
                    Dim label As String = rule.Column.GetCaption()
                    Dim value As String = DescribeColumnFilter(rule.Column, rule.Filter)
                    If value.Length > 0 Then
                        AddFilter(label, value)
                        described += 1
                    End If
                Next
            End If
            ' For example, the filter string "[Qty] > 5" becomes the line text "Qty > 5".
            If described = 0 AndAlso Not String.IsNullOrWhiteSpace(view.ActiveFilterString) Then
                AddFilter("التصفية", view.ActiveFilterString.Replace("[", "").Replace("]", ""))
            End If
        Catch
            ' A grid whose filter cannot be read prints without the filter lines rather than without a report.
        End Try
    End Sub

    ''' <summary>
    ''' Writes one column filter out of the literals of its filter string, shown through the column's editor,
    ''' falling back to the filter value or the plain filter string.
    ''' </summary>
    Private Shared Function DescribeColumnFilter(column As DevExpress.XtraGrid.Columns.GridColumn, filter As DevExpress.XtraGrid.Columns.ColumnFilterInfo) As String
        Dim parts As New List(Of String)()
        Dim filterString As String = If(filter.FilterString, "")
        ' The pattern matches quoted strings, with '' as an escaped quote, or #...# literals. For
        ' example, "[Name] = 'O''Neil'" yields the literal O'Neil.
        For Each match As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(filterString, "'((?:[^']|'')*)'|#([^#]*)#")
            Dim literal As String = If(match.Groups(1).Success, match.Groups(1).Value.Replace("''", "'"), match.Groups(2).Value)
            Dim display As String = literal
            Try
                ' The column's editor can turn a stored literal into its shown text. A blank
                ' result or an exception keeps the raw literal.
                Dim shown As String = If(column.ColumnEdit Is Nothing, literal, column.ColumnEdit.GetDisplayText(literal))
                If Not String.IsNullOrWhiteSpace(shown) Then display = shown
            Catch
            End Try
            If display.Trim().Length > 0 Then parts.Add(display.Trim())
        Next
        ' Repeated display texts appear once, joined with the Arabic comma.
        If parts.Count > 0 Then Return String.Join("، ", parts.Distinct())

        ' A filter string with no literals, such as a plain numeric comparison, falls back to the
        ' filter value in the current culture, or else to the bracket-free filter string.
        If filter.Value IsNot Nothing Then
            Return Convert.ToString(filter.Value, CultureInfo.CurrentCulture).Trim()
        Else
            Return filterString.Replace("[", "").Replace("]", "").Trim()
        End If
    End Function

    Private Shared Function LabelOf(line As String) As String
        Dim sentence As String = If(line, "")
        ' Only the first colon splits, and a line with no colon is entirely label.
        Dim separator As Integer = sentence.IndexOf(":"c)
        If separator >= 0 Then Return sentence.Substring(0, separator)
        Return sentence
    End Function

    Private Shared Function PlainLabel(text As String) As String
        ' This removes the tatweel character U+0640, trims, drops trailing colons and trims again.
        ' For example, " الفـترة : " becomes "الفترة".
        Return (If(text, "")).Replace(ChrW(&H640).ToString(), "").Trim().TrimEnd(":"c).Trim()
    End Function

    ''' <summary>
    ''' The new total is returned so the caller can change it after it has been added.
    ''' </summary>
    Public Function AddTotal(line As String, caption As String, value As String, Optional gridField As String = Nothing) As VelratoReportFrameTotal
        Dim total As New VelratoReportFrameTotal With {
            .Line = If(line, ""),
            .Caption = If(caption, ""),
            .Value = If(value, ""),
            .GridField = gridField
        }
        Totals.Add(total)
        Return total
    End Function

    ''' <summary>
    ''' Copies an inventory footer model onto the frame as totals.
    ''' </summary>
    Public Sub AddFooterModel(model As VelratoInventoryReportFooterModel, formatter As Func(Of SilaInventoryReportFooterMetric, String), fieldMap As IDictionary(Of String, String))
        If model Is Nothing Then Return
        For Each footerLine As SilaInventoryReportFooterLine In model.Lines
            For Each metric As SilaInventoryReportFooterMetric In footerLine.Metrics
                Dim gridField As String = Nothing
                ' The field map is keyed by line caption and metric caption joined with "|". A
                ' missing key leaves gridField as Nothing.
                If fieldMap IsNot Nothing Then fieldMap.TryGetValue(footerLine.Caption & "|" & metric.Caption, gridField)
                ' Without a formatter, the model's FormatDecimal formats each value using the
                ' metric's own format.
                Dim shown As String = If(formatter Is Nothing, VelratoInventoryReportFooterModel.FormatDecimal(metric.Value, metric.Format), formatter(metric))
                ' This adds one total per metric, in the order of the lines and then their
                ' metrics.
                AddTotal(footerLine.Caption, metric.Caption, shown, gridField)
            Next
        Next
    End Sub
End Class
