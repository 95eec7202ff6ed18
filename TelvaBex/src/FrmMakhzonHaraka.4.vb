' Sets up a grid of document lines per item and store, and runs searches over it. On load it
' checks form access, makes every column wrap its text, and gives the two date columns their own
' masked editors. It then fills in the user's default store and switches columns on or off from
' program flags and user permissions. Column order and default visibility are handed to a column
' plan, created on first use, which receives four of this class's methods as callbacks. The load
' handler sets IsSlahiaForm and the column flags before ApplyMovementColumnOrder, so those
' callbacks read settled values. If an item or an order scope was preselected, the load handler
' searches at once.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Partial Public Class FrmMakhzonHaraka
    Inherits XtraForm

    Private Sub FrmItemJard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' If the access check fails, the form closes and Exit Sub stops the rest of the setup, so
        ' none of the grid configuration below runs.
        If Not GlobalVariables.FormAccess(Me.Tag, False) = True Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        GridView1.OptionsView.RowAutoHeight = True

        ' Every column gets a wrapping memo editor first. The date columns are given their own
        ' editors further down, so that step must stay after this loop or the memo editor would
        ' replace the date masks.
        For Each col As GridColumn In GridView1.Columns
            Dim readOnlyColumn As GridColumn = GridView1.Columns.ColumnByName(col.Name)
            readOnlyColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
            readOnlyColumn.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap
            Dim riMemoEdit As New RepositoryItemMemoEdit()
            readOnlyColumn.ColumnEdit = riMemoEdit
        Next col

        ' One editor for date plus time, with a classic calendar and an hours/minutes picker.
        ' UseMaskAsDisplayFormat makes the cell show the same yyyy-MM-dd HH:mm pattern used for
        ' typing.
        Dim DateTimeMask As New RepositoryItemDateEdit()
        DateTimeMask.Mask.EditMask = "yyyy-MM-dd HH:mm" ' Date + Time
        DateTimeMask.Mask.UseMaskAsDisplayFormat = True
        DateTimeMask.CalendarTimeEditing = DefaultBoolean.True
        DateTimeMask.CalendarView = CalendarView.Classic
        DateTimeMask.VistaDisplayMode = DefaultBoolean.False
        DateTimeMask.CalendarTimeProperties.Mask.EditMask = "HH:mm" ' hours/minutes selector
        DateTimeMask.CalendarTimeProperties.EditMask = "HH:mm"

        ' The editor is registered with the grid's repository before it is bound to the column,
        ' and the column's display format repeats the mask pattern.
        GridControl1.RepositoryItems.Add(DateTimeMask)
        GridView1.Columns(colDocumentDateTime.FieldName).ColumnEdit = DateTimeMask
        GridView1.Columns(colDocumentDateTime.FieldName).DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        GridView1.Columns(colDocumentDateTime.FieldName).DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"

        ' A date-only editor for colSlahiaDate. It is set up the same way as the date-time editor
        ' but without a time picker.
        Dim dateMask = New RepositoryItemDateEdit()
        dateMask.Mask.EditMask = "yyyy-MM-dd"
        dateMask.Mask.UseMaskAsDisplayFormat = True

        GridControl1.RepositoryItems.Add(dateMask)

        Dim slahiaColumn As GridColumn = GridView1.Columns.ColumnByName(colSlahiaDate.Name)
        slahiaColumn.ColumnEdit = dateMask
        slahiaColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        slahiaColumn.DisplayFormat.FormatString = "yyyy-MM-dd"

        ' Forces the grid to finish building its view now, so the visibility and show/hide changes
        ' below act on fully created columns.
        GridControl1.ForceInitialize()

        ' Takes the default store only when the user row gives a nonzero StoreID. The ID is
        ' converted with CLng before it is put into the lookup query text.
        If Not IsNothing(UserDr) AndAlso UserDr("StoreID") <> 0 Then
            StoreID.Text = UserDr("StoreID")
            StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & CLng(UserDr("StoreID")), "StoreName")
        End If

        ' Only ChangeStore = 0 locks the store picker. A missing UserDr falls through to the Else
        ' branch and leaves the picker enabled.
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeStore") = 0 Then
            StoreName.Enabled = False
        Else
            StoreName.Enabled = True
        End If
        SilaReportDimensions.ApplyWorkOrderLayoutFilter(GarmetraAmalID, GarmetraAmalName, ReportLayoutGarmetraAmalName)
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)


        ' Runs the New button handler with both arguments set to Nothing, so that handler must not
        ' depend on sender or e.
        BtnNew_Click(Nothing, Nothing)

        ' The item group and classification pickers share one filter controller, built on the
        ' form's connection string. It is refreshed before the pickers are made visible.
        _itemFilterController = New SilaItemFilterDimensionFilterController(
            ItemGroup, ItemAltasnef, OBJ.SQLconn.ConnectionString, True)
        _itemFilterController.Refresh()
        ItemGroup.Visible = True
        ItemAltasnef.Visible = True

        ' With SystemEdit_Car = 1 the car columns can be shown from the column chooser. Otherwise
        ' only colCarIDNo is hidden, and the other car columns keep their designer state.
        If ProgDr("SystemEdit_Car") = 1 Then
            GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarCountry.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMeter.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarYearMade.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarStoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarHajezInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarSaleInfo.Name).OptionsColumn.AllowShowHide = True
        Else
            GridView1.Columns.ColumnByName(colCarIDNo.Name).Visible = False
        End If

        ' Unlike the car block, the Else branch here hides all five related columns.
        If ProgDr("SystemEdit_Gartefen") = 1 Then
            GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = True
        Else
            GridView1.Columns.ColumnByName(colItemCarName.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCarModel.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemGlassType.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemGlassColor.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemAlmaqas.Name).Visible = False
        End If


        ' This block has no Else branch. When the flag is not 1, these columns keep whatever
        ' visibility the designer gave them.
        If ProgDr("SystemEdit_PelteZa") = 1 Then
            GridView1.Columns.ColumnByName(colTreeName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTadlee.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSenf.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAltol.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlard.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlertefa.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSharehaAltol.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSharehaAlard.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemForma.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAdadInForma.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemMasaha.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajNote.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemClolorCount.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKlasheh.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor4.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor5.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTaglef.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTransfer.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colTotalMasaha.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMetrSar.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colTotalItemKham1Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colTotalItemKham2Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colTotalItemKham3Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colTotalItemKhamWazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaSarf.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaInStore.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaMotabaqya.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaIsPay.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaNotIsPay.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaEstelamTaht.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaEstelam.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colKmiaEstelamQema.Name).OptionsColumn.AllowShowHide = True
        End If


        ' The result is kept in IsSlahiaForm because EnforceMovementColumnRules and
        ' MovementDefaultsForOldLayout read it later. It must be set before
        ' ApplyMovementColumnOrder runs.
        IsSlahiaForm = GlobalVariables.FormAccess("تواريخ الصلاحية", False)
        If IsSlahiaForm = True Then
            GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible = True
        Else
            GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible = False
        End If

        ' ShowSarPay = 0 hides the four price and cost columns and removes them from the column
        ' chooser. Any other value, or a missing UserDr, shows Sar and Sum and leaves the two cost
        ' columns hidden but available to the user.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            GridView1.Columns.ColumnByName(colSar.Name).Visible = False
            GridView1.Columns.ColumnByName(colSar.Name).OptionsColumn.AllowShowHide = False

            GridView1.Columns.ColumnByName(colSum.Name).Visible = False
            GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = False

            GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = False

            GridView1.Columns.ColumnByName(colItemCostSum.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCostSum.Name).OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colSar.Name).Visible = True
            GridView1.Columns.ColumnByName(colSar.Name).OptionsColumn.AllowShowHide = True

            GridView1.Columns.ColumnByName(colSum.Name).Visible = True
            GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = True

            GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = True

            GridView1.Columns.ColumnByName(colItemCostSum.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCostSum.Name).OptionsColumn.AllowShowHide = True
        End If

        ' The same SelectionActive test also picks MovementLayoutVersion, so it decides both this
        ' column's visibility and the layout key given to the plan.
        Dim manufacturingSelectionActive = VelratoManufacturingDemandGridSupport.SelectionActive()
        colSilaMfgStatus.OptionsColumn.AllowShowHide = manufacturingSelectionActive
        colSilaMfgStatus.Visible = manufacturingSelectionActive
        ' This first call creates and attaches the column plan. Every flag it reads has already
        ' been set above.
        ApplyMovementColumnOrder()

        ' A preselected item, and optionally a tree entry, fills the filter fields before a
        ' search. The values are then cleared so a later load does not repeat the same search.
        If SelectedItemID <> 0 Then
            ItemID.Text = SelectedItemID
            ItemName.Text = SelectedItemName
            If SelectedTreeID <> 0 Then
                TreeID.Text = SelectedTreeID
                TreeName.Text = SelectedTreeName
            End If
            BtnSearch_Click(Nothing, Nothing)
            SelectedItemID = 0
            SelectedItemName = ""
            SelectedTreeID = 0
            SelectedTreeName = ""
        End If
        ' Both order IDs must be positive. Before searching, the code records whether
        ' TblDocumentLink exists as a user table (OBJECT_ID with 'U') and whether both TblFatora
        ' columns exist (COL_LENGTH is NULL when a column is missing); each check gives 1 or 0.
        If SelectedOrderSheetID > 0 AndAlso SelectedOrderFatoraID > 0 Then
            _orderLinksReady = OBJ.ToDec(OBJ.GetValue(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblDocumentLink',N'U') IS NULL THEN 0 ELSE 1 END AS Ok", "Ok"), Nothing) = 1
            _orderLegacyReady = OBJ.ToDec(OBJ.GetValue(
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'FatoraGarmetraDocumentType') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'FatoraGarmetraPayShraID') IS NULL THEN 0 ELSE 1 END AS Ok",
                "Ok"), Nothing) = 1
            Me.Text = "حركة المخزون للأمر رقم " & OrderScopeCaption()
            ' The from and to dates are set to Nothing before the order-scoped search runs.
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            BtnSearch_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Returns the trimmed caption when one is given; otherwise it returns the order ID in
    ''' invariant digits. For example, "  A-12 " gives "A-12", and a blank caption with ID 57 gives
    ''' "57".
    ''' </summary>
    Private Function OrderScopeCaption() As String
        If Not String.IsNullOrWhiteSpace(SelectedOrderCaption) Then Return SelectedOrderCaption.Trim()

        Return SelectedOrderFatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub FrmFatora_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    ''' <summary>
    ''' Picks one of two fixed layout keys, depending on whether manufacturing selection is active.
    ''' </summary>
    Private ReadOnly Property MovementLayoutVersion() As String
        Get
            Return If(VelratoManufacturingDemandGridSupport.SelectionActive(), "S-C1552", "S-C1483")
        End Get
    End Property

    ''' <summary>
    ''' The plan is created once and cached in _columnPlan. MovementLayoutVersion is evaluated only
    ''' at that moment, so a later change in SelectionActive does not change the key the plan
    ''' already holds.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me,
                GridView1,
                MovementLayoutVersion,
                AddressOf MovementColumnOrder,
                AddressOf MovementDefaultsForOldLayout,
                AddressOf EnforceMovementColumnRules,
                AddressOf MovementPrintWeight)
        End If
        Return _columnPlan
    End Function

    Private Sub ApplyMovementColumnOrder()
        ColumnPlan().ApplyOrder()
    End Sub

    ''' <summary>
    ''' Passes the restored view to the plan so it can reapply its defaults and rules.
    ''' </summary>
    Private Sub MovementLayoutRestored(view As Object)
        ColumnPlan().HandleLayoutRestored(view)
    End Sub

    ''' <summary>
    ''' Lets the plan adjust the print link before output.
    ''' </summary>
    Private Sub PreparePrintLink(link As DevExpress.XtraPrinting.PrintableComponentLink)
        ColumnPlan().PreparePrint(link)
    End Sub

    ' Canonical full-report order. This is a pure order/default-visibility
    ' plan; disabled dimensions and other permission fields are hidden
    ' elsewhere instead of being deleted from the layout.
    Private Function MovementColumnOrder() As GridColumn()
        ' colCarIDNo, colSlahiaDate and the price columns stay in this list whatever the flags
        ' are. EnforceMovementColumnRules is what hides them.
        Return New GridColumn() {
        colDocumentDateTime, colDocumentTypeName, colDocumentNo,
        colSilaMfgStatus,
        colTreeName, colStoreName,
        colItemID, colItemName, colCarIDNo, colUnitName,
        colSlahiaDate,
        colKmiaShra, colKmiaPay, colMelsavel,
        colSar, colSum, colItemCost, colItemCostSum, colFatoraNote}
    End Function

    ' Mandatory visibility invariants.
    Private Sub EnforceMovementColumnRules()
        ' These rules only ever set Visible to False, so they can narrow a layout but never reveal
        ' a column. The checks mirror the load handler: ShowSarPay = 0, no access to Slahia dates,
        ' and a SystemEdit_Car flag that is not 1.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            For Each c In {colSar, colSum, colItemCost, colItemCostSum}
                c.Visible = False
            Next
        End If
        If Not IsSlahiaForm Then colSlahiaDate.Visible = False
        ' A missing ProgDr counts as the car flag being off, so colCarIDNo is hidden.
        If ProgDr Is Nothing OrElse ProgDr("SystemEdit_Car") <> 1 Then colCarIDNo.Visible = False
        ' Column always exists; hide it when no MFG demand rules are active.
        If Not VelratoManufacturingDemandGridSupport.SelectionActive() Then colSilaMfgStatus.Visible = False
    End Sub

    ' Reproduces the legacy default visibility for older layouts.
    Private Sub MovementDefaultsForOldLayout()
        ' The eight columns listed here are always hidden by this method.
        Dim legacyHidden = New GridColumn() {colCorrectionNominalDate,
            colCorrectionEffectiveDate, colFatoraID, colItemCode,
            colItemCategory, colItemGroup, colItemAltasnef, colFatoraDetailsNote}
        For Each c In legacyHidden : c.Visible = False : Next

        ' The eleven columns listed here are shown first; the lines below then refine some of
        ' them.
        Dim legacyVisible = New GridColumn() {colDocumentDateTime,
            colDocumentTypeName, colDocumentNo, colTreeName, colStoreName,
            colItemID, colItemName, colUnitName, colKmiaShra, colKmiaPay,
            colFatoraNote}
        For Each c In legacyVisible : c.Visible = True : Next

        ' The balance column shows only when an item filter is set, and the item ID column takes
        ' the opposite state. For example, ItemID "125" shows colMelsavel and hides colItemID.
        ' This overrides the visibility that colItemID was just given, so the order of these lines
        ' matters.
        colMelsavel.Visible = (OBJ.ToDec(ItemID.Text, Nothing) <> 0)
        colItemID.Visible = Not colMelsavel.Visible

        colSilaMfgStatus.Visible = VelratoManufacturingDemandGridSupport.SelectionActive()

        ' When ShowSarPay = 0 this block leaves the four price columns untouched. Hiding them in
        ' that case is done by EnforceMovementColumnRules.
        If IsNothing(UserDr) OrElse UserDr("ShowSarPay") <> 0 Then
            colSar.Visible = True : colSum.Visible = True
            colItemCost.Visible = False : colItemCostSum.Visible = False
        End If

        ' This line can only show the column. When IsSlahiaForm is false, colSlahiaDate keeps its
        ' current state here.
        If CBool(IsSlahiaForm) Then colSlahiaDate.Visible = True
    End Sub
End Class
