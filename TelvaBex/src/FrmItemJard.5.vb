' Saves, reloads and resets a single-item inventory count adjustment on this form. BtnSave_Click
' runs its checks in order (permission, branch-seeded document, store, cost center, item and unit,
' shift), then builds a SilaItemJardPostRequest and hands it to SilaItemJardPostingService.Post,
' writing the returned ids back before resetting the form. The book quantity in StoreMelsavel is
' the baseline the count is compared with; RefreshCountDateBalance recalculates it at the count
' date whenever the date changes or an existing count is loaded. BtnNew_Click clears the form
' after each save, so the next save starts a new count.
Imports DevExpress.XtraEditors

Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        ' The edit action is chosen from whether the document is new (FatoraID is 0) and from the
        ' DocumentWait value, so new and existing counts can be checked against different rights
        ' on the same resource.
        If Not SilaPermissionEvaluator.CanExecuteResource("inventory.count", VelratoDocumentStateAction.EditActionFor(OBJ.ToDec(FatoraID.Text) = 0, OBJ.ToDec(DocumentWait.Text)), True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حفظ التسويات الجردية.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' On a branch database the save stops whenever RefuseSeededDocument returns True for this
        ' count's id and sheet type.
        If SilaBranchMode.IsBranchDatabase AndAlso
            SilaBranchMode.RefuseSeededDocument(Me,
                SilaBranchHeader.Invoice,
                OBJ.ToDec(FatoraID.Text),
                CLng(DocumentType_Sheet)) Then Exit Sub

        ' Opening the store picker before exiting leaves the user ready to choose; nothing is
        ' posted without a store.
        If OBJ.ToDec(StoreID.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            StoreName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        ' This only applies when the program setting EnterTreeCost is 1. Users without access to
        ' the cost-center form, or whose ChangeTreeCost is 0, must pick one. Everyone else is only
        ' asked and may answer No to save without a cost center.
        If ProgDr("EnterTreeCost") = 1 And OBJ.ToDec(TreeCostID.Text) = 0 Then
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                XtraMessageBox.Show("الرجـاء إختـيار مركز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TreeCostName_ButtonClick(Nothing, Nothing)
                Exit Sub
            Else
                If XtraMessageBox.Show("هل تريد إدخال مركز التكلفة أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    TreeCostName_ButtonClick(Nothing, Nothing) : Exit Sub
                End If
            End If
        End If

        If OBJ.ToDec(ItemID.Text) = 0 Or OBJ.ToDec(UnitID.Text) = 0 Then
            XtraMessageBox.Show("خطـأ في إدخال الصنــف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The shift must resolve first, because its id goes into the request; a False result
        ' cancels the save silently here.
        If Not PrepareItemJardShift() Then Exit Sub

        Try
            Dim selectedSlahiaDate As Date? = Nothing
            ' A blank expiry box means no expiry date. Text that is not a date throws into the
            ' Catch below, which shows the message through the error-details form.
            If SlahiaDate.Text.Trim <> "" Then
                If Not IsDate(SlahiaDate.Text) Then Throw New Exception("تاريخ الصلاحية المحدد غير صحيح.")
                selectedSlahiaDate = CDate(SlahiaDate.Text).Date
            End If

            Dim countDate As Date = CurrentCountDate()

            ' The warning appears only for back-dated counts that have later movements; the
            ' current document's own id is passed in. Declining exits before anything is posted. A
            ' count dated today or later skips the lookup entirely.
            If countDate < Now.Date AndAlso SilaItemJardPostingService.HasMovementAfterDate(OBJ.ToDec(ItemID.Text),
                                                                                            OBJ.ToDec(StoreID.Text),
                                                                                            selectedSlahiaDate,
                                                                                            countDate,
                                                                                            OBJ.ToDec(FatoraID.Text),
                                                                                            CLng(DocumentType_Sheet)) Then _
                If XtraMessageBox.Show("بعد تاريخ هذا الجرد حركات على الأصناف؛ سيُحسب الفرق عند تاريخ الجرد وتبقى الحركات اللاحقة كما هي. متابعة؟", "جرد بتاريخ سابق", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Exit Sub

            ' PhysicalQuantity is in the unit selected on the form, and UnitFactor comes from
            ' UnitKmia. ExpectedBookQuantity is whatever StoreMelsavel shows. A classification is
            ' sent only for a new count when labels are enabled; an existing count sends Nothing.
            Dim request As New SilaItemJardPostRequest() With {
                .ExistingFatoraID = OBJ.ToDec(FatoraID.Text),
                .SheetID = CLng(DocumentType_Sheet),
                .SheetName = SelectedSheetName,
                .TblNoName = TblFatoraNo,
                .StoreID = OBJ.ToDec(StoreID.Text),
                .TreeCostID = OBJ.ToDec(TreeCostID.Text),
                .ShiftID = OBJ.ToDec(ShiftID.Text),
                .ItemID = OBJ.ToDec(ItemID.Text),
                .ItemName = ItemName.Text.Trim,
                .UnitID = OBJ.ToDec(UnitID.Text),
                .UnitFactor = OBJ.ToDec(UnitKmia.Text),
                .PhysicalQuantity = OBJ.ToDec(FatoraKmia.Text),
                .ExpectedBookQuantity = OBJ.ToDec(StoreMelsavel.Text),
                .BaseItemCost = OBJ.ToDec(ItemCost.Text),
                .SlahiaDate = selectedSlahiaDate,
                .GarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text),
                .GarmetraAmalHarakaType = OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex),
                .CountDate = countDate,
                .DocumentClassification = If(SilaDocumentClassification.LabelEnabled() AndAlso OBJ.ToDec(FatoraID.Text) = 0, CType(ClassificationEditor.Level, SilaDocumentClassificationLevel?), Nothing)
            }

            ' If Post throws, ReportSaved is never reached and control goes straight to the Catch,
            ' so the status never shows a save that did not happen.
            Dim saveState As SilaSaveStatusOperation = SaveStatus.BeginOperation()
            Dim postResult As SilaItemJardPostResult = SilaItemJardPostingService.Post(request)
            ' The returned ids are shown only briefly, because BtnNew_Click clears them a few
            ' lines later.
            FatoraID.Text = postResult.FatoraID.ToString
            QaidID.Text = postResult.QaidID.ToString
            SaveStatus.ReportSaved(saveState, "تم الحفظ")

            ' The history text combines request values with the FatoraID returned by Post, so a
            ' new count is logged under its newly assigned id.
            Dim StrHistory As String = "إدخال جرد الصنف [ " & request.ItemID & " - " & request.ItemName & " ] بكمية فعلية [ " &
                request.PhysicalQuantity.ToString("0.000") & " ] وحركة [ " & postResult.FatoraID & " ] عند الساعة: " & Now
            SetUserHistory(postResult.FatoraID, request.ShiftID, "إدخال جرد صنف", StrHistory)

            ' By this point the count has already been posted. The warning is informational and
            ' does not undo the save.
            If postResult.WarningMessage <> "" Then XtraMessageBox.Show(postResult.WarningMessage, "تسويات جردية", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            BtnNew_Click(Nothing, Nothing)
            ' A form shown without a minimize box closes after a successful save; otherwise it
            ' stays open and empty for the next count.
            If Not Me.MinimizeBox Then Me.Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJard.BtnSave_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub

    ''' <summary>
    ''' For an existing count, the shift stored on its TblFatora row is reused. Any error in that
    ''' lookup is swallowed and falls through to the shift service. The function returns False only
    ''' when PrepareOperationalShift does.
    ''' </summary>
    Private Function PrepareItemJardShift() As Boolean
        Try
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                Dim existingShiftID = OBJ.ToDec(OBJ.GetValue("SELECT ShiftID FROM TblFatora WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet, "ShiftID"))
                If existingShiftID <> 0 Then
                    ShiftID.Text = OBJ.ToDec(existingShiftID).ToString
                    Return True
                End If
            End If
        Catch
        End Try

        If Not SilaShiftService.PrepareOperationalShift(Me, ShiftID, "تسوية جردية") Then Return False
        ' Normalises an empty or non-numeric shift to "0" so the request reads a numeric value.
        If OBJ.ToDec(ShiftID.Text) = 0 Then ShiftID.Text = 0
        Return True
    End Function

    ''' <summary>
    ''' The time part is dropped. If the editor is empty, DBNull or holds no valid date, today is
    ''' used instead.
    ''' </summary>
    Private Function CurrentCountDate() As Date

        If DocumentDate.EditValue IsNot Nothing AndAlso Not Convert.IsDBNull(DocumentDate.EditValue) AndAlso IsDate(DocumentDate.EditValue) Then
            Return CDate(DocumentDate.EditValue).Date
        End If

        Return Now.Date

    End Function

    ''' <summary>
    ''' Recomputes the book balance at the count date. It does nothing until both item and store are
    ''' set, or while an item that tracks expiry has no expiry date entered yet.
    ''' </summary>
    Private Sub RefreshCountDateBalance()

        If OBJ.ToDec(ItemID.Text) = 0 OrElse OBJ.ToDec(StoreID.Text) = 0 Then Exit Sub
        If CurrentItemHasSlahia AndAlso SlahiaDate.Text.Trim = "" Then Exit Sub

        Dim editingExistingCount As Boolean = (OBJ.ToDec(FatoraID.Text) <> 0)
        Dim countDate As Date = CurrentCountDate()

        ' A new count dated today or later keeps the StoreMelsavel value already on the form. For
        ' example, a new count dated yesterday reads yesterday's balance, while one dated today
        ' exits here. Existing counts are recomputed for any date.
        If Not editingExistingCount AndAlso countDate >= Now.Date Then Exit Sub

        Dim selectedSlahiaDate As Date? = Nothing
        ' Items that do not track expiry pass Nothing, so the balance is read without an expiry
        ' filter.
        If CurrentItemHasSlahia AndAlso IsDate(SlahiaDate.Text) Then selectedSlahiaDate = CDate(SlahiaDate.Text).Date

        ' The count's own id is passed when editing; a new count passes 0.
        Dim countDateBalance As Decimal = SilaItemJardPostingService.ReadBookBalanceAtDate(OBJ.ToDec(ItemID.Text),
                                                                                           OBJ.ToDec(StoreID.Text),
                                                                                           selectedSlahiaDate,
                                                                                           countDate,
                                                                                           If(editingExistingCount, OBJ.ToDec(FatoraID.Text), 0),
                                                                                           CLng(DocumentType_Sheet))
        StoreMelsavel.Text = countDateBalance.ToString("0.000")

    End Sub

    ''' <summary>
    ''' Reads the first header-and-movement row of the count. Rows marked deleted (Del = 1) are
    ''' ignored, so an unknown or deleted id leaves the form unchanged.
    ''' </summary>
    Private Sub LoadExistingCount(selectedJardFatoraId As Long)

        Dim countInfoDt As DataTable = OBJ.GetDataTable("SELECT TOP(1) a.FatoraID,ISNULL(a.QaidID,0) QaidID,a.DocumentDate,ISNULL(a.StoreID,0) StoreID, ISNULL(a.TreeCostID,0) TreeCostID,ISNULL(a.ShiftID,0) ShiftID,ISNULL(a.GarmetraAmalID,0) GarmetraAmalID, b.ItemID,b.UnitID,ISNULL(b.UnitKmia,0) UnitKmia,ISNULL(b.KmiaJard,0) KmiaJard,b.SlahiaDate FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) WHERE a.FatoraID=" & selectedJardFatoraId & " AND a.DocumentType=" & DocumentType_Sheet & " AND ISNULL(a.Del,0)<>1")
        If IsNothing(countInfoDt) OrElse countInfoDt.Rows.Count = 0 Then Exit Sub
        Dim countDr As DataRow = countInfoDt.Rows(0)

        StoreID.Text = OBJ.ToDec(countDr("StoreID"))
        StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & OBJ.ToDec(countDr("StoreID")), "StoreName")

        ItemID.Text = OBJ.ToDec(countDr("ItemID"))
        ItemID_KeyDown(Nothing, Nothing)

        ' If ItemID is 0 after ItemID_KeyDown runs, loading stops before FatoraID is assigned, so
        ' a later save would create a new count.
        If OBJ.ToDec(ItemID.Text) = 0 Then Exit Sub

        FatoraID.Text = OBJ.ToDec(countDr("FatoraID"))
        ClassificationEditor.Level = SilaItemJardPostingService.ReadClassification(selectedJardFatoraId, OBJ.ToDec(DocumentType_Sheet))
        QaidID.Text = OBJ.ToDec(countDr("QaidID"))
        DocumentDate.EditValue = CDate(countDr("DocumentDate")).Date

        TreeCostID.Text = OBJ.ToDec(countDr("TreeCostID"))
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(countDr("TreeCostID")), "TreeCostName")

        ShiftID.Text = OBJ.ToDec(countDr("ShiftID"))

        Dim loadedGarmetraAmalID = OBJ.ToDec(countDr("GarmetraAmalID"))
        If loadedGarmetraAmalID <> 0 Then
            GarmetraAmalID.Text = CStr(loadedGarmetraAmalID)
            GarmetraAmalName.Text = loadedGarmetraAmalID & " - " & OBJ.GetValue("SELECT GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=" & loadedGarmetraAmalID, "GarmetraAmalName")
        End If

        ' The expiry group is shown only when the stored row has an expiry date.
        If Not IsDBNull(countDr("SlahiaDate")) AndAlso IsDate(countDr("SlahiaDate")) Then
            CurrentItemHasSlahia = True
            GroupSlahiaDate.Visible = True
            SlahiaDate.Text = CDate(countDr("SlahiaDate")).Date
        End If

        ' The stored counted quantity is divided by the stored unit factor to get the quantity in
        ' the form's unit. For example, KmiaJard 24 with UnitKmia 12 gives 2.000. A factor of zero
        ' or less leaves 0.
        Dim loadedUnitKmia As Decimal = OBJ.ToDec(countDr("UnitKmia"))
        Dim loadedUnitQty As Decimal = 0
        If loadedUnitKmia > 0 Then loadedUnitQty = VelratoInventoryCountCalculator.RoundQuantity(OBJ.ToDec(countDr("KmiaJard")) / loadedUnitKmia)
        FatoraKmia.Text = loadedUnitQty.ToString("0.000")

        ' Runs only after date, store, item and expiry are all set, because the balance depends on
        ' each of them. FatoraKmia_Leave then reprocesses the loaded quantity against that
        ' balance.
        RefreshCountDateBalance()
        FatoraKmia_Leave(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Changing the count date can change the book balance, so it is recalculated straight away.
    ''' </summary>
    Private Sub DocumentDate_EditValueChanged(sender As Object, e As EventArgs) Handles DocumentDate.EditValueChanged
        RefreshCountDateBalance()
    End Sub

    Private Sub DocumentDate_Leave(sender As Object, e As EventArgs) Handles DocumentDate.Leave
        SilaDocumentDateGuard.WarnIfFarFuture(Me, DocumentDate)
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' The whole reset runs inside the loading scope from BeginLoading. ReportNew is called
        ' only after that scope is disposed.
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            ' The ids of the count saved last don't carry over: the next save is a new count.
            FatoraID.Text = "" : QaidID.Text = ""
            ClassificationEditor.Level = SilaDocumentClassificationLevel.Normal
            DocumentType.Text = DocumentType_Sheet
            ShiftID.Text = 0
            DocumentDate.EditValue = Now.Date
            DocumentWait.Text = 0
            DocumentWait.Text = 0
            SlahiaDate.Text = ""
            ' The ChFatoraBarcode setting decides whether focus goes to the barcode box or to the
            ' item search.
            If ProgDr("ChFatoraBarcode") = 1 Then TxtItemBarcode.Select() Else SearchedItemID.Select()

            ' A store set by the sheet is filled in and locked, so each count made with this sheet
            ' uses that store.
            If Sheet_FatoraStoreID <> 0 Then
                StoreID.Text = Sheet_FatoraStoreID
                StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & Sheet_FatoraStoreID, "StoreName")
                StoreName.Enabled = False
            End If

            ' The sheet's cost center takes precedence. Otherwise the logged-in user's default
            ' cost center is used, if one is set.
            If Sheet_FatoraTreeCostID <> 0 Then
                TreeCostID.Text = Sheet_FatoraTreeCostID
                TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & Sheet_FatoraTreeCostID, "TreeCostName")
            ElseIf Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID")
                TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & UserDr("TreeCostID"), "TreeCostName")
            End If
            ' Uses the same rule as the save check: users without cost-center form access, or with
            ' ChangeTreeCost 0, cannot change the cost center.
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then TreeCostName.Enabled = False Else TreeCostName.Enabled = True

            FillGrid(0)
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' Builds the print header from the title, the grid note as footer, the current user and the
    ''' current time, then adds GridView1's filter to the frame.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "تسويات جردية",
            .FooterNote = FatoraGridNote.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        frame.AddGridFilter(GridView1)
        Return frame
    End Function

End Class
