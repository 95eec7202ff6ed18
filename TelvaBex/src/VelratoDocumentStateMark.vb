' Shows a document's status (deleted, locked, pending, returned, posted, or posted and locked) as
' a clickable badge and a painted watermark on a form, and as a print watermark on reports and
' printing systems. Attach registers one State per form and moves the status carrier controls into
' a zero-size host panel. It also hooks their visibility and text changes, plus those of the
' status and ID labels, so each change runs Refresh, which updates the badge and invalidates the
' target for PaintMark. Every output takes its word from EffectiveWord. EffectiveWord prefers the
' snapshot recorded by SetSavedState and otherwise infers the state from visible carriers, the
' DocumentWait label and the first document-ID label. Form-based calls made before Attach find no
' State and fall back to an empty word, False or no action.
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraReports.UI

Public NotInheritable Class VelratoDocumentStateMark

    ' Watermark text alpha (of 255).
    Public Const WatermarkAlpha As Integer = 46
    ' TextTransparency of printed watermarks: 255 - WatermarkAlpha.
    Public Const PrintTransparency As Integer = 209

    ''' <summary>
    ''' Private so the class is reached only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Self-contained per-form state cache: owned here, not part of the
    ' tracking framework. Entries vanish when the form is collected.
    Private Shared ReadOnly States As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Form, State)()

    ' Maps any of the form's watermark names (carrier-control naming
    ' convention) to the Arabic badge/report word.
    Public Shared Function StateWord(carrierName As String) As String
        ' A Nothing name is handled like an unknown name and maps to the empty word, which no
        ' priority check below ever matches.
        Select Case If(carrierName, "")
            Case "DeletedDocumentLable" : Return "محذوف"
            Case "DonDocumentLable", "StateVerifiedLock" : Return "مقفل"
            Case "BtnWaithigFatoraMesg", "BtnWaithigEsalMesg" : Return "معلق"
            Case "ReturnEsalDocumentLable" : Return "مرتجع"
            Case "TarhelQaidLable" : Return "مرحل"
            Case Else : Return ""
        End Select
    End Function

    ' Fixed badge text color per state, so the overlay stays readable and
    ' consistent on every form.
    Friend Shared Function StateColor(word As String) As Color
        ' Unknown words, including the empty word, fall to the default colour; "مرحل ومقفل" shares
        ' the locked colour so the combined state looks locked.
        Select Case word
            Case "محذوف" : Return Color.FromArgb(120, 30, 40)
            Case "مقفل", "مرحل ومقفل" : Return Color.FromArgb(200, 36, 44)
            Case "مرحل" : Return Color.FromArgb(3, 156, 35)
            Case "معلق" : Return Color.FromArgb(214, 122, 8)
            Case "مرتجع" : Return Color.FromArgb(37, 99, 235)
            Case Else : Return Color.FromArgb(100, 116, 139)
        End Select
    End Function

    ' Multiple visible carriers could coexist; the first present state wins.
    Public Shared Function CurrentWord(carriers As IEnumerable(Of Control)) As String
        If carriers Is Nothing Then Return ""
        ' Only visible, non-null carriers count, and they are reduced to a set of words;
        ' unrecognised names add the empty word, which is never tested.
        Dim visible = New HashSet(Of String)(carriers.Where(Function(c) c IsNot Nothing AndAlso c.Visible).Select(Function(c) StateWord(c.Name)))
        ' Priority: deleted beats everything, locked is combined with posted when both are
        ' visible, then pending, returned and posted in that order. Example: visible
        ' DonDocumentLable and TarhelQaidLable give "مرحل ومقفل"; visible BtnWaithigFatoraMesg and
        ' TarhelQaidLable give "معلق".
        If visible.Contains("محذوف") Then Return "محذوف"
        If visible.Contains("مقفل") Then Return If(visible.Contains("مرحل"), "مرحل ومقفل", "مقفل")
        For Each word In {"معلق", "مرتجع", "مرحل"}
            If visible.Contains(word) Then Return word
        Next
        Return ""
    End Function

    ' Maps save-dialog toggles to badge word.
    Public Shared Function SelectWord(deleted As Boolean, locked As Boolean, pending As Boolean) As String
        ' Deleted outranks locked, which outranks pending; with all three False the result is
        ' "مرحل", so the no-toggle case reads as posted.
        If deleted Then Return "محذوف"
        If locked Then Return "مقفل"
        Return If(pending, "معلق", "مرحل")
    End Function

    ' Convention fallback (before SetSavedState has ever been told the real state).
    ' Reads the IDs the LoadDoc flow already left in the DocumentWait/FatoraID/EsalID/QaidID labels.
    Private Shared Function EffectiveWord(info As State) As String
        ' The carrier word is computed first because every branch below lets a visible deleted
        ' carrier win.
        Dim carrier = CurrentWord(info.Carriers)
        If info.ExplicitSaved IsNot Nothing Then
            ' A snapshot of saved = False keeps only the deleted state and otherwise yields no
            ' word, ignoring any other visible carrier.
            If Not info.ExplicitSaved.Value Then Return If(carrier = "محذوف", carrier, "")
            ' The saved-lock flag makes "مرحل ومقفل" survive reopening as a locked
            ' document without carrying the status in a static carrier label.
            If carrier = "محذوف" Then Return carrier
            ' Example: saved True and pending False with only the lock carrier visible gives "مرحل
            ' ومقفل", and the same with pending True gives "مقفل". With no lock carrier, pending
            ' True or False gives "معلق" or "مرحل".
            If carrier = "مقفل" Then Return If(info.ExplicitPending, "مقفل", "مرحل ومقفل")
            Return If(info.ExplicitPending, "معلق", "مرحل")
        End If
        ' Without a snapshot, the status comes from the DocumentWait label and the first FatoraID,
        ' EsalID or QaidID label found in that order, searching all nested controls.
        Dim wait = info.Owner.Controls.Find("DocumentWait", True).FirstOrDefault()
        Dim docIdCarrier = info.Owner.Controls.Find("FatoraID", True).Concat(info.Owner.Controls.Find("EsalID", True)).Concat(info.Owner.Controls.Find("QaidID", True)).FirstOrDefault()
        Dim recordId As Long, status As Long
        ' This path applies only when both labels exist, the ID parses to a positive Long and the
        ' status parses; an empty or zero ID skips to the carrier-only rules below.
        If wait IsNot Nothing AndAlso docIdCarrier IsNot Nothing AndAlso Long.TryParse(docIdCarrier.Text, recordId) AndAlso recordId > 0 AndAlso Long.TryParse(wait.Text, status) Then
            If carrier = "محذوف" Then Return carrier
            ' Status 1 keeps a locked document as plain locked; any other parsed status makes it
            ' posted and locked.
            If carrier = "مقفل" OrElse carrier = "مرحل ومقفل" Then Return If(status = 1, "مقفل", "مرحل ومقفل")
            If status = 1 Then Return "معلق"
            ' Status 0 means posted unless a returned carrier is visible; other status values fall
            ' through to the rules below.
            If status = 0 AndAlso carrier <> "مرتجع" Then Return "مرحل"
        End If
        ' Deleted and locked words come from the carriers alone; any other word may still be
        ' replaced by pending through the grid check on the target.
        If carrier = "محذوف" OrElse carrier = "مقفل" OrElse carrier = "مرحل ومقفل" Then Return carrier
        ' No locking carrier exists: use the generic pending-grid fallback.
        Return If(SilaPendingDocumentWatermark.IsPending(TryCast(info.Target, GridControl)), "معلق", carrier)
    End Function

    ' Status as the form should persist it in the header (SaveDataButton path).
    Public Shared Function CurrentDocumentWord(form As Form) As String
        Dim info As State = Nothing
        ' Unattached or Nothing forms yield the empty word, which the print paths treat as a
        ' request to clear earlier status marks.
        If form IsNot Nothing AndAlso States.TryGetValue(form, info) Then Return EffectiveWord(info)
        Return ""
    End Function

    Public Shared Function IsNoEditRight(form As Form) As Boolean
        Dim info As State = Nothing
        ' True only while the visible DonDocumentLable carrier's text, ignoring leading
        ' whitespace, starts with the no-edit-right phrase, compared ordinally.
        If form Is Nothing OrElse Not States.TryGetValue(form, info) OrElse info.Carriers Is Nothing Then Return False
        For Each carrier In info.Carriers
            If carrier IsNot Nothing AndAlso carrier.Visible AndAlso carrier.Name = "DonDocumentLable" AndAlso (If(carrier.Text, "")).TrimStart().StartsWith("بلا صلاحية تعديل", StringComparison.Ordinal) Then Return True
        Next
        Return False
    End Function

    ' Mutation-complete state becomes the explicit snapshot marker. `saved` is
    ' the active save path's lock-checkbox result; `pending` distinguishes the
    ' neutral saved state. Deletion is represented by the caller clearing all
    ' toggles and refreshing only.
    Public Shared Sub SetSavedState(form As Form, saved As Boolean, pending As Boolean)
        Dim info As State = Nothing
        If form Is Nothing OrElse Not States.TryGetValue(form, info) Then Return
        ' No member here resets ExplicitSaved to Nothing, so once set, EffectiveWord stops
        ' consulting the ID labels for this form.
        info.ExplicitSaved = saved
        info.ExplicitPending = pending
        ' Repaints badge and watermark at once from the new snapshot.
        Refresh(info)
    End Sub

    Public Shared Sub RefreshForm(form As Form)
        Dim info As State = Nothing
        If form IsNot Nothing AndAlso States.TryGetValue(form, info) Then Refresh(info)
    End Sub

    ' ---------- Report / print ----------

    Public Shared Sub ApplyToReport(report As XtraReport, form As Form)
        If report Is Nothing Then Return
        ApplyReportWord(report, CurrentDocumentWord(form))
    End Sub

    ' "مرحل ومقفل" has no dedicated watermark wording; it uses the locking fact.
    Public Shared Sub ApplyReportWord(report As XtraReport, word As String)
        If report Is Nothing Then Return
        ' Locked yields no print mark in ApplyWatermark, so for a locked document earlier status
        ' marks are only cleared.
        If word = "مرحل ومقفل" Then word = "مقفل"
        ' Only status-generated marks are cleared first; static company/logo
        ' watermarks stay in report order.
        For Each existing As Watermark In report.Watermarks
            ' Status marks are recognised by their text and blanked rather than removed, so the
            ' collection keeps its order and count.
            If IsStatusWatermark(existing.Text) Then existing.Text = ""
        Next
        ' The main watermark receives the new mark, or has its own status text cleared.
        ApplyWatermark(report.Watermark, word)
    End Sub

    Public Shared Sub ApplyToPrintingSystem(printing As PrintingSystemBase, form As Form)
        If printing Is Nothing Then Return
        ' Unlike the report path, only the single printing-system watermark is touched, and other
        ' entries are never scanned.
        ApplyWatermark(printing.Watermark, CurrentDocumentWord(form))
    End Sub

    Friend Shared Sub ApplyPrintingWord(printing As PrintingSystemBase, word As String)
        If printing Is Nothing Then Return
        ApplyWatermark(printing.Watermark, word)
    End Sub

    Private Shared Function IsStatusWatermark(text As String) As Boolean
        ' The draft phrase also counts as a status mark and is cleared like the others, although
        ' this class never writes it.
        Return Not String.IsNullOrWhiteSpace(text) AndAlso (text.Contains("مستند محذوف") OrElse text.Contains("مستند مقفل") OrElse text.Contains("مستند معلق") OrElse text.Contains("مستند مرحل") OrElse text.Contains("مسودة / غير معتمدة"))
    End Function

    Private Shared Sub ApplyWatermark(mark As Watermark, word As String)
        If word = "مرحل ومقفل" Then word = "مقفل"
        ' Only deleted and pending print a mark; locked, posted, returned and empty words just
        ' clear an earlier status mark and leave any other watermark text alone.
        If word = "محذوف" OrElse word = "معلق" Then
            mark.Text = "مستند " & word
            mark.ForeColor = StateColor(word)
            ' A transparency of 209 leaves 46 of 255 opacity, matching WatermarkAlpha; ShowBehind
            ' False then draws the diagonal text over the page content.
            mark.TextTransparency = PrintTransparency
            mark.Font = New Font("Segoe UI", 48, FontStyle.Bold, GraphicsUnit.Point)
            mark.TextDirection = DirectionMode.ForwardDiagonal
            mark.ShowBehind = False
        ElseIf IsStatusWatermark(mark.Text) Then
            mark.Text = ""
        End If
    End Sub

    ' ---------- Form overlay ----------

    Public Shared Sub Attach(form As Form, target As Control, header As Control, ParamArray carriers() As Control)
        ' Nothing arguments, an already attached form, or no non-null carriers make Attach a
        ' no-op, so repeated calls cannot stack handlers or badges.
        If form Is Nothing OrElse target Is Nothing OrElse carriers Is Nothing Then Return
        Dim info As State = Nothing
        If States.TryGetValue(form, info) Then Return

        Dim carrierList = carriers.Where(Function(c) c IsNot Nothing).ToArray()
        If carrierList.Length = 0 Then Return

        info = New State With {
            .Owner = form,
            .Carriers = carrierList,
            .Target = target,
            .Tip = New ToolTip()
        }
        ' Registered before the controls are built; every handler below closes over this same
        ' State instead of looking it up.
        States.Add(form, info)

        ' A zero-size panel clips its children, so reparented carriers no longer show, but their
        ' Visible and Text values still drive the state.
        Dim host = New Panel With {
            .Name = "DocumentStateCarrierHost",
            .Size = New Size(0, 0),
            .Location = New Point(-4, -4),
            .TabStop = False
        }
        form.Controls.Add(host)
        For Each carrier In carrierList
            carrier.Parent = host
        Next

        ' Starts hidden because Refresh decides visibility; RightToLeft matches the Arabic words
        ' it shows.
        info.Badge = New StateBadge With {
            .Name = "DocumentStateBadge",
            .Visible = False,
            .TabStop = False,
            .RightToLeft = RightToLeft.Yes,
            .Size = New Size(104, 23)
        }
        If header IsNot Nothing Then
            ' In a header the badge docks left; otherwise it floats at (8,4) and is brought to
            ' front so other form controls do not cover it.
            info.Badge.Dock = DockStyle.Left
            header.Controls.Add(info.Badge)
        Else
            info.Badge.Location = New Point(8, 4)
            info.Badge.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            form.Controls.Add(info.Badge)
            info.Badge.BringToFront()
        End If

        AddHandler info.Badge.Click, Sub() ActivateCarrier(info)
        AddHandler target.Paint, Sub(sender, e) PaintMark(info, e)
        ' The tooltip is disposed together with the form, since its State entry stays in States
        ' until the form is collected.
        AddHandler form.Disposed, Sub() info.Tip.Dispose()

        For Each carrier In carrierList
            ' Any visibility or text change of a carrier, or of the status and ID labels,
            ' recomputes the word, keeping badge and watermark current without explicit calls.
            AddHandler carrier.VisibleChanged, Sub() Refresh(info)
            AddHandler carrier.TextChanged, Sub() Refresh(info)
        Next
        For Each idControl In form.Controls.Find("DocumentWait", True).Concat(form.Controls.Find("FatoraID", True)).Concat(form.Controls.Find("EsalID", True)).Concat(form.Controls.Find("QaidID", True))
            AddHandler idControl.TextChanged, Sub() Refresh(info)
        Next

        ' Initial refresh so the badge reflects the state already present at attach time.
        Refresh(info)
    End Sub

    Public Shared Function IsAttached(form As Form) As Boolean
        Dim info As State = Nothing
        Return form IsNot Nothing AndAlso States.TryGetValue(form, info)
    End Function

    ''' <summary>
    ''' Badge clicks act only for locked states. Such a click goes to the first visible
    ''' DonDocumentLable or StateVerifiedLock carrier when it is a SimpleButton; TryCast gives
    ''' Nothing otherwise, and nothing happens.
    ''' </summary>
    Private Shared Sub ActivateCarrier(info As State)
        Dim word = EffectiveWord(info)
        If word = "مقفل" OrElse word = "مرحل ومقفل" Then
            TryCast(info.Carriers.FirstOrDefault(Function(c) c.Visible AndAlso (c.Name = "DonDocumentLable" OrElse c.Name = "StateVerifiedLock")), SimpleButton)?.PerformClick()
        End If
    End Sub

    Private Shared Sub Refresh(info As State)
        ' The whole refresh sits in a Try whose Catch discards every exception, so a failure
        ' leaves the badge as it was instead of surfacing in the triggering event.
        Try
            ' Keep printing/action commands synchronized with the same form identity
            ' used by the visible badge.
            SilaSaveStatusBar.RefreshForOwner(If(info.Target Is Nothing, Nothing, info.Target.FindForm()))
            Dim word = EffectiveWord(info)
            ' The badge shows the combined state as plain locked, though PaintMark still draws the
            ' full combined word.
            If word = "مرحل ومقفل" Then word = "مقفل"

            ' Posted and empty states show no badge; deleted, locked, pending and returned do.
            If word = "" OrElse word = "مرحل" Then
                info.Badge.Visible = False
            Else
                info.Badge.Text = word
                ' The hand cursor and unlock tooltip appear only for locked, matching
                ' ActivateCarrier, which acts only on locked states.
                info.Badge.Cursor = If(word = "مقفل", Cursors.Hand, Cursors.Default)
                info.Tip.SetToolTip(info.Badge, If(word = "مقفل", "المستند مقفل. انقر لفتح القفل إن كانت لديك الصلاحية.", "حالة المستند: " & word))
                info.Badge.Visible = True
            End If
            ' Invalidate raises target.Paint, where PaintMark draws the watermark from a freshly
            ' computed word.
            info.Target.Invalidate()
        Catch
        End Try
    End Sub

    Private Shared Sub PaintMark(info As State, e As PaintEventArgs)
        Dim word = ""
        Try
            ' A failing EffectiveWord counts as no state, so painting never throws from here.
            word = EffectiveWord(info)
        Catch
            word = ""
        End Try
        ' On screen, posted and posted-and-locked get a mark too, unlike the badge and print
        ' output; returned and empty get none.
        If word = "معلق" OrElse word = "مقفل" OrElse word = "محذوف" OrElse word = "مرحل" OrElse word = "مرحل ومقفل" Then
            Dim target = info.Target
            Dim markColor = StateColor(word)
            ' The text is "مستند " plus the word, for example "مستند مرحل ومقفل", coloured by
            ' StateColor across the whole client area.
            SilaPendingDocumentWatermark.Draw(e.Graphics, target.ClientRectangle, "مستند " & word, markColor)
        End If
    End Sub

    ' Badge drawn by this tool: rounded gradient fill with a darker border,
    ' rounded drop shadow, and a white glyph per state.
    Friend NotInheritable Class StateBadge
        Inherits Control

        Public Sub New()
            ' UserPaint with a transparent back colour leaves all drawing to OnPaint, and
            ' ResizeRedraw repaints the pill whenever its size changes.
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
            BackColor = Color.Transparent
            Font = New Font("Segoe UI", 9, FontStyle.Bold)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            ' Text holds the state word, which selects colour and glyph, so any change needs a
            ' repaint.
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

            ' The parent's back colour is painted first so the corners outside the rounded pill
            ' look transparent.
            If Parent IsNot Nothing Then
                Using background = New SolidBrush(Parent.BackColor)
                    g.FillRectangle(background, ClientRectangle)
                End Using
            End If

            Dim pillHeight = Math.Min(Me.Height - 4, 26)
            ' Heights under 18 (pill under 14) or widths under 50 leave only the background
            ' painted.
            If pillHeight < 14 OrElse Width < 50 Then Return

            ' With the default 104x23 size: pillHeight 19, rect (4,2,95,19), corner radius 9.
            Dim rect = New Rectangle(4, (Me.Height - pillHeight) \ 2, Width - 9, pillHeight)
            Dim baseColor = StateColor(Text)
            Dim highlight = ControlPaint.Light(baseColor, 0.25F)
            Dim shade = ControlPaint.Dark(baseColor, 0.12F)

            ' Rounded shape with a rounded drop shadow one pixel below.
            Using pill = RoundedRect(rect, pillHeight \ 2)
                Using shadowBrush = New SolidBrush(Color.FromArgb(40, 0, 0, 0))
                    Using shadowPill = RoundedRect(New Rectangle(rect.X, rect.Y + 1, rect.Width, rect.Height), pillHeight \ 2)
                        g.FillPath(shadowBrush, shadowPill)
                    End Using
                End Using
                ' An angle of 90 runs the gradient top to bottom, from the lightened colour to the
                ' base colour.
                Using fillBrush = New LinearGradientBrush(rect, highlight, baseColor, 90.0F)
                    g.FillPath(fillBrush, pill)
                End Using
                Using borderPen = New Pen(shade, 1.0F)
                    g.DrawPath(borderPen, pill)
                End Using
            End Using

            ' Square glyph panel pinned to the visual-right end (the right end carries
            ' the disclosure context in this RTL UI).
            Dim glyphSize = Math.Max(10, pillHeight - 8)
            ' With pillHeight 19: glyphSize 11 and iconRect at (81,6), 7 px inside the pill's
            ' right edge at 99.
            Dim iconRect = New Rectangle(rect.Right - glyphSize - 7, rect.Y + (pillHeight - glyphSize) \ 2, glyphSize, glyphSize)
            DrawGlyph(g, iconRect, Text, baseColor)

            ' Centered in the space left of the glyph panel.
            Dim textRect = New Rectangle(rect.X + 6, rect.Y, iconRect.X - rect.X - 10, pillHeight)
            Using sf = New StringFormat(StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap)
                Using textBrush = New SolidBrush(Color.White)
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center
                    g.DrawString(Text, Font, textBrush, textRect, sf)
                End Using
            End Using
        End Sub

        Private Shared Function RoundedRect(r As Rectangle, radius As Integer) As GraphicsPath
            ' The diameter is at least 2, so a zero radius still yields valid arcs; radius 9 gives
            ' 18 px arcs on a 19 px pill, so the ends are nearly round.
            Dim d = Math.Max(2, radius * 2)
            Dim path = New GraphicsPath()
            path.AddArc(r.X, r.Y, d, d, 180, 90)
            path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
            path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
            path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
            path.CloseFigure()
            Return path
        End Function

        ' White glyph: a lock for "مقفل", a clock for "معلق", a crossed circle
        ' for "محذوف", and an arc with an arrowhead for every other state.
        Private Shared Sub DrawGlyph(g As Graphics, r As Rectangle, word As String, tint As System.Drawing.Color)
            ' Round caps and joins keep the 1.8 px strokes soft at this small glyph size.
            Using glyphPen = New Pen(Color.White, 1.8F)
                Using fill = New SolidBrush(Color.White)
                    glyphPen.StartCap = Drawing2D.LineCap.Round
                    glyphPen.EndCap = Drawing2D.LineCap.Round
                    glyphPen.LineJoin = LineJoin.Round
                    Select Case word
                        Case "مقفل"
                            ' Lock body occupies the lower part; the shackle comes down from
                            ' a top arc to the body's shoulder.
                            Dim bodyTop = r.Y + r.Height * 0.46F
                            Dim bodyRect = New RectangleF(r.X + 1, bodyTop, r.Width - 2, r.Bottom - bodyTop - 0.5F)
                            Using body = RoundedRectF(bodyRect, 2.2F)
                                g.FillPath(fill, body)
                            End Using
                            Dim shacklePart = r.Width * 0.58F
                            g.DrawArc(glyphPen, r.X + (r.Width - shacklePart) / 2.0F, r.Y + 0.6F, shacklePart, shacklePart, 180, 180)
                            g.DrawLine(glyphPen, r.X + (r.Width - shacklePart) / 2.0F, r.Y + 0.6F + shacklePart / 2.0F, r.X + (r.Width - shacklePart) / 2.0F, bodyTop + 0.8F)
                            g.DrawLine(glyphPen, r.X + (r.Width + shacklePart) / 2.0F, r.Y + 0.6F + shacklePart / 2.0F, r.X + (r.Width + shacklePart) / 2.0F, bodyTop + 0.8F)
                            ' The keyhole is filled with the badge colour so it reads as a hole
                            ' through the white body.
                            Using hole = New SolidBrush(tint)
                                g.FillEllipse(hole, r.X + r.Width / 2.0F - 1.5F, bodyTop + (bodyRect.Height - 3.0F) / 2.0F - 1.0F, 3.0F, 3.0F)
                            End Using
                        Case "معلق"
                            g.DrawEllipse(glyphPen, r.X + 1, r.Y + 1, r.Width - 2, r.Height - 2)
                            ' The clock hands run from the centre to 4 px below the top and to 4.5
                            ' px short of the right edge, just below centre.
                            g.DrawLine(glyphPen, r.X + r.Width / 2.0F, r.Y + r.Height / 2.0F, r.X + r.Width / 2.0F, r.Y + 4)
                            g.DrawLine(glyphPen, r.X + r.Width / 2.0F, r.Y + r.Height / 2.0F, r.X + r.Width - 4.5F, r.Y + r.Height / 2.0F + 1)
                        Case "محذوف"
                            g.DrawEllipse(glyphPen, r.X + 1, r.Y + 1, r.Width - 2, r.Height - 2)
                            ' The diagonals are inset 4.5 px so the cross stays inside the circle.
                            g.DrawLine(glyphPen, r.X + 4.5F, r.Y + 4.5F, r.Right - 4.5F, r.Bottom - 4.5F)
                            g.DrawLine(glyphPen, r.Right - 4.5F, r.Y + 4.5F, r.X + 4.5F, r.Bottom - 4.5F)
                        Case Else
                            ' An open arc starting at 200° and sweeping 250°, with a filled
                            ' triangle near its left end as the arrowhead; drawn for returned,
                            ' posted and any other word.
                            g.DrawArc(glyphPen, r.X + 1, r.Y + 2, r.Width - 3, r.Height - 4, 200, 250)
                            Dim pivotX = r.X + 2.0F
                            Dim pivotY = r.Y + r.Height * 0.32F
                            g.FillPolygon(fill, {New PointF(pivotX - 2.5F, pivotY - 0.5F), New PointF(pivotX + 4.5F, pivotY - 3.0F), New PointF(pivotX + 3.5F, pivotY + 4.0F)})
                    End Select
                End Using
            End Using
        End Sub

        Private Shared Function RoundedRectF(r As RectangleF, radius As Single) As GraphicsPath
            ' No minimum diameter here, unlike RoundedRect; the lock body uses radius 2.2, so d is
            ' 4.4.
            Dim d = radius * 2.0F
            Dim path = New GraphicsPath()
            path.AddArc(r.X, r.Y, d, d, 180, 90)
            path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
            path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
            path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
            path.CloseFigure()
            Return path
        End Function
    End Class

    ''' <summary>
    ''' One per attached form, held in States. Attach fills Owner, Carriers (non-empty, no Nothing
    ''' entries), Target, Tip and Badge before any handler can run.
    ''' </summary>
    Private NotInheritable Class State
        Public Carriers() As Control
        Public Target As Control
        Public Badge As StateBadge
        Public Tip As ToolTip
        Public Owner As Form
        ' Explicit snapshot of the last actually persisted state (see SetSavedState).
        Public ExplicitSaved As Boolean?
        ''' <summary>
        ''' Read only when ExplicitSaved has a value.
        ''' </summary>
        Public ExplicitPending As Boolean
    End Class

End Class
