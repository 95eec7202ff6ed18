' Handles the customer account picker, the customer account statement, the quick-action context,
' the document lifecycle hookups and a tab area for commissions and charges on the currency
' receipt form. The picker opens TempFrmSearchTree_Customer and writes the chosen ID and name
' back. The statement screen, quick actions and lifecycle reload the open receipt through
' EsalID_KeyDown. BuildChargesTabs runs once: it moves the existing receipt groups onto a first
' tab and places the charge grid on a second. ChargesBindNew or ChargesBindLoaded then fills that
' grid, and each ends with ChargesApplyState and ChargesRefreshUi. _chargeLoadedCurrencyIds holds
' the foreign currencies of the bound lines between binding and ChargesRecalculateOtherCurrencies.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Windows.Forms
Imports DevExpress.XtraTab
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel


Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' If the delete button was pressed, the name and ID are cleared through the KeyDown Delete
    ''' path instead of opening the picker. Otherwise the search dialog is limited to direct
    ''' children of TreeDr's customer root and shown modally. KeyDown and Click also call this
    ''' handler, passing Nothing for both arguments.
    ''' </summary>
    Private Sub TreeName_Customer_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_Customer.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Marking the click lets the Click handler that fires next consume it, so the picker
            ' does not open right after the field is cleared.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Customer_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' The SQL filter and the card-root setting take the same parent ID, e.g. a TreeID_Customer
        ' of 12 gives "WHERE TreeParentID=12".
        TempFrmSearchTree_Customer.SQLConditional = "WHERE TreeParentID=" & CLng(OBJ.ToDec(TreeDr("TreeID_Customer")))
        TempFrmSearchTree_Customer.UseCardRoots(FrmSearchTree.CardRootMatch.DirectParent, CLng(OBJ.ToDec(TreeDr("TreeID_Customer"))))
        TempFrmSearchTree_Customer.ChildOnly = False
        TempFrmSearchTree_Customer.SelectedTreeCostID = OBJ.ToDec(TreeCostID_da.Text)
        ' Groups the dialog grid by colTreeType only when ProgDr's TreeType is 1.
        If ProgDr("TreeType") = 1 Then TempFrmSearchTree_Customer.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0


        TempFrmSearchTree_Customer.RememberStateKey = "FrmCurrencyEsal|Tree_Customer"
        TempFrmSearchTree_Customer.ShowDialog()
        ' A TreeID of 0 means nothing was picked, so cancelling leaves the current customer in
        ' place; a pick is shown as "TreeNum-TreeName".
        If TempFrmSearchTree_Customer.TreeID <> 0 Then
            TreeID_Customer.Text = TempFrmSearchTree_Customer.TreeID
            TreeName_Customer.Text = TempFrmSearchTree_Customer.TreeNum & "-" & TempFrmSearchTree_Customer.TreeName
        End If
    End Sub
    ''' <summary>
    ''' Up or Down opens the picker. Back or Delete clears both name and ID only outside Standard
    ''' edit style, because in Standard style those keys must edit the typed text. Enter moves focus
    ''' by FormType_Number: 20 to TreeName_ma, 19 to TreeName_da, and any other value keeps focus
    ''' here.
    ''' </summary>
    Private Sub TreeName_Customer_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TreeName_Customer.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_Customer_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName_Customer.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeName_Customer.Text = ""
                TreeID_Customer.Text = ""
            End If
        End If
        If e.KeyCode = Keys.Enter Then
            If FormType_Number = 20 Then
                TreeName_ma.Select()
            ElseIf FormType_Number = 19 Then
                TreeName_da.Select()
            End If
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' The picker does not open for a click already handled as a delete-button press, or in
    ''' Standard edit style, where a click only places the caret.
    ''' </summary>
    Private Sub TreeName_Customer_Click(sender As Object, e As EventArgs) Handles TreeName_Customer.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_Customer.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        TreeName_Customer_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' When UserDr exists and its BarTreeHaraka is 0, a permission warning is shown and nothing
    ''' opens; with no UserDr, no check is made. After the modal FrmTreeHaraka closes it is
    ''' disposed, and a loaded receipt is reloaded so it reflects any changes made there.
    ''' </summary>
    Private Sub BtnKashfHesab_Customer_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_Customer.Click
        If Not IsNothing(UserDr) Then
            If UserDr("BarTreeHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        Dim FrmX As New FrmTreeHaraka
        FrmX.SelectedTreeID = OBJ.ToDec(TreeID_Customer.Text)
        FrmX.MinimizeBox = False
        FrmX.ShowDialog(Me)
        FrmX.Dispose()
        If OBJ.ToDec(EsalID.Text) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
    End Sub

    ' ── بناء سياق الإجراءات السريعة للعملاء/الحسابات على شاشة الإذن ──
    ' withCurrency=False: لا تُمرَّر عملة ولا اسم عملة.
    Private Function CurrencyEsalQuickActionContext(idEditor As TextEdit,
                                                    nameEditor As ComboBoxEdit,
                                                    withCurrency As Boolean) As SilaAccountQuickActionContext
        ' With withCurrency False, CurrID is 0 and CurrName is empty. Otherwise CurrName is the
        ' text before the first "-", e.g. "12 - X" gives "12". AfterClose reloads the receipt the
        ' same way as the statement button.
        Return New SilaAccountQuickActionContext With {
            .TreeID = OBJ.ToDec(idEditor.Text),
            .TreeName = nameEditor.Text.Trim(),
            .CurrID = If(withCurrency, CLng(OBJ.ToDec(CurrID_da.Text)), 0),
            .CurrName = If(withCurrency, CurrName_da.Text.Split("-"c)(0).Trim(), ""),
            .Owner = Me,
            .AfterClose = Sub()
                              If OBJ.ToDec(EsalID.Text) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
                          End Sub}
    End Function

    ' ── أزرار سريان المستند (الطباعة / الاعتماد / الموافقة) ──
    Private Sub AttachReceiptLifecycle(sender As Object, e As EventArgs) Handles Me.Shown
        ' Every value is passed as a lambda, so the lifecycle reads EsalID, DocumentWait and the
        ' label at the time it needs them rather than at attach time. Its reload action calls
        ' EsalID_KeyDown with Enter and True, and its approval action saves through
        ' SaveForApproval.
        SilaReceiptLifecycle.Attach(Me, LblTitel,
            Function() OBJ.ToDec(EsalID.Text),
            Function() DocumentType_Sheet,
            Function() FormType_Number,
            Function() OBJ.ToDec(DocumentWait.Text),
            Sub() EsalID_KeyDown(EsalID, New KeyEventArgs(Keys.Enter), True),
            Sub() DonDocumentLable_Click(Nothing, Nothing),
            Function() DonDocumentLable.Visible,
            Function() SaveForApproval())
        ' التنقل بين نسخ المستند على نفس النسق الموحَّد.
        VelratoDocumentHistory.Attach(Me, PanelControl1, Function() DocumentType_Sheet,
            Function() OBJ.ToDec(EsalID.Text), Function() LblTitel.Text,
            SilaDocumentHistoryStamps.Receipt, EsalID)
    End Sub

    ''' <summary>
    ''' If a fast save is in progress, the method re-queues itself and returns. Then
    ''' VelratoDocumentKeys gets the first chance to handle printing, and only when it declines does
    ''' the print button handler run.
    ''' </summary>
    Private Sub PrintAfterShortcut()
        If DeferWhileFastSaving(AddressOf PrintAfterShortcut) Then Exit Sub
        If VelratoDocumentKeys.InterceptPrint(Me) Then Exit Sub
        BtnPrint_MouseDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The flag is reset before the save handler runs, so a true left over from an earlier save
    ''' cannot report this save as successful.
    ''' </summary>
    Private Function SaveForApproval() As Boolean
        _receiptEditSaved = False
        BtnSave_Click(BtnSave, Nothing)
        Return _receiptEditSaved
    End Function

    ' ── حالة التحرير لكل مستند (مستقلة عن زر الحفظ) ──
    Private Sub AttachDocumentEditingState(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The classification is keyed by "receipt", the receipt ID and the sheet type. The
        ' edit-state predicate needs a saved receipt (EsalID > 0) whose DocumentWait is not 1 or
        ' whose DonDocumentLable is visible. For example, ID 5 with DocumentWait 1 and a hidden
        ' label is not editable.
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity(
                "receipt", OBJ.ToDec(EsalID.Text), OBJ.ToDec(DocumentType_Sheet)),
            Function() "", Sub(stored)
                           End Sub,
            EsalID, DocumentWait, DonDocumentLable)
        VelratoDocumentEditState.Attach(Me,
            Function() OBJ.ToDec(EsalID.Text) > 0 AndAlso
                       (OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible),
            EsalID, DocumentWait, DonDocumentLable)
    End Sub

    ' تحذير (غير منعي) إن كان تاريخ المستند بعيداً في المستقبل.
    Private Sub DocumentDate_FutureGuard(sender As Object, e As EventArgs) Handles DocumentDate.Validated
        SilaDocumentDateGuard.WarnIfFarFuture(Me, DocumentDate)
    End Sub

    ' ── تكلفة العملة داخل الفورم ─────────────────
    ' إعادة حساب تكلفة العملات الأجنبية الواردة في بنود العمولات (عدا عملتي الإذن)
    ' عبر CalcCurrCost() الموحَّدة.
    Private Sub ChargesRecalculateOtherCurrencies(newLines As List(Of SilaCurrencyEsalChargeLine))
        ' The currencies of the previous lines are merged with those of the new lines without
        ' duplicates, so a currency just removed still gets its cost recomputed. For example,
        ' loaded {3,5}, new {5,7} and CurrID_ma 5 recalculate 3 and 7, then store {5,7} for the
        ' next call.
        Dim baseCurrId As Long = CLng(OBJ.ToDec(SysCurrID))
        Dim currencyIds As New List(Of Long)(_chargeLoadedCurrencyIds)
        Dim newCurrencyIds As List(Of Long) = SilaCurrencyEsalChargeService.ForeignCurrencyIds(newLines, baseCurrId)
        For Each currId As Long In newCurrencyIds
            If Not currencyIds.Contains(currId) Then currencyIds.Add(currId)
        Next
        For Each currId As Long In currencyIds
            If currId <> CLng(OBJ.ToDec(CurrID_ma.Text)) AndAlso currId <> CLng(OBJ.ToDec(CurrID_da.Text)) Then
                CalcCurrCost(CInt(currId))
            End If
        Next
        _chargeLoadedCurrencyIds = newCurrencyIds
    End Sub

    ' ── Dynamic charges tabs (Esal / Commissions) ──

    Private Sub BuildChargesTabs()
        ' The _chargeTab check makes the build run once, so controls are not moved or handlers
        ' added twice.
        If _chargeTab IsNot Nothing Then Exit Sub
        Dim TabImageList As New System.ComponentModel.ComponentResourceManager(GetType(FrmCurrencyEsal))
        Dim VisualResourses As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))

        ' حدود محتوى التبويبات: أسفل شريط القيمة/عملة الدفع (GroupDa) وأعلى
        ' شريط تأكيد التعديل (SaveStatus) إن وُجد
        Dim contentTop = GroupDa.Location.Y
        ' The tab fills the space from GroupDa down to PanelControl1, or to SaveStatus when it
        ' lies between them. For example, 60, 500 and 470 give a height of 410.
        Dim contentBottom = PanelControl1.Location.Y
        If SaveStatus IsNot Nothing AndAlso SaveStatus.Top > contentTop AndAlso SaveStatus.Top < contentBottom Then contentBottom = SaveStatus.Top
        Dim w = Me.ClientSize.Width

        _chargeTab = New XtraTabControl() With {
            .Name = "TabCurrencyEsal", .RightToLeft = RightToLeft.Yes,
            .Font = New System.Drawing.Font("Segoe UI", 9)}
        _pageEsal = New XtraTabPage() With {
            .Name = "PageEsal", .Text = "الإذن", .RightToLeft = RightToLeft.Yes}
        _pageCharges = New XtraTabPage() With {
            .Name = "PageCharges", .Text = "العمولات والمصاريف", .RightToLeft = RightToLeft.Yes}
        For Each p As XtraTabPage In {_pageEsal, _pageCharges}
            p.Appearance.Header.Font = New System.Drawing.Font("Segoe UI", 9)
            p.Appearance.Header.Options.UseFont = True
            p.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Next
        _pageEsal.ImageOptions.SvgImage = CType(TabImageList.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        _pageCharges.ImageOptions.SvgImage = CType(VisualResourses.GetObject("expensesPage"), DevExpress.Utils.Svg.SvgImage)
        _chargeTab.TabPages.Add(_pageEsal)
        _chargeTab.TabPages.Add(_pageCharges)

        _chargeTab.Location = New System.Drawing.Point(0, contentTop)
        _chargeTab.Size = New System.Drawing.Size(w, contentBottom - contentTop)
        _chargeTab.TabIndex = 1
        Me.Controls.Add(_chargeTab)
        _chargeTab.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        ' نقل عناصر الإذن القائمة مع تسوية الإحداثي لتكون أعلى محتوى التبويب الأول
        _pageEsal.AutoScroll = True
        ' Adding a control to the page reparents it, so Y is shifted by contentTop to keep its
        ' place, e.g. Y 200 becomes 140 when contentTop is 60. X is unchanged.
        For Each c As Control In {GroupDa, GroupMa, GroupCustomer, EsalNote, LabelControl8}
            Dim lp = c.Location
            _pageEsal.Controls.Add(c)
            c.Location = New System.Drawing.Point(lp.X, lp.Y - contentTop)
        Next

        _chargeTab.SelectedTabPage = _pageEsal

        ' The summary strip is docked to the bottom of the receipt page and stays hidden until
        ' lines exist; clicking it switches to the charges tab.
        _chargeSummaryLabel = New LabelControl() With {
            .Name = "LblChargeSummary", .Dock = DockStyle.Bottom, .Height = 18,
            .Visible = False, .TabStop = False}
        _chargeSummaryLabel.Font = New System.Drawing.Font("Segoe UI", 9, System.Drawing.FontStyle.Bold)
        _chargeSummaryLabel.Appearance.Options.UseFont = True
        AddHandler _chargeSummaryLabel.Click, Sub() SelectChargeTab()
        _pageEsal.Controls.Add(_chargeSummaryLabel)

        _chargeGrid = New SilaCurrencyChargeGridUi() With {.Name = "ChargeGrid", .Dock = DockStyle.Fill, .TabIndex = 0}
        _chargeGrid.ConnectionString = OBJ.SQLconn.ConnectionString
        _pageCharges.Controls.Add(_chargeGrid)

        ' Any change to either account ID or currency ID re-syncs the per-currency pay accounts
        ' and the default pay account in the grid.
        AddHandler _chargeGrid.LinesChanged, AddressOf ChargesGridLinesChanged
        AddHandler TreeID_ma.TextChanged, AddressOf ChargesDefaultPayChanged
        AddHandler TreeID_da.TextChanged, AddressOf ChargesDefaultPayChanged
        AddHandler CurrID_ma.TextChanged, AddressOf ChargesDefaultPayChanged
        AddHandler CurrID_da.TextChanged, AddressOf ChargesDefaultPayChanged

        ' Starts the grid with an empty set of lines, as for a new receipt.
        ChargesBindNew()
    End Sub

    Private Function ChargesDefaultPayTreeID() As Long
        ' Charges are paid by default from the _ma account when FormType_Number is 20, and from
        ' the _da account otherwise.
        Return OBJ.ToDec(If(FormType_Number = 20, TreeID_ma.Text, TreeID_da.Text))
    End Function

    Private Function ChargesDefaultPayTreeName() As String
        Return If(FormType_Number = 20, TreeName_ma.Text, TreeName_da.Text).Trim()
    End Function

    Private Sub ChargesDefaultPayChanged(sender As Object, e As EventArgs)
        ' Skips events that arrive before the grid exists or while the form is being disposed. The
        ' per-currency accounts are synced before the default pay is updated.
        If _chargeGrid Is Nothing OrElse IsDisposed OrElse Disposing Then Exit Sub
        ChargesSyncCurrencyPay()
        _chargeGrid.UpdateDefaultPay(ChargesDefaultPayTreeID(), ChargesDefaultPayTreeName())
    End Sub

    ' ربط كل عملة من عملتي الإذن بحساب الدفع الخاص بها في شبكة العمولات.
    Private Sub ChargesSyncCurrencyPay()
        If _chargeGrid Is Nothing Then Exit Sub
        ' Clearing first drops mappings left from the previous currencies. The default-pay side's
        ' currency is always set second.
        _chargeGrid.ClearCurrencyPay()
        If FormType_Number = 20 Then
            _chargeGrid.SetCurrencyPay(OBJ.ToDec(CurrID_da.Text), OBJ.ToDec(TreeID_da.Text), TreeName_da.Text)
            _chargeGrid.SetCurrencyPay(OBJ.ToDec(CurrID_ma.Text), OBJ.ToDec(TreeID_ma.Text), TreeName_ma.Text)
        Else
            _chargeGrid.SetCurrencyPay(OBJ.ToDec(CurrID_ma.Text), OBJ.ToDec(TreeID_ma.Text), TreeName_ma.Text)
            _chargeGrid.SetCurrencyPay(OBJ.ToDec(CurrID_da.Text), OBJ.ToDec(TreeID_da.Text), TreeName_da.Text)
        End If
    End Sub

    Private Sub ChargesGridLinesChanged(sender As Object, e As EventArgs)
        ' Binding lines during a load must not mark the document as edited.
        If SaveStatus.IsLoading Then Exit Sub
        SaveStatus.ReportEdited()
        ChargesRefreshUi()
    End Sub

    Private Sub ChargesBindNew()
        ' The counters are reset before the grid check, so they are cleared even when the tabs
        ' were never built.
        _chargeLoadedCount = 0
        _chargeLoadedCurrencyIds = New List(Of Long)
        If _chargeGrid Is Nothing Then Exit Sub
        _chargeGrid.ConnectionString = OBJ.SQLconn.ConnectionString
        _chargeGrid.BaseCurrencyId = OBJ.ToDec(SysCurrID)
        ChargesSyncCurrencyPay()
        _chargeGrid.LoadedCurrencyName = CurrName_ma.Text.Split("-")(0).Trim()
        _chargeGrid.BindLines(New List(Of SilaCurrencyEsalChargeLine),
                              FormType_Number = 19, ChargesDefaultPayTreeID(),
                              ChargesDefaultPayTreeName(), OBJ.ToDec(DocumentType_Sheet))
        ChargesApplyState()
        ChargesRefreshUi()
    End Sub

    Private Sub ChargesBindLoaded()
        If _chargeGrid Is Nothing Then Exit Sub
        Dim lines As List(Of SilaCurrencyEsalChargeLine)
        Try
            ' Loads the stored lines for this receipt ID and sheet type.
            lines = SilaCurrencyEsalChargeService.Load(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(EsalID.Text)), CLng(OBJ.ToDec(DocumentType_Sheet)))
        Catch
            ' A failed read keeps neither the previous receipt's lines nor room for new ones, so
            ' a save cannot replace the stored lines.
            ChargesBindNew()
            ' Read-only is set after ChargesBindNew because its ChargesApplyState call would
            ' otherwise set read-only from the lifecycle.
            _chargeGrid.ReadOnlyMode = True
            Throw
        End Try
        ' Records the loaded line count and their foreign currencies for later cost recalculation.
        _chargeLoadedCount = lines.Count
        _chargeLoadedCurrencyIds = SilaCurrencyEsalChargeService.ForeignCurrencyIds(lines, OBJ.ToDec(SysCurrID))
        _chargeGrid.ConnectionString = OBJ.SQLconn.ConnectionString
        _chargeGrid.BaseCurrencyId = OBJ.ToDec(SysCurrID)
        ChargesSyncCurrencyPay()
        _chargeGrid.LoadedCurrencyName = CurrName_ma.Text.Split("-")(0).Trim()
        _chargeGrid.BindLines(lines, FormType_Number = 19, ChargesDefaultPayTreeID(),
                              ChargesDefaultPayTreeName(), OBJ.ToDec(DocumentType_Sheet))
        ChargesApplyState()
        ChargesRefreshUi()
    End Sub

    Private Sub ChargesApplyState()
        If _chargeGrid Is Nothing Then Exit Sub
        ' تحرير العمولات/المصاريف متاح ما دام تحرير المستند مسموحاً
        _chargeGrid.ReadOnlyMode = Not SilaReceiptLifecycle.CanEdit(
            OBJ.ToDec(EsalID.Text), OBJ.ToDec(DocumentWait.Text), DonDocumentLable.Visible, FormType_Number)
    End Sub

    Private Sub ChargesRefreshUi()
        If _chargeGrid Is Nothing OrElse _pageCharges Is Nothing OrElse _chargeSummaryLabel Is Nothing Then Exit Sub
        ' Committed lines drive the tab title, e.g. 3 lines give "(3)". With no lines the plain
        ' title is shown and the summary is hidden. Otherwise the summary shows out and in totals
        ' to three decimals.
        Dim lines = _chargeGrid.CommitLines()
        Dim hasLines = lines.Count > 0
        _pageCharges.Text = If(hasLines, "العمولات والمصاريف (" & lines.Count.ToString() & ")", "العمولات والمصاريف")
        _chargeSummaryLabel.Visible = hasLines
        If Not hasLines Then Exit Sub
        Dim summary = "العمولات والمصاريف: خارج " & _chargeGrid.OutTotal.ToString("n3") & " | داخل " & _chargeGrid.InTotal.ToString("n3")
        ' تكلفة الوحدة المستلمة بعد إضافة تعديل البنود المحمَّلة
        If FormType_Number = 19 AndAlso _chargeGrid.LoadedAdjustment() <> 0 _
                AndAlso OBJ.ToDec(CurrEsalAlQema_ma.Text) <> 0 Then
            ' Computed only for FormType_Number 19 with a nonzero adjustment and a nonzero
            ' currency amount, which also avoids dividing by zero. For example, (1000 + 25) / 200
            ' = 5.1250 after rounding to four places.
            Dim unitCost As Decimal = Math.Round((OBJ.ToDec(EsalAlQema_ma.Text) + _chargeGrid.LoadedAdjustment()) / OBJ.ToDec(CurrEsalAlQema_ma.Text), 4)
            summary &= " | تكلفة الوحدة بعد التحميل " & OBJ.ToDec(unitCost, "n4")
        End If
        _chargeSummaryLabel.Text = summary
    End Sub

    ' بنود العمولات للحفظ؛ Nothing إن لم توجد بنود
    Private Function ChargesLinesForSave() As List(Of SilaCurrencyEsalChargeLine)
        ' Returns Nothing when the grid is missing, reports no lines, or commits an empty list, so
        ' callers have a single value meaning no charges.
        If _chargeGrid Is Nothing OrElse Not _chargeGrid.HasLines Then Return Nothing
        Dim lines = _chargeGrid.CommitLines()
        Return If(lines.Count > 0, lines, Nothing)
    End Function

End Class
