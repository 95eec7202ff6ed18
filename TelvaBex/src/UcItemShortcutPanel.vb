' Shows a sheet's item shortcuts as two DevExpress tile grids, a strip of page chips and a grid of
' item cards, both bound to in-memory DataTables. ReloadAsync loads a VelratoItemShortcutSet, and
' BuildTableSchema must have created the columns before FillTables copies pages and buttons into
' rows. ApplyFilter then narrows the item view by search text or by the current page. Resizing
' recomputes column count, tile and chip sizes, and rewrites widths inside the HTML template
' styles. Choosing a card raises ItemChosen either from the grid's ItemClick or, when
' ShortcutTileEveryTap is on, from a message filter that sees a press and release on the same
' tile.
Imports System.Globalization
Imports DevExpress.Utils.Html
Imports DevExpress.XtraEditors

''' <summary>
''' Implements IMessageFilter so that, once OnHandleCreated installs it, it can watch raw mouse
''' messages for the items grid before the grid handles them.
''' </summary>
Public Class UcItemShortcutPanel
    Implements IMessageFilter

    ''' <summary>
    ''' Text placed in EmptyHint: the first when the set has no pages, the second when no set is
    ''' loaded or it is not SchemaReady.
    ''' </summary>
    Private Const EmptySetHint As String = "لا توجد اختصارات بعد. أضفها من ""إدارة الاختصارات""."
    Private Const SchemaHint As String = "تحتاج قاعدة البيانات إلى تحديث. أعد تسجيل الدخول."

    ''' <summary>
    ''' CSS colour strings. ForeOn chooses between the white and dark text colours, and the blue is
    ''' used for prices on light cards.
    ''' </summary>
    Private Const WhiteTextCss As String = "#FFFFFF"
    Private Const DarkTextCss As String = "#0F172A"
    Private Const PriceBlueCss As String = "#1D4ED8"
    Private Const SelectedChipCss As String = "#2563EB"
    Private Const NormalBorderCss As String = "#D5DCE4"
    Private Const SelectedBorderCss As String = "#2A5DB0"
    ''' <summary>
    ''' A tinted channel keeps this fraction of its distance from white, so a black channel (0)
    ''' becomes 255 - 255 * 0.2 = 204.
    ''' </summary>
    Private Const TileTintStrength As Double = 0.2
    ''' <summary>
    ''' Names longer than this many characters get an 11px font instead of 12px; CardNameMaxChars is
    ''' the plain cut used only when measuring throws.
    ''' </summary>
    Private Const LongNameThreshold As Integer = 22
    Private Const CardNameMaxChars As Integer = 48
    ''' <summary>
    ''' Sizes at 96 DPI; ArrangePageStrip and PageStripScrollBarThickness scale them by the
    ''' control's DPI.
    ''' </summary>
    Private Const PageStripBaseHeight As Integer = 36
    Private Const PageStripScrollBarBaseThickness As Integer = 16
    Private Const PageStripScrollGapBaseHeight As Integer = 3

    ''' <summary>
    ''' ItemChosen is raised only through AcceptGesture and only for positive ids; ManageRequested
    ''' comes from the manage button.
    ''' </summary>
    Public Event ItemChosen(itemId As Long)
    Public Event ManageRequested()

    ''' <summary>
    ''' One press-and-release on the items grid: the tile under the press, the start point, the
    ''' largest squared travel seen, the message that opened it, and a ViewEvent tag that the grid's
    ''' click handlers set to "click" or "double-click" for the trace.
    ''' </summary>
    Private NotInheritable Class TileGesture
        Public ItemId As Long
        Public Start As Point
        Public DistanceSquared As Long
        Public InputMessage As Integer
        Public ViewEvent As String = "none"
    End Class

    ''' <summary>
    ''' _tileGesture lives from button-down to button-up. _releasedGesture keeps the finished
    ''' gesture until the posted callback runs, so ItemClick arriving after the release can still
    ''' tag it.
    ''' </summary>
    Private _tileGesture As TileGesture
    Private _releasedGesture As TileGesture
    ''' <summary>
    ''' The flashing tile id (0 for none) and the timer that clears it.
    ''' </summary>
    Private _flashItemId As Long
    Private _flashTimer As Timer
    Private _sheetID As Long
    Private _showPrice As Boolean = True
    Private _canManage As Boolean = True
    ''' <summary>
    ''' _currentPageID of 0 means no page is selected; ApplyFilter and the page chip styling read
    ''' it.
    ''' </summary>
    Private _loadedSet As VelratoItemShortcutSet
    Private _currentPageID As Long
    ''' <summary>
    ''' _reloading stops overlapping ReloadAsync calls; the two arranging flags stop
    ''' ArrangePageStrip and ArrangeTiles from re-entering themselves; _nameTextWidth is the width
    ''' names were last fitted to.
    ''' </summary>
    Private _reloading As Boolean
    Private _tablesReady As Boolean
    Private _arrangingPageStrip As Boolean
    Private _arrangingTiles As Boolean
    Private _nameTextWidth As Integer
    ''' <summary>
    ''' Bound to the grids in Load; their columns are created once by BuildTableSchema.
    ''' </summary>
    Private ReadOnly _pagesTable As New DataTable()
    Private ReadOnly _itemsTable As New DataTable()

    '─── Helper: تحميل SVG من الموارد ─────────────────────────────────────────
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' Reads the resource as a string, encodes it as UTF-8 and parses the bytes as an SVG
        ' image.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Runs once per instance; it is called from both Load and ReloadAsync because either may come
    ''' first. FillTables adds rows by position, so column order here must match the value order
    ''' there.
    ''' </summary>
    Private Sub BuildTableSchema()
        If _tablesReady Then Return
        _tablesReady = True
        _pagesTable.Columns.Add("PageID", GetType(Long))
        _pagesTable.Columns.Add("PageName", GetType(String))
        _pagesTable.Columns.Add("PageColor", GetType(String))
        _pagesTable.Columns.Add("SelBorder", GetType(String))
        _pagesTable.Columns.Add("SelWidth", GetType(String))
        _itemsTable.Columns.Add("ItemID", GetType(Long))
        _itemsTable.Columns.Add("PageID", GetType(Long))
        _itemsTable.Columns.Add("DisplayText", GetType(String))
        _itemsTable.Columns.Add("PriceText", GetType(String))
        _itemsTable.Columns.Add("TileColor", GetType(String))
        _itemsTable.Columns.Add("SearchText", GetType(String))
        _itemsTable.Columns.Add("FullName", GetType(String))
        _itemsTable.Columns.Add("NameSize", GetType(String))
    End Sub

    Private Sub FillTables()
        _pagesTable.Rows.Clear()
        _itemsTable.Rows.Clear()
        ' With no set or an unready schema, both tables stay empty, the page strip is hidden and
        ' the schema hint is shown.
        If _loadedSet Is Nothing OrElse Not _loadedSet.SchemaReady Then
            _currentPageID = 0
            GridPages.Visible = False
            EmptyHint.Text = SchemaHint
            EmptyHint.Visible = True
            ApplyFilter()
            ArrangePageStrip()
            Return
        End If
        ' The strip is visible only when at least one page exists; the empty-set branch below
        ' shows the other hint.
        GridPages.Visible = _loadedSet.Pages.Count > 0
        If _loadedSet.Pages.Count = 0 Then
            _currentPageID = 0
            EmptyHint.Text = EmptySetHint
            EmptyHint.Visible = True
            ApplyFilter()
            ArrangePageStrip()
            Return
        End If
        EmptyHint.Visible = False

        ' Keeps the previously selected page across reloads when it still exists, otherwise falls
        ' back to the first page.
        Dim hadPage As Boolean
        For Each page As VelratoItemShortcutPage In _loadedSet.Pages
            ' Every chip starts with the normal border and width "1"; UpdatePageSelectionFields
            ' marks the selected one after the loop.
            _pagesTable.Rows.Add(page.IDNumber, page.PageName, PageCssOf(page.PageColor), NormalBorderCss, "1")
            If page.IDNumber = _currentPageID Then hadPage = True
        Next
        If Not hadPage Then _currentPageID = _loadedSet.Pages(0).IDNumber

        For Each page As VelratoItemShortcutPage In _loadedSet.Pages
            For Each button As VelratoItemShortcutButton In page.Buttons
                Dim fullName = button.DisplayText
                ' A 30-character name exceeds 22, so it gets "11px" and is measured with an 11px
                ' font.
                Dim nameSize = If(fullName.Length > LongNameThreshold, "11px", "12px")
                Dim fontPx = If(nameSize = "11px", 11, 12)
                ' الاسم ممرّر مع سطر مكسور عند المسافة آمنة، مع إظهار كامل بوسيلة العنصر.
                Dim cardName = FitNameToCard(fullName, CurrentNameTextWidth(), fontPx, 3)
                ' SearchText is the trimmed, lower-cased name that the search filter matches
                ' against; FullName keeps the untrimmed name so RefreshDisplayNames can refit it
                ' when the tile width changes.
                _itemsTable.Rows.Add(button.ItemID, page.IDNumber, cardName, PriceText(button),
                                     CardTintCssOf(button.ButtonColor, page.PageColor), fullName.Trim().ToLowerInvariant(), fullName, nameSize)
            Next
        Next

        ' Filters to the current page before the item view is reset, so ResetItemsView scrolls to
        ' the first visible tile of that page.
        UpdatePageSelectionFields()
        ApplyFilter()
        ResetItemsView()
        ' لا اختيار ولا تركيز افتراضي عند البناء أو عودة الفرع.
        TileViewPages.ClearSelection()
        ' Integer.MinValue is the grid's invalid row handle, so no chip is focused.
        TileViewPages.FocusedRowHandle = Integer.MinValue
        ArrangePageStrip()
    End Sub

    ''' <summary>
    ''' Only the row whose PageID equals _currentPageID gets the selected border colour and width
    ''' "2"; all others get the normal values.
    ''' </summary>
    Private Sub UpdatePageSelectionFields()
        For Each row As DataRow In _pagesTable.Rows
            Dim selected = CLng(row("PageID")) = _currentPageID
            row("SelBorder") = If(selected, SelectedBorderCss, NormalBorderCss)
            row("SelWidth") = If(selected, "2", "1")
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds every displayed price after ShowPrice changes. If an item appears on several pages,
    ''' the last button read wins; rows with no matching button get an empty price. It does nothing
    ''' before the columns exist.
    ''' </summary>
    Private Sub RefreshPriceText()
        If _loadedSet Is Nothing OrElse _itemsTable.Columns.Count = 0 Then Return
        Dim prices As New Dictionary(Of Long, String)()
        For Each page As VelratoItemShortcutPage In _loadedSet.Pages
            For Each button As VelratoItemShortcutButton In page.Buttons
                prices(button.ItemID) = PriceText(button)
            Next
        Next
        For Each row As DataRow In _itemsTable.Rows
            Dim itemId = CLng(row("ItemID"))
            Dim price As String = Nothing
            row("PriceText") = If(prices.TryGetValue(itemId, price), price, "")
        Next
    End Sub

    ''' <summary>
    ''' Blank when prices are hidden or the button has no price; otherwise three decimals in the
    ''' current culture, e.g. 12.5 becomes "12.500" under en-US.
    ''' </summary>
    Private Function PriceText(button As VelratoItemShortcutButton) As String
        If Not _showPrice OrElse Not button.ItemSar.HasValue Then Return ""
        Return button.ItemSar.Value.ToString("n3", CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' A 60-character name becomes its first 48 characters, trailing spaces trimmed, plus an
    ''' ellipsis.
    ''' </summary>
    Private Shared Function TruncateForCard(text As String) As String
        If text.Length <= CardNameMaxChars Then Return text
        Return text.Substring(0, CardNameMaxChars).TrimEnd() & "…"
    End Function

    ''' <summary>
    ''' يقصّ الاسم على عدد محدد من الأسطر بحيث يبقى زر العنصر بعرض موحّد.
    ''' النتيجة تخزينية عبر الاسم والعرض والخط وعدد الأسطر.
    ''' </summary>
    Private Shared ReadOnly _fitNameCache As New Dictionary(Of String, String)()

    ''' <summary>
    ''' Finds the longest prefix which, followed by an ellipsis, wraps into at most maxLines lines
    ''' at the given width. The height of one line is measured with a single letter; maxLines times
    ''' that plus 1 pixel is the limit. Results are cached by the full key.
    ''' </summary>
    Friend Shared Function FitNameToCard(fullName As String, textWidthPx As Integer,
                                         fontPx As Integer, maxLines As Integer) As String
        If String.IsNullOrEmpty(fullName) Then Return ""
        Dim trimmedName = fullName.Trim()
        If trimmedName.Length = 0 Then Return ""
        ' Widths below 20 and line counts below 1 are clamped, so every call measures with usable
        ' values.
        If textWidthPx < 20 Then textWidthPx = 20
        If maxLines < 1 Then maxLines = 1
        ' The key joins the trimmed name, width, font size and line count with "|", for example
        ' "Tea|96|12|3", so any change in width re-measures.
        Dim key = trimmedName & "|" & textWidthPx.ToString(CultureInfo.InvariantCulture) & "|" &
                  fontPx.ToString(CultureInfo.InvariantCulture) & "|" & maxLines.ToString(CultureInfo.InvariantCulture)
        Dim cached As String = Nothing
        If _fitNameCache.TryGetValue(key, cached) Then Return cached

        Dim fitted As String
        Try
            ' If creating the font or measuring throws, the Catch falls back to the fixed
            ' 48-character cut.
            Using f As New Font("Segoe UI", CSng(fontPx), FontStyle.Bold, GraphicsUnit.Pixel)
                ' هامش صغير للتقريب فوق ارتفاع الأسطر المسموح بها.
                Dim satisfied = CardMeasuredHeight("ا", f, textWidthPx) * maxLines + 1
                ' إذا اتسع الاسم كاملًا في الأسطر المسموح بها فلا قصّ.
                If CardMeasuredHeight(trimmedName, f, textWidthPx) <= satisfied Then
                    fitted = trimmedName
                Else
                    ' أطول بادئة لا تتكسر بأسطر إضافية.
                    Dim low As Integer = 1, high As Integer = trimmedName.Length - 1, best As Integer = 0
                    ' Binary search over prefix length: for a 40-character name, low=1 and
                    ' high=39, first trying 20; a fitting prefix moves low up and records best, a
                    ' too-tall one moves high down. This relies on the measured height not
                    ' shrinking as the prefix grows.
                    While low <= high
                        Dim mid = (low + high) \ 2
                        If CardMeasuredHeight(trimmedName.Substring(0, mid) & "…", f, textWidthPx) <= satisfied Then
                            best = mid
                            low = mid + 1
                        Else
                            high = mid - 1
                        End If
                    End While
                    ' Even a one-character prefix was too tall, so the first character plus an
                    ' ellipsis is used.
                    If best < 1 Then
                        fitted = trimmedName.Substring(0, 1) & "…"
                    Else
                        ' قبل القصّ نُنهي عند فراغ قريب من نهاية البادئة.
                        Dim candidate = trimmedName.Substring(0, best)
                        Dim lastSpace = candidate.LastIndexOf(" "c)
                        ' Cuts back to the last space only when it lies within
                        ' CardTextHorizontalPadding (12) characters of the prefix end: with
                        ' best=30, a space at 22 gives a 22-character word-boundary cut, while a
                        ' space at 10 keeps all 30 characters.
                        If lastSpace >= 0 AndAlso lastSpace >= best - CardTextHorizontalPadding Then candidate = candidate.Substring(0, lastSpace)
                        candidate = candidate.TrimEnd()
                        ' A prefix made only of spaces trims to nothing, so the first character is
                        ' used instead.
                        If candidate.Length = 0 Then candidate = trimmedName.Substring(0, 1)
                        fitted = candidate & "…"
                    End If
                End If
            End Using
        Catch
            fitted = TruncateForCard(trimmedName)
        End Try

        ' The cache is shared by all instances and is emptied wholesale once it passes 2000
        ' entries.
        If _fitNameCache.Count > 2000 Then _fitNameCache.Clear()
        _fitNameCache(key) = fitted
        Return fitted
    End Function

    ''' <summary>
    ''' Measurement wraps at word boundaries, right to left, the way a text box lays text out, with
    ''' "&amp;" shown literally.
    ''' </summary>
    Private Const CardMeasureFlags As TextFormatFlags =
        TextFormatFlags.NoPrefix Or TextFormatFlags.RightToLeft _
        Or TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak

    ''' <summary>
    ''' The width is fixed and the height unlimited, so the returned height reflects how many lines
    ''' the text wraps into.
    ''' </summary>
    Private Shared Function CardMeasuredHeight(textValue As String, measureFont As Font, textWidthPx As Integer) As Integer
        Return TextRenderer.MeasureText(textValue, measureFont,
                                        New Size(textWidthPx, Integer.MaxValue), CardMeasureFlags).Height
    End Function

    ''' <summary>
    ''' Space taken by the card's border and padding inside a tile; ApplyCardContentSize and
    ''' CurrentNameTextWidth subtract these.
    ''' </summary>
    Private Const CardHorizontalChrome As Integer = 18
    Private Const CardVerticalChrome As Integer = 16
    Private Const CardTextHorizontalPadding As Integer = 12

    ''' <summary>
    ''' A 126px tile gives 126 - 12 * 2 - 6 = 96px for the name; it never goes below 20.
    ''' </summary>
    Private Function CurrentNameTextWidth() As Integer
        If TileViewItems Is Nothing Then Return 20
        Return Math.Max(20, TileViewItems.OptionsTiles.ItemSize.Width - CardTextHorizontalPadding * 2 - 6)
    End Function

    ''' <summary>
    ''' Refits every card name to a new width inside one BeginUpdate/EndUpdate batch. Rows keep
    ''' their font size from NameSize, and DisplayText is written only when the fitted text differs.
    ''' </summary>
    Private Sub RefreshDisplayNames(textWidthPx As Integer)
        If _itemsTable.Columns.Count = 0 OrElse Not _itemsTable.Columns.Contains("FullName") Then Return
        Dim lockEdits = GridItems IsNot Nothing
        If lockEdits Then GridItems.BeginUpdate()
        Try
            For Each row As DataRow In _itemsTable.Rows
                Dim fullName = Convert.ToString(row("FullName"), CultureInfo.InvariantCulture)
                If String.IsNullOrEmpty(fullName) Then Continue For
                Dim fontPx = If(Convert.ToString(row("NameSize"), CultureInfo.InvariantCulture) = "11px", 11, 12)
                Dim fitted = FitNameToCard(fullName, textWidthPx, fontPx, 3)
                If Not String.Equals(fitted, Convert.ToString(row("DisplayText"), CultureInfo.InvariantCulture), StringComparison.Ordinal) Then
                    row("DisplayText") = fitted
                End If
            Next
        Finally
            If lockEdits Then GridItems.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' An unset colour gives "", which the chip styling treats as no colour; otherwise the colour
    ''' becomes an HTML colour string.
    ''' </summary>
    Private Shared Function PageCssOf(argb As Integer?) As String
        If Not argb.HasValue Then Return ""
        Return ColorTranslator.ToHtml(Color.FromArgb(argb.Value))
    End Function

    ''' <summary>
    ''' The button's own colour wins, then the page colour; with neither, the card keeps the
    ''' template background.
    ''' </summary>
    Private Shared Function CardTintCssOf(buttonArgb As Integer?, pageArgb As Integer?) As String
        ' لون البطاقة هو لون العنصر ذاته، ونتركه فاتحًا قليلًا لتظهر البطاقة على الخلفية البيضاء.
        Dim argb = If(buttonArgb, pageArgb)
        If Not argb.HasValue Then Return ""
        Dim source = Color.FromArgb(argb.Value)
        Return "#" & TintChannel(source.R) & TintChannel(source.G) & TintChannel(source.B)
    End Function

    Private Shared Function TintChannel(value As Integer) As String
        ' The formula is 255 - (255 - v) * 0.2, written as two hex digits: 0 becomes "CC", 255
        ' stays "FF", 100 becomes "E0".
        Return CInt(255 - (255 - value) * TileTintStrength).ToString("X2", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ForeOn(cssColor As String) As String
        ' Backgrounds brighter than 0.6 get dark text, others white: white (brightness 1.0) gets
        ' dark text, and SelectedChipCss (about 0.53) gets white.
        Return If(ColorTranslator.FromHtml(cssColor).GetBrightness() > 0.6F, DarkTextCss, WhiteTextCss)
    End Function

    Private Sub ApplyFilter()
        If Not _tablesReady Then Return
        ' A non-empty search covers all pages and overrides the page filter.
        Dim query = If(SearchShortcuts?.Text, "").Trim()
        If query.Length > 0 Then
            ' SearchText is already lower-case; EscapeLike makes wildcard and quote characters in
            ' the query match literally.
            _itemsTable.DefaultView.RowFilter = "SearchText LIKE '%" & EscapeLike(query) & "%'"
        ElseIf _currentPageID > 0 Then
            _itemsTable.DefaultView.RowFilter = "PageID=" & _currentPageID.ToString(CultureInfo.InvariantCulture)
        Else
            ' Without a search or a page, the filter keeps only rows whose ItemID is 0.
            _itemsTable.DefaultView.RowFilter = "ItemID=0"
        End If
    End Sub

    ''' <summary>
    ''' For example "50%" becomes "50[%]" and "a_b" becomes "a[_]b", while a single quote is
    ''' doubled.
    ''' </summary>
    Private Shared Function EscapeLike(value As String) As String
        ' "[" is escaped first so the brackets added for "%", "*" and "_" are not escaped again.
        ' Quotes are doubled for the filter string literal.
        Return value.Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]") _
                    .Replace("_", "[_]").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Clears selection and focus, then scrolls back to the first tile when the filtered view has
    ''' any rows.
    ''' </summary>
    Private Sub ResetItemsView()
        If TileViewItems Is Nothing Then Return
        TileViewItems.ClearSelection()
        TileViewItems.FocusedRowHandle = Integer.MinValue
        If TileViewItems.RowCount > 0 Then TileViewItems.MakeRowVisible(0)
    End Sub

    ''' <summary>
    ''' Switches the visible page. Clicking the page that is already selected does nothing.
    ''' </summary>
    Private Sub TileViewPages_ItemClick(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventArgs) Handles TileViewPages.ItemClick
        If e Is Nothing OrElse e.Item Is Nothing Then Return
        Dim row = TryCast(TileViewPages.GetRow(e.Item.RowHandle), DataRowView)
        If row Is Nothing Then Return
        Dim newPageID = CLng(row("PageID"))
        If newPageID = _currentPageID Then Return
        _currentPageID = newPageID
        ' Clearing the text raises TextChanged only when it was non-empty, so ApplyFilter is still
        ' called below for the case where it was already empty.
        If SearchShortcuts IsNot Nothing Then SearchShortcuts.Text = ""
        UpdatePageSelectionFields()
        ApplyFilter()
        ResetItemsView()
        TileViewPages.ClearSelection()
        TileViewPages.FocusedRowHandle = Integer.MinValue
    End Sub

    ''' <summary>
    ''' The filter is installed only for tap mode or deep tracing; otherwise clicks go only through
    ''' ItemClick.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        If VelratoStartupPerformanceSwitches.ShortcutTileEveryTap OrElse
           (VelratoWorkspacePerformanceOptions.EnablePerformanceTrace AndAlso
            VelratoStartupPerformanceSwitches.EntryDeepTrace) Then
            Application.AddMessageFilter(Me)
        End If
    End Sub

    ''' <summary>
    ''' Drops any half-finished gesture and the flash state along with the message filter, so
    ''' nothing runs against a destroyed handle.
    ''' </summary>
    Protected Overrides Sub OnHandleDestroyed(e As EventArgs)
        Application.RemoveMessageFilter(Me)
        _tileGesture = Nothing
        _releasedGesture = Nothing
        If _flashTimer IsNot Nothing Then
            _flashTimer.Dispose()
            _flashTimer = Nothing
        End If
        _flashItemId = 0
        MyBase.OnHandleDestroyed(e)
    End Sub

    ''' <summary>
    ''' Always returns False, so every message still reaches its window after being inspected.
    ''' </summary>
    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Const WmMouseMove = &H200, WmLeftButtonDown = &H201, WmLeftButtonUp = &H202
        Dim msg = m.Msg
        ' Besides move, left-down and left-up, &H203 (the left double-click message) is treated as
        ' a press.
        If msg <> WmMouseMove AndAlso msg <> WmLeftButtonDown AndAlso msg <> WmLeftButtonUp AndAlso msg <> &H203 Then Return False
        ' Only messages for the items grid's own window are considered; mouse coordinates are then
        ' relative to that grid.
        If GridItems Is Nothing OrElse Not GridItems.IsHandleCreated OrElse
           Not GridItems.Visible OrElse m.HWnd <> GridItems.Handle Then Return False
        Dim packedPosition = m.LParam.ToInt64()
        ' lParam packs X in the low 16 bits and Y in the next 16 as signed values: a low word of
        ' &HFFFE gives 32766 - 32768 = -2.
        Dim position As New Point(CInt(packedPosition And &H7FFF) - CInt(packedPosition And &H8000),
                                  CInt((packedPosition >> 16) And &H7FFF) - CInt((packedPosition >> 16) And &H8000))
        Select Case m.Msg
            ' A press opens a new gesture recording the tile under the pointer, 0 when none.
            Case WmLeftButtonDown, &H203
                ' الجهاز اللمسي قد لا يرسل حركة؛ المعتمد هو الضغطة وفلتها.
                _tileGesture = New TileGesture() With {
                    .ItemId = TileItemAt(position), .Start = position, .InputMessage = m.Msg}
            Case WmMouseMove
                If _tileGesture IsNot Nothing Then TrackTileDistance(_tileGesture, position)
            ' The release closes the gesture. _tileGesture is cleared first, so a stray later move
            ' cannot extend it.
            Case WmLeftButtonUp
                Dim gesture = _tileGesture
                _tileGesture = Nothing
                If gesture Is Nothing Then Return False
                TrackTileDistance(gesture, position)
                ' At 96 DPI with 92px tiles the allowance is Min(12, 23) = 12px, so the press
                ' counts as a tap when the farthest point stays within 144 squared pixels.
                Dim subPixelTravel = Math.Min(CInt(12.0 * DeviceDpiOf(GridItems) / 96.0),
                                              Math.Max(1, TileViewItems.OptionsTiles.ItemSize.Height \ 4))
                ' A tap is accepted only if it began on a real tile, stayed within the allowance
                ' and ended on that same tile.
                Dim sameTileOnRelease = gesture.ItemId > 0 AndAlso
                    gesture.DistanceSquared <= CLng(subPixelTravel) * subPixelTravel AndAlso
                    gesture.ItemId = TileItemAt(position)
                _releasedGesture = gesture
                ' Posted so that it runs after the grid has handled this release, by which time
                ' ItemClick or ItemDoubleClick may have tagged ViewEvent. The identity check
                ' clears _releasedGesture only if no newer gesture has replaced it.
                BeginInvoke(Sub()
                    If _releasedGesture Is gesture Then _releasedGesture = Nothing
                    If IsDisposed OrElse Disposing Then Return
                    If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace AndAlso
                       VelratoStartupPerformanceSwitches.EntryDeepTrace Then
                        ' In tap mode "accepted" reports the tap test; otherwise it reports
                        ' whether the grid's own ItemClick fired.
                        SilaWorkspacePerformanceTrace.Write(
                            "shortcut.tile", Name,
                            "message=" & gesture.InputMessage.ToString("X", CultureInfo.InvariantCulture) &
                            ";item=" & gesture.ItemId.ToString(CultureInfo.InvariantCulture) &
                            ";accepted=" &
                            (If(VelratoStartupPerformanceSwitches.ShortcutTileEveryTap,
                                sameTileOnRelease, gesture.ViewEvent = "click")).ToString() &
                            ";distance=" & Math.Sqrt(gesture.DistanceSquared).ToString(
                                "0.0", CultureInfo.InvariantCulture) &
                            ";event=" & gesture.ViewEvent)
                    End If
                    ' Tap mode raises the choice here, and ItemClick then skips raising it a
                    ' second time.
                    If sameTileOnRelease AndAlso VelratoStartupPerformanceSwitches.ShortcutTileEveryTap AndAlso
                       Visible Then
                        ' المسار الموثوق: اقبل حركة التأكيد ذاتها بدل انتظار wndproc الداخلي.
                        AcceptGesture(gesture.ItemId)
                    End If
                End Sub)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Keeps the largest travel seen, so dragging away and back onto the start point still counts
    ''' as movement.
    ''' </summary>
    Private Shared Sub TrackTileDistance(gesture As TileGesture, position As Point)
        Dim dx = CLng(position.X) - gesture.Start.X
        Dim dy = CLng(position.Y) - gesture.Start.Y
        gesture.DistanceSquared = Math.Max(gesture.DistanceSquared, dx * dx + dy * dy)
    End Sub

    ''' <summary>
    ''' Returns 0 when the point is outside every tile.
    ''' </summary>
    Private Function TileItemAt(position As Point) As Long
        Dim hitInfo = TileViewItems.CalcHitInfo(position)
        If hitInfo Is Nothing OrElse Not hitInfo.InItem Then Return 0
        Return ItemIdForRow(hitInfo.RowHandle)
    End Function

    ''' <summary>
    ''' Returns 0 when the handle has no data row behind it.
    ''' </summary>
    Private Function ItemIdForRow(handle As Integer) As Long
        Dim row = TryCast(TileViewItems.GetRow(handle), DataRowView)
        If row IsNot Nothing Then Return CLng(row("ItemID"))
        Return 0
    End Function

    ''' <summary>
    ''' Tags the active or just-released gesture for the trace before deciding whether this handler
    ''' or the message filter raises the choice.
    ''' </summary>
    Private Sub TileViewItems_ItemClick(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventArgs) Handles TileViewItems.ItemClick
        Dim gesture = If(_releasedGesture, _tileGesture)
        If gesture IsNot Nothing Then gesture.ViewEvent = "click"
        If e Is Nothing OrElse e.Item Is Nothing Then Return
        ' عند توفر رسائل الإدخال الحقيقية نتجاهل التأكيد العام حتى لا نكتب مرتين.
        If VelratoStartupPerformanceSwitches.ShortcutTileEveryTap AndAlso gesture IsNot Nothing Then Return
        AcceptGesture(ItemIdForRow(e.Item.RowHandle))
    End Sub

    ''' <summary>
    ''' Only tags the gesture for the trace; a double-click raises nothing here.
    ''' </summary>
    Private Sub TileViewItems_ItemDoubleClick(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemClickEventArgs) Handles TileViewItems.ItemDoubleClick
        Dim gesture = If(_releasedGesture, _tileGesture)
        If gesture IsNot Nothing Then gesture.ViewEvent = "double-click"
    End Sub

    Private Sub AcceptGesture(itemId As Long)
        If itemId > 0 Then RaiseEvent ItemChosen(itemId)
    End Sub

    ''' <summary>
    ''' Highlights a just-accepted tile for about 100 ms in tap mode. A different tile still
    ''' flashing is repainted normally first, and Stop then Start restarts the interval on repeated
    ''' taps.
    ''' </summary>
    Friend Sub FlashAcceptedTile(itemId As Long)
        If Not VelratoStartupPerformanceSwitches.ShortcutTileEveryTap OrElse Not IsHandleCreated Then Return
        Dim previousItemId = _flashItemId
        _flashItemId = itemId
        If previousItemId <> itemId Then RefreshFlashingTile(previousItemId)
        RefreshFlashingTile(itemId)
        If _flashTimer Is Nothing Then
            _flashTimer = New Timer() With {.Interval = 100}
            AddHandler _flashTimer.Tick, AddressOf OnFlashElapsed
        End If
        _flashTimer.Stop()
        _flashTimer.Start()
    End Sub

    ''' <summary>
    ''' One-shot: stops the timer, clears the flash id and repaints that tile with its normal
    ''' colour.
    ''' </summary>
    Private Sub OnFlashElapsed(sender As Object, e As EventArgs)
        _flashTimer.Stop()
        Dim itemId = _flashItemId
        _flashItemId = 0
        RefreshFlashingTile(itemId)
    End Sub

    ''' <summary>
    ''' Repaints only if the item is found in the current view; a filtered-out item gives a negative
    ''' handle and is skipped.
    ''' </summary>
    Private Sub RefreshFlashingTile(itemId As Long)
        If itemId <= 0 Then Return
        Dim handle = TileViewItems.LocateByValue("ItemID", itemId)
        If handle >= 0 Then TileViewItems.RefreshRow(handle)
    End Sub

    ''' <summary>
    ''' Styles each card as it is drawn: the font size from NameSize, the background from the tint
    ''' or the flash colour, then text and price colours matching that background.
    ''' </summary>
    Private Sub TileViewItems_ItemCustomize(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemCustomizeEventArgs) Handles TileViewItems.ItemCustomize
        If e Is Nothing OrElse e.HtmlElement Is Nothing Then Return
        Dim row = TryCast(TileViewItems.GetRow(e.RowHandle), DataRowView)
        If row Is Nothing OrElse Not row.Row.Table.Columns.Contains("NameSize") Then Return
        Dim background = Convert.ToString(row("TileColor"), CultureInfo.InvariantCulture)
        ' اللمعة الخافتة تؤكد للمستخدم أن اللمسة أُدخلت.
        If _flashItemId > 0 AndAlso CLng(row("ItemID")) = _flashItemId Then
            background = "#DBEAFE"
        End If
        Dim nameSize = Convert.ToString(row("NameSize"), CultureInfo.InvariantCulture)
        ' The font size is applied even when the card has no background colour.
        For Each label In DirectCast(e.HtmlElement, DxHtmlElement).FindElementsByClass("sc-name")
            If nameSize.Length > 0 Then label.Style.SetProperty("font-size", nameSize)
        Next
        ' Without a tint the card keeps the template's colours, so no text colour is forced.
        If background.Length = 0 Then Return
        For Each card In DirectCast(e.HtmlElement, DxHtmlElement).FindElementsByClass("sc-card")
            card.Style.SetBackgroundColor(background)
        Next
        Dim textColor = ForeOn(background)
        For Each label In DirectCast(e.HtmlElement, DxHtmlElement).FindElementsByClass("sc-name")
            label.Style.SetForeColor(textColor)
        Next
        For Each price In DirectCast(e.HtmlElement, DxHtmlElement).FindElementsByClass("sc-price")
            ' On dark cards the price is white; on light cards it uses the blue price colour.
            price.Style.SetForeColor(If(textColor = WhiteTextCss, WhiteTextCss, PriceBlueCss))
        Next
    End Sub

    ''' <summary>
    ''' Only the selected page's chip is restyled, with its page colour or the default blue when the
    ''' page has none, plus contrasting text and bold weight.
    ''' </summary>
    Private Sub TileViewPages_ItemCustomize(sender As Object, e As DevExpress.XtraGrid.Views.Tile.TileViewItemCustomizeEventArgs) Handles TileViewPages.ItemCustomize
        If e Is Nothing OrElse e.HtmlElement Is Nothing Then Return
        Dim row = TryCast(TileViewPages.GetRow(e.RowHandle), DataRowView)
        If row Is Nothing OrElse Not row.Row.Table.Columns.Contains("PageID") OrElse CLng(row("PageID")) <> _currentPageID Then Return
        ' الوسم المختار يُلوّن بلون صفحته ويُبرز خطه.
        Dim background = Convert.ToString(row("PageColor"), CultureInfo.InvariantCulture)
        If background.Length = 0 Then background = SelectedChipCss
        For Each chip In DirectCast(e.HtmlElement, DxHtmlElement).FindElementsByClass("pg-chip")
            chip.Style.SetBackgroundColor(background)
            chip.Style.SetForeColor(ForeOn(background))
            chip.Style.SetProperty("font-weight", "600")
        Next
    End Sub

    ''' <summary>
    ''' Each keystroke refilters and scrolls back to the first matching tile.
    ''' </summary>
    Private Sub SearchShortcuts_TextChanged(sender As Object, e As EventArgs) Handles SearchShortcuts.TextChanged
        ApplyFilter()
        ResetItemsView()
    End Sub

    Private Sub BtnManage_Click(sender As Object, e As EventArgs) Handles BtnManage.Click
        RaiseEvent ManageRequested()
    End Sub

    ''' <summary>
    ''' Both the control and the items grid trigger the same layout pass; the _arrangingTiles guard
    ''' stops nested runs while sizes are being changed.
    ''' </summary>
    Private Sub UcItemShortcutPanel_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ArrangeTiles()
    End Sub

    Private Sub GridItems_Resize(sender As Object, e As EventArgs) Handles GridItems.Resize
        ArrangeTiles()
    End Sub

    ''' <summary>
    ''' Lays out the page strip, then fits as many columns of at least 100px plus spacing as the
    ''' grid allows, keeps tiles 92px tall, updates the template widths and refits names when the
    ''' text width changes.
    ''' </summary>
    Private Sub ArrangeTiles()
        If _arrangingTiles Then Return
        _arrangingTiles = True
        Try
            ArrangePageStrip()
            ' Return inside the Try still runs the Finally, so the guard is always reset.
            If GridItems Is Nothing OrElse TileViewItems Is Nothing OrElse GridItems.ClientSize.Width < 30 Then Return
            Dim spacing = TileViewItems.OptionsTiles.IndentBetweenItems
            ' شريط التمرير العمودي يقلل عرضًا حقيقيًا فلا نغطي الهامش الأيمن به.
            Dim availableWidth = Math.Max(100, GridItems.ClientSize.Width -
                                          TileViewItems.OptionsTiles.Padding.Horizontal -
                                          SystemInformation.VerticalScrollBarWidth)
            ' With 400px available and 10px spacing: 400 \ 110 = 3 columns, and each tile is (400
            ' - 20) \ 3 = 126px wide.
            Dim columns = Math.Max(1, availableWidth \ (100 + spacing))
            Dim tileWidth = Math.Max(90, (availableWidth - (columns - 1) * spacing) \ columns)
            ' Properties are set only when they differ, which avoids needless relayouts.
            If TileViewItems.OptionsTiles.ColumnCount <> columns Then TileViewItems.OptionsTiles.ColumnCount = columns
            If TileViewItems.OptionsTiles.ItemSize.Width <> tileWidth OrElse
               TileViewItems.OptionsTiles.ItemSize.Height <> 92 Then
                TileViewItems.OptionsTiles.ItemSize = New Size(tileWidth, 92)
            End If
            ' يبقى محتوى الزر بعرض موحّد بارتفاع يكفي لثلاثة أسطر مع الحفاظ على علبة تمرير صفية الحد.
            ApplyCardContentSize(tileWidth, 92)
            ' عند تغيّر عرض الاسم نعيد قصّ الأسماء الكاملة للعرض الجديد.
            Dim nameWidth = CurrentNameTextWidth()
            ' Names are refitted only when the computed text width has changed since the last
            ' pass.
            If nameWidth <> _nameTextWidth Then
                _nameTextWidth = nameWidth
                RefreshDisplayNames(nameWidth)
            End If
        Finally
            _arrangingTiles = False
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the card and text widths inside the tile template's CSS: a 126px tile gives a 108
    ''' by 76 card and 96px of text. The patterns need the template's exact "{ width: Npx;" wording;
    ''' if none match, the styles are left untouched.
    ''' </summary>
    Private Sub ApplyCardContentSize(tileWidth As Integer, tileHeight As Integer)
        If TileViewItems Is Nothing Then Return
        Dim cardWidth = Math.Max(20, tileWidth - CardHorizontalChrome)
        Dim cardHeight = Math.Max(20, tileHeight - CardVerticalChrome)
        Dim textWidth = Math.Max(10, cardWidth - CardTextHorizontalPadding)
        Dim styles = TileViewItems.TileHtmlTemplate.Styles
        If String.IsNullOrEmpty(styles) Then Return
        Dim updated = System.Text.RegularExpressions.Regex.Replace(styles, "\.sc-card \{ width: \d+px; height: \d+px;",
            ".sc-card { width: " & cardWidth.ToString(CultureInfo.InvariantCulture) &
            "px; height: " & cardHeight.ToString(CultureInfo.InvariantCulture) & "px;")
        updated = System.Text.RegularExpressions.Regex.Replace(updated, "\.sc-name \{ width: \d+px;",
            ".sc-name { width: " & textWidth.ToString(CultureInfo.InvariantCulture) & "px;")
        updated = System.Text.RegularExpressions.Regex.Replace(updated, "\.sc-price \{ width: \d+px;",
            ".sc-price { width: " & textWidth.ToString(CultureInfo.InvariantCulture) & "px;")
        If Not String.Equals(updated, styles, StringComparison.Ordinal) Then TileViewItems.TileHtmlTemplate.Styles = updated
    End Sub

    Private Const PageChipBaseWidth = 104
    Private Const PageChipMaxWidth = 136
    Private Const PageChipHorizontalPadding = 28

    ''' <summary>
    ''' Widens every chip to fit the widest page name plus 34px of padding, between 104 and 136px: a
    ''' 90px name gives 124px chips with 96px of inner width. A measuring failure falls back to 104.
    ''' </summary>
    Private Sub ApplyPageChipWidth()
        If TileViewPages Is Nothing Then Return
        Dim chipWidth = PageChipBaseWidth
        Try
            Using chipFont As New Font("Segoe UI", 11.0F, FontStyle.Bold, GraphicsUnit.Pixel)
                For Each row As DataRow In _pagesTable.Rows
                    Dim pageName = Convert.ToString(row("PageName"), CultureInfo.InvariantCulture)
                    If String.IsNullOrEmpty(pageName) Then Continue For
                    Dim textWidth = TextRenderer.MeasureText(pageName, chipFont, New Size(Integer.MaxValue, Integer.MaxValue),
                        TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPadding).Width
                    chipWidth = Math.Max(chipWidth, textWidth + PageChipHorizontalPadding + 6)
                Next
            End Using
        Catch
            chipWidth = PageChipBaseWidth
        End Try
        chipWidth = Math.Min(PageChipMaxWidth, chipWidth)
        Dim itemSize = TileViewPages.OptionsTiles.ItemSize
        If itemSize.Width <> chipWidth Then
            TileViewPages.OptionsTiles.ItemSize = New Size(chipWidth, itemSize.Height)
        End If
        Dim styles = TileViewPages.TileHtmlTemplate.Styles
        If Not String.IsNullOrEmpty(styles) Then
            Dim innerWidth = (chipWidth - PageChipHorizontalPadding).ToString(CultureInfo.InvariantCulture)
            Dim updated = System.Text.RegularExpressions.Regex.Replace(styles, "\.pg-chip \{ width: \d+px;",
                ".pg-chip { width: " & innerWidth & "px;")
            updated = System.Text.RegularExpressions.Regex.Replace(updated, "\.pg-name \{ width: \d+px;",
                ".pg-name { width: " & innerWidth & "px;")
            If Not String.Equals(updated, styles, StringComparison.Ordinal) Then
                TileViewPages.TileHtmlTemplate.Styles = updated
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the height of the grid's own horizontal scroll bar when one exists, otherwise 16px
    ''' scaled to the control's DPI.
    ''' </summary>
    Private Function PageStripScrollBarThickness() As Integer
        If GridPages IsNot Nothing Then
            For Each child As Control In GridPages.Controls
                Dim scrollBar = TryCast(child, DevExpress.XtraEditors.HScrollBar)
                If scrollBar IsNot Nothing AndAlso scrollBar.Height > 0 Then Return scrollBar.Height
            Next
        End If
        Return CInt(16 * DeviceDpiOf(Me) / 96)
    End Function

    ''' <summary>يقيس شريط الفروع قياسًا مباشرًا غير معتمد على الرسم أو الهاندل.</summary>
    Private Sub ArrangePageStrip()
        ' Sets the strip height from the chips' total width, adding room for a horizontal scroll
        ' bar only when the chips overflow the grid's width.
        If PageStripBand Is Nothing OrElse TileViewPages Is Nothing OrElse GridPages Is Nothing OrElse _arrangingPageStrip Then Return
        _arrangingPageStrip = True
        Try
            ApplyPageChipWidth()
            ' A hidden strip counts as having no rows, so it never reserves scroll bar room.
            Dim rows = If(GridPages.Visible, _pagesTable.Rows.Count, 0)
            Dim hasOverflow = rows > 0
            If hasOverflow Then
                With TileViewPages.OptionsTiles
                    ' Overflow means padding plus all chip widths plus the gaps between chips
                    ' exceed the client width: 5 chips of 124px with 8px gaps and 16px padding
                    ' need 668px.
                    hasOverflow = .Padding.Horizontal + rows * .ItemSize.Width +
                                   Math.Max(0, rows - 1) * .IndentBetweenItems > GridPages.ClientSize.Width
                End With
            End If
            Dim scrollBarGap = If(hasOverflow,
                                  PageStripScrollBarThickness() + CInt(PageStripScrollGapBaseHeight * DeviceDpiOf(Me) / 96), 0)
            ' At 96 DPI the strip is 36px tall, or 36 + 16 + 3 = 55px when a scroll bar is needed.
            Dim stripHeight = CInt(PageStripBaseHeight * DeviceDpiOf(Me) / 96) + scrollBarGap
            If PageStripBand.Height <> stripHeight Then PageStripBand.Height = stripHeight
            ' يظل الفراغ أسفل الشرائح في حالة التمرير، مع إبقاء العلبتين في زمن واحد.
            Dim desiredChipPadding As New Padding(8, 3, 8, 2 + scrollBarGap)
            ' The bottom padding grows by the same gap, which keeps the chips above the scroll
            ' bar.
            If TileViewPages.OptionsTiles.Padding <> desiredChipPadding Then TileViewPages.OptionsTiles.Padding = desiredChipPadding
        Finally
            _arrangingPageStrip = False
        End Try
    End Sub

    ''' <summary>
    ''' Loads the set for the current SheetID and rebuilds the tables. A call while one is running
    ''' returns at once, and a control disposed during the await is left untouched.
    ''' </summary>
    Public Async Function ReloadAsync() As Task
        If _reloading Then Return
        _reloading = True
        Dim loaded As VelratoItemShortcutSet
        Try
            loaded = Await SilaItemShortcutService.LoadSetAsync(_sheetID)
            If IsDisposed OrElse Disposing Then Return
            _loadedSet = loaded
            BuildTableSchema()
            FillTables()
        Catch ex As Exception
            ' The schema is built here too, so the tables have columns even when the first load
            ' fails.
            BuildTableSchema()
            _pagesTable.Rows.Clear() : _itemsTable.Rows.Clear()
            _currentPageID = 0
            EmptyHint.Text = "تعذر تحميل الاختصارات: " & ex.Message
            EmptyHint.Visible = True
            ArrangePageStrip()
        Finally
            _reloading = False
        End Try
    End Function

    ''' <summary>
    ''' Changing the sheet resets the page to 0, so the next FillTables selects that sheet's first
    ''' page.
    ''' </summary>
    Public Property SheetID As Long
        Get
            Return _sheetID
        End Get
        Set(value As Long)
            If _sheetID <> value Then
                _sheetID = value
                _currentPageID = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Updates only the price column of existing rows; it does not reload.
    ''' </summary>
    Public Property ShowPrice As Boolean
        Get
            Return _showPrice
        End Get
        Set(value As Boolean)
            If _showPrice <> value Then
                _showPrice = value
                RefreshPriceText()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the value even before the button exists; Load applies it later.
    ''' </summary>
    Public Property CanManage As Boolean
        Get
            Return _canManage
        End Get
        Set(value As Boolean)
            _canManage = value
            If BtnManage IsNot Nothing Then BtnManage.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the columns, binds both grids and runs the first layout pass; the rows arrive later
    ''' from ReloadAsync.
    ''' </summary>
    Private Sub UcItemShortcutPanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BuildTableSchema()
        GridPages.DataSource = _pagesTable
        GridItems.DataSource = _itemsTable
        BtnManage.Visible = _canManage
        ArrangeTiles()
    End Sub

    Friend ReadOnly Property SearchHasFocus As Boolean
        Get
            If SearchShortcuts Is Nothing OrElse SearchShortcuts.IsDisposed Then Return False
            If SearchShortcuts.ContainsFocus OrElse SearchShortcuts.IsEditorActive Then Return True
            ' نتتبع العنصر النشط عبر طبقات الاحتواء لتفادي تعبئة السلالات بعناصر تستهلك الحدث.
            Dim current = FindForm()?.ActiveControl
            ' Follows the form's active control down through nested containers for at most 12
            ' levels, stopping when a container has no different active child.
            For i = 0 To CardTextHorizontalPadding - 1
                If current Is Nothing Then Exit For
                If IsSearchBoxPart(current) Then Return True
                Dim container = TryCast(current, IContainerControl)
                If container Is Nothing OrElse container.ActiveControl Is Nothing OrElse
                   container.ActiveControl Is current Then Exit For
                current = container.ActiveControl
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Walks up through parents until it reaches the search box (True) or this panel or the top
    ''' (False).
    ''' </summary>
    Private Function IsSearchBoxPart(candidate As Control) As Boolean
        Dim current = candidate
        While current IsNot Nothing
            If current Is SearchShortcuts Then Return True
            If current Is Me Then Return False
            current = current.Parent
        End While
        Return False
    End Function

End Class
