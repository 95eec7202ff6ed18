' Lays out the totals area of the form: caption, money and value controls are grouped into atoms,
' which are parts placed side by side with scaled gaps, then measured and placed as a single row
' when Sheet_Fatora_POS is 1, as a three-column grid, or as first-fit flow rows. ArrangeTotals is
' the entry point. It defers work while the hold counter is raised, runs up to four passes when a
' pass changes SidePanelBottom's height, and stops for good after an exception. ArrangeTotalsOnce
' skips work when the state key is unchanged. Several methods address atoms by their index, so
' they depend on the order built in BuildTotalsAtoms.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' الارتفاع الطبيعي لصف واحد في صندوق الإجماليات (يُؤخذ من مربع وسط مُصمَّم).

    ''' <summary>يرفع عداد الحجب — حتى يعود إلى الصفر لن يتبع المصفّ.</summary>
    Friend Sub HoldTotalsArrange()
        ' Holds nest: each call here must be matched by one ReleaseTotalsArrange, and
        ' ArrangeTotals calls made in between only set _totalsHeldDirty.
        _totalsHold += 1
    End Sub

    ''' <summary>يطرح حجبًا، فإن عاد الصفر نفّذ المصفّ مرة واحدة إن تغيّرت الحالة.</summary>
    Friend Sub ReleaseTotalsArrange()
        ' A release at zero is ignored, so the counter never goes negative; only the last release
        ' runs the layout, and only if an ArrangeTotals call was held back.
        If _totalsHold > 0 Then
            _totalsHold -= 1
            If _totalsHold <= 0 AndAlso _totalsHeldDirty Then
                _totalsHeldDirty = False
                ArrangeTotals()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the editor's text into its tooltip so a value clipped by a narrow field can still be
    ''' read; senders that are not TextEdit are ignored.
    ''' </summary>
    Private Sub Totals_PercentChanged(sender As Object, e As EventArgs)
        Dim txtcurr = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If txtcurr IsNot Nothing Then
            txtcurr.ToolTip = txtcurr.Text
        End If
    End Sub

    Private Sub BuildTotalsAtoms()
        ' Row height comes from the designed height of CurrFatoraTotal, with 20 pixels as the
        ' floor.
        _totalsRowHeight = Math.Max(CurrFatoraTotal.Height, 20)
        _totalsAtoms = New List(Of TotalsAtom)
        ' Atom indexes used elsewhere: 0 lbl_total, 1 lbl_alkhasm, 2 LabelSysCurrName with host
        ' GroupDefultCurrQema, 3 LabelBottom/ShowItemCost/ShowCost, 4
        ' LabelControl19/ShowFatoraRebah/ShowRebah, 5 LabelAddSarNisba, 6 LabelItemLastSarShra.
        _totalsAtoms.Add(MakeAtom(1, Nothing,
            New TotalsPart(lbl_total, False, 4, False, Nothing),
            New TotalsPart(CurrFatoraTotal, True, 0, True, Nothing)))
        _totalsAtoms.Add(MakeAtom(1, Nothing,
            New TotalsPart(lbl_alkhasm, False, 4, False, Nothing),
            New TotalsPart(CurrFatoraAlkhasm, True, 3, True, Nothing),
            New TotalsPart(CurrAlkhasmNisba, False, 0, False, Nothing)))
        _totalsAtoms.Add(MakeAtom(2, GroupDefultCurrQema,
            New TotalsPart(LabelSysCurrName, False, 6, False, Nothing),
            New TotalsPart(FatoraTotal, True, 4, True, Nothing),
            New TotalsPart(FatoraAlkhasm, True, 4, True, Nothing),
            New TotalsPart(FatoraAlsafy, True, 0, True, Nothing)))
        _totalsAtoms.Add(MakeAtom(2, Nothing,
            New TotalsPart(LabelBottom, False, 4, False, Nothing),
            New TotalsPart(ShowItemCost, True, 2, False, "999,999.999"),
            New TotalsPart(ShowCost, False, 0, False, Nothing)))
        _totalsAtoms.Add(MakeAtom(2, Nothing,
            New TotalsPart(LabelControl19, False, 4, False, Nothing),
            New TotalsPart(ShowFatoraRebah, True, 2, False, "999,999.999"),
            New TotalsPart(ShowRebah, False, 0, False, Nothing)))
        _totalsAtoms.Add(MakeAtom(2, Nothing,
            New TotalsPart(LabelAddSarNisba, False, 4, False, Nothing),
            New TotalsPart(AddSarNisba, True, 0, False, Nothing)))
        _totalsAtoms.Add(MakeAtom(2, Nothing,
            New TotalsPart(LabelItemLastSarShra, False, 4, False, Nothing),
            New TotalsPart(ItemLastSarShra, True, 0, False, "999,999.999")))
        ' يُمنع قصّ أو قطع أي عنوان: أقلّ عرض له هو عرض نصّه الأبعد فقط.
        For Each atm In _totalsAtoms
            For Each prt In atm.Parts
                Dim cap = TryCast(prt.Ctl, DevExpress.XtraEditors.LabelControl)
                If cap IsNot Nothing Then
                    ' Horizontal autosize lets CalcBestSize in ResetTotalsWidths report the full
                    ' text width of each caption.
                    cap.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
                End If
            Next
        Next
    End Sub

    ''' <summary>يصنع ذرَّة ويضع على كل جزء عرضه المصمَّم والأدنى له.</summary>
    Private Shared Function MakeAtom(logical As Integer, host As System.Windows.Forms.Control, ParamArray parts As TotalsPart()) As TotalsAtom
        Dim atm = New TotalsAtom With {.Logical = logical, .Host = host}
        For Each prt In parts
            ' Captions get no design width here because ResetTotalsWidths always sizes them from
            ' their text; the other parts keep their current control width as the design width.
            If Not prt.IsCaption Then prt.DesignWidth = prt.Ctl.Width
            ' Money parts never drop below the width needed for the default sample plus padding.
            If prt.Money Then prt.DesignWidth = Math.Max(prt.DesignWidth, MoneyMinWidth(prt.Ctl))
            ' An explicit sample sets MinWidth, which also limits how far compression in
            ' ResetTotalsWidths can shrink the part.
            If prt.Sample IsNot Nothing Then
                prt.MinWidth = MoneyMinWidth(prt.Ctl, prt.Sample)
                prt.DesignWidth = Math.Max(prt.DesignWidth, prt.MinWidth)
            End If
            atm.Parts.Add(prt)
        Next
        Return atm
    End Function

    ''' <summary>أصغر عرض يُحجز لحقل مالي إلى جانب رمز العملة.</summary>
    Private Shared Function MoneyMinWidth(c As System.Windows.Forms.Control, Optional sample As String = "999,999,999.999") As Integer
        ' Measures with the TextEdit appearance font when the control is a TextEdit, and with the
        ' control's own Font otherwise. Padding is 16 pixels scaled by DPI/96, never below 16; at
        ' 144 DPI the padding is 24.
        Dim txt = TryCast(c, DevExpress.XtraEditors.TextEdit)
        Dim fnt As Font = If(txt IsNot Nothing, txt.Properties.Appearance.Font, c.Font)
        Return TextRenderer.MeasureText(sample, fnt,
            New Size(Integer.MaxValue, Integer.MaxValue),
            TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine).Width + CInt(16 * Math.Max(1, DeviceDpiOf(c) / 96))
    End Function

    ''' <summary>
    ''' Widths are rebuilt from design values on every call, so callers must reapply cash widening
    ''' and caption equalizing after each reset. Under compress, a stretch part that is not money
    ''' drops to 62% of its design width, with 44 scaled pixels and MinWidth as floors. For example,
    ''' a design width of 120 at s 1 gives max(44, 74) = 74.
    ''' </summary>
    Private Sub ResetTotalsWidths(s As Double, compress As Boolean, Optional count As Integer = Integer.MaxValue)
        For a As Integer = 0 To Math.Min(count, _totalsAtoms.Count) - 1
            Dim atm = _totalsAtoms(a)
            For Each prt In atm.Parts
                If prt.IsCaption Then
                    prt.Width = CType(prt.Ctl, DevExpress.XtraEditors.LabelControl).CalcBestSize().Width
                ElseIf compress AndAlso prt.Stretch AndAlso Not prt.Money Then
                    prt.Width = Math.Max(Math.Max(CInt(44 * s), CInt(prt.DesignWidth * 0.62)), prt.MinWidth)
                Else
                    prt.Width = prt.DesignWidth
                End If
            Next
            RefreshAtomWidth(atm, s)
        Next
    End Sub
    ''' <summary>يُعيد حساب عرض الذرَّة من عروض أجزائها والمسافات بينها.</summary>
    Private Shared Sub RefreshAtomWidth(atm As TotalsAtom, s As Double)
        ' Sums the part widths plus each part's scaled gap, except the last part's gap. For
        ' example, widths 60 and 100 with a first gap of 4 at s 1.5 give 60 + 6 + 100 = 166.
        Dim w = 0
        For i = 0 To atm.Parts.Count - 1
            w += atm.Parts(i).Width
            If i < atm.Parts.Count - 1 Then w += CInt(atm.Parts(i).Gap * s)
        Next
        atm.Width = w
    End Sub

    ''' <summary>عرض صفّ ذرّيّ (مجموع العروض وبين الذرّات).</summary>
    Private Shared Function RowWidth(atoms As List(Of TotalsAtom), gapAtoms As Integer) As Integer
        Dim w = 0
        For Each a In atoms
            w += a.Width
        Next
        ' An empty row gives 0; n atoms add n-1 gaps.
        Return w + Math.Max(0, atoms.Count - 1) * gapAtoms
    End Function

    Private Sub EqualizeTotalsCaptions(s As Double)
        ' Atoms 3 and 4 share a grid column, and so do atoms 6 and 5, so each pair's captions get
        ' the wider width and their value fields line up.
        For Each pr In New Integer()() {New Integer() {3, 4}, New Integer() {6, 5}}
            Dim l As TotalsAtom = _totalsAtoms(pr(0)), r As TotalsAtom = _totalsAtoms(pr(1))
            Dim w = Math.Max(l.Parts(0).Width, r.Parts(0).Width)
            l.Parts(0).Width = w
            r.Parts(0).Width = w
            RefreshAtomWidth(l, s)
            RefreshAtomWidth(r, s)
        Next
    End Sub

    ''' <summary>يُوسِّع عرض حقل النقد إلى حدّ ما يحتاجه؛ 
    ''' لأجل أن لا تكون خانة التسديد أقصر من أدنى اتساع له.</summary>
    Private Sub ApplyTotalsCashWidth(s As Double)
        ' _totalsCashNeed is set in ArrangeTotalsOnce from the TxtUserKhazenaQema text, and zero
        ' means there is nothing to enforce. Only the second and third parts of atom 3 and the gap
        ' between them are checked, because the cash editor is later laid over ShowItemCost and
        ' ShowCost. For example, a need of 180 against 90 + 2 + 60 = 152 widens the second part by
        ' 28.
        If _totalsCashNeed > 0 Then
            Dim cash As TotalsAtom = _totalsAtoms(3)
            Dim gb As TotalsPart = cash.Parts(1), en As TotalsPart = cash.Parts(2)
            Dim avn = gb.Width + CInt(gb.Gap * s) + en.Width
            If avn < _totalsCashNeed Then
                gb.Width += _totalsCashNeed - avn
                RefreshAtomWidth(cash, s)
            End If
        End If
    End Sub

    Private Function GridColumns(gapAtoms As Integer) As Integer()
        ' Each column is as wide as its widest member: atoms 5/6, atoms 3/4, and either atoms 0
        ' and 1 side by side or atom 2.
        Dim cNet As Integer = Math.Max(_totalsAtoms(6).Width, _totalsAtoms(5).Width)
        Dim cCur As Integer = Math.Max(_totalsAtoms(3).Width, _totalsAtoms(4).Width)
        Dim cCap As Integer = Math.Max(_totalsAtoms(0).Width + gapAtoms + _totalsAtoms(1).Width, _totalsAtoms(2).Width)
        Return {cNet, cCur, cCap}
    End Function

    ''' <summary>يُلقي شبكة مُوحَّدة على أعمدة مُحاذاة،
    ''' ويُجيب إن كانت تتّسع في العرض المتوفّر.</summary>
    Private Function TryGridPlan(avail As Integer, gapAtoms As Integer, s As Double, compress As Boolean) As Boolean
        ResetTotalsWidths(s, compress)
        ApplyTotalsCashWidth(s)
        EqualizeTotalsCaptions(s)
        Dim cols = GridColumns(gapAtoms)
        ' The widths set by this trial remain on the atoms, and callers place controls with them
        ' when the plan fits.
        Return cols(0) + cols(1) + cols(2) + 2 * gapAtoms <= avail
    End Function

    Private Function PlanTotals(avail As Integer, gapAtoms As Integer, s As Double, compress As Boolean, ByRef flowRows As List(Of List(Of TotalsAtom))) As Integer
        ' Return 2 means the grid fits; 3 means the layout is in flowRows. ArrangeTotalsOnce adds
        ' codes 4 and 5 for the same two layouts placed under the net box.
        If TryGridPlan(avail, gapAtoms, s, compress) Then Return 2

        ' Flow rows do not align columns, so the caption equalizing left over from the failed grid
        ' trial is cleared by this reset.
        ResetTotalsWidths(s, compress)
        ApplyTotalsCashWidth(s)

        flowRows = New List(Of List(Of TotalsAtom))
        Dim pool = New List(Of TotalsAtom)(_totalsAtoms)
        ' First-fit decreasing: the widest atoms are placed first, each into the first row with
        ' room, otherwise into a new row, even if the atom alone exceeds avail. With avail 500 and
        ' gap 16, widths 300, 250 and 180 give the rows [300, 180] and [250].
        pool.Sort(Function(x, y) y.Width.CompareTo(x.Width))
        For Each atm In pool
            Dim ok = False
            For Each row In flowRows
                If RowWidth(row, gapAtoms) + gapAtoms + atm.Width <= avail Then
                    row.Add(atm) : ok = True : Exit For
                End If
            Next
            If Not ok Then flowRows.Add(New List(Of TotalsAtom) From {atm})
        Next
        For Each row In flowRows
            ' Atoms within a row, and then the rows by their first atom, are reordered back to
            ' build order, so width affects only grouping.
            row.Sort(Function(x, y) _totalsAtoms.IndexOf(x).CompareTo(_totalsAtoms.IndexOf(y)))
        Next
        flowRows.Sort(Function(x, y) _totalsAtoms.IndexOf(x(0)).CompareTo(_totalsAtoms.IndexOf(y(0))))
        Return 3
    End Function

    Private Sub ArrangeTotals()
        ' Building reads the controls' current widths as design widths, so while held it happens
        ' once, as soon as GroupTotal is at least 300 wide.
        If _totalsHold > 0 Then
            _totalsHeldDirty = True
            If _totalsAtoms Is Nothing AndAlso GroupTotal IsNot Nothing Then
                If GroupTotal.ClientSize.Width >= 300 Then BuildTotalsAtoms()
            End If
            Return
        End If
        ' A call arriving during a pass does not nest; it makes the running loop do another pass.
        If _totalsBusy Then
            _totalsAgain = True
            Return
        End If
        ' After an exception, arranging stays off for the life of the form.
        If _totalsFailed Then Return
        Dim passes = 0
        Try
            ' Passes repeat while one requests another, up to four, so a pass that keeps resizing
            ' the panel cannot loop forever.
            Do
                _totalsAgain = False
                ArrangeTotalsOnce()
                passes += 1
            Loop While _totalsAgain AndAlso passes < 4
        Catch ex As Exception
            ' _totalsBusy is cleared here as well as in ArrangeTotalsOnce's Finally. Any exception
            ' from the diagnostics call is discarded.
            _totalsFailed = True
            _totalsBusy = False
            Try
                VelratoFailureDiagnostics.Capture(ex, "FrmFatora.ArrangeTotals", "", Nothing)
            Catch
            End Try
        End Try
        ' When a pass resized SidePanelBottom, its layout is posted to run after this call
        ' returns, and skipped if the form is disposed by then; a failed post is ignored.
        If _totalsRelayout AndAlso IsHandleCreated Then
            _totalsRelayout = False
            Try
                BeginInvoke(Sub()
                                If Not IsDisposed AndAlso Not Disposing Then SidePanelBottom.PerformLayout()
                            End Sub)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>بصمة الحالة التي يرتبط بها تقدير العرض.</summary>
    Private Function TotalsStateKey(gw As Integer) As String
        ' Joins every input that changes the plan: width, panel height, mode, DPI, two caption
        ' texts, and the cash editor's visibility and, only while visible, its text.
        Return gw & "|" & SidePanelBottom.Height & "|" & Sheet_Fatora_POS & "|" & DeviceDpiOf(Me) & "|" &
            LabelSysCurrName.Text & "|" & LabelBottom.Text & "|" & TxtUserKhazenaQema.Visible &
            "|" & If(TxtUserKhazenaQema.Visible, TxtUserKhazenaQema.Text, String.Empty)
    End Function

    ''' <summary>خطّ يُطبّق على خانة الصافي.</summary>
    Private Function TotalsNetFont(pt As Single) As System.Drawing.Font
        Dim fnt As System.Drawing.Font = Nothing
        ' Fonts are cached by point size, so each size is created once and then reused.
        If Not _totalsNetFonts.TryGetValue(pt, fnt) Then
            fnt = New System.Drawing.Font("Segoe UI", pt, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
            _totalsNetFonts(pt) = fnt
        End If
        Return fnt
    End Function

    ''' <summary>أقلّ عرض يُحجز لخانة الصافي بخطٍّ ضخامته pt.</summary>
    Private Function TotalsNetMinWidth(pt As Single, s As Double) As Integer
        ' Reserves the width of the widest expected value in that font plus 34 scaled pixels.
        Return TextRenderer.MeasureText("999,999,999.999", TotalsNetFont(pt),
            New Size(Integer.MaxValue, Integer.MaxValue),
            TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine).Width + CInt(34 * s)
    End Function

    ''' <summary>أكبر ضخامة لخانة الصافي تتّسع في ارتفاع height.</summary>
    Private Function TotalsFitNetFont(height As Integer, s As Double) As Single
        ' Tries sizes from the largest down, and the first whose line height plus 4 scaled pixels
        ' fits is used; 16 is returned without a check.
        For Each pt In {24.0!, 22.0!, 20.0!, 18.0!}
            If TotalsNetFont(pt).Height + CInt(4 * s) <= height Then Return pt
        Next
        Return 16.0!
    End Function

    ''' <summary>يُطبّق خطّ خانة الصافي عند تغيّره.</summary>
    Private Sub ApplyTotalsNetFont(pt As Single)
        ' Skips reassigning an unchanged size. The read-only appearance also gets the font with
        ' UseFont set, so the size shows while the editor is read-only.
        If Math.Abs(_totalsNetPt - pt) < 0.01! Then Return
        _totalsNetPt = pt
        Dim fnt = TotalsNetFont(pt)
        CurrFatoraAlsafy.Properties.Appearance.Font = fnt
        CurrFatoraAlsafy.Properties.AppearanceReadOnly.Font = fnt
        CurrFatoraAlsafy.Properties.AppearanceReadOnly.Options.UseFont = True
    End Sub

    Private Sub ArrangeTotalsOnce()
        If IsDisposed OrElse Disposing OrElse GroupTotal Is Nothing Then Return
        Dim gw = GroupTotal.ClientSize.Width
        If gw < 300 Then Return
        ' An equal key means the last completed layout still holds.
        If String.Equals(TotalsStateKey(gw), _totalsKey, StringComparison.Ordinal) Then Return

        ' The busy flag, suspended layout and disabled redraw are all undone in Finally, even when
        ' an exception is thrown.
        _totalsBusy = True
        GroupTotal.SuspendLayout()
        SetRedraw(GroupTotal, False)
        Try
            If _totalsAtoms Is Nothing Then BuildTotalsAtoms()
            ' s is DPI/96 with 1 as the floor, and every spacing is a 96-DPI pixel value times s;
            ' at 144 DPI, M is 15, gapAtoms is 24 and cashW is 315.
            Dim s = Math.Max(1, DeviceDpiOf(Me) / 96)
            Dim M = CInt(10 * s)
            Dim gapV = CInt(6 * s)
            Dim gapH = CInt(10 * s)
            Dim gapAtoms = CInt(16 * s)
            Dim rowGap = CInt(8 * s)
            Dim rowH = _totalsRowHeight
            Dim bottomFatora = Sheet_Fatora_POS = 1
            Dim cashW = CInt(210 * s)
            Dim avL As Integer
            Dim rows As Integer

            Dim flowRows As List(Of List(Of TotalsAtom)) = Nothing
            Dim bottomAtoms As List(Of TotalsAtom) = Nothing
            Dim hiddenAtoms = New List(Of TotalsAtom)
            Dim groupCap = 0
            Dim cashShow = 0

            _totalsCashNeed = 0
            ' The cash need is measured only when the cash editor shows outside bottom mode; empty
            ' text leaves it at zero. Padding is 18 scaled pixels.
            If TxtUserKhazenaQema.Visible AndAlso Not bottomFatora Then
                Dim cashTxt = TxtUserKhazenaQema.Text
                If cashTxt.Length > 0 Then _totalsCashNeed = TextRenderer.MeasureText(cashTxt,
                    TxtUserKhazenaQema.Properties.Appearance.Font,
                    New Size(Integer.MaxValue, Integer.MaxValue),
                    TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine).Width + CInt(18 * s)
            End If

            ' In bottom mode only atoms 0 and 1 are sized and placed in one row; the others are
            ' moved out of view.
            If bottomFatora Then
                ApplyTotalsNetFont(20)
                ResetTotalsWidths(s, False, 2)
                avL = gw - 2 * M - cashW - gapAtoms
                bottomAtoms = New List(Of TotalsAtom) From {_totalsAtoms(0), _totalsAtoms(1)}
                For a = 2 To _totalsAtoms.Count - 1
                    hiddenAtoms.Add(_totalsAtoms(a))
                Next
                rows = 1
            Else
                rows = 3
                Dim ttArranged = False
                Dim ttNetPt As Single = 20
                ' Tries without compression first, then with it, and for each tries net font sizes
                ' 24, 22 and 20. Sizes above 20 are skipped when their height plus 4s exceeds two
                ' rows and a gap. Each try reserves the net box's minimum width and stops at the
                ' first grid fit. If none fits, rows keeps the flow result of the last try.
                For Each wrap In {False, True}
                    For Each ttPt In {24.0!, 22.0!, 20.0!}
                        If ttPt > 20 AndAlso TotalsNetFont(ttPt).Height + CInt(4 * s) > 2 * rowH + rowGap Then Continue For
                        ttNetPt = ttPt
                        avL = gw - 2 * M - TotalsNetMinWidth(ttPt, s) - gapAtoms
                        rows = PlanTotals(avL, gapH, s, wrap, flowRows)
                        If rows <= 2 Then ttArranged = True : Exit For
                    Next
                    If ttArranged Then Exit For
                Next

                ' When no grid fits beside the net box, the net box moves to its own row. The grid
                ' over the full width is tried uncompressed, then compressed, giving 4; otherwise
                ' flow over the full width gives 5.
                If rows = 3 Then
                    Dim ttHalfUnion = False
                    For Each half In {False, True}
                        If TryGridPlan(gw - 2 * M, gapH, s, half) Then ttHalfUnion = True : Exit For
                    Next
                    If ttHalfUnion Then
                        rows = 4
                    Else
                        rows = PlanTotals(gw - 2 * M, gapH, s, True, flowRows)
                        If rows = 3 Then rows = 5
                    End If
                End If
                ' Layouts 4 and 5 use the largest font fitting a 40-scaled-pixel box; 2 and 3 keep
                ' the size chosen in the search.
                ApplyTotalsNetFont(If(rows >= 4, TotalsFitNetFont(CInt(40 * s), s), ttNetPt))

                ' groupCap is the width the totals take: the grid columns plus two gaps, or the
                ' widest flow row.
                If rows = 2 OrElse rows = 4 Then
                    Dim col = GridColumns(gapH)
                    groupCap = col(0) + col(1) + col(2) + 2 * gapH
                Else
                    groupCap = 0
                    For Each row In flowRows
                        groupCap = Math.Max(groupCap, RowWidth(row, gapH))
                    Next
                End If
                avL = groupCap
                ' Beside the totals, the net box gets the rest. For example, with gw 800 at s 1
                ' and groupCap 500, it gets 800 - 20 - 16 - 500 = 264.
                cashW = If(rows >= 4, gw - 2 * M, gw - 2 * M - gapAtoms - groupCap)
                If rows = 4 Then cashShow = gw - 2 * M - groupCap
            End If

            Dim nRows = If(bottomFatora, 1, If(rows = 5, flowRows.Count, 2))
            ' Two rows of 24 pixels with a row gap of 8 give a block height of 56.
            Dim rowsH = nRows * rowH + (nRows - 1) * rowGap

            Dim boxH As Integer
            Dim panelH As Integer
            If bottomFatora Then
                panelH = SidePanelBottom.Height
                ' Bottom mode keeps the panel's current height; the net box fills it minus the
                ' vertical gaps, never below one row.
                boxH = Math.Max(rowH, panelH - 2 * gapV)
            Else
                If rows >= 4 Then
                    boxH = CInt(40 * s)
                    ' A net box on its own row adds its height and one row gap to the block.
                    rowsH += (boxH + rowGap)
                Else
                    boxH = rowsH
                End If
                panelH = 2 * gapV + rowsH
                ' The new panel height requests another pass and a deferred relayout of
                ' SidePanelBottom from ArrangeTotals.
                If SidePanelBottom.Height <> panelH Then
                    SidePanelBottom.Height = panelH
                    _totalsAgain = True
                    _totalsRelayout = True
                End If
            End If
            ' The rows block is centred vertically; in layouts 4 and 5, the totals start below the
            ' net box.
            Dim yA = (panelH - rowsH) \ 2
            Dim yTop = If(rows >= 4, yA + boxH + rowGap, yA)

            ' AutoHeight stays on only in bottom mode; elsewhere it is off so the explicit box
            ' height applies.
            If CurrFatoraAlsafy.Properties.AutoHeight <> bottomFatora Then
                CurrFatoraAlsafy.Properties.AutoHeight = bottomFatora
            End If
            PlaceTotalsControl(CurrFatoraAlsafy, M, If(bottomFatora, (panelH - boxH) \ 2, yA), cashW, boxH)

            Dim rowOf As New Dictionary(Of System.Windows.Forms.Control, Integer)
            Dim rx = gw - M
            If bottomFatora Then
                PlaceTotalsRow(bottomAtoms, avL, gapH, rx, yA, rowH, s)
                For Each atm In bottomAtoms
                    MarkRow(rowOf, atm, 0)
                Next
            ElseIf rows = 2 OrElse rows = 4 Then
                PlaceTotalsGrid(gapH, rx, yTop, rowH, rowGap, s, cashShow)
                For a As Integer = 0 To _totalsAtoms.Count - 1
                    ' In the grid, atoms 2, 4 and 5 are marked as the second row. The marks serve
                    ' only to check whether ShowFatoraRebah and ShowItemCost share a row.
                    MarkRow(rowOf, _totalsAtoms(a), If(a = 2 OrElse a = 4 OrElse a = 5, 1, 0))
                Next
            Else
                For i As Integer = 0 To flowRows.Count - 1
                    PlaceTotalsRow(flowRows(i), avL, gapH, rx, yTop + i * (rowH + rowGap), rowH, s)
                    For Each atm In flowRows(i)
                        MarkRow(rowOf, atm, i)
                    Next
                Next
            End If

            For Each atm In hiddenAtoms
                For Each prt In atm.Parts
                    ' Hidden controls keep their width but are put at x = gw and below the panel
                    ' height, outside the visible area.
                    PlaceTotalsControl(prt.Ctl, gw, panelH + TypeAheadBarcodeLimit, prt.Ctl.Width, rowH)
                Next
                If atm.Host IsNot Nothing Then
                    PlaceTotalsControl(atm.Host, gw, panelH + TypeAheadBarcodeLimit, atm.Host.Width, rowH)
                End If
            Next

            Dim cashVisible = TxtUserKhazenaQema.Visible
            ' cashSolo is false only when the cash editor shows outside bottom mode and
            ' ShowFatoraRebah and ShowItemCost sit on different rows; then atom 4's controls are
            ' hidden, and otherwise the editor also covers atom 4.
            Dim cashSolo = Not cashVisible OrElse bottomFatora OrElse
                           Not rowOf.ContainsKey(ShowFatoraRebah) OrElse Not rowOf.ContainsKey(ShowItemCost) OrElse
                           rowOf(ShowFatoraRebah) = rowOf(ShowItemCost)
            ' The flag is stored inverted, so visibility is only touched when cashSolo changes.
            If cashSolo = _totalsMarginHidden Then
                _totalsMarginHidden = Not cashSolo
                LabelControl19.Visible = cashSolo
                ShowRebah.Visible = cashSolo
                ShowFatoraRebah.Visible = cashSolo
            End If

            If cashVisible Then
                Dim cashBox = System.Drawing.Rectangle.Union(ShowItemCost.Bounds, ShowCost.Bounds)
                If cashSolo Then
                    cashBox = System.Drawing.Rectangle.Union(cashBox, System.Drawing.Rectangle.Union(
                        System.Drawing.Rectangle.Union(ShowFatoraRebah.Bounds, ShowRebah.Bounds), LabelControl19.Bounds))
                End If
                ' The editor spans the covered controls, one pixel beyond them above and below,
                ' and is brought to the front to draw over them.
                PlaceTotalsControl(TxtUserKhazenaQema, cashBox.Left, cashBox.Top - 1, cashBox.Width, rowH + 2)
                TxtUserKhazenaQema.BringToFront()
            End If

            ' The key is saved only after a pass completes, so a pass that throws is not treated
            ' as done.
            _totalsKey = TotalsStateKey(gw)
        Finally
            ' Layout resumes without an immediate layout pass; redraw is restored and the group
            ' and its children are invalidated.
            GroupTotal.ResumeLayout(False)
            SetRedraw(GroupTotal, True)
            GroupTotal.Invalidate(True)
            _totalsBusy = False
        End Try
    End Sub

    Private Shared Sub MarkRow(rowOf As Dictionary(Of System.Windows.Forms.Control, Integer), atm As TotalsAtom, row As Integer)
        For Each prt In atm.Parts
            rowOf(prt.Ctl) = row
        Next
    End Sub

    Private Shared Sub PlaceTotalsControl(c As System.Windows.Forms.Control, x As Integer, y As Integer, w As Integer, h As Integer)
        ' SetBounds is called only when a coordinate differs, so unchanged controls trigger no
        ' resize or layout work.
        If c.Left <> x OrElse c.Top <> y OrElse c.Width <> w OrElse c.Height <> h Then
            c.SetBounds(x, y, w, h)
        End If
    End Sub
End Class
