' Event handlers for a form that edits a tree of accounts stored in TblTree. The edit handler
' copies the focused TreeList row into the form's fields and then reads the rest of the record
' from TblTree. Clicking edit a second time on the node already shown switches the form to adding
' a child under that node. Setting TreeID.Text fires TreeID_EditValueChanged, which refreshes
' balances and button state. The other handlers open the movements dialog, expand or collapse the
' tree, run the account import, keep the two opening-balance fields consistent and pick a
' currency.
Imports System.Drawing.Text
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports PrivaFen
Imports DevExpress.XtraDialogs
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports Newtonsoft.Json.Linq
Imports DevExpress.XtraTreeList
Imports System.Threading.Tasks
Imports ZaldaTor.Services.Services

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BarTreeEdit_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarTreeEdit.ItemClick
        ' Set only after the full TblTree row has been copied into the fields. Every early Return,
        ' the add-child path and any caught exception leave it False, so ReportLoaded is skipped
        ' in those cases.
        Dim loaded As Boolean
        ' The Using ends the loading scope on every exit path, including the Returns and Exit Try
        ' below.
        Using RecordStatus.BeginLoading()
            Try

                Dim hitInfo As DevExpress.XtraTreeList.TreeListHitInfo =
            TreeList1.CalcHitInfo(TreeList1.PointToClient(Control.MousePosition))

                ' Checking Mouse Pointer Position.
                If hitInfo Is Nothing Then Return
                ' A focused row whose number converts to zero takes the Else branch at the end,
                ' which clears both the parent fields and the node fields.
                If OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeNum)) <> 0 Then

                    Dim ParentID = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeParentID))
                    ' If the parent id is nonzero but TblTree has no row for it, the method
                    ' returns and leaves every field as it was.
                    Dim Dr = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & ParentID)
                    If ParentID <> 0 AndAlso Not IsNothing(Dr) Then
                        If Dr.Rows.Count = 0 Then
                            Return
                        End If
                    End If
                    ' Add-child mode applies when the focused row is the node already loaded and
                    ' the parent name is editable. The focused node becomes the parent and the
                    ' node fields are cleared. For example, clicking edit again on loaded node 15
                    ' puts 15 into TreeParentID and resets TreeID to 0.
                    If OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID)) = OBJ.ToDec(TreeID.Text) And TreeParentName.Enabled Then
                        TreeParentLevel.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeLevel))
                        TreeParentID.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID))
                        TreeParentNum.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNum)
                        TreeParentName.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeName)
                        TreeType.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeType)
                        TreeLevel.Text = 0
                        TreeID.Text = 0
                        TreeNum.Text = ""
                        TreeNumDoted.Text = ""
                        TreeName.Text = ""
                        Try
                            ' A cancelled tree refresh is swallowed, so it never reaches the outer
                            ' error dialog.
                            FillTree("")
                        Catch ex As TaskCanceledException

                        End Try
                        TreeName.Select()
                        ' Leaves the Try so the code below does not refill the node fields just
                        ' cleared. Control still passes through End Using, and loaded stays False.
                        Exit Try
                    Else
                        ' A root node (parent id 0) gets blank parent fields. Any other node takes
                        ' its parent fields from the TblTree row found above.
                        If ParentID = 0 Then
                            TreeParentLevel.Text = 0
                            TreeParentID.Text = 0
                            TreeParentNum.Text = ""
                            TreeParentName.Text = ""
                        Else
                            TreeParentLevel.Text = OBJ.ToDec(Dr.Rows(0)("TreeLevel"))
                            TreeParentID.Text = OBJ.ToDec(Dr.Rows(0)("TreeID"))
                            TreeParentNum.Text = Dr.Rows(0)("TreeNum")
                            TreeParentName.Text = Dr.Rows(0)("TreeName")

                        End If
                    End If
                    ' Writing TreeID.Text here fires TreeID_EditValueChanged, which starts the
                    ' balance refresh for this node.
                    TreeLevel.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeLevel))
                    TreeID.Text = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID))
                    TreeNum.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNum)
                    TreeNumDoted.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeNumDoted)
                    TreeName.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeName)
                    TreeType.Text = TreeList1.GetFocusedRowCellDisplayText(colTreeType)
                    ' If this lookup returns no row, the detail fields keep the values of the
                    ' previously loaded record and loaded stays False.
                    Dim SQL = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text))

                    If Not IsNothing(SQL) AndAlso SQL.Rows.Count > 0 Then
                        TreeNote.Text = SQL.Rows(0)("TreeNote").ToString
                        ' Flags are stored as numbers, and any nonzero value turns the control on.
                        ChShowInAllTreeCost.Checked = CInt(OBJ.ToDec(SQL.Rows(0)("ChShowInAllTreeCost"))) <> 0
                        HideTree.IsOn = CInt(OBJ.ToDec(SQL.Rows(0)("HideTree"))) <> 0
                        ContCode.Text = SQL.Rows(0)("ContCode").ToString
                        MobileNo.Text = SQL.Rows(0)("MobileNo").ToString
                        IsMa.IsOn = CInt(OBJ.ToDec(SQL.Rows(0)("IsMa"))) <> 0
                        IsDa.IsOn = CInt(OBJ.ToDec(SQL.Rows(0)("IsDa"))) <> 0
                        TreeGroup.Text = SQL.Rows(0)("TreeGroup").ToString
                        ' This column is optional. When the table lacks it, the field keeps its
                        ' current value instead of the read throwing.
                        If SQL.Columns.Contains("ShiftSettlementTreeID") Then
                            ShiftSettlementTreeID.Text = OBJ.ToDec(SQL.Rows(0)("ShiftSettlementTreeID"))
                        End If
                        TreeAddress.Text = SQL.Rows(0)("TreeAddress").ToString
                        TreeDetails.Text = SQL.Rows(0)("TreeDetails").ToString
                        TreeCostID.Text = OBJ.ToDec(SQL.Rows(0)("TreeCostID"))
                        ' The cost and currency names are not in TblTree, so each is fetched by a
                        ' separate lookup on the stored id.
                        TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text), "TreeCostName")
                        TreeCurrID.Text = OBJ.ToDec(SQL.Rows(0)("TreeCurrID"))
                        TreeCurrName.Text = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(TreeCurrID.Text), "CurrName")
                        ' Opening balances are shown with three decimals ("n3"), the same format
                        ' the Leave handlers apply.
                        MelsavelFirstMa.Text = OBJ.ToDec(SQL.Rows(0)("MelsavelFirstMa"), "n3")
                        MelsavelFirstDa.Text = OBJ.ToDec(SQL.Rows(0)("MelsavelFirstDa"), "n3")
                        TreeNat.Text = SQL.Rows(0)("TreeNat").ToString
                        TreeCity.Text = SQL.Rows(0)("TreeCity").ToString
                        TreeLocation.Text = SQL.Rows(0)("TreeLocation").ToString
                        TreeIdType.Text = SQL.Rows(0)("TreeIdType").ToString
                        TreeIdNumber.Text = SQL.Rows(0)("TreeIdNumber").ToString

                        EmpDepart.Text = SQL.Rows(0)("EmpDepart").ToString
                        EmpNickName.Text = SQL.Rows(0)("EmpNickName").ToString
                        EmpDateStart.EditValue = SQL.Rows(0)("EmpDateStart").ToString
                        EmpBioID.Text = SQL.Rows(0)("EmpBioID").ToString
                        EmpBank.Text = SQL.Rows(0)("EmpBank").ToString
                        EmpBankNo.Text = SQL.Rows(0)("EmpBankNo").ToString
                        EmpIdNo.Text = SQL.Rows(0)("EmpIdNo").ToString
                        EmpHoures.Text = SQL.Rows(0)("EmpHoures").ToString
                        EmpHouresMoratab.Text = OBJ.ToDec(SQL.Rows(0)("EmpHouresMoratab"), "n3")
                        EmpMoratab.Text = OBJ.ToDec(SQL.Rows(0)("EmpMoratab"), "n3")
                        EmpHouresPlusMoratab.Text = OBJ.ToDec(SQL.Rows(0)("EmpHouresPlusMoratab"), "n3")
                        EmpNote.Text = SQL.Rows(0)("EmpNote").ToString
                        If SQL.Columns.Contains("EmpPayrollGroup") Then
                            EmpPayrollGroup.Text = SQL.Rows(0)("EmpPayrollGroup").ToString
                        End If
                        If SQL.Columns.Contains("EmpPayrollActive") Then
                            Dim EmpPayActive As String = SQL.Rows(0)("EmpPayrollActive").ToString.Trim
                            ' A blank value counts as active, and so does a table without this
                            ' column. For example, "" gives on, "0" gives off and "1" gives on.
                            EmpPayrollActive.IsOn = (EmpPayActive = "" OrElse OBJ.ToDec(EmpPayActive) <> 0)
                        Else
                            EmpPayrollActive.IsOn = True
                        End If
                        CarName.Text = SQL.Rows(0)("CarName").ToString
                        CarIDNo.Text = SQL.Rows(0)("CarIDNo").ToString
                        CarColor.Text = SQL.Rows(0)("CarColor").ToString
                        CarCountry.Text = SQL.Rows(0)("CarCountry").ToString
                        CarMeter.Text = SQL.Rows(0)("CarMeter").ToString
                        ' In VB an empty string equals Nothing, so an empty or null value gives a
                        ' blank field. Anything else is parsed as a date and shown as four-digit
                        ' year, dash, two-digit month.
                        If Not SQL.Rows(0)("CarYearMade").ToString = Nothing Then
                            CarYearMade.Text = Format(CDate(SQL.Rows(0)("CarYearMade").ToString), "yyyy-MM")
                        Else
                            CarYearMade.Text = ""
                        End If
                        CarMoreInfo.Text = SQL.Rows(0)("CarMoreInfo").ToString
                        CarEngine.Text = SQL.Rows(0)("CarEngine").ToString
                        loaded = True
                    End If

                Else
                    TreeParentLevel.Text = 0
                    TreeParentID.Text = 0
                    TreeParentNum.Text = ""
                    TreeParentName.Text = ""

                    TreeLevel.Text = 0
                    TreeID.Text = 0
                    TreeNum.Text = ""
                    TreeNumDoted.Text = ""
                    TreeName.Text = ""
                    TreeType.Text = ""
                End If
            Catch ex As Exception
                ' Any failure in loading is reported through the error-details form, tagged with
                ' this handler's name.
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTree.BarTreeEdit_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
            End Try
        End Using
        ' Reported only after the loading scope above has been disposed.
        If loaded Then
            RecordStatus.ReportLoaded()
        End If
    End Sub
    Private Sub BarTreeHaraka_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarTreeHaraka.ItemClick
        Try

            Dim hitInfo As DevExpress.XtraTreeList.TreeListHitInfo =
            TreeList1.CalcHitInfo(TreeList1.PointToClient(Control.MousePosition))

            ' Checking Mouse Pointer Position.
            If hitInfo Is Nothing Then Return
            ' The focused row's id is read before the permission check and passed to the movements
            ' dialog.
            Dim TreeID = OBJ.ToDec(TreeList1.GetFocusedRowCellDisplayText(colTreeID))
            ' The permission flag is checked only when a user row exists. A value of 0 blocks the
            ' dialog with a warning.
            If Not IsNothing(UserDr) Then
                If UserDr.Item("BarTreeHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            End If
            ' Opened modally with the system currency preselected.
            With New FrmTreeHaraka
                .SelectedTreeID = TreeID
                .SelectedCurrID = SysCurrID
                .SelectedCurrName = SysCurrName
                .MinimizeBox = False
                .ShowDialog(Me)
            End With

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTree.BarTreeHaraka_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")

        End Try
    End Sub

    Private Sub BarExpand_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarExpand.ItemClick
        TreeList1.ExpandAll()
    End Sub

    Private Sub BarClose_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarClose.ItemClick
        TreeList1.CollapseAll()
        ' The fixed-asset button state is re-evaluated after the tree collapses.
        UpdateFixedAssetTreeButtonState()
    End Sub

    Private Sub BarChoseColumns_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarChoseColumns.ItemClick
        ' Runs before the column chooser opens.
        GuardChartBalanceColumns()
        TreeList1.ShowCustomization()
    End Sub


    Private Sub TreeID_EditValueChanged(sender As Object, e As EventArgs) Handles TreeID.EditValueChanged
        ' Each id change captures the company source, user number and permission identity into
        ' fields. Then it starts the balance refresh, which is not awaited here.
        _cardBalanceSource = VelratoReadOnlyDataLoader.CaptureCompanySource()
        _cardBalanceActor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        _cardBalancePermission = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        RefreshCardCurrencyBalancesAsync()

        ' Only nonzero ids are remembered, so clearing TreeID to 0 in add-child mode keeps the
        ' last real id in SavedTreeID.
        If OBJ.ToDec(TreeID.Text) <> 0 Then SavedTreeID = OBJ.ToDec(TreeID.Text)
        UpdateFixedAssetTreeButtonState()
        UpdateShiftSettlementControls()

    End Sub

    ''' <summary>
    ''' This field's Leave is handled here and again by ma_da_Leave, and both reformat it through
    ''' CalcQema.
    ''' </summary>
    Private Sub ma_Leave(sender As Object, e As EventArgs) Handles MelsavelFirstMa.Leave
        MelsavelFirstMa.Text = OBJ.ToDec(CalcQema(MelsavelFirstMa.Text.Trim), "n3")
    End Sub
    Private Sub da_Leave(sender As Object, e As EventArgs) Handles MelsavelFirstDa.Leave
        MelsavelFirstDa.Text = OBJ.ToDec(CalcQema(MelsavelFirstDa.Text.Trim), "n3")
    End Sub

    ''' <summary>
    ''' Allows only one side of the opening balance to be nonzero and locks the other side. For
    ''' example, debit 0 and credit -250 gives debit "0.000" read-only and credit as the absolute
    ''' value 250 in n3 format. If both sides are nonzero or both are zero, both are reset to zero
    ''' and made editable.
    ''' </summary>
    Private Sub ma_da_Leave(sender As Object, e As EventArgs) Handles MelsavelFirstMa.Leave, MelsavelFirstDa.Leave
        Dim txt = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If Not IsNothing(txt) Then
            txt.Text = OBJ.ToDec(CalcQema(txt.Text.Trim), "n3")

            If OBJ.ToDec(MelsavelFirstMa.Text) = 0 And OBJ.ToDec(MelsavelFirstDa.Text) <> 0 Then
                MelsavelFirstMa.Text = "0.000"
                MelsavelFirstDa.Text = OBJ.ToDec(Math.Abs(OBJ.ToDec(MelsavelFirstDa.Text)), "n3")
                MelsavelFirstMa.ReadOnly = True
                MelsavelFirstDa.ReadOnly = False
            ElseIf OBJ.ToDec(MelsavelFirstDa.Text) = 0 And OBJ.ToDec(MelsavelFirstMa.Text) <> 0 Then
                MelsavelFirstDa.Text = "0.000"
                MelsavelFirstMa.Text = OBJ.ToDec(Math.Abs(OBJ.ToDec(MelsavelFirstMa.Text)), "n3")
                MelsavelFirstMa.ReadOnly = False
                MelsavelFirstDa.ReadOnly = True
            Else
                MelsavelFirstDa.Text = "0.000"
                MelsavelFirstMa.Text = "0.000"
                MelsavelFirstMa.ReadOnly = False
                MelsavelFirstDa.ReadOnly = False
            End If
        End If
    End Sub


    Private Sub BtnExcel_Click(sender As Object, e As EventArgs) Handles BtnExcel.Click
        ImportAccounts()
    End Sub
    ''' <summary>
    ''' Overridable, so a derived form can replace the import.
    ''' </summary>
    Protected Overridable Sub ImportAccounts()
        ' A parent at level 10 or deeper cannot receive children. The form is reset through
        ' BtnNew_Click before returning.
        If OBJ.ToDec(TreeLevel.Text) >= 10 Then
            XtraMessageBox.Show("لا يـمـكن إضـافة فـرع جديد لـهذا الحساب لتجاوزه الحد الأقصى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnNew_Click(Nothing, Nothing) : Return
        End If
        ' A parent that already has entries in TblQaid is refused, so no account is added beneath
        ' an account with movements.
        If OBJ.CheckRecordExsist("SELECT TOP(1) TreeID FROM TblQaid  WHERE TreeID=" & OBJ.ToDec(TreeParentID.Text)) Then
            XtraMessageBox.Show("لا يـمـكن إضـافة فـرع, يـوجد حـركـة لـهذا الحسـاب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The import dialog gets the parent's number, level and type and the program's numbering
        ' mode. Whether an account type may be created is delegated to
        ' FrmSearchTree.CanCreateAccountType.
        Dim importContext As New VelratoImportHostContext() With {
            .TreeParentID = OBJ.ToDec(TreeParentID.Text),
            .TreeParentNum = TreeParentNum.Text.Trim,
            .TreeParentLevel = OBJ.ToDec(TreeParentLevel.Text),
            .TreeLevel = OBJ.ToDec(TreeLevel.Text),
            .TreeType = TreeType.Text,
            .TreeNumberingMode = OBJ.ToDec(ProgDr.Item("TreeType")),
            .SysCurrID = OBJ.ToDec(SysCurrID),
            .CanCreateAccounts = True,
            .CanCreateAccountType = Function(accountPath As String) FrmSearchTree.CanCreateAccountType(accountPath)
        }

        Using FRM As New FrmSmartImport(New VelratoTreeImportProfile(), importContext)
            FRM.ShowDialog(Me)
        End Using
        ' The form is reset after the dialog closes, whatever the import did.
        BtnNew_Click(Nothing, Nothing)
        Return
    End Sub

    Private Sub CurrName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCurrName.ButtonClick
        ' The editor's delete button is routed through CurrName_KeyDown as a Delete key, which
        ' clears the currency id and name.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' A read-only currency editor never opens the picker.
        If TreeCurrName.ReadOnly Then Return
        Dim FRM As New FrmSearch
        ' The picker lists non-deleted currencies, with the cost and exchange prices as two extra
        ' columns fixed to the right.
        FRM.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
        FRM.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
        FRM.GridView1.Columns.ColumnByName("colCol5").Visible = True
        FRM.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
        FRM.GridView1.Columns.ColumnByName("colCol5").Width = 80
        FRM.GridView1.Columns.ColumnByName("colCol6").Visible = True
        FRM.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
        FRM.GridView1.Columns.ColumnByName("colCol6").Width = 80
        FRM.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        FRM.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        FRM.ShowDialog()
        ' A ReturnedNo of 0 means nothing was chosen, and the current currency is kept.
        If FRM.ReturnedNo <> 0 Then
            TreeCurrID.Text = FRM.ReturnedNo
            TreeCurrName.Text = FRM.ReturnedName
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        FRM.Dispose()
    End Sub

    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCurrName.KeyDown
        ' The arrow keys open the currency picker instead of moving through a list.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not TreeCurrName.ReadOnly Then
                ' Clearing happens only when the text style is not Standard. In Standard style the
                ' keys are left to the editor's own text editing.
                If TreeCurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    TreeCurrID.Text = ""
                    TreeCurrName.Text = ""
                End If
            End If
        End If
    End Sub

End Class
