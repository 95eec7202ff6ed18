' Manages two features of the marble editor form: the cut wage for the current material line, and
' sketch notes drawn on the piece. The cut wage covers the technician, rate shape, edges and
' optional manual quantity, and can be copied to other checked lines. ConfigureCut must run first,
' because until then _cutConfigured keeps every cut path idle. ApplyCutForCurrentLine loads a
' line's stored cut into the lookup and the _cutEdges/_cutManual fields, and RefreshCutPanel
' redraws labels and previews from that state. BuildCutWage turns the state back into a draft for
' StoreCurrentCut, ApplyCutToCheckedLines and ResultDraft. _binding silences change handlers
' during programmatic updates, and _cutTouched marks an edit still waiting to be copied to checked
' lines.
Imports System.Globalization
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

    ' نص رسالة يُعرَض عند فشل حساب

#Region "ضبط القص"

    ''' <summary>
    ''' A null options list becomes an empty list. A line that already has a cut and a
    ''' MaterialLineID gets an automatic cut only when exactly one option exists; with two or more
    ''' options nothing is preselected.
    ''' </summary>
    Public Sub ConfigureCut(options As IEnumerable(Of VelratoMarbleCutWageOption))
        _cutOptions = If(options Is Nothing, New List(Of VelratoMarbleCutWageOption), options.ToList())
        _cutConfigured = True

        Dim dt As New DataTable()
        dt.Columns.Add("TechnicianTreeID", GetType(Long))
        dt.Columns.Add("TechnicianName", GetType(String))
        For Each opt In _cutOptions
            ' Rows are deduplicated by technician ID through a DataTable filter expression, so two
            ' options for ID 7 produce one row carrying the first option's name.
            If dt.Select("TechnicianTreeID = " & opt.TechnicianTreeID.ToString(CultureInfo.InvariantCulture)).Length = 0 Then
                dt.Rows.Add(opt.TechnicianTreeID, opt.TechnicianName)
            End If
        Next

        For Each ln In _lines
            Dim lineCut = ln.Draft.CutWage
            Dim lineWorker As Long = If(lineCut Is Nothing, 0L, lineCut.TechnicianTreeID)
            ' A technician saved on a line but absent from the options still gets a lookup row, so
            ' that line's EditValue can resolve and display a name.
            If lineWorker > 0 AndAlso dt.Select("TechnicianTreeID = " & lineWorker.ToString(CultureInfo.InvariantCulture)).Length = 0 Then
                dt.Rows.Add(lineWorker, lineCut.TechnicianName)
            End If
            If lineCut Is Nothing Then
                If ln.Draft.MaterialLineID.HasValue AndAlso _cutOptions.Count = 1 Then
                    ln.Draft.CutWage = New VelratoMarbleCutWageDraft() With {
                        .ItemNisbaID = _cutOptions(0).ItemNisbaID,
                        .TechnicianTreeID = _cutOptions(0).TechnicianTreeID,
                        .TechnicianName = _cutOptions(0).TechnicianName,
                        .WageKind = _cutOptions(0).WageKind,
                        .WageRate = _cutOptions(0).WageRate,
                        .WageUnit = _cutOptions(0).WageUnit,
                        .Edges = If(_cutOptions(0).WageUnit = SilaMarbleUnit.LinearMeter, _cutOptions(0).DefaultEdges, SilaMarbleEdges.None)
                    }
                End If
            End If
        Next

        ' The flag makes CutTechnicianChanged ignore events raised by swapping the data source,
        ' and Finally clears it even if the assignment throws.
        _binding = True
        Try
            CType(CutTechnician.Properties, RepositoryItemLookUpEditBase).DataSource = dt
        Finally
            _binding = False
        End Try

        LblCutRate.Visible = _showWages : CutRate.Visible = _showWages
        LblCutAmount.Visible = _showWages : CutAmount.Visible = _showWages

        ' Collapsing these fixed column widths to zero, together with hiding the wage labels and
        ' fields, keeps the row from showing empty gaps when wages are hidden.
        CutLayout.ColumnStyles(2).Width = If(_showWages, 96.0F, 0.0F)
        CutLayout.ColumnStyles(3).Width = If(_showWages, 90.0F, 0.0F)
        CutLayout.ColumnStyles(9).Width = If(_showWages, 66.0F, 0.0F)
        CutLayout.ColumnStyles(10).Width = If(_showWages, 80.0F, 0.0F)

        CutNote.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor)
        CutNote.Appearance.Options.UseForeColor = True

        ApplyCutForCurrentLine()
    End Sub

    ''' <summary>
    ''' The panel shows only for a line with a MaterialLineID when options exist or the line already
    ''' carries a technician. For example, with no options and a stored technician 12 the panel is
    ''' still active, and the lookup finds 12 through the extra row ConfigureCut added.
    ''' </summary>
    Private Sub ApplyCutForCurrentLine()
        If Not _cutConfigured Then Return

        Dim cw = _draft.CutWage
        Dim transferred As Long = If(cw Is Nothing, 0L, cw.TechnicianTreeID)
        _cutActive = _draft.MaterialLineID.HasValue AndAlso (_cutOptions.Count > 0 OrElse transferred > 0)
        PanelCutWage.Visible = _cutActive

        If Not _cutActive Then Return

        _binding = True
        Try
            If transferred > 0 Then
                CutTechnician.EditValue = transferred
            Else
                CutTechnician.EditValue = Nothing
            End If
            ' Edges and manual quantity load into fields rather than controls; the manual box is
            ' blanked here and refilled from _cutManual by RefreshCutPanel.
            _cutEdges = If(cw Is Nothing, SilaMarbleEdges.None, cw.Edges)
            _cutManual = If(cw Is Nothing, New Decimal?(), cw.ManualQuantity)
            CutManualQuantity.Text = ""
        Finally
            _binding = False
        End Try
        RefreshCutPanel()
    End Sub

    Private Sub StoreCurrentCut()
        ' When a cut service operation exists the stored CutWage is left untouched, because the
        ' manual operation takes precedence over the panel.
        If _cutConfigured AndAlso _cutActive AndAlso Not HasManualCut() Then
            _draft.CutWage = BuildCutWage()
        End If
    End Sub

    Private Function SelectedCutWorker() As Long
        ' Returns 0 for no selection or a DBNull value, and callers treat any value of 0 or less
        ' as "no technician".
        If CutTechnician.EditValue Is Nothing OrElse CutTechnician.EditValue Is DBNull.Value Then Return 0L
        Return Convert.ToInt64(CutTechnician.EditValue, CultureInfo.InvariantCulture)
    End Function

    Private Function HasManualCut() As Boolean
        ' Placeholder operations with ServiceItemID 0 or less are ignored, so only a real
        ' cut-category service counts as a manual cut.
        Return _draft.Operations.Any(Function(x) x.ServiceItemID > 0 AndAlso
                                         SilaMarbleCategories.IsCut(OperationCategory(x)))
    End Function

    ''' <summary>
    ''' Prefers the option for the selected technician, then the line's stored cut for that same
    ''' technician; otherwise it returns False and leaves the defaults Value, 0 and SquareMeter,
    ''' which RefreshCutPanel still uses for its labels. A percent rate always reports SquareMeter.
    ''' </summary>
    Private Function CutShape(ByRef kind As SilaMarbleRateKind,
                              ByRef rate As Decimal,
                              ByRef unit As SilaMarbleUnit) As Boolean
        kind = SilaMarbleRateKind.Value
        rate = 0D
        unit = SilaMarbleUnit.SquareMeter
        Dim worker As Long = SelectedCutWorker()
        Dim oHere = CutOptionFor(worker)
        If oHere IsNot Nothing Then
            kind = oHere.WageKind : rate = oHere.WageRate : unit = oHere.WageUnit
        ElseIf worker > 0 AndAlso _draft.CutWage IsNot Nothing AndAlso _
               _draft.CutWage.TechnicianTreeID = worker Then
            kind = _draft.CutWage.WageKind
            rate = _draft.CutWage.WageRate
            unit = _draft.CutWage.WageUnit
        Else
            Return False
        End If
        If kind = SilaMarbleRateKind.Percent Then unit = SilaMarbleUnit.SquareMeter
        Return True
    End Function

    Private Shared Function CutUnitShort(unit As SilaMarbleUnit) As String
        Select Case unit
            Case SilaMarbleUnit.LinearMeter : Return "م.ط"
            Case SilaMarbleUnit.Piece : Return "قطعة"
            Case SilaMarbleUnit.Operation : Return "عملية"
            ' Square meters and any unlisted unit share this label.
            Case Else : Return "م²"
        End Select
    End Function

    ''' <summary>
    ''' Sends the piece area, dimensions, count, edges and manual quantity to the factory service.
    ''' The exchange rate becomes 1 when it is not positive, and the sign is -1 for return
    ''' documents. The value written into the wage slot is returned for display as the quantity, and
    ''' BaseAmount comes back by reference. An ArgumentException yields 0 for both.
    ''' </summary>
    Private Function CutQuantityPreview(kind As SilaMarbleRateKind,
                                        rate As Decimal,
                                        unit As SilaMarbleUnit,
                                        ByRef baseAmount As Decimal) As Decimal
        baseAmount = 0D
        Try
            Dim amount As Decimal
            Dim wage As Decimal
            Dim cut = SilaMarbleFactoryService.CalculateCutAmounts _
                (kind, rate, _pieceArea, 0D, 0D, If(DocumentExchangeRate > 0D, DocumentExchangeRate, 1D), If(IsReturnDocument, -1D, 1D), wage, amount, unit, _cutEdges, _cutManual, _draft.LengthCm, _draft.WidthCm, _draft.PieceCount)
            baseAmount = cut.BaseAmount
            Return wage
        Catch ex As ArgumentException
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' True only for a value-kind rate per square meter or per piece when length or width is
    ''' missing and no manual quantity is set. For example, a per-piece rate on a line with width 0
    ''' asks for a typed quantity.
    ''' </summary>
    Private Function CutManualRequired() As Boolean
        If Not _cutActive OrElse HasManualCut() Then Return False
        Dim kind As SilaMarbleRateKind : Dim rate As Decimal : Dim unit As SilaMarbleUnit
        If Not CutShape(kind, rate, unit) OrElse kind <> SilaMarbleRateKind.Value Then Return False
        Return (unit = SilaMarbleUnit.SquareMeter OrElse unit = SilaMarbleUnit.Piece) AndAlso
               (_draft.LengthCm <= 0D OrElse _draft.WidthCm <= 0D) AndAlso Not _cutManual.HasValue
    End Function

    ''' <summary>
    ''' Edges matter only for value-kind rates charged per linear meter; percent and area rates
    ''' never show the edges box.
    ''' </summary>
    Private Function CutEdgesWanted() As Boolean
        If Not _cutActive OrElse HasManualCut() Then Return False
        Dim kind As SilaMarbleRateKind : Dim rate As Decimal : Dim unit As SilaMarbleUnit
        Return CutShape(kind, rate, unit) AndAlso kind = SilaMarbleRateKind.Value AndAlso _
               unit = SilaMarbleUnit.LinearMeter
    End Function

    Private Sub RefreshCutPanel()
        If Not (_cutActive AndAlso PanelCutWage IsNot Nothing) Then Return

        Dim manual As Boolean = HasManualCut()
        Dim worker As Long = SelectedCutWorker()
        CutTechnician.Enabled = Not manual
        ' The lookup joins the tab order only while a choice is still open: no technician yet and
        ' more than one option.
        CutTechnician.TabStop = Not manual AndAlso worker <= 0 AndAlso _cutOptions.Count > 1

        Dim cutKind As SilaMarbleRateKind : Dim cutRate As Decimal : Dim cutUnit As SilaMarbleUnit
        Dim hasShape = CutShape(cutKind, cutRate, cutUnit)
        Dim shortUnit = CutUnitShort(cutUnit)

        LblCutRate.Text = "الأجر / " & shortUnit & " :"
        Select Case cutUnit
            Case SilaMarbleUnit.LinearMeter : LblCutArea.Text = "الطول / م.ط :"
            Case SilaMarbleUnit.Piece : LblCutArea.Text = "العدد / قطعة :"
            Case SilaMarbleUnit.Operation : LblCutArea.Text = "العمليات :"
            Case Else : LblCutArea.Text = "المساحة / م² :"
        End Select

        Dim edgesNow = CutEdgesWanted()
        LblCutEdges.Visible = edgesNow : CutEdgesBox.Visible = edgesNow
        CutLayout.ColumnStyles(6).Width = If(edgesNow, 46.0F, 0.0F)
        CutLayout.ColumnStyles(7).Width = If(edgesNow, 76.0F, 0.0F)
        CutEdgesBox.Text = If(edgesNow, VelratoMarbleMath.EdgeText(_cutEdges), "")

        Dim manBox = hasShape AndAlso cutKind = SilaMarbleRateKind.Value
        CutManualQuantity.Visible = manBox AndAlso Not manual
        CutLayout.ColumnStyles(8).Width = If(CutManualQuantity.Visible, 78.0F, 0.0F)
        ' Skipped while the box has focus, so a refresh cannot overwrite text the user is still
        ' typing.
        If Not CutManualQuantity.ContainsFocus Then
            CutManualQuantity.Text = If(_cutManual.HasValue, _cutManual.Value.ToString("0.###", CultureInfo.CurrentCulture), "")
        End If

        Dim pvBase As Decimal = 0D
        Dim pv = CutQuantityPreview(cutKind, cutRate, cutUnit, pvBase)
        ' A dash stands in whenever the preview is not positive, including failed calculations
        ' that returned 0.
        CutArea.Text = If(pv > 0D, pv.ToString("0.###", CultureInfo.CurrentCulture), "—")

        ' Cleared on every refresh and filled only when wages are visible, the exchange rate is
        ' positive and the preview is positive, so other code never sees a stale base amount.
        _cutPreviewBase = 0D
        If _showWages Then
            If Not hasShape OrElse manual Then
                Me.CutRate.Text = "" : CutAmount.Text = ""
            ElseIf cutKind = SilaMarbleRateKind.Percent Then
                ' A percent wage depends on the line's net amount, so only the rate and a phrase
                ' about the line net are shown, never a computed sum.
                Me.CutRate.Text = VelratoMarbleMath.RateText(cutKind, cutRate).Replace("%", " %")
                CutAmount.Text = Me.CutRate.Text & " من صافي السطر"
            Else
                Me.CutRate.Text = VelratoMarbleMath.RateText(cutKind, cutRate)
                If DocumentExchangeRate > 0D AndAlso pv > 0D Then
                    _cutPreviewBase = pvBase
                    CutAmount.Text = _cutPreviewBase.ToString("n3", CultureInfo.CurrentCulture)
                Else
                    CutAmount.Text = ""
                End If
            End If
        End If

        ' Notes follow this priority: manual cut, then missing technician, then missing quantity.
        If manual Then
            CutNote.Text = "القص مُدخل يدويًا"
        ElseIf worker <= 0 Then
            CutNote.Text = "لم يُحدد فني القص"
        ElseIf CutManualRequired() Then
            CutNote.Text = "اكتب كمية القص (لا مقاسات لهذا السطر)"
        Else
            CutNote.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The checks run in order: no material line gives Nothing; an inactive panel returns a copy of
    ''' the stored cut unchanged; a manual cut or no technician gives Nothing. A known option builds
    ''' a fresh draft carrying the panel's edges and quantity. A stored cut for the same technician
    ''' is copied with those two values refreshed. Anything else gives Nothing.
    ''' </summary>
    Private Function BuildCutWage() As VelratoMarbleCutWageDraft
        If Not _draft.MaterialLineID.HasValue Then Return Nothing
        If Not _cutActive Then Return CloneCut(_draft.CutWage)
        If HasManualCut() Then Return Nothing

        Dim worker = SelectedCutWorker()
        If worker <= 0 Then Return Nothing
        Dim o = CutOptionFor(worker)
        If o IsNot Nothing Then
            Return New VelratoMarbleCutWageDraft() With {
                .ItemNisbaID = o.ItemNisbaID,
                .TechnicianTreeID = o.TechnicianTreeID,
                .TechnicianName = o.TechnicianName,
                .WageKind = o.WageKind,
                .WageRate = o.WageRate,
                .WageUnit = o.WageUnit,
                .Edges = If(o.WageUnit = SilaMarbleUnit.LinearMeter, _cutEdges, SilaMarbleEdges.None),
                .ManualQuantity = _cutManual
            }
        End If
        If _draft.CutWage IsNot Nothing AndAlso _draft.CutWage.TechnicianTreeID = worker Then
            Dim kept = CloneCut(_draft.CutWage)
            kept.Edges = If(kept.WageUnit = SilaMarbleUnit.LinearMeter, _cutEdges, SilaMarbleEdges.None)
            kept.ManualQuantity = _cutManual
            Return kept
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a separate instance, so lines given the same cut never share one object.
    ''' </summary>
    Private Shared Function CloneCut(source As VelratoMarbleCutWageDraft) As VelratoMarbleCutWageDraft
        If source Is Nothing Then Return Nothing
        Return New VelratoMarbleCutWageDraft() With {
            .ItemNisbaID = source.ItemNisbaID,
            .TechnicianTreeID = source.TechnicianTreeID,
            .TechnicianName = source.TechnicianName,
            .WageKind = source.WageKind,
            .WageRate = source.WageRate,
            .IsManualCut = source.IsManualCut,
            .WageUnit = source.WageUnit,
            .Edges = source.Edges,
            .ManualQuantity = source.ManualQuantity
        }
    End Function

    Private Sub CutTechnicianChanged(sender As Object, e As EventArgs) Handles CutTechnician.EditValueChanged
        If _binding Then Return
        ' Assigning _dirty also marks the current line as changed. Choosing a technician resets
        ' the edges to that option's defaults, and linear-meter wages alone keep edges.
        _dirty = True
        Dim picked = CutOptionFor(SelectedCutWorker())
        If picked IsNot Nothing Then _cutEdges = If(picked.WageUnit = SilaMarbleUnit.LinearMeter, picked.DefaultEdges, SilaMarbleEdges.None)
        _cutTouched = True
        RefreshCutPanel()
    End Sub

    Private Sub CutBoxLeft(sender As Object, e As EventArgs) _
        Handles CutTechnician.Leave, CutEdgesBox.Leave, CutManualQuantity.Leave
        ' The manual quantity is committed first, so any copy to other lines uses the value just
        ' typed.
        If sender Is CutManualQuantity AndAlso Not _switching AndAlso Not _binding Then CommitCutManual()
        If Not _cutTouched OrElse _switching OrElse _binding OrElse CutTechnician.IsPopupOpen OrElse Not IsHandleCreated Then Return
        ' Deferred until focus has settled. The check is repeated inside because focus may have
        ' moved to another control within the cut panel, or the popup may have opened, in which
        ' case the copy waits.
        BeginInvoke(New MethodInvoker(
                    Sub()
                        If IsDisposed OrElse Disposing OrElse Not _cutTouched OrElse _switching OrElse _
                           PanelCutWage.ContainsFocus OrElse CutTechnician.IsPopupOpen Then Return
                        ApplyCutToCheckedLines()
                    End Sub))
    End Sub

    Private Sub ServicesGridEntered(sender As Object, e As EventArgs) Handles GridControlOperations.Enter
        ' Entering the services grid copies any pending cut at once, and the flag is cleared
        ' either way so the same edit is not copied again later.
        If _cutTouched AndAlso Not _switching AndAlso Not _binding Then ApplyCutToCheckedLines()
        _cutTouched = False
    End Sub

    Private Shared Function CutCountText(count As Integer) As String
        If count = 1 Then Return "أُضيف القص إلى بند واحد"
        Return "أُضيف القص إلى " & count.ToString(CultureInfo.InvariantCulture) & " بنود"
    End Function

    ''' <summary>
    ''' Returns how many lines received the cut. A rejected manual quantity returns 0 and leaves
    ''' _cutTouched set, so the copy is retried on the next leave. The current line is never a
    ''' target, and fewer than two lines means there is nothing to copy to.
    ''' </summary>
    Friend Function ApplyCutToCheckedLines() As Integer
        If Not _cutActive OrElse _lines.Count < 2 Then
            _cutTouched = False
            Return 0
        End If
        If Not CommitCutManual() Then Return 0
        _cutTouched = False

        Dim targets = CheckedLines().Where(
            Function(x) Not Object.ReferenceEquals(x, _current)).ToList()
        If targets.Count = 0 Then Return 0

        Dim wage As VelratoMarbleCutWageDraft = BuildCutWage()
        If wage Is Nothing Then Return 0

        Dim applied As Integer = 0
        For Each ln In targets
            Dim d = ln.Draft
            ' Lines without a material line, and lines that carry their own cut service operation,
            ' are skipped and left out of the count.
            If Not d.MaterialLineID.HasValue OrElse _
               d.Operations.Any(Function(x) x.ServiceItemID > 0 AndAlso _
                    SilaMarbleCategories.IsCut(OperationCategory(x))) Then Continue For
            d.CutWage = CloneCut(wage)
            ' A target with both dimensions computes its own quantity, so the copied manual
            ' quantity is dropped there. For example, if three other lines are checked and one has
            ' no material line, two are updated and the note reports 2.
            If d.LengthCm > 0D AndAlso d.WidthCm > 0D Then d.CutWage.ManualQuantity = Nothing
            ' _dirtyFlag is set directly instead of through _dirty, because the setter would also
            ' mark the current line, which this loop does not change.
            ln.Changed = True : _dirtyFlag = True
            RefreshLineRowOf(ln)
            applied += 1
        Next

        If applied > 0 Then
            _applyNote = CutCountText(applied)
            UpdateStatus()
        End If
        Return applied
    End Function

    Private Sub ApplyCutFromButton()
        ' With no other checked line, a hint asking the user to check lines replaces the apply,
        ' and the pending flag is dropped.
        Dim others As Integer = CheckedLines().Where(Function(x) Not Object.ReferenceEquals(x, _current)).Count()
        If others = 0 Then
            _cutTouched = False
            _applyNote = "حدّد البنود التي تريد التطبيق عليها"
            UpdateStatus()
            Return
        End If
        ApplyCutToCheckedLines()
    End Sub

    Friend Sub SetCutEdges(edges As SilaMarbleEdges)
        ' Called from the edge drawing. The drawing is updated under _binding so its own change
        ' handling does not loop back here.
        _cutEdges = edges : _dirty = True : _cutTouched = True
        _binding = True
        Try
            EdgeDrawing.SelectedEdges = edges
        Finally
            _binding = False
        End Try
        RefreshCutPanel() : UpdateStatus()
    End Sub

    Private Sub CutEdgesBoxEnter(sender As Object, e As EventArgs) Handles CutEdgesBox.Enter
        ' While the edges box has focus, _cutTargeted makes the drawing and sketch target refer to
        ' the piece's cut rather than the focused operation.
        _cutTargeted = True : LoadFocusedRowEdges()
    End Sub

    Private Sub CutTargetOff(sender As Object, e As EventArgs) _
        Handles GridControlLines.Enter, CutTechnician.Enter, CutManualQuantity.Enter, GridControlOperations.Enter
        ' Entering any other cut or grid control ends that targeting and reloads the edges for the
        ' focused row.
        If _cutTargeted Then _cutTargeted = False : LoadFocusedRowEdges()
    End Sub

    Private Sub CutManualKeyPress(sender As Object, e As KeyPressEventArgs) Handles CutManualQuantity.KeyPress
        CalcKey(sender, e, 3)
    End Sub

    Private Sub CutManualLeave(sender As Object, e As EventArgs) Handles CutManualQuantity.Leave
        If _switching OrElse _binding Then Return
        CommitCutManual()
    End Sub

    Private Function CommitCutManual() As Boolean
        ' Returns True when there is nothing to commit. Empty text clears the manual quantity.
        ' Text that fails evaluation or is zero or negative shows the error, restores the previous
        ' value and returns False, so callers stop.
        If Not _cutActive OrElse Not CutManualQuantity.Visible Then Return True
        Dim txt As String = CutManualQuantity.Text.Trim()
        Dim val As New Decimal?()
        If txt.Length > 0 Then
            Dim d As Decimal
            If Not EvaluateCalcText(txt, d) OrElse d <= 0 Then
                StatusLabel.Text = CalcErrorText
                CutManualQuantity.Text = If(_cutManual.HasValue,
                                            _cutManual.Value.ToString("0.###", CultureInfo.CurrentCulture), "")
                Return False
            End If
            val = d
        End If
        ' Nullable.Equals treats two empty values as equal, so leaving an unchanged box does not
        ' mark the form dirty or pending.
        If Not Nullable.Equals(val, _cutManual) Then _cutManual = val : _dirty = True : _cutTouched = True
        CutManualQuantity.Text = If(_cutManual.HasValue, _cutManual.Value.ToString("0.###", CultureInfo.CurrentCulture), "")
        RefreshCutPanel() : UpdateStatus()
        Return True
    End Function

    Private Sub CutTechnicianKeyDown(sender As Object, e As KeyEventArgs) Handles CutTechnician.KeyDown
        ' Enter without modifiers is swallowed only when HandleEnterKey reports that it acted on
        ' it.
        If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso HandleEnterKey() Then
            e.Handled = True : e.SuppressKeyPress = True
        End If
    End Sub

