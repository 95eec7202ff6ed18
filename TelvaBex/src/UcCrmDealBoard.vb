' Draws a horizontally scrolling, right-to-left board of stage columns holding deal cards, and
' turns mouse and keyboard input into events for the host. Bind copies stage and deal rows into
' private column and card objects. LayoutBoard gives every rectangle in unscrolled content
' coordinates, and OnPaint and the hit tests read those rectangles back, shifting by
' AutoScrollPosition. The control changes no data itself: drops, stage moves, folds and additions
' are only raised as events, and the host answers by rebinding or calling SetFolded. Any change to
' fold state, card height or client size must be followed by LayoutBoard before painting or
' hit-testing.
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing.Drawing2D

''' <summary>لوحة أعمدة بطاقات الصفقات (Kanban)، خفيفة الرسم ومضغوطة.</summary>
Public Class UcCrmDealBoard
    Inherits ScrollableControl

    ''' <summary>
    ''' Raised by SelectRow and by ClearSelection, which passes Nothing; restoring the selection
    ''' inside Bind does not raise it.
    ''' </summary>
    Public Event CardSelected(ByVal row As DataRow)
    ''' <summary>
    ''' Raised on a left double-click over a card, or on Enter while a row is selected.
    ''' </summary>
    Public Event CardActivated(ByVal row As DataRow)
    ''' <summary>
    ''' Raised on a right press over a card, after that card has been selected, with the cursor
    ''' position in screen coordinates.
    ''' </summary>
    Public Event CardMenuRequested(ByVal row As DataRow, ByVal screenPoint As Point)
    ''' <summary>أُسقطت بطاقة على مرحلة مغايرة. الطرف الدافع يؤكد أو يتراجع.</summary>
    Public Event CardDropped(ByVal dealId As Long, ByVal version() As Byte, ByVal stageId As Long)
    ''' <summary>
    ''' Raised on a left press over a column's add button, which layout leaves out for folded and
    ''' archived columns.
    ''' </summary>
    Public Event AddRequested(ByVal stageId As Long)
    ''' <summary>
    ''' Raised on a left press over the menu button, which exists only for managers and open
    ''' columns; the point is the button's bottom-left corner in screen coordinates.
    ''' </summary>
    Public Event StageMenuRequested(ByVal stageId As Long, ByVal screenPoint As Point)
    ''' <summary>أُعيد ترتيب المراحل بسحب عمود كاملاً، والطرف الدافع يؤكد أو يتراجع.</summary>
    Public Event StageMoved(ByVal stageId As Long, ByVal targetStageId As Long)
    ''' <summary>طُلب طي/إظهار عمود مطوي بالنقر عليه، والطرف الدافع يحفظ التفضيل.</summary>
    Public Event ColumnToggleRequested(ByVal stageId As Long)

    ''' <summary>
    ''' Kept in stage-table order; index 0 is laid out at the right edge of the content, and each
    ''' later stage sits further left.
    ''' </summary>
    Private ReadOnly columns As List(Of BoardColumn) = New List(Of BoardColumn)
    ''' <summary>
    ''' Set by Bind only when amounts are requested and the deals table has an ExpectedValue column;
    ''' it changes card height and the header summary, so it needs a relayout.
    ''' </summary>
    Private showAmounts As Boolean
    ''' <summary>
    ''' Gates the header menu button and dragging whole stages.
    ''' </summary>
    Private manager As Boolean
    ''' <summary>
    ''' Held by reference to a row of the last bound deals table; Bind swaps it for the new row with
    ''' the same ID.
    ''' </summary>
    Private selected As DataRow
    Private hoverCard As BoardCard
    ''' <summary>
    ''' A copy of the hovered button's rectangle, matched by value against each column's AddBounds
    ''' and MenuBounds when buttons are drawn; Empty means no button is hovered.
    ''' </summary>
    Private hoverButton As Rectangle = Rectangle.Empty
    ''' <summary>
    ''' At most one of pressCard and pressColumn is set per press: OnMouseDown arms one, and
    ''' OnMouseUp clears both.
    ''' </summary>
    Private pressCard As BoardCard
    Private pressColumn As BoardColumn
    ''' <summary>
    ''' Client coordinates of the press, used only for the drag threshold test.
    ''' </summary>
    Private pressPoint As Point
    Private dragging As Boolean
    Private draggingStage As Boolean
    ''' <summary>
    ''' Client coordinates of the pointer during a drag; OnPaint converts it to content coordinates
    ''' for the ghost card.
    ''' </summary>
    Private dragPoint As Point
    ''' <summary>
    ''' Stays Nothing over a gap, an archived stage or, for a card drag, the card's own stage;
    ''' OnMouseUp raises nothing then.
    ''' </summary>
    Private dropColumn As BoardColumn
    ''' <summary>
    ''' Total laid-out width in content pixels, also used to keep the view anchored to the right
    ''' edge.
    ''' </summary>
    Private contentWidth As Integer
    Private ReadOnly tip As ToolTip = New ToolTip
    ''' <summary>
    ''' Client width at the last layout, so OnResize can measure the old right-side offset against
    ''' the old width.
    ''' </summary>
    Private laidOutView As Integer

    ''' <summary>
    ''' Selectable with TabStop lets the control take focus, which the Enter key handling needs.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                 ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        DoubleBuffered = True
        AutoScroll = True
        TabStop = True
        Font = New Font("Segoe UI", 9.5F)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The tooltip is created and owned by this control, so it is disposed here.
        If disposing Then tip.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' All rectangles are in content coordinates. An empty rectangle marks an absent button and
    ''' cannot be hit, because it contains no point.
    ''' </summary>
    Private Class BoardColumn
        Public Id As Long
        Public Name As String = ""
        Public ColorKey As String = ""
        ''' <summary>
        ''' Cached from Cards.Count at bind time and shown in the header pill or folded badge.
        ''' </summary>
        Public Count As Integer
        ''' <summary>
        ''' Keyed by currency name; only deals with a non-null ExpectedValue add to it.
        ''' </summary>
        Public Totals As Dictionary(Of String, Decimal) = New Dictionary(Of String, Decimal)
        Public Archived As Boolean
        Public Folded As Boolean
        Public Bounds As Rectangle
        Public AddBounds As Rectangle
        Public MenuBounds As Rectangle
        Public HeaderBounds As Rectangle
        Public ReadOnly Cards As List(Of BoardCard) = New List(Of BoardCard)
    End Class

    ''' <summary>
    ''' Bounds is Empty while the owning column is folded, so a hidden card is never hit or drawn in
    ''' its lane.
    ''' </summary>
    Private Class BoardCard
        Public Row As DataRow
        Public Bounds As Rectangle
    End Class

    Public ReadOnly Property SelectedRow As DataRow
        Get
            Return selected
        End Get
    End Property

    ''' <summary>
    ''' A new list in layout order, so index 0 is the rightmost stage.
    ''' </summary>
    Public ReadOnly Property ColumnIds As IList(Of Long)
        Get
            Return columns.Select(Function(c) c.Id).ToList()
        End Get
    End Property

    ''' <summary>ضخ صفوف المراحل والصفقات مرة واحدة، فيكون العميل بصرياً محضاً.</summary>
    Public Sub Bind(ByVal stages As DataTable, ByVal deals As DataTable, ByVal folded As ICollection(Of Long),
                    ByVal amounts As Boolean, ByVal isManager As Boolean)
        ' The ID is remembered so the same deal can be reselected among the new rows; -1 stands
        ' for no selection.
        Dim keepId = If(selected Is Nothing, -1L, CLng(selected("ID")))
        columns.Clear()
        selected = Nothing
        hoverCard = Nothing
        showAmounts = amounts AndAlso deals.Columns.Contains("ExpectedValue")
        manager = isManager
        ' Stage rows need non-null ID, Name and Archived, because CLng, CStr and CBool are applied
        ' directly; ColorKey may be null, since Convert.ToString handles it.
        For Each stageRow As DataRow In stages.Rows
            Dim column As New BoardColumn With {.Id = CLng(stageRow("ID")), .Name = CStr(stageRow("Name")),
                                                .ColorKey = Convert.ToString(stageRow("ColorKey")),
                                                .Archived = CBool(stageRow("Archived")),
                                                .Folded = folded.Contains(CLng(stageRow("ID")))}
            ' The filter text is built from the numeric stage ID, so deals whose StageId matches
            ' no stage row get no column.
            For Each d As DataRow In deals.Select("StageId=" & column.Id.ToString())
                column.Cards.Add(New BoardCard With {.Row = d})
                ' Set directly rather than through SelectRow, so no CardSelected event fires; if
                ' the deal is gone, the selection becomes Nothing, also without an event.
                If CLng(d("ID")) = keepId Then selected = d
                If showAmounts AndAlso Not IsDBNull(d("ExpectedValue")) Then
                    Dim currency = Convert.ToString(d("CurrName"))
                    Dim existing As Decimal
                    ' TryGetValue leaves existing at zero for a new currency, so 1000 then 250 in
                    ' one currency total 1250, while a second currency gets its own entry.
                    column.Totals.TryGetValue(currency, existing)
                    column.Totals(currency) = existing + Convert.ToDecimal(d("ExpectedValue"))
                End If
            Next
            column.Count = column.Cards.Count
            columns.Add(column)
        Next
        LayoutBoard()
        ' Scrolls to the right end, where the first stage is placed, so a fresh bind starts at the
        ' beginning of the pipeline.
        AutoScrollPosition = New Point(Math.Max(0, contentWidth - ClientSize.Width), 0)
        Invalidate()
    End Sub

    ''' <summary>طي/إظهار عمود بعينه بعد تخزين التفضيل عند المستدعي.</summary>
    Public Sub SetFolded(ByVal stageId As Long, ByVal folded As Boolean)
        ' Every column with the ID is updated; no event is raised, because the caller has already
        ' stored the preference.
        For Each c In columns.Where(Function(x) x.Id = stageId)
            c.Folded = folded
        Next
        LayoutBoard()
        Invalidate()
    End Sub

    ''' <summary>الشريحة المرسومة لبطاقة بعينها، ليرسم المستدعي شريحة عالية الدقة.</summary>
    Public Function CardRectangle(ByVal dealId As Long) As Rectangle
        For Each column In columns
            For Each card In column.Cards
                If CLng(card.Row("ID")) = dealId Then Return card.Bounds
            Next
        Next
        Return Rectangle.Empty
    End Function

    ''' <summary>
    ''' Scales a 96-DPI design size by the device DPI, never shrinking below 1x; at 144 DPI, S(12)
    ''' is 18 and S(340) is 510.
    ''' </summary>
    Private Function S(ByVal value As Single) As Integer
        Return CInt(value * Math.Max(1.0F, DeviceDpiOf(Me) / 96.0F))
    End Function

    Private Function CardHeight() As Integer
        Return S(If(showAmounts, 112, 90))
    End Function

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        ' Measured before the base resize and relayout, while contentWidth and laidOutView still
        ' describe the old layout. For example, a content width of 1500, a scroll of 200 and a
        ' view of 1000 leave an offset of 300 from the right edge.
        Dim offset = Math.Max(0, contentWidth - (-AutoScrollPosition.X) - laidOutView)
        MyBase.OnResize(e)
        LayoutBoard()
        ' تحرير الأعمدة المطوية يحتاج إلى إبقاء نقطة التقاطها ثابتة تحت اليمين.
        If columns.Count > 0 Then
            AutoScrollPosition = New Point(Math.Max(0, contentWidth - ClientSize.Width - offset),
                                           -AutoScrollPosition.Y)
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' Places columns from right to left, sizes each lane from its cards, then stretches every lane
    ''' to a shared height and publishes the scroll size.
    ''' </summary>
    Private Sub LayoutBoard()
        If columns.Count = 0 Then
            AutoScrollMinSize = Size.Empty
            Return
        End If
        Dim pad = S(12), gap = S(10), foldedWidth = S(56), headHeight = S(68), cardGap = S(8)
        ' العرض المقترح يأتي من اختبار التصميم؛ نحسبه مقابل نظير غير مطوي.
        Dim visibleCount = columns.Where(Function(c) Not c.Folded).Count()
        Dim weight = Math.Max(1, visibleCount)
        Dim foldedCount = columns.Count - visibleCount
        ' With a width of 1200 at 96 DPI, four stages and one folded: room = 1200 - 24 - 30 - 56 =
        ' 1090, and 1090 \ 3 = 363, which is clamped to 340.
        Dim room = ClientSize.Width - 2 * pad - gap * (columns.Count - 1) - foldedCount * foldedWidth
        ' Open columns stay between 264 and 340 scaled pixels, so a narrow window scrolls instead
        ' of squeezing cards.
        Dim openWidth = Math.Min(S(340), Math.Max(S(264), room \ weight))
        ' نحسب العرض الطبيعي ثم نوحّد ارتفاع اللوحة كاملة.
        contentWidth = 2 * pad + gap * (columns.Count - 1) + foldedCount * foldedWidth +
                       (columns.Count - foldedCount) * openWidth
        ' x starts at the right content edge and moves left by each column width plus the gap.
        Dim naturalBottom = 0, x = contentWidth - pad
        For Each column In columns
            Dim columnWidth = If(column.Folded, foldedWidth, openWidth)
            x -= columnWidth
            Dim cardsHeight = If(column.Folded, 0, column.Cards.Count * (CardHeight() + cardGap))
            ' The S(120) minimum keeps an empty lane tall enough for its dashed placeholder, which
            ' is drawn from Y+76 with a height of 84.
            column.Bounds = New Rectangle(x, pad, columnWidth, headHeight + Math.Max(S(120), cardsHeight + S(12)))
            column.HeaderBounds = New Rectangle(x, pad, columnWidth, headHeight)
            ' Both header buttons sit at the left end of the header, opposite the right-aligned
            ' title.
            column.AddBounds = If(column.Folded OrElse column.Archived, Rectangle.Empty,
                                  New Rectangle(x + S(10), pad + S(14), S(28), S(28)))
            column.MenuBounds = If(column.Folded OrElse Not manager, Rectangle.Empty,
                                  New Rectangle(x + S(42), pad + S(14), S(28), S(28)))
            Dim y = pad + headHeight
            For Each card In column.Cards
                card.Bounds = If(column.Folded, Rectangle.Empty,
                                 New Rectangle(x + S(8), y, columnWidth - S(16), CardHeight()))
                ' Each card takes CardHeight plus cardGap, the same step used for cardsHeight
                ' above.
                y += CardHeight() + cardGap
            Next
            naturalBottom = Math.Max(naturalBottom, column.Bounds.Bottom + pad)
            x -= gap
        Next
        ' Lanes are stretched to at least the client height, so short columns still fill the view
        ' as drop targets.
        Dim contentHeight = Math.Max(naturalBottom, ClientSize.Height)
        For Each column In columns
            column.Bounds = New Rectangle(column.Bounds.X, column.Bounds.Y, column.Bounds.Width, contentHeight - 2 * pad)
        Next
        ' A height of 0 turns off vertical scrolling while everything fits, so only the horizontal
        ' bar appears.
        AutoScrollMinSize = New Size(contentWidth, If(naturalBottom > ClientSize.Height, naturalBottom, 0))
        laidOutView = ClientSize.Width
    End Sub

    ''' <summary>
    ''' The corner diameter is clamped between 1 and the shorter side, so small rectangles stay
    ''' valid. The caller disposes the returned path.
    ''' </summary>
    Private Shared Function Rounded(ByVal r As Rectangle, ByVal radius As Integer) As GraphicsPath
        Dim path As New GraphicsPath
        ' For a 20-pixel-tall pill with radius 10, d is 20, which turns the ends into half
        ' circles.
        Dim d = Math.Max(1, Math.Min(radius * 2, Math.Min(r.Width, r.Height)))
        path.AddArc(r.X, r.Y, d, d, 180, 90)
        path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
        path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
        path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
        path.CloseFigure()
        Return path
    End Function

    Private Function StageColor(ByVal column As BoardColumn) As Color
        If Not String.IsNullOrWhiteSpace(column.ColorKey) Then Return VelratoCrmUi.CategoryColor(column.ColorKey)
        Return VelratoWorkspaceThemeHelper.PrimaryColor
    End Function

    Private Shared Function Money(ByVal value As Decimal) As String
        ' Whole values show no decimals, so 1500 prints as 1,500 and 12.5 as 12.50, separators
        ' following the current culture.
        Return value.ToString(If(value = Math.Truncate(value), "N0", "N2"))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g = e.Graphics
        g.Clear(VelratoWorkspaceThemeHelper.ControlColor)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        ' Drawing then uses content coordinates, which lets the rectangles from LayoutBoard be
        ' used as stored.
        g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
        For Each column In columns
            DrawColumn(g, column)
        Next
        ' The ghost is drawn after all columns, so it floats above every lane; it is centred on
        ' the pointer horizontally, with its top S(20) above the pointer.
        If dragging AndAlso pressCard IsNot Nothing Then
            Dim ghostBounds = pressCard.Bounds
            ghostBounds.Location = New Point(dragPoint.X - AutoScrollPosition.X - ghostBounds.Width \ 2,
                                             dragPoint.Y - AutoScrollPosition.Y - S(20))
            DrawCard(g, New BoardCard With {.Row = pressCard.Row, .Bounds = ghostBounds}, Nothing, True)
        End If
    End Sub

    Private Sub DrawColumn(ByVal g As Graphics, ByVal column As BoardColumn)
        Dim surfaceBack = VelratoWorkspaceThemeHelper.WindowColor
        Dim laneBack = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.ControlColor, surfaceBack, 0.55F)
        Dim accent = StageColor(column)
        ' Only the current drop target is tinted and outlined with a dashed border.
        Dim targeted = dragging AndAlso dropColumn Is column
        If targeted Then laneBack = VelratoWorkspaceThemeHelper.Blend(laneBack, VelratoWorkspaceThemeHelper.PrimaryColor, 0.1F)
        Using lanePath = Rounded(column.Bounds, S(10)), laneBrush As New SolidBrush(laneBack)
            g.FillPath(laneBrush, lanePath)
            If targeted Then
                Using hint As New Pen(VelratoWorkspaceThemeHelper.PrimaryColor, S(2)) With {.DashStyle = DashStyle.Dash}
                    g.DrawPath(hint, lanePath)
                End Using
            End If
            ' مؤشر اللون يأتي قصاصة من المسار ذاته فلا يشذ عن زوايا اللوحة ولا عن وضع العرض.
            Dim clip = g.Clip
            g.SetClip(lanePath, CombineMode.Intersect)
            Using band As New SolidBrush(accent)
                g.FillRectangle(band, column.Bounds.X, column.Bounds.Y, column.Bounds.Width, S(4))
            End Using
            g.Clip = clip
        End Using
        Dim textColor = VelratoWorkspaceThemeHelper.GetTextColor(laneBack)
        Dim mutedColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(laneBack)
        ' A folded lane shows only the card count and the stage name turned sideways.
        If column.Folded Then
            Using badgeFont As New Font("Segoe UI", 10.5F, FontStyle.Bold)
                Txt(g, column.Count.ToString(), badgeFont,
                    New Rectangle(column.Bounds.X, column.Bounds.Y + S(14), column.Bounds.Width, S(24)), accent,
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                Dim state = g.Save()
                ' After the 90-degree turn, the text box's height runs leftward from this origin,
                ' so the S(9) shift roughly centres the S(22) line across the narrow lane.
                g.TranslateTransform(column.Bounds.X + column.Bounds.Width \ 2 + S(9), column.Bounds.Y + S(48))
                g.RotateTransform(90)
                Using textBrush As New SolidBrush(textColor)
                    Using format As New StringFormat(StringFormatFlags.NoWrap) _
                                     With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
                        ' The name may run down the lane to S(70) short of its height, with at
                        ' least S(60), and is cut with an ellipsis.
                        g.DrawString(column.Name, badgeFont, textBrush,
                                     New RectangleF(0, 0, Math.Max(S(60), column.Bounds.Height - S(70)), S(22)), format)
                    End Using
                End Using
                g.Restore(state)
            End Using
        Else
            Dim textRight = column.Bounds.Right - S(14)
            Using titleFont As New Font("Segoe UI", 11.5F, FontStyle.Bold), countFont As New Font("Segoe UI", 9.0F)
                ' The title is capped at the lane width less S(130), leaving space on the left for
                ' the count pill and the two buttons.
                Dim titleWidth = Math.Min(TextRenderer.MeasureText(g, column.Name, titleFont, Size.Empty,
                                                TextFormatFlags.NoPadding).Width, column.Bounds.Width - S(130))
                Dim titleBounds = New Rectangle(textRight - titleWidth, column.Bounds.Y + S(14), titleWidth, S(26))
                Txt(g, column.Name, titleFont, titleBounds, textColor,
                    TextFormatFlags.EndEllipsis Or TextFormatFlags.Right Or TextFormatFlags.RightToLeft _
                    Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
                Dim countWidth = Math.Max(S(24), TextRenderer.MeasureText(column.Count.ToString(), countFont).Width + S(8))
                ' The count pill sits S(8) to the left of the measured title, so it follows short
                ' titles instead of a fixed spot.
                Dim pill = New Rectangle(titleBounds.X - S(8) - countWidth, titleBounds.Y + S(3), countWidth, S(20))
                Using pillPath = Rounded(pill, S(10))
                    Using pillBrush As New SolidBrush(VelratoWorkspaceThemeHelper.Blend(laneBack, accent, 0.18F))
                        g.FillPath(pillBrush, pillPath)
                    End Using
                End Using
                Txt(g, column.Count.ToString(), countFont, pill,
                    VelratoWorkspaceThemeHelper.GetAccentTextColor(VelratoWorkspaceThemeHelper.Blend(laneBack, accent, 0.18F), accent),
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                Dim summary As String
                If Not showAmounts Then
                    ' Singular wording for exactly one deal, otherwise the count followed by the
                    ' plural word.
                    summary = If(column.Count = 1, "فرصة واحدة", column.Count.ToString() & " فرص")
                Else
                    ' One entry per currency, in dictionary order, such as "1,250 X  •  300 Y".
                    summary = If(column.Totals.Count = 0, "بلا قيمة متوقعة",
                                 String.Join("  •  ", column.Totals.Select(Function(t) Money(t.Value) & " " & t.Key)))
                End If
                ' The summary starts at S(76), just past the buttons that end at S(70).
                Txt(g, summary, countFont,
                    New Rectangle(column.Bounds.X + S(76), column.Bounds.Y + S(42), textRight - column.Bounds.X - S(76), S(20)),
                    mutedColor, TextFormatFlags.EndEllipsis Or TextFormatFlags.Right Or TextFormatFlags.RightToLeft _
                    Or TextFormatFlags.VerticalCenter)
            End Using
            DrawRoundButton(g, column.AddBounds, accent, laneBack, "+")
            DrawRoundButton(g, column.MenuBounds, mutedColor, laneBack, "…")
            ' An empty stage shows a dashed drop hint instead of cards.
            If column.Cards.Count = 0 Then
                Dim empty = New Rectangle(column.Bounds.X + S(10), column.Bounds.Y + S(76), column.Bounds.Width - S(20), S(84))
                Using path = Rounded(empty, S(8))
                    Using guide As New Pen(VelratoWorkspaceThemeHelper.Blend(laneBack, mutedColor, 0.45F), 1) _
                                     With {.DashStyle = DashStyle.Dash}
                        g.DrawPath(guide, path)
                    End Using
                End Using
                Txt(g, "لا فرص في هذه المرحلة" & Environment.NewLine & "اسحب بطاقة إلى هنا", Font, empty, mutedColor,
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak _
                    Or TextFormatFlags.RightToLeft)
            End If
            For Each card In column.Cards
                ' While dragging, the card's own slot is drawn as a dashed outline, and the card
                ' itself appears only as the ghost.
                If dragging AndAlso card Is pressCard Then
                    Using placeholder = Rounded(card.Bounds, S(8))
                        Using guide As New Pen(VelratoWorkspaceThemeHelper.Blend(laneBack, mutedColor, 0.5F), 1) _
                                         With {.DashStyle = DashStyle.Dash}
                            g.DrawPath(guide, placeholder)
                        End Using
                    End Using
                Else
                    DrawCard(g, card, column, False)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Skips empty bounds, so absent buttons draw nothing; the hover fill appears when hoverButton
    ''' has equal bounds.
    ''' </summary>
    Private Sub DrawRoundButton(ByVal g As Graphics, ByVal buttonBounds As Rectangle, ByVal glyphColor As Color,
                                ByVal surface As Color, ByVal glyph As String)
        If buttonBounds.IsEmpty Then Return
        If hoverButton = buttonBounds Then
            Using brush As New SolidBrush(VelratoWorkspaceThemeHelper.Blend(surface, glyphColor, 0.16F))
                g.FillEllipse(brush, buttonBounds)
            End Using
        End If
        Using pen As New Pen(glyphColor, S(2)) With {.StartCap = LineCap.Round, .EndCap = LineCap.Round}
            Dim cx = buttonBounds.X + buttonBounds.Width / 2.0F, cy = buttonBounds.Y + buttonBounds.Height / 2.0F, arm = S(6)
            If glyph = "+" Then
                g.DrawLine(pen, cx - arm, cy, cx + arm, cy)
                g.DrawLine(pen, cx, cy - arm, cx, cy + arm)
            Else
                Using dot As New SolidBrush(glyphColor)
                    ' Three dots at -arm, 0 and +arm draw the menu glyph.
                    For Each offset In {-arm, 0, arm}
                        g.FillEllipse(dot, cx + offset - S(2), cy - S(2), S(4), S(4))
                    Next
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' column is Nothing only for the ghost, which then falls back to the primary colour for its
    ''' tag band.
    ''' </summary>
    Private Sub DrawCard(ByVal g As Graphics, ByVal card As BoardCard, ByVal column As BoardColumn, ByVal ghost As Boolean)
        Dim cardBounds = card.Bounds
        Dim row = card.Row
        Dim surface = VelratoWorkspaceThemeHelper.WindowColor
        ' Reference equality ties the highlight to the exact bound row, not to an equal ID.
        Dim selectedCard = selected IsNot Nothing AndAlso Object.ReferenceEquals(selected, row)
        Dim hot = hoverCard IsNot Nothing AndAlso hoverCard Is card
        Using shadowPath = Rounded(New Rectangle(cardBounds.X, cardBounds.Y + S(2), cardBounds.Width, cardBounds.Height), S(8))
            ' The ghost gets a darker shadow and a slightly see-through body, so it reads as
            ' lifted.
            Using shadow As New SolidBrush(Color.FromArgb(If(ghost, 60, 22), Color.Black))
                g.FillPath(shadow, shadowPath)
            End Using
        End Using
        Using path = Rounded(cardBounds, S(8))
            Using body As New SolidBrush(If(ghost, Color.FromArgb(235, surface),
                                           If(hot, VelratoWorkspaceThemeHelper.Blend(surface, VelratoWorkspaceThemeHelper.PrimaryColor, 0.04F), surface)))
                g.FillPath(body, path)
            End Using
            Dim edge = If(selectedCard, VelratoWorkspaceThemeHelper.PrimaryColor,
                          If(hot, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.BorderColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.5F),
                             VelratoWorkspaceThemeHelper.BorderColor))
            Using line As New Pen(edge, If(selectedCard, S(2), 1))
                g.DrawPath(line, path)
            End Using
            ' TagColor is optional: without the column or a non-empty value, the card uses its
            ' stage colour.
            Dim tagColor = If(row.Table.Columns.Contains("TagColor") AndAlso Not IsDBNull(row("TagColor")) AndAlso
                               Convert.ToString(row("TagColor")) <> "",
                               VelratoCrmUi.CategoryColor(Convert.ToString(row("TagColor"))),
                             If(column Is Nothing, VelratoWorkspaceThemeHelper.PrimaryColor, StageColor(column)))
            ' نحصر شريط اللون في الحافة نفسها حتى لا يعكس الزوايا.
            Dim clip = g.Clip
            g.SetClip(path, CombineMode.Intersect)
            Using band As New SolidBrush(tagColor)
                ' The band runs along the right edge, the leading edge for right-to-left text.
                g.FillRectangle(band, cardBounds.Right - S(4), cardBounds.Y, S(4), cardBounds.Height)
            End Using
            g.Clip = clip
        End Using
        Dim titleColor = VelratoWorkspaceThemeHelper.GetTextColor(surface)
        Dim metaColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(surface)
        ' The right margin is S(14) against S(12) on the left, so text clears the S(4) tag band.
        Dim inner = New Rectangle(cardBounds.X + S(12), cardBounds.Y + S(8), cardBounds.Width - S(26), cardBounds.Height - S(16))
        Dim flags = TextFormatFlags.EndEllipsis Or TextFormatFlags.Right Or TextFormatFlags.RightToLeft Or
                    TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding
        Using titleFont As New Font("Segoe UI", 10.5F, FontStyle.Bold), metaFont As New Font("Segoe UI", 9.5F),
              smallFont As New Font("Segoe UI", 8.5F), amountFont As New Font("Segoe UI", 10.0F, FontStyle.Bold)
            Txt(g, CStr(row("Name")), titleFont, New Rectangle(inner.X, inner.Y, inner.Width, S(22)), titleColor, flags)
            Dim company = Convert.ToString(row("CustomerName"))
            Txt(g, company, metaFont, New Rectangle(inner.X, inner.Y + S(24), inner.Width, S(20)), metaColor, flags)
            ' The bottom line of badge and avatar drops from S(50) to S(74) when an amount line is
            ' shown.
            Dim lineY = inner.Y + S(50)
            If showAmounts Then
                Dim amount = If(IsDBNull(row("ExpectedValue")), "—",
                                Money(Convert.ToDecimal(row("ExpectedValue"))) & " " & Convert.ToString(row("CurrName")))
                Txt(g, amount, amountFont, New Rectangle(inner.X, inner.Y + S(48), inner.Width, S(22)), titleColor, flags)
                lineY = inner.Y + S(74)
            End If
            ' شارة موعد المتابعة التالية.
            Dim due As String
            Dim jewel As Color
            ' A deal without a follow-up date is flagged with the warning colour.
            If IsDBNull(row("NextDue")) Then
                due = "بلا متابعة"
                jewel = VelratoWorkspaceThemeHelper.WarningColor
            Else
                ' NextDue is read as UTC and converted to local time before comparing with
                ' DateTime.Now.
                Dim moment = DateTime.SpecifyKind(CDate(row("NextDue")), DateTimeKind.Utc).ToLocalTime()
                ' The overdue test comes first, so a time earlier today counts as overdue; only
                ' later times today get the today wording.
                If moment < DateTime.Now Then
                    due = "متأخرة • " & moment.ToString("dd/MM")
                    jewel = VelratoWorkspaceThemeHelper.DangerColor
                ElseIf moment.Date = Date.Today Then
                    due = "اليوم " & moment.ToString("HH:mm")
                    jewel = VelratoWorkspaceThemeHelper.WarningColor
                Else
                    due = moment.ToString("dd/MM HH:mm")
                    jewel = VelratoWorkspaceThemeHelper.SuccessColor
                End If
            End If
            Dim badgeWidth = TextRenderer.MeasureText(due, smallFont).Width + S(12)
            ' The due badge is right-aligned inside the card, and the owner avatar takes the left
            ' end of the same line.
            Dim badge = New Rectangle(inner.Right - badgeWidth, lineY, badgeWidth, S(20))
            Dim fill = VelratoWorkspaceThemeHelper.Blend(surface, jewel, 0.16F)
            Using badgePath = Rounded(badge, S(10))
                Using badgeBrush As New SolidBrush(fill)
                    g.FillPath(badgeBrush, badgePath)
                End Using
            End Using
            Txt(g, due, smallFont, badge, VelratoWorkspaceThemeHelper.GetAccentTextColor(fill, jewel),
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.RightToLeft)
            Dim owner = Convert.ToString(row("OwnerName")).Trim()
            If owner.Length > 0 Then
                ' Takes the first letter of at most two space-separated words, so "Ab Cd Ef" gives
                ' "AC" and a single word gives one letter.
                Dim initials = String.Concat(owner.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Take(2).[Select](Function(w) w.Substring(0, 1)))
                Dim avatar = New Rectangle(inner.X, lineY - S(1), S(22), S(22))
                Dim palette = {VelratoWorkspaceThemeHelper.PrimaryColor, VelratoWorkspaceThemeHelper.SuccessColor,
                               VelratoWorkspaceThemeHelper.WarningColor, VelratoWorkspaceThemeHelper.DangerColor}
                ' Masking the sign bit keeps the hash non-negative, so Mod yields an index from 0
                ' to 3.
                Dim tone = palette((owner.GetHashCode() And &H7FFFFFFF) Mod palette.Length)
                Using halo As New SolidBrush(VelratoWorkspaceThemeHelper.Blend(surface, tone, 0.25F))
                    g.FillEllipse(halo, avatar)
                End Using
                Txt(g, initials, smallFont, avatar, VelratoWorkspaceThemeHelper.GetAccentTextColor(VelratoWorkspaceThemeHelper.Blend(surface, tone, 0.25F), tone),
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The Preserve flags make TextRenderer honour the scroll translation and active clip on g;
    ''' without them, text would be drawn unscrolled.
    ''' </summary>
    Private Shared Sub Txt(ByVal g As Graphics, ByVal value As String, ByVal textFont As Font,
                           ByVal textBounds As Rectangle, ByVal textColor As Color, ByVal flags As TextFormatFlags)
        TextRenderer.DrawText(g, value, textFont, textBounds, textColor,
                              flags Or TextFormatFlags.PreserveGraphicsTranslateTransform Or
                              TextFormatFlags.PreserveGraphicsClipping)
    End Sub

    ''' <summary>
    ''' AutoScrollPosition is zero or negative, so subtracting it adds the scroll offset: a client X
    ''' of 100 with a scroll of 300 maps to content X 400.
    ''' </summary>
    Private Function ContentPoint(ByVal p As Point) As Point
        Return New Point(p.X - AutoScrollPosition.X, p.Y - AutoScrollPosition.Y)
    End Function

    ''' <summary>
    ''' Returns the first card containing the point; folded cards have empty bounds and never match.
    ''' </summary>
    Private Function HitCard(ByVal p As Point) As BoardCard
        For Each column In columns
            For Each card In column.Cards
                If card.Bounds.Contains(p) Then Return card
            Next
        Next
        Return Nothing
    End Function

    Private Function HitColumn(ByVal p As Point) As BoardColumn
        ' المساحة الفارغة تحت البطاقات تمثل ذيل العمود؛ فيبقى الإسقاط ممكناً في المراحل الممتلئة.
        Return columns.FirstOrDefault(Function(c) c.Bounds.Contains(New Point(p.X,
            Math.Max(c.Bounds.Y + 1, Math.Min(p.Y, c.Bounds.Bottom - 1)))) AndAlso p.X >= c.Bounds.X AndAlso
            p.X <= c.Bounds.Right)
    End Function

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim p = ContentPoint(e.Location)
        ' A held left button with a press target may start or continue a drag; otherwise the move
        ' only updates hover.
        If e.Button = MouseButtons.Left AndAlso (pressCard IsNot Nothing OrElse pressColumn IsNot Nothing) Then
            ' The threshold uses client coordinates on both sides, so scrolling during the press
            ' does not count as movement.
            If Not dragging AndAlso (Math.Abs(e.X - pressPoint.X) > SystemInformation.DragSize.Width OrElse
                                     Math.Abs(e.Y - pressPoint.Y) > SystemInformation.DragSize.Height) Then
                ' ينطلق السحب من بطاقة مفتوحة، أو من عمود غير مؤرشف لدى المدير.
                If pressCard IsNot Nothing AndAlso CStr(pressCard.Row("Status")) = "Open" Then dragging = True
                If pressColumn IsNot Nothing AndAlso manager AndAlso Not pressColumn.Archived Then
                    dragging = True
                    draggingStage = True
                End If
            End If
            If dragging Then
                dragPoint = e.Location
                Dim target = HitColumn(p)
                ' For stage drags, OrElse stops before reading pressCard, which is Nothing then;
                ' card drags exclude the card's current stage.
                dropColumn = If(target IsNot Nothing AndAlso Not target.Archived AndAlso
                                (draggingStage OrElse target.Id <> CLng(pressCard.Row("StageId"))), target, Nothing)
                ' في لوحة أفقية نمرر عند الاقتراب من الحافة لكشف المراحل البعيدة.
                AutoScrollNearEdge(e.Location)
                Invalidate()
                ' Hover and tooltip updates are skipped while dragging.
                Return
            End If
        End If
        Dim card = HitCard(p)
        Dim button = Rectangle.Empty
        For Each column In columns
            If column.AddBounds.Contains(p) Then button = column.AddBounds
            If column.MenuBounds.Contains(p) Then button = column.MenuBounds
        Next
        ' Hover state, cursor and tooltip are reset only when the hovered card or button changes,
        ' avoiding a repaint on every move.
        If card IsNot hoverCard OrElse button <> hoverButton Then
            hoverCard = card
            hoverButton = button
            Cursor = If(card IsNot Nothing OrElse button.IsEmpty = False, Cursors.Hand, Cursors.Default)
            ' The add button is told apart from the menu button by matching button against
            ' AddBounds.
            tip.SetToolTip(Me, If(Not button.IsEmpty,
                                  If(columns.Any(Function(col) col.AddBounds = button),
                                     "فرصة جديدة في هذه المرحلة", "خيارات المرحلة"),
                                  If(card IsNot Nothing,
                                     "انقر لعرض التفاصيل، ومرتين لفتح البطاقة. اسحب لتغيير المرحلة.", "")))
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Scrolls S(24) per mouse move while the pointer is within S(40) of either side, so the view
    ''' moves only while the mouse keeps moving; the target is kept at zero or more.
    ''' </summary>
    Private Sub AutoScrollNearEdge(ByVal mousePoint As Point)
        Dim edge = S(40), [step] = S(24), target = -AutoScrollPosition.X
        If mousePoint.X < edge Then target -= [step]
        If mousePoint.X > ClientSize.Width - edge Then target += [step]
        If target <> -AutoScrollPosition.X Then
            AutoScrollPosition = New Point(Math.Max(0, target), -AutoScrollPosition.Y)
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' Clears hover only when something was highlighted, avoiding a needless repaint.
        If hoverCard IsNot Nothing OrElse Not hoverButton.IsEmpty Then
            hoverCard = Nothing
            hoverButton = Rectangle.Empty
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Focus is taken so a later Enter reaches OnKeyDown.
        Focus()
        Dim p = ContentPoint(e.Location)
        ' All press and drag state is reset, so nothing from an earlier gesture carries over.
        pressPoint = e.Location
        pressCard = Nothing
        pressColumn = Nothing
        dragging = False
        draggingStage = False
        For Each column In columns
            ' Header buttons are tested before cards and headers, and a button press returns
            ' without arming any drag.
            If e.Button = MouseButtons.Left AndAlso column.AddBounds.Contains(p) Then
                RaiseEvent AddRequested(column.Id)
                Return
            End If
            If e.Button = MouseButtons.Left AndAlso column.MenuBounds.Contains(p) Then
                ' The menu button's bottom-left corner goes from content to client coordinates,
                ' then to screen coordinates.
                RaiseEvent StageMenuRequested(column.Id, PointToScreen(New Point(column.MenuBounds.X + AutoScrollPosition.X,
                                                                                 column.MenuBounds.Bottom + AutoScrollPosition.Y)))
                Return
            End If
        Next
        Dim card = HitCard(p)
        If card IsNot Nothing Then
            ' Any mouse button selects the card; only the left one arms a drag.
            SelectRow(card.Row)
            If e.Button = MouseButtons.Left Then pressCard = card
            If e.Button = MouseButtons.Right Then RaiseEvent CardMenuRequested(card.Row, PointToScreen(e.Location))
        Else
            ' السحب من الترويسة يعيد ترتيب المرحلة بكاملها.
            Dim column = columns.FirstOrDefault(Function(c) c.HeaderBounds.Contains(p))
            ' Headers include the button area, but button presses have already returned, so only
            ' the rest of the header arms a stage drag.
            If column IsNot Nothing AndAlso e.Button = MouseButtons.Left Then pressColumn = column
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If dragging Then
            Dim target = dropColumn
            ' State is copied and cleared before any event, so a handler that rebinds or repaints
            ' sees no drag in progress.
            Dim card = pressCard, sourceStage = pressColumn, moveStage = draggingStage
            dragging = False
            draggingStage = False
            dropColumn = Nothing
            pressCard = Nothing
            pressColumn = Nothing
            Invalidate()
            If target IsNot Nothing Then
                ' Dropping a stage on itself raises nothing.
                If moveStage AndAlso sourceStage IsNot Nothing AndAlso target.Id <> sourceStage.Id Then
                    RaiseEvent StageMoved(sourceStage.Id, target.Id)
                End If
                If Not moveStage AndAlso card IsNot Nothing Then
                    ' The row version bytes are passed as a new array, with the target stage ID.
                    RaiseEvent CardDropped(CLng(card.Row("ID")), CType(card.Row("RowVersion"), Byte()).ToArray(), target.Id)
                End If
            End If
        Else
            ' A press with no drag only disarms; the selection already happened on mouse down.
            pressCard = Nothing
            pressColumn = Nothing
        End If
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        If e.Button = MouseButtons.Left Then
            Dim p = ContentPoint(e.Location)
            Dim card = HitCard(p)
            If card IsNot Nothing Then
                RaiseEvent CardActivated(card.Row)
            Else
                ' A folded column's header is its top S(68) strip, so double-clicking there asks
                ' to unfold it; the control waits for SetFolded to change its state.
                Dim column = columns.FirstOrDefault(Function(c) c.HeaderBounds.Contains(p) AndAlso
                                                           Not c.AddBounds.Contains(p) AndAlso Not c.MenuBounds.Contains(p))
                ' مزدوج النقر على الترويسة يطوي العمود فقط إن لم يُنقر على فعليه.
                If column IsNot Nothing Then RaiseEvent ColumnToggleRequested(column.Id)
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            ' Shift plus wheel scrolls sideways by the raw delta, so one notch up (120) moves the
            ' view 120 pixels left; the base handler is skipped, so no vertical scroll happens
            ' too.
            AutoScrollPosition = New Point(Math.Max(0, -AutoScrollPosition.X - e.Delta), -AutoScrollPosition.Y)
            Invalidate()
        Else
            MyBase.OnMouseWheel(e)
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnScroll(ByVal se As ScrollEventArgs)
        MyBase.OnScroll(se)
        ' A repaint follows each scroll, because painted positions depend on AutoScrollPosition.
        Invalidate()
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Treating Enter as an input key keeps it from being taken by the form before OnKeyDown
        ' sees it.
        Return keyData = Keys.Enter OrElse MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Enter AndAlso selected IsNot Nothing Then RaiseEvent CardActivated(selected)
    End Sub

    ''' <summary>
    ''' Selecting the row that is already selected does nothing and raises no event.
    ''' </summary>
    Private Sub SelectRow(ByVal row As DataRow)
        If Object.ReferenceEquals(selected, row) Then Return
        selected = row
        Invalidate()
        RaiseEvent CardSelected(row)
    End Sub

    ''' <summary>محاكاة نقرة زر الإضافة لجسر الاختبار دون طبع نقرة افتراضية.</summary>
    Friend Sub SimulateAdd(ByVal stageId As Long)
        RaiseEvent AddRequested(stageId)
    End Sub

    ''' <summary>محاكاة نقرة على الشريحة لجسر الاختبار.</summary>
    Friend Sub SimulateSelect(ByVal dealId As Long)
        Dim card = columns.SelectMany(Function(c) c.Cards).FirstOrDefault(Function(x) CLng(x.Row("ID")) = dealId)
        If card Is Nothing Then Throw New System.ArgumentException("Deal is not on the board: " & dealId.ToString())
        SelectRow(card.Row)
    End Sub

    ''' <summary>محاكاة إسقاط شريحة على مرحلة لجسر الاختبار.</summary>
    Friend Sub SimulateDrop(ByVal dealId As Long, ByVal stageId As Long)
        Dim card = columns.SelectMany(Function(c) c.Cards).First(Function(x) CLng(x.Row("ID")) = dealId)
        RaiseEvent CardDropped(dealId, CType(card.Row("RowVersion"), Byte()).ToArray(), stageId)
    End Sub

    ''' <summary>محاكاة سحب مرحلة فوق مرحلة أخرى.</summary>
    Friend Sub SimulateStageMove(ByVal stageId As Long, ByVal targetStageId As Long)
        RaiseEvent StageMoved(stageId, targetStageId)
    End Sub

    ''' <summary>يلغي التحديد الحالي إن وُجد.</summary>
    Public Sub ClearSelection()
        If selected IsNot Nothing Then
            selected = Nothing
            Invalidate()
            RaiseEvent CardSelected(Nothing)
        End If
    End Sub

End Class
