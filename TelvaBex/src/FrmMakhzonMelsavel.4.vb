' Shows a stock-value report form. On load it checks the user's form access, sets up GridView1
' columns from user and program settings, and then starts from a cleared state through
' BtnNew_Click. Searches run through BtnSearch_Click, which is called by the reset button, by
' changes to the report type and item type combos, and after a background balance rebuild.
' Printing builds a PrintableComponentLink over GridControl1 and wraps it in a VelratoReportFrame
' with a title, filters and footer totals. It then shows the link in FrmReport and disposes it.
' The SkipEvent flag, shared with CmbItemMelsavel's handler, holds back searches while
' BtnNew_Click resets controls.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraPrinting

Partial Public Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Runs once when the form opens. The order matters: BtnNew_Click runs before
    ''' _itemFilterController is created, so on this first call its Clear step is skipped. Most
    ''' column availability is decided after the first reset.
    ''' </summary>
    Private Sub FrmItemMelsavel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Check form access
        If Not GlobalVariables.FormAccess(Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام",
                                "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Close does not end this handler, so Exit Sub is needed to skip all the grid and
            ' store setup once access is denied.
            Close()
            Exit Sub
        End If

        ' Enable word wrap and auto row height
        GridView1.OptionsView.RowAutoHeight = True

        ' Each column gets word wrap and its own RepositoryItemMemoEdit. Together with
        ' RowAutoHeight, long cell text wraps and the row grows to fit it.
        For Each column As Columns.GridColumn In GridView1.Columns
            Dim matchingColumn As Columns.GridColumn = GridView1.Columns.ColumnByName(column.Name)
            matchingColumn.AppearanceCell.TextOptions.WordWrap =
            WordWrap.Wrap
            ' Create a RepositoryItemMemoEdit instance
            Dim memoEditRepository As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
            ' Set the RepositoryItem to the column
            matchingColumn.ColumnEdit = memoEditRepository
        Next

        EnsureItemThumbnailRepository()

        ' Initialize date format for the SlahiaDate column
        Dim SlahiaDateCol As Columns.GridColumn = GridView1.Columns.ColumnByName(colSlahiaDate.Name)
        ' SlahiaDate cells use the program-wide SysDateFormat pattern instead of the grid's
        ' default date display.
        SlahiaDateCol.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        SlahiaDateCol.DisplayFormat.FormatString = SysDateFormat

        ' Forces the grid to finish its initialization before the column settings below are
        ' changed.
        GridControl1.ForceInitialize()

        'Sets the StoreID and StoreNname from Users table based on user id
        If Not IsNothing(UserDr) AndAlso UserDr("StoreID") <> 0 Then
            ' The store is fixed only when the user's row holds a non-zero StoreID. The store's
            ' name is then read from TblStore by that ID.
            StoreID.Text = UserDr("StoreID")
            StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & CDec(UserDr("StoreID")), "StoreName")
        End If

        ' Check UserDr is not nothing AND ('ChangeStore' col = False - 0)
        'if TRUE Then Disable StoreID and StoreNname from changing 
        If Not IsNothing(UserDr) AndAlso UserDr("ChangeStore") = 0 Then
            ' With ChangeStore = 0 the store picker is disabled. BtnNew_Click reads this Enabled
            ' state to decide whether to keep the store when it clears controls.
            StoreName.Enabled = False
        Else
            StoreName.Enabled = True
        End If

        ' Clears every filter and runs the first search before the filter controller exists.
        BtnNew_Click(Nothing, Nothing)

        ' The controller is bound to the ItemGroup and ItemAltasnef editors and receives the
        ' connection string. Later resets clear it through BtnNew_Click.
        _itemFilterController = New SilaItemFilterDimensionFilterController(ItemGroup, ItemAltasnef, OBJ.SQLconn.ConnectionString, True)
        _itemFilterController.Refresh()
        ItemGroup.Visible = True
        ItemAltasnef.Visible = True

        ' BtnRefreshItemCost stays visible only when User converts to zero.
        If OBJ.ToDec(User, Nothing) <> 0 Then
            BtnRefreshItemCost.Visible = False
        End If

        ' Check if access allowed for 'Slahia' date column
        Dim ShowSlahiaDate As Boolean = GlobalVariables.FormAccess("تواريخ الصلاحية", False)

        ' Hide BtnRefreshSlahiaMelsavel and GroupSlahiaDate (item filter)
        If Not ShowSlahiaDate Then
            ' Without the access right checked just above, the SlahiaDate refresh button and
            ' filter group are hidden, including their item in the report layout.
            BtnRefreshSlahiaMelsavel.Visible = False
            GroupSlahiaDate.Visible = False
            ReportLayoutGroupSlahiaDate.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        End If

        ' Check if Gartefen columns settings are turned on
        If OBJ.ToDec(ProgDr("SystemEdit_Gartefen"), Nothing) = 1 Then
            ' Shows Gartefen tab on the details
            XtraTabPage_Gartefen.PageVisible = True
            ' The Gartefen and Car blocks both set 180, so their order does not matter.
            SidePanelTop.Height = 180
            ' Shows/Hides Gartefen columns based on edit setting
            GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).OptionsColumn.AllowShowHide = True
            ' AllowShowHide only lets the user add these columns through the column chooser. It
            ' does not make them visible.
            GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemStoreName.Name).OptionsColumn.AllowShowHide = True
        Else
            ' Hides Gartefen tab on the details
            XtraTabPage_Gartefen.PageVisible = False
        End If

        ' Check if Car columns settings are turned on
        If OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1 Then
            ' Shows Car tab on the details
            XtraTabPage_Car.PageVisible = True
            ' Both optional tabs set the same height, so enabling one or both gives 180. Only the
            ' all-hidden case at the end shrinks the panel.
            SidePanelTop.Height = 180
            ' Shows/Hides Car columns based on edit setting
            GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarCountry.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMeter.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarYearMade.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarStoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarHajezInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarSaleInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarEngine.Name).OptionsColumn.AllowShowHide = True

            ' CarIDNo is the only car column shown outright, at a fixed width of 150.
            GridView1.Columns.ColumnByName(colCarIDNo.Name).Visible = True
            GridView1.Columns.ColumnByName(colCarIDNo.Name).Width = 150
        Else
            ' Hides Car tab on the details
            XtraTabPage_Car.PageVisible = False
        End If

        ' When SystemEdit_PelteZa is 1, these columns become available to show. Otherwise their
        ' AllowShowHide is left as the designer set it.
        If OBJ.ToDec(ProgDr("SystemEdit_PelteZa"), Nothing) = 1 Then
            GridView1.Columns.ColumnByName(colTreeName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2Wazn.Name).OptionsColumn.AllowShowHide = True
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
        End If

        ' ShowSarPay = 0 hides the ItemCost, ItemSar, ItemSarJ, ItemSarJJ and ItemQema columns and
        ' stops the user from showing them again. A missing UserDr takes the Else branch, which
        ' allows all five.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            Dim ItemCostCol As Columns.GridColumn = GridView1.Columns.ColumnByName(colItemCost.Name)
            ItemCostCol.Visible = False
            ItemCostCol.OptionsColumn.AllowShowHide = False

            Dim ItemSarCol As Columns.GridColumn = GridView1.Columns.ColumnByName(colItemSar.Name)
            ItemSarCol.Visible = False
            ItemSarCol.OptionsColumn.AllowShowHide = False

            Dim ItemSarJCol As Columns.GridColumn = GridView1.Columns.ColumnByName(colItemSarJ.Name)
            ItemSarJCol.Visible = False
            ItemSarJCol.OptionsColumn.AllowShowHide = False

            Dim ItemSarJJCol As Columns.GridColumn = GridView1.Columns.ColumnByName(colItemSarJJ.Name)
            ItemSarJJCol.Visible = False
            ItemSarJJCol.OptionsColumn.AllowShowHide = False

            Dim ItemQemaCol As Columns.GridColumn = GridView1.Columns.ColumnByName(colItemQema.Name)
            ItemQemaCol.Visible = False
            ItemQemaCol.OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSar.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarJ.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarJJ.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemQema.Name).OptionsColumn.AllowShowHide = True
        End If

        ' True only with an active branch session and no ShowSarPay = 0 restriction. Example:
        ' Active True with UserDr Nothing gives True. Active True with ShowSarPay 0 gives False.
        ' Active False gives False whatever the user row holds.
        _showStorePurchaseCost = SilaBranchSession.Active AndAlso
                                 Not (Not IsNothing(UserDr) AndAlso
                                      UserDr("ShowSarPay") = 0)

        GridView1.Columns.ColumnByName(colLastStorePurchaseCost.Name).OptionsColumn.AllowShowHide = _showStorePurchaseCost
        GridView1.Columns.ColumnByName(colLastStorePurchaseCost.Name).Visible = _showStorePurchaseCost

        ' _storeIsSlahiaForm mirrors the SlahiaDate access right before ColumnPlan() is applied.
        _storeIsSlahiaForm = ShowSlahiaDate
        ColumnPlan()

        'Hide XtraTabControl1 if all XtraTabPages are hidden, and shrink the top panel
        If Not XtraTabPage_Gartefen.PageVisible And Not XtraTabPage_Car.PageVisible Then
            ' When neither tab page is visible, the tab control and its report layout item are
            ' hidden and the top panel drops from 180 to 90.
            SidePanelTop.Height = 90
            XtraTabControl1.Visible = False
            ReportLayoutXtraTabControl1.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        End If

    End Sub

    Private Sub FrmFatora_FormClosing(sender As Object, e As FormClosingEventArgs) _
        Handles Me.FormClosing
    End Sub

    ''' <summary>
    ''' Resets all filters, the item filter controller and the grid, then runs one search. The store
    ''' is kept only when StoreName was disabled, so a user locked to one store never loses it on
    ''' reset.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Dim Keep_StoreID As String = StoreID.Text
        Dim Keep_StoreName As String = StoreName.Text
        ' Read before ClearControls, which may change the fields being saved here.
        Dim Keep_StoreNameReadOnly As Boolean = Not StoreName.Enabled

        _selectedItemCategoryID = Nothing
        ' SkipEvent stops CmbItemMelsavel_SelectedIndexChanged from searching while controls are
        ' reset. One search then runs at the end instead.
        SkipEvent = True
        ' ClearControls empties the store fields too, which is why the saved values are written
        ' back when the store is locked.
        OBJ.ClearControls(Me, "CLEAR")
        If Keep_StoreNameReadOnly Then
            StoreID.Text = Keep_StoreID
            StoreName.Text = Keep_StoreName
        End If

        ' Nothing on the call from the Load handler, which runs before the controller is created.
        If _itemFilterController IsNot Nothing Then
            _itemFilterController.Clear()
        End If

        GridControl1.DataSource = Nothing
        ' With SkipEvent still True, CmbItemMelsavel's handler updates the threshold state and
        ' columns but exits before searching. ReportType's handler has no such check.
        CmbItemMelsavel.SelectedIndex = 0
        ReportType.SelectedIndex = 0
        SkipEvent = False

        ' One search after the reset, then focus moves to BtnPrint so the report can be printed
        ' straight away.
        BtnSearch_Click(Nothing, Nothing)
        BtnPrint.Select()
    End Sub

    ''' <summary>
    ''' Builds the report frame: a title from the selected report type, the printing user and time,
    ''' the company, the filters and the footer totals.
    ''' </summary>
    Private Function BuildPrintFrame(ByVal company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        ' Called first because the frame reads _reportFilterPresentation and
        ' _reportFooterPresenter below.
        EnsureReportPresentation()

        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "تقرير قيمة المخزون حسب " & ReportType.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = [Now],
            .Company = company
        }
        ' If _appliedReportFilterTitle is set, it is used in place of a new snapshot of the
        ' current filter presentation.
        frame.AddFilters(If(_appliedReportFilterTitle, _reportFilterPresentation.Snapshot()))
        ' The dictionary maps footer labels, written as group|label, to the grid fields whose
        ' totals the footer model formats with FormatMetric. Ordinal comparison means the keys
        ' must match exactly.
        frame.AddFooterModel(_reportFooterPresenter.Model,
                             AddressOf _reportFooterPresenter.FormatMetric,
                             New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                                 {"رصيد المخزون|الرصيد", "ItemMelsavel"},
                                 {"رصيد المخزون|المحجوز", "StoreMelsavelHajez"},
                                 {"رصيد المخزون|القيمة", "ItemQema"}
                             })
        Return frame
    End Function

    ''' <summary>
    ''' Each call creates a new PrintingSystem and a link over GridControl1. The caller owns both
    ''' and must dispose them, as BtnPrint_Click does.
    ''' </summary>
    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) _
        As DevExpress.XtraPrinting.PrintableComponentLink

        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim compositeLink As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(compositeLink)
        compositeLink.Component = GridControl1
        ' Right-to-left setup and the column plan's print preparation run before the frame is
        ' applied on top of the link.
        SilaGridPrint.PrepareRightToLeft(compositeLink)
        ColumnPlan().PreparePrint(compositeLink)
        compositeLink.RightToLeftLayout = True
        VelratoReportFrame.Apply(compositeLink, BuildPrintFrame(company))
        ' The preview's default export file name follows the selected report type.
        ps.ExportOptions.PrintPreview.DefaultFileName = "قيمة المخزون حسب " & ReportType.Text

        Return compositeLink
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim compositeLink As DevExpress.XtraPrinting.PrintableComponentLink =
            BuildPrintLink(Nothing)

        ' The link is attached to the viewer, then the document is generated, with a refresh on
        ' each side.
        FrmReport.docViewer.DocumentSource = compositeLink
        FrmReport.docViewer.Refresh()
        compositeLink.CreateDocument()
        FrmReport.docViewer.Refresh()

        FrmReport.DocumentTitel = Text
        ' FrmReport is reused, so fields it uses for other document types are blanked to keep
        ' values from an earlier report from carrying over.
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""

        Try
            FrmReport.ShowDialog()
        Finally
            ' The viewer is detached before disposal. The printing system is read from the link
            ' first because the link is disposed just after.
            FrmReport.docViewer.DocumentSource = Nothing
            Dim printSystem As DevExpress.XtraPrinting.PrintingSystemBase = compositeLink.PrintingSystem
            compositeLink.Dispose()
            If printSystem IsNot Nothing Then printSystem.Dispose()
        End Try
        ' Logged only when the dialog and cleanup finish without an exception.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Text & " ]  عند الساعة: " & [Now] & " ")
    End Sub

    ''' <summary>
    ''' Returns a fixed weight for a column's FieldName, and 90 for any field not listed. For
    ''' example, ItemName gets 240, about 2.7 times a default column, and ItemID gets 80.
    ''' </summary>
    Private Shared Function StockValuePrintWeight(
        ByVal column As Columns.GridColumn) As Integer

        Select Case column.FieldName
            Case "ItemName"
                Return 240

            Case "StoreName"
                Return 130

            Case "CarIDNo", "SlahiaDate"
                Return 110

            Case "ItemID"
                Return 80

            Case "DefultUnitName"
                Return 70

            Case "ItemMelsavel", "ItemMelsavelLow", "KmiaMatloba"
                Return 85

            Case "ItemCost", "LastStorePurchaseCost", "ItemQema"
                Return 95

            Case Else
                Return 90
        End Select
    End Function


    ' When Report type changed
    Private Sub ReportType_SelectedIndexChanged(ByVal sender As Object,
                                                ByVal e As EventArgs) _
                                                Handles ReportType.SelectedIndexChanged
        ' Any change of report type runs the search again.
        BtnSearch_Click(Nothing, Nothing)
    End Sub

    ' When Item type changed
    Private Sub CmbItemMelsavel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles CmbItemMelsavel.SelectedIndexChanged

        ' Runs even while SkipEvent is set, so the threshold controls follow the selection during
        ' resets too.
        UpdateBalanceThresholdState()

        ' Index 8 shows colItemMelsavelLow and colKmiaMatloba and reapplies the column order.
        ' Other indexes do not hide them again here.
        If CmbItemMelsavel.SelectedIndex = 8 Then
            GridView1.Columns.ColumnByName(colItemMelsavelLow.Name).Visible = True
            GridView1.Columns.ColumnByName(colKmiaMatloba.Name).Visible = True
            ColumnPlan().ApplyOrder()

        End If

        Dim Num As Decimal
        ' Column updates above still happen during a reset. Only the validation and the search are
        ' skipped.
        If SkipEvent Then Exit Sub

        ' If the threshold cannot be read, focus goes to TxtItemMelsavel and no search runs.
        If Not TryReadBalanceThreshold(Num, False) Then
            TxtItemMelsavel.Select()
            Exit Sub
        End If

        BtnSearch_Click(Nothing, Nothing)

    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' The ID comes from the focused row's display text, converted with ToDec. A zero
            ' result ends the handler without opening anything.
            Dim ItemID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing)
            Dim ItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            If ItemID = 0 Then Exit Sub

            Dim Frm_Haraka As New FrmItemHaraka With {
                .SelectedItemID = ItemID,
                .SelectedItemName = ItemName,
                .MinimizeBox = False
            }

            ' Show(Me) opens the movement form without blocking and owned by this form, so the
            ' report stays usable while it is open.
            Frm_Haraka.Show(Me)

        Catch ex As Exception
            ' Any failure while reading the row or opening the form is reported as a warning with
            ' the exception details and this handler's name.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                              ex, "FrmMakhzonMelsavel.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when FrmItem.IsItemChildMutationAllowed accepts the current user. Otherwise it
    ''' shows a warning and returns False.
    ''' </summary>
    Private Function AllowInventoryMaintenance() As Boolean
        If FrmItem.IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, False) Then Return True

        XtraMessageBox.Show("ليس لديك صلاحية تعديل بيانات الأصناف.", "الصلاحيات",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    Private Sub BtnRefreshItemMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshItemMelsavel.Click
        ' Only users allowed to change item data may rebuild balances.
        If Not AllowInventoryMaintenance() Then Exit Sub

        ' Run the balance repair routine in the background.
        If Not BackgroundWorker1.IsBusy Then
            ' The IsBusy guard stops a second run. The button stays disabled until
            ' RunWorkerCompleted turns it back on.
            BackgroundWorker1.RunWorkerAsync(OBJ.SQLconn.ConnectionString)
            BtnRefreshItemMelsavel.Enabled = False
        End If
    End Sub

    ' Rebuild the stock balances on a BackgroundWorker so the form stays responsive.
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) _
        Handles BackgroundWorker1.DoWork
        ' Runs on a worker thread, so it receives the connection string as its argument instead of
        ' reading form controls. Its result is passed on through e.Result.
        e.Result = VelratoServiceJobCalls.RebuildStockBalances(CStr(e.Argument), 0, Nothing, Nothing)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object,
                                                     e As System.ComponentModel.RunWorkerCompletedEventArgs) _
                                                     Handles BackgroundWorker1.RunWorkerCompleted
        ' The form may have been closed while the rebuild ran, so nothing on it is touched after
        ' disposal.
        If IsDisposed Then Exit Sub

        BtnRefreshItemMelsavel.Enabled = True

        ' Errors show their message. A successful run shows a notice and runs the search again to
        ' show the rebuilt balances. A cancelled run does neither, but the button is still
        ' re-enabled.
        If e.Error IsNot Nothing Then
            XtraMessageBox.Show("تعذر تحديث الأرصدة: " & e.Error.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Not e.Cancelled Then
            XtraMessageBox.Show("تم تحديث أرصدة الأصناف بنجاح.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            BtnSearch_Click(Nothing, Nothing)
        End If
    End Sub

End Class