#End Region

#Region "المفكّرة — ملاحظات القطعة كرسم"

    ' معالجة مربع الحوار — اختبارات شاشتنا ترسمها بدلًا من فتح نافذة حقيقية
    Friend Property SketchDialogRunner As Func(Of FrmMarbleSketchNotes, DialogResult)

    ' هل أصلح المستخدم ملاحظات القطعة فقط، مع استقرار بقية الأسطر؟
    Friend ReadOnly Property OnlySketchNotesChanged As Boolean
        Get
            ' True when sketch notes were saved but no other edit set the dirty flag, because
            ' OpenSketchNotes marks the line without touching _dirtyFlag.
            Return _notesDirty AndAlso Not _dirtyFlag
        End Get
    End Property

    ''' <summary>
    ''' Nothing means the sketch belongs to the piece itself; the focused operation is used only
    ''' when it is a real service and the edges box is not targeted.
    ''' </summary>
    Private Function SketchOperationTarget() As VelratoMarbleOperationDraft
        If _cutTargeted Then Return Nothing
        Dim focused = FocusedOperation()
        If focused IsNot Nothing AndAlso focused.ServiceItemID > 0 Then Return focused
        Return Nothing
    End Function

    Friend Function CurrentSketchMarkup() As String
        Dim target = SketchOperationTarget()
        If target IsNot Nothing Then Return target.SketchMarkup
        Return _draft.SketchMarkup
    End Function

    Private Function SketchTitle(operation As VelratoMarbleOperationDraft) As String
        ' The title uses the operation's service name, else the piece's item name, else a generic
        ' piece label, followed by the row number, which falls back to 1.
        Dim pieceName As String = If(_current Is Nothing OrElse String.IsNullOrWhiteSpace(_current.Source.ItemName),
                                     "القطعة", _current.Source.ItemName.Trim())
        Return If(operation Is Nothing OrElse String.IsNullOrWhiteSpace(operation.ServiceName), pieceName, operation.ServiceName.Trim()) &
               " — لوح " &
               If(_current Is Nothing OrElse _current.Source.RowNumber <= 0, 1, _current.Source.RowNumber).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the number of shapes in the current markup, and 0 when controls are missing or the
    ''' markup is empty or fails to parse. The button is enabled only when both dimensions are set.
    ''' </summary>
    Private Function RefreshSketchView() As Integer
        If EdgeDrawing Is Nothing OrElse BtnSketchNotes Is Nothing OrElse _draft Is Nothing Then Return 0
        Dim markup As String = CurrentSketchMarkup()
        EdgeDrawing.Markup = markup
        Dim sized As Boolean = _draft.LengthCm > 0D AndAlso _draft.WidthCm > 0D
        BtnSketchNotes.Enabled = sized
        BtnSketchNotes.ToolTip = If(sized, "ملاحظات مرسومة على القطعة تظهر في ورقة التشغيل — أو انقر القطعة مرتين", "اكتب الطول والعرض أولًا")
        If String.IsNullOrWhiteSpace(markup) Then Return 0
        Dim parsed As VelratoMarbleSketchMarkup = Nothing
        If Not VelratoMarbleSketchMarkup.TryParse(markup, parsed) OrElse parsed Is Nothing Then Return 0
        Return parsed.Shapes.Count
    End Function

    Private Sub SketchNotesClick(sender As Object, e As EventArgs) Handles BtnSketchNotes.Click
        OpenSketchNotes()
    End Sub

    Private Sub EdgeDrawingBodyDoubleClicked(sender As Object, e As EventArgs) Handles EdgeDrawing.BodyDoubleClicked
        OpenSketchNotes()
    End Sub

    Friend Function OpenSketchNotes() As Boolean
        If _draft Is Nothing OrElse _current Is Nothing Then Return False
        ' A pending grid edit is posted first so the focused operation holds the typed values; if
        ' posting fails, the dialog does not open.
        If GridViewOperations.IsEditing Then
            If Not GridViewOperations.PostEditor() Then Return False
            GridViewOperations.CloseEditor()
        End If
        If _draft.LengthCm <= 0D OrElse _draft.WidthCm <= 0D Then
            StatusLabel.Text = "اكتب الطول والعرض أولًا"
            Return False
        End If

        Dim target = SketchOperationTarget()
        Dim before As String = If(target Is Nothing, _draft.SketchMarkup, target.SketchMarkup)
        Dim edges As SilaMarbleEdges = If(target Is Nothing, SilaMarbleEdges.None, target.Edges)
        Using dlg As New FrmMarbleSketchNotes()
            dlg.Configure(SketchTitle(target), _draft.LengthCm, _draft.WidthCm, _draft.PieceCount, edges, before)
            ' A test hook can stand in for the modal dialog; without one, the dialog opens owned
            ' by this form.
            Dim answer As DialogResult = If(SketchDialogRunner IsNot Nothing, SketchDialogRunner.Invoke(dlg), dlg.ShowDialog(Me))
            If answer <> DialogResult.OK Then Return False
            Dim after As String = dlg.ResultMarkup
            ' A blank result is stored as Nothing, and the ordinal comparison treats Nothing as
            ' empty, so clearing an already empty sketch counts as no change and returns False
            ' without marking anything.
            If String.IsNullOrWhiteSpace(after) Then after = Nothing
            If String.Equals(If(before, ""), If(after, ""), StringComparison.Ordinal) Then Return False
            If target Is Nothing Then
                _draft.SketchMarkup = after
            Else
                target.SketchMarkup = after
            End If
        End Using

        ' Only the notes flag and the line's Changed mark are set, which is what lets
        ' OnlySketchNotesChanged report notes-only edits.
        _notesDirty = True
        _current.Changed = True
        UpdateStatus()
        Return True
    End Function

#End Region

#Region "إغلاق — الخروج من غير حفظ"

    ''' <summary>
    ''' Setting True also marks the current line as changed; setting False clears only the form flag
    ''' and leaves any line's Changed mark as it is.
    ''' </summary>
    Private Property _dirty As Boolean
        Get
            Return _dirtyFlag
        End Get
        Set(value As Boolean)
            _dirtyFlag = value
            If value AndAlso _current IsNot Nothing Then _current.Changed = True
        End Set
    End Property

    Friend Property DiscardAsker As Func(Of Boolean)

#End Region

    Public Property DocumentTypeSheet As Long

    Public Property NetServiceAmountPreview As Func(Of VelratoMarbleOperationDraft, Decimal)

    Public Property IsReturnDocument As Boolean

    Public ReadOnly Property ResultDraft As VelratoMarbleGroupDraft
        Get
            ' Each read builds a fresh clone, drops placeholder operations with ServiceItemID 0 or
            ' less, and recomputes the cut from the panel, so the form's own draft is never
            ' modified.
            Dim result = CloneDraft(_draft)
            result.Operations.RemoveAll(Function(x) x.ServiceItemID <= 0)
            result.CutWage = BuildCutWage()
            Return result
        End Get
    End Property

End Class
