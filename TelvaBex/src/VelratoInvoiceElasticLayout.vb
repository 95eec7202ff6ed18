' Widens a form's containers and footer buttons to use extra horizontal room, and can put them
' back. ApplyContainer widens one container from its remembered base width and passes the extra to
' ApplyChildren. ApplyChildren groups the children into rows by vertical centre, splits the extra
' among the weighted stretch children of each row, shifts the other children right, and recurses
' into wide and nested specs. Each control's base and last-applied bounds are kept in a Slot, so
' repeated calls with a different extra start from base, and a control moved by other code is
' re-based. ApplyFooter does the same for a row of buttons and shows their captions when they fit;
' DryRun, HasDelta and RevertAll report or undo what is applied.
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors

''' <summary>
''' Elastic width layout for the invoice areas.
''' </summary>
''' <remarks>
''' A <see cref="Spec"/> describes, per container, how its direct children widen:
'''   - <b>Stretch(...)</b>: the listed children absorb the extra width. Stretch slots on the
'''     same row share the width in proportion to their weights.
'''   - <b>Anchored(...)</b>: the listed children keep their place.
'''   - <b>WideChild(...)</b>: the child takes all of the extra width and its nested Spec is applied with it.
'''   - <b>Nest(...)</b>: a stretch child whose nested Spec is applied with the share it received.
''' Plain children move right by the width given to the stretch slots on their left.
''' </remarks>
Friend NotInheritable Class VelratoInvoiceElasticLayout

    ''' <summary>
    ''' Child kinds. KindNormal children are grouped into rows and moved or stretched. KindLeft
    ''' children, from Anchored, keep their base bounds. KindWide children, from WideChild, keep
    ''' their left edge and take the whole extra width.
    ''' </summary>
    Private Const KindNormal As Integer = 0
    Private Const KindLeft As Integer = 1
    Private Const KindWide As Integer = 2

    ''' <summary>
    ''' One Slot per control this layout has touched. Entries live across calls until RevertAll, so
    ''' every layout is computed from the base bounds and not from the previous result.
    ''' </summary>
    Private ReadOnly _slots As Dictionary(Of Control, Slot)
    ''' <summary>
    ''' Per footer button: its base width, last applied width and saved caption state, kept across
    ''' ApplyFooter calls until RevertAll.
    ''' </summary>
    Private ReadOnly _buttons As Dictionary(Of Control, ButtonState)
    ''' <summary>
    ''' Factor applied by Px to every design-time pixel constant; the constructor keeps it at 1.0 or
    ''' more.
    ''' </summary>
    Private ReadOnly _scale As Double
    Private _dry As Boolean

    ''' <summary>
    ''' Win32 window-position flags: keep the current z-order and do not activate the window being
    ''' moved.
    ''' </summary>
    Private Const SWP_NOZORDER As UInteger = 4UI
    Private Const SWP_NOACTIVATE As UInteger = 16UI

    ''' <summary>
    ''' BeginDeferWindowPos, DeferWindowPos and EndDeferWindowPos batch several window moves so that
    ''' they are applied in one update; ApplyMoves uses them.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="BeginDeferWindowPos")>
    Private Shared Function BeginDeferWindowPos(nNumWindows As Integer) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="DeferWindowPos")>
    Private Shared Function DeferWindowPos(hWinPosInfo As IntPtr, hWnd As IntPtr, hWndInsertAfter As IntPtr, x As Integer, y As Integer, cx As Integer, cy As Integer, uFlags As UInteger) As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="EndDeferWindowPos")>
    Private Shared Function EndDeferWindowPos(hWinPosInfo As IntPtr) As Boolean
    End Function

    ''' <summary>When set, nothing is moved; <see cref="Changed"/> only reports whether a move would happen.</summary>
    Friend Property DryRun As Boolean
        Get
            Return _dry
        End Get
        Set(value As Boolean)
            _dry = value
        End Set
    End Property

    ''' <summary>Set by a dry run that found something to change.</summary>
    Friend Property Changed As Boolean

    ''' <summary>Whether any control is still displaced or re-captioned by this layout.</summary>
    Friend Function HasDelta() As Boolean
        ' True while any container or child still carries a non-zero applied offset or width
        ' change.
        For Each s As Slot In _slots.Values
            If s.AppliedDx <> 0 OrElse s.AppliedDw <> 0 Then Return True
        Next
        For Each kv As KeyValuePair(Of Control, ButtonState) In _buttons
            ' A button counts as changed if its width differs from base or it still shows the
            ' layout's caption.
            If kv.Key.Width <> kv.Value.BaseWidth OrElse kv.Value.Captioned Then Return True
        Next
        Return False
    End Function

    Friend Sub New(scale As Double)
        _slots = New Dictionary(Of Control, Slot)()
        _buttons = New Dictionary(Of Control, ButtonState)()
        ' Values below 1.0 are raised to 1.0, so scaled gaps and thresholds are never smaller than
        ' their unscaled values.
        _scale = If(scale < 1.0, 1.0, scale)
    End Sub

    ''' <summary>Puts every control this layout touched back to its base bounds and caption.</summary>
    Friend Sub RevertAll()
        ' Iterates over a copy, so the dictionary can be cleared afterwards without affecting the
        ' loop.
        For Each kv As KeyValuePair(Of Control, Slot) In New List(Of KeyValuePair(Of Control, Slot))(_slots)
            Dim c As Control = kv.Key
            Dim s As Slot = kv.Value
            If c IsNot Nothing AndAlso Not c.IsDisposed Then
                ' The applied delta is undone only if the control is still where this layout last
                ' put it; if other code has since moved or resized it, that position or width is
                ' left as it is.
                Dim newLeft As Integer = If(c.Left = s.LastLeft, c.Left - s.AppliedDx, c.Left)
                Dim newWidth As Integer = If(c.Width = s.LastWidth, c.Width - s.AppliedDw, c.Width)
                If newLeft <> c.Left OrElse newWidth <> c.Width Then
                    c.SetBounds(newLeft, c.Top, newWidth, c.Height, BoundsSpecified.X Or BoundsSpecified.Width)
                End If
            End If
        Next
        ' Forgets all base bounds, so the next apply captures fresh ones from the current
        ' positions.
        _slots.Clear()

        For Each kv As KeyValuePair(Of Control, ButtonState) In New List(Of KeyValuePair(Of Control, ButtonState))(_buttons)
            Dim c As Control = kv.Key
            Dim st As ButtonState = kv.Value
            If c IsNot Nothing AndAlso Not c.IsDisposed Then
                ' The width is restored only if no one else has changed it since ApplyFooter set
                ' it.
                If c.Width = st.LastWidth AndAlso c.Width <> st.BaseWidth Then
                    c.Width = st.BaseWidth
                End If
                Dim btn As SimpleButton = TryCast(c, SimpleButton)
                ' Restores the text, image alignment and indent that were saved when the caption
                ' was shown.
                If btn IsNot Nothing AndAlso st.Captioned Then
                    btn.Text = If(st.OriginalText, "")
                    btn.ImageOptions.ImageToTextAlignment = st.OriginalAlignment
                    btn.ImageOptions.ImageToTextIndent = st.OriginalIndent
                End If
            End If
        Next
        _buttons.Clear()
    End Sub

    Private Function Px(value As Integer) As Integer
        ' CInt rounds to the nearest integer: at scale 1.25, Px(3) is 3.75, which becomes 4.
        Return CInt(value * _scale)
    End Function

    ''' <summary>The base bounds of a control; re-based when something else moved or resized it.</summary>
    Private Function SlotOf(c As Control) As Slot
        Dim s As Slot = Nothing
        ' The first time a control is seen, its current bounds become both its base and its last
        ' applied bounds.
        If Not _slots.TryGetValue(c, s) Then
            s = New Slot() With {.BaseLeft = c.Left, .BaseWidth = c.Width, .LastLeft = c.Left, .LastWidth = c.Width}
            _slots.Add(c, s)
            Return s
        End If
        ' The control is not where this layout last left it, so other code moved it. Its current
        ' position becomes the new base, so that position is kept and not overwritten.
        If c.Left <> s.LastLeft Then
            s.BaseLeft = c.Left
            s.LastLeft = c.Left
        End If
        If c.Width <> s.LastWidth Then
            s.BaseWidth = c.Width
            s.LastWidth = c.Width
        End If
        Return s
    End Function

    ''' <summary>Widens the area's container by <paramref name="extra"/> and lays out its children.</summary>
    Friend Sub ApplyContainer(areaSpec As Spec, extra As Integer)
        If areaSpec IsNot Nothing AndAlso areaSpec.Container IsNot Nothing AndAlso Not areaSpec.Container.IsDisposed Then
            ' A negative extra is treated as zero, which lays everything out at its base bounds.
            If extra < 0 Then
                extra = 0
            End If
            Dim s As Slot = SlotOf(areaSpec.Container)
            ' The width is computed from base, not the current width, so calls with extra 50 and
            ' then 20 end at base+20 rather than base+70.
            Dim newWidth As Integer = s.BaseWidth + extra
            If areaSpec.Container.Width <> newWidth Then
                If _dry Then
                    ' Changed is only set to True here and in the other dry-run branches; nothing
                    ' in this class sets it back to False.
                    Changed = True
                Else
                    areaSpec.Container.Width = newWidth
                End If
            End If
            If Not _dry Then
                ' The width actually reached is recorded, so RevertAll and SlotOf can tell later
                ' whether other code changed it.
                s.LastWidth = areaSpec.Container.Width
                s.AppliedDw = areaSpec.Container.Width - s.BaseWidth
            End If
            ' Children are laid out even when the container's width did not change, so their
            ' positions follow the current extra.
            ApplyChildren(areaSpec, extra)
        End If
    End Sub

    Private Sub ApplyChildren(areaSpec As Spec, extra As Integer)
        Dim container As Control = areaSpec.Container
        ' A hidden container is skipped whole, including its nested specs; its children keep their
        ' current bounds.
        If container.Visible Then
            ' gap is the tolerance for "to the right of" in RightDx; rowTolerance is the largest
            ' centre distance for joining a row; children taller than tallHeight can span several
            ' rows.
            Dim gap As Integer = Math.Max(2, Px(3))
            Dim rowTolerance As Integer = Math.Max(6, Px(9))
            Dim tallHeight As Integer = Px(40)

            Dim allItems As New List(Of Item)()
            For Each m As Control In container.Controls
                Dim s As Slot = SlotOf(m)
                Dim o As New Item()
                o.Control = m
                o.Slot = s
                ' Horizontal extents come from base bounds, so the row and overlap tests do not
                ' depend on where an earlier call moved the child.
                o.L = s.BaseLeft
                o.R = s.BaseLeft + s.BaseWidth
                o.T = m.Top
                o.H = m.Height
                o.CY = o.T + o.H \ 2
                ' Anchored takes precedence over WideChild, and both over a stretch weight, when
                ' one control appears in more than one.
                If areaSpec.LeftGroup.Contains(m) Then
                    o.Kind = KindLeft
                ElseIf areaSpec.Wide.ContainsKey(m) Then
                    o.Kind = KindWide
                Else
                    o.Kind = KindNormal
                    Dim weight As Integer = 0
                    ' Only visible children with positive width and a positive weight stretch; the
                    ' others are laid out as plain children.
                    If m.Visible AndAlso o.R > o.L AndAlso areaSpec.Weights.TryGetValue(m, weight) AndAlso weight > 0 Then
                        o.Weight = weight
                        o.IsStretch = True
                    End If
                    ' Only normal children are tested for height; anchored and wide children never
                    ' join rows.
                    o.Tall = o.H > tallHeight
                End If
                allItems.Add(o)
            Next

            Dim flatItems As New List(Of Item)()
            Dim tallItems As New List(Of Item)()
            For Each it As Item In allItems
                If it.Kind = KindNormal Then
                    If it.Tall Then
                        tallItems.Add(it)
                    Else
                        flatItems.Add(it)
                    End If
                End If
            Next

            ' Rows: flat children grouped by their vertical centre.
            flatItems.Sort(Function(a As Item, b As Item) a.CY.CompareTo(b.CY))
            Dim rows As New List(Of Row)()
            For Each it As Item In flatItems
                Dim home As Row = Nothing
                ' A child joins the last row if its centre lies within rowTolerance of that row's
                ' anchor, which is the first member's centre. With tolerance 9, centres 10, 18 and
                ' 25 give rows {10, 18} and {25}, because 25 - 10 = 15.
                If rows.Count > 0 AndAlso it.CY - rows(rows.Count - 1).AnchorY <= rowTolerance Then
                    home = rows(rows.Count - 1)
                End If
                If home Is Nothing Then
                    home = New Row() With {.AnchorY = it.CY}
                    rows.Add(home)
                End If
                home.Items.Add(it)
                it.Home = home
            Next

            ' A tall child belongs to every row it spans.
            For Each it As Item In tallItems
                Dim hits As Integer = 0
                For Each rw As Row In rows
                    ' A tall child joins every row whose anchor lies within its top-to-bottom
                    ' span. Its home is the first such row, which is the topmost because rows were
                    ' created in ascending centre order.
                    If rw.AnchorY >= it.T AndAlso rw.AnchorY <= it.T + it.H Then
                        rw.Items.Add(it)
                        If it.Home Is Nothing Then
                            it.Home = rw
                        End If
                        hits += 1
                    End If
                Next
                ' A tall child that spans no row anchor gets a row of its own, so it still has a
                ' home.
                If hits = 0 Then
                    Dim own As New Row() With {.AnchorY = it.CY}
                    own.Items.Add(it)
                    it.Home = own
                    rows.Add(own)
                End If
            Next

            For Each rw As Row In rows
                For Each it As Item In rw.Items
                    ' Each row lists its stretch slots; a tall stretch slot may appear in several
                    ' rows' lists.
                    If it.IsStretch Then
                        rw.Stretchers.Add(it)
                    End If
                Next
            Next

            If extra > 0 Then
                ' A tall stretch slot takes the smallest share any of its rows allows.
                For Each it As Item In tallItems
                    If it.IsStretch Then
                        ' For a tall slot of weight 1 with extra 100, a row with total weight 2
                        ' allows 50 and a row with total weight 3 allows 33, so the slot's share
                        ' is 33 and its width stays the same on every row it spans.
                        Dim best As Integer = Integer.MaxValue
                        For Each rw As Row In rows
                            If rw.Items.Contains(it) Then
                                Dim total As Integer = 0
                                For Each st As Item In rw.Stretchers
                                    total += st.Weight
                                Next
                                If total > 0 Then
                                    best = Math.Min(best, extra * it.Weight \ total)
                                End If
                            End If
                        Next
                        ' If no row it belongs to has any weight, the tall slot gets nothing.
                        it.Share = If(best = Integer.MaxValue, 0, best)
                    End If
                Next

                ' The flat stretch slots of a row share what the tall ones left.
                For Each rw As Row In rows
                    Dim tallShare As Integer = 0
                    Dim flatStretchers As New List(Of Item)()
                    For Each st As Item In rw.Stretchers
                        If st.Tall Then
                            tallShare += st.Share
                        Else
                            flatStretchers.Add(st)
                        End If
                    Next
                    ' The flat stretch slots split what remains after the tall shares of the same
                    ' row; if the tall ones took all of it, the flat ones keep a zero share.
                    Dim rest As Integer = extra - tallShare
                    Dim weightSum As Integer = 0
                    For Each st As Item In flatStretchers
                        weightSum += st.Weight
                    Next
                    If weightSum > 0 AndAlso rest > 0 Then
                        ' Sorted right to left, so the pixels lost to integer division go to the
                        ' rightmost slots first. With rest 100 over three weight-1 slots, each
                        ' gets 33 and the rightmost gets the leftover 1.
                        flatStretchers.Sort(Function(a As Item, b As Item) b.L.CompareTo(a.L))
                        Dim given As Integer = 0
                        For Each st As Item In flatStretchers
                            st.Share = rest * st.Weight \ weightSum
                            given += st.Share
                        Next
                        Dim remainder As Integer = rest - given
                        Dim index As Integer = 0
                        While remainder > 0
                            flatStretchers(index Mod flatStretchers.Count).Share += 1
                            remainder -= 1
                            index += 1
                        End While
                    End If
                Next
            End If

            Dim moves As New List(Of Item)()
            For Each it As Item In allItems
                Dim dx As Integer = 0
                Dim dw As Integer = 0
                ' An anchored child keeps its base left and width whatever the extra is.
                If it.Kind = KindLeft Then
                    dx = 0
                ElseIf it.Kind = KindWide Then
                    dx = 0
                    ' A wide child keeps its left edge and grows by the whole extra.
                    dw = extra
                ElseIf extra > 0 AndAlso it.Home IsNot Nothing Then
                    Dim home As Row = it.Home
                    If it.IsStretch Then
                        ' The slot's right edge moves by RightDx and its left edge by that minus
                        ' its own share. With stretch slots A and B sharing extra 100 as 50 and
                        ' 50, A keeps its left edge and grows 50, while B moves 50 and grows 50.
                        dx = RightDx(home, it, extra, gap) - it.Share
                        dw = it.Share
                    Else
                        ' A child lying over a stretch slot moves with that slot.
                        Dim cover As Item = Nothing
                        For Each st As Item In home.Stretchers
                            ' Cover test: the child fits within the slot's horizontal extent, with
                            ' 1 pixel of slack, and overlaps it vertically. The first such slot in
                            ' the row's list wins.
                            If st IsNot it AndAlso st.L - 1 <= it.L AndAlso it.R <= st.R + 1 AndAlso it.T < st.T + st.H AndAlso it.T + it.H > st.T Then
                                cover = st
                                Exit For
                            End If
                        Next
                        If cover IsNot Nothing Then
                            Dim coverDx As Integer = RightDx(home, cover, extra, gap)
                            ' A covering child whose centre is at or right of the slot's centre
                            ' follows the slot's right edge; otherwise it follows the slot's left
                            ' edge.
                            dx = If((it.L + it.R) \ 2 >= (cover.L + cover.R) \ 2, coverDx, coverDx - cover.Share)
                        Else
                            ' A plain child moves right by the shares of the stretch slots to its
                            ' left, which equals the extra minus the shares to its right.
                            dx = RightDx(home, it, extra, gap)
                        End If
                    End If
                End If
                Dim ctl As Control = it.Control
                ' Hidden children are neither moved nor counted as a change in a dry run.
                If ctl.Visible Then
                    Dim newLeft As Integer = it.Slot.BaseLeft + dx
                    Dim newWidth As Integer = it.Slot.BaseWidth + dw
                    If ctl.Left <> newLeft OrElse ctl.Width <> newWidth Then
                        it.NewLeft = newLeft
                        it.NewWidth = newWidth
                        moves.Add(it)
                    End If
                End If
            Next

            If _dry Then
                If moves.Count > 0 Then
                    Changed = True
                End If
            Else
                ApplyMoves(moves)
                For Each it As Item In allItems
                    ' Anchored children are recorded even when hidden, so their applied delta
                    ' stays current. A hidden non-anchored child keeps the record from its last
                    ' visible layout.
                    If it.Kind = KindLeft OrElse it.Control.Visible Then
                        it.Slot.LastLeft = it.Control.Left
                        it.Slot.LastWidth = it.Control.Width
                        it.Slot.AppliedDx = it.Control.Left - it.Slot.BaseLeft
                        it.Slot.AppliedDw = it.Control.Width - it.Slot.BaseWidth
                    End If
                Next
            End If

            ' Wide children's nested specs get the full extra, matching the width added to the
            ' child itself.
            For Each it As Item In allItems
                If it.Kind = KindWide Then
                    Dim nested As Spec = areaSpec.Wide(it.Control)
                    If nested IsNot Nothing Then
                        ' A dry run also recurses, so changes deeper in the tree still set
                        ' Changed.
                        ApplyChildren(nested, extra)
                    End If
                End If
            Next

            For Each it As Item In allItems
                ' A nested spec gets only the share its stretch child received; a child with a
                ' zero share skips its nested layout.
                If it.IsStretch AndAlso it.Share > 0 Then
                    Dim nested As Spec = Nothing
                    If areaSpec.Inner.TryGetValue(it.Control, nested) Then
                        ApplyChildren(nested, it.Share)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>Moves the controls; four or more with live handles go in one deferred window update.</summary>
    Private Shared Sub ApplyMoves(moves As List(Of Item))
        If moves.Count <> 0 Then
            Dim hdwp As IntPtr = IntPtr.Zero
            Dim deferred As New List(Of Item)()
            ' A batch is used only when at least four moves have live handles with a live parent.
            ' Fewer, or any failure, fall back to setting bounds one control at a time.
            If moves.Count >= 4 Then
                For Each it As Item In moves
                    If it.Control.IsHandleCreated AndAlso it.Control.Parent IsNot Nothing AndAlso it.Control.Parent.IsHandleCreated Then
                        deferred.Add(it)
                    End If
                Next
                If deferred.Count >= 4 Then
                    hdwp = BeginDeferWindowPos(deferred.Count)
                End If
            End If
            If hdwp <> IntPtr.Zero Then
                Dim done As New List(Of Item)()
                For Each it As Item In deferred
                    Dim ctl As Control = it.Control
                    ' Top and height are passed unchanged, so only the left edge and width are
                    ' affected.
                    Dim nextInfo As IntPtr = DeferWindowPos(hdwp, ctl.Handle, IntPtr.Zero, it.NewLeft, ctl.Top, it.NewWidth, ctl.Height, SWP_NOZORDER Or SWP_NOACTIVATE)
                    ' A zero return means the batch failed; all of these moves are then redone one
                    ' by one below.
                    If nextInfo = IntPtr.Zero Then
                        hdwp = IntPtr.Zero
                        Exit For
                    End If
                    hdwp = nextInfo
                    done.Add(it)
                Next
                ' If ending the batch fails, every deferred move is treated as not done and is
                ' redone below.
                If hdwp <> IntPtr.Zero AndAlso Not EndDeferWindowPos(hdwp) Then
                    hdwp = IntPtr.Zero
                End If
                If hdwp = IntPtr.Zero Then
                    deferred.Clear()
                Else
                    ' On success, the loop below skips exactly the controls the batch already
                    ' moved.
                    deferred = done
                End If
            Else
                deferred.Clear()
            End If
            For Each it As Item In moves
                If Not deferred.Contains(it) Then
                    Dim ctl As Control = it.Control
                    ' If only the left edge changes, Left alone is set; otherwise the left edge
                    ' and width are set together in one call.
                    If ctl.Width = it.NewWidth Then
                        If ctl.Left <> it.NewLeft Then
                            ctl.Left = it.NewLeft
                        End If
                    Else
                        ctl.SetBounds(it.NewLeft, ctl.Top, it.NewWidth, ctl.Height, BoundsSpecified.X Or BoundsSpecified.Width)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>How far a child moves right: the extra width less the shares of the stretch slots to its right.</summary>
    Private Shared Function RightDx(homeRow As Row, target As Item, extra As Integer, tol As Integer) As Integer
        ' With extra 100 and a stretch slot of share 40 starting to the right of the target, the
        ' target moves 60. A slot counts as to the right if its left edge is no more than tol left
        ' of the target's right edge.
        Dim dx As Integer = extra
        For Each st As Item In homeRow.Stretchers
            If st IsNot target AndAlso st.L >= target.R - tol Then
                dx -= st.Share
            End If
        Next
        Return dx
    End Function

    ''' <summary>The width a button needs to show its icon and the caption.</summary>
    Private Function CaptionNeed(button As SimpleButton, text As String, st As ButtonState) As Integer
        ' The width needed is cached per caption text and measured again only when the text
        ' changes.
        If st.NeedWidth > 0 AndAlso String.Equals(st.NeedFor, text, StringComparison.Ordinal) Then
            Return st.NeedWidth
        End If
        ' Without a handle the text cannot be measured, so a fixed scaled estimate is returned and
        ' not cached.
        If Not button.IsHandleCreated Then
            Return Px(100)
        End If
        Dim textWidth As Integer
        Try
            Using g As Graphics = button.CreateGraphics()
                textWidth = TextRenderer.MeasureText(g, text, button.Appearance.GetFont(), Size.Empty, TextFormatFlags.NoClipping Or TextFormatFlags.NoPadding).Width
            End Using
        Catch ex As Exception
            ' If measuring throws, the same fixed estimate is used and nothing is cached.
            Return Px(100)
        End Try
        Dim imageSize As Size = button.ImageOptions.SvgImageSize
        Dim imageWidth As Integer = If(imageSize.Width > 0, imageSize.Width, Px(16))
        Dim dropDownExtra As Integer = If(TypeOf button Is DropDownButton, Px(20), 0)
        ' Icon, icon-to-text spacing (matching the indent set when the caption is shown), text,
        ' padding, and room for a drop-down arrow. At scale 1, 60-pixel text with no SVG size
        ' gives 16 + 6 + 60 + 16 = 98.
        st.NeedWidth = imageWidth + Px(6) + textWidth + Px(16) + dropDownExtra
        st.NeedFor = text
        Return st.NeedWidth
    End Function

    ''' <summary>Spreads <paramref name="extra"/> over the footer buttons in proportion to their widths
    ''' and shows a button's caption where the widened button has room for it.</summary>
    Friend Function ApplyFooter(buttons As IList(Of Control), captions As IDictionary(Of Control, String), fixedWidth As ICollection(Of Control), extra As Integer) As Boolean
        If extra < 0 Then
            extra = 0
        End If
        Dim anyChange As Boolean = False
        Dim flexible As New List(Of Control)()
        Dim baseTotal As Integer = 0
        For Each btn As Control In buttons
            If btn IsNot Nothing AndAlso Not btn.IsDisposed Then
                Dim st As ButtonState = Nothing
                ' Buttons are registered and re-based here, the same way SlotOf does for container
                ' children: a width other than the last applied one becomes the new base.
                If Not _buttons.TryGetValue(btn, st) Then
                    st = New ButtonState() With {.BaseWidth = btn.Width, .LastWidth = btn.Width}
                    _buttons.Add(btn, st)
                ElseIf btn.Width <> st.LastWidth Then
                    st.BaseWidth = btn.Width
                    st.LastWidth = btn.Width
                End If
                If btn.Visible Then
                    ' Only visible buttons outside fixedWidth take a share. Hidden or fixed
                    ' buttons are given their base width below.
                    If fixedWidth Is Nothing OrElse Not fixedWidth.Contains(btn) Then
                        flexible.Add(btn)
                        baseTotal += st.BaseWidth
                    End If
                End If
            End If
        Next

        Dim widths As New Dictionary(Of Control, Integer)()
        Dim given As Integer = 0
        For Each btn As Control In buttons
            If btn IsNot Nothing AndAlso Not btn.IsDisposed Then
                Dim st As ButtonState = _buttons(btn)
                Dim share As Integer = 0
                If flexible.Contains(btn) AndAlso baseTotal > 0 AndAlso extra > 0 Then
                    ' The share is proportional to the base width: with extra 100 and bases 80 and
                    ' 120, the shares are 40 and 60.
                    share = extra * st.BaseWidth \ baseTotal
                End If
                given += share
                widths(btn) = st.BaseWidth + share
            End If
        Next

        If flexible.Count > 0 AndAlso extra > 0 AndAlso baseTotal > 0 AndAlso extra - given > 0 Then
            ' Pixels lost to integer division go to the first flexible button. With three
            ' 100-pixel buttons and extra 100, it gets 34 and the others get 33.
            widths(flexible(0)) = widths(flexible(0)) + (extra - given)
        End If

        For Each btn As Control In buttons
            If btn IsNot Nothing AndAlso Not btn.IsDisposed Then
                Dim st As ButtonState = _buttons(btn)
                ' In a dry run a different width only counts as a change; LastWidth is left
                ' unchanged.
                If btn.Width <> widths(btn) Then
                    anyChange = True
                    If Not _dry Then
                        btn.Width = widths(btn)
                        st.LastWidth = btn.Width
                    End If
                End If
            End If
        Next

        If captions IsNot Nothing Then
            For Each btn As Control In buttons
                If btn IsNot Nothing AndAlso Not btn.IsDisposed Then
                    Dim caption As String = Nothing
                    Dim simple As SimpleButton = TryCast(btn, SimpleButton)
                    If simple IsNot Nothing AndAlso captions.TryGetValue(btn, caption) Then
                        Dim st As ButtonState = _buttons(btn)
                        ' A caption is shown when the button is visible and its new width is at
                        ' least CaptionNeed. The comparison uses the planned width, so it also
                        ' works in a dry run.
                        Dim showCaption As Boolean = btn.Visible AndAlso Not (widths(btn) < CaptionNeed(simple, caption, st))
                        If showCaption <> st.Captioned Then
                            anyChange = True
                            If Not _dry Then
                                If showCaption Then
                                    ' The current text, alignment and indent are saved before the
                                    ' caption replaces them, so hiding it or RevertAll can restore
                                    ' them.
                                    st.OriginalText = simple.Text
                                    st.OriginalAlignment = simple.ImageOptions.ImageToTextAlignment
                                    st.OriginalIndent = simple.ImageOptions.ImageToTextIndent
                                    simple.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
                                    simple.ImageOptions.ImageToTextIndent = Px(6)
                                    simple.Text = caption
                                    st.Captioned = True
                                Else
                                    simple.Text = If(st.OriginalText, "")
                                    simple.ImageOptions.ImageToTextAlignment = st.OriginalAlignment
                                    simple.ImageOptions.ImageToTextIndent = st.OriginalIndent
                                    st.Captioned = False
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

        If anyChange AndAlso _dry Then
            Changed = True
        End If
        ' Reports whether any width or caption differed, in dry runs and in real runs alike.
        Return anyChange
    End Function

    ''' <summary>The width rules of one container.</summary>
    Friend NotInheritable Class Spec
        ''' <summary>
        ''' The control this spec lays out; its direct children are the ones classified by the sets
        ''' below.
        ''' </summary>
        Friend ReadOnly Container As Control
        ''' <summary>
        ''' Children with a weight above zero stretch. Stretch always sets a weight of 1, so stretch
        ''' slots in one row share the extra equally.
        ''' </summary>
        Friend ReadOnly Weights As New Dictionary(Of Control, Integer)()
        Friend ReadOnly LeftGroup As New HashSet(Of Control)()
        ''' <summary>
        ''' Wide children mapped to the spec applied inside them with the full extra; the spec may
        ''' be Nothing.
        ''' </summary>
        Friend ReadOnly Wide As New Dictionary(Of Control, Spec)()
        ''' <summary>
        ''' Stretch children mapped to the spec applied inside them with their own share. It takes
        ''' effect only if the child is also given a weight.
        ''' </summary>
        Friend ReadOnly Inner As New Dictionary(Of Control, Spec)()

        Friend Sub New(container As Control)
            Me.Container = container
        End Sub

        Friend Function Stretch(ParamArray controls As Control()) As Spec
            For Each c As Control In controls
                If c IsNot Nothing Then
                    Weights(c) = 1
                End If
            Next
            Return Me
        End Function

        Friend Function Anchored(ParamArray controls As Control()) As Spec
            For Each c As Control In controls
                If c IsNot Nothing Then
                    LeftGroup.Add(c)
                End If
            Next
            Return Me
        End Function

        Friend Function WideChild(child As Control, nested As Spec) As Spec
            If child IsNot Nothing Then
                Wide(child) = nested
            End If
            Return Me
        End Function

        Friend Function Nest(child As Control, nested As Spec) As Spec
            If child IsNot Nothing Then
                Inner(child) = nested
            End If
            Return Me
        End Function
    End Class

    ''' <summary>The base and last applied bounds of a control.</summary>
    Private NotInheritable Class Slot
        ''' <summary>
        ''' BaseLeft and BaseWidth are the bounds that offsets are computed from. LastLeft and
        ''' LastWidth are the bounds this layout last set, used to detect moves by other code.
        ''' AppliedDx and AppliedDw are the current offsets that RevertAll undoes.
        ''' </summary>
        Friend BaseLeft As Integer
        Friend BaseWidth As Integer
        Friend LastLeft As Integer
        Friend LastWidth As Integer
        Friend AppliedDx As Integer
        Friend AppliedDw As Integer
    End Class

    ''' <summary>One child of a container while it is laid out.</summary>
    Private NotInheritable Class Item
        Friend Control As Control
        Friend Slot As Slot
        ''' <summary>
        ''' L and R come from base bounds; T, H and the vertical centre CY come from the live
        ''' control.
        ''' </summary>
        Friend L As Integer
        Friend R As Integer
        Friend T As Integer
        Friend H As Integer
        Friend CY As Integer
        Friend Kind As Integer
        Friend Weight As Integer
        Friend IsStretch As Boolean
        Friend Tall As Boolean
        ''' <summary>
        ''' The width a stretch slot gets from the extra; for non-stretch children it stays 0.
        ''' </summary>
        Friend Share As Integer
        ''' <summary>
        ''' The row used for this child's moves; Nothing for anchored and wide children.
        ''' </summary>
        Friend Home As Row
        Friend NewLeft As Integer
        Friend NewWidth As Integer
    End Class

    ''' <summary>The children that share a vertical centre.</summary>
    Private NotInheritable Class Row
        ''' <summary>
        ''' Centre of the first flat child placed in the row; later members do not change it.
        ''' </summary>
        Friend AnchorY As Integer
        Friend ReadOnly Items As New List(Of Item)()
        Friend ReadOnly Stretchers As New List(Of Item)()
    End Class

    ''' <summary>The base width and original caption of a footer button.</summary>
    Private NotInheritable Class ButtonState
        Friend BaseWidth As Integer
        Friend LastWidth As Integer
        Friend Captioned As Boolean
        Friend OriginalText As String
        Friend OriginalAlignment As ImageAlignToText
        Friend OriginalIndent As Integer
        ''' <summary>
        ''' Cached result of CaptionNeed and the caption text it was measured for.
        ''' </summary>
        Friend NeedWidth As Integer
        Friend NeedFor As String
    End Class

End Class
