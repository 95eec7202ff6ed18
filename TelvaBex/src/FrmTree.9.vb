' Resets the account form for a new record, moves one account's movements to another account,
' checks whether a chart print snapshot is still current, builds a printable table link from
' visible tree nodes, and sets the fixed-asset and shift settlement controls. BtnNew_Click clears
' and pre-fills the form, then calls UpdateShiftSettlementControls, which uses
' GetShiftSettlementAccountType to decide between cash, bank or neither. BtnMoveTreeHaraka_Click
' ends by calling BtnNew_Click after a confirmed move, so the form always returns to a blank
' record. ChartPrintContextCurrent compares a print document against ChartOutputIdentity and the
' live data source. The form state shared across these methods is SkipEvent, TempParentTreeID,
' _chartPrintVersion and the _treeRootLevels cache.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraTreeList.Columns

Partial Public Class FrmTree
    Inherits XtraForm

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Using RecordStatus.BeginLoading()
            ' SkipEvent is set while fields are filled from code. It is cleared after
            ' ClearControls and set again before FillTree, so it is still True when this method
            ' returns.
            SkipEvent = True
            ' Parent fields are reset only when the form holds no account (TreeID is 0). Otherwise
            ' this method leaves them alone and moves focus to the name field.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                TreeParentID.Text = 0
                TreeParentNum.Text = ""
                TreeParentName.Text = ""
                TreeType.Text = ""
                TreeParentLevel.Text = 0
                TreeParentName.Select()
            Else
                TreeName.Select()
            End If
            OBJ.ClearControls(Me, "CLEAR")
            SkipEvent = False
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            MelsavelFirstDa.Text = "0.000"
            MelsavelFirstMa.Text = "0.000"
            MelsavelFirstMa.ReadOnly = False
            MelsavelFirstDa.ReadOnly = False
            ' TempParentTreeID is tested as a Boolean, so any nonzero value takes this branch. The
            ' parent picker is locked, and the parent fields come from that account's TblTree row.
            If (TempParentTreeID) Then
                TreeList1.Columns.ColumnByName(colTreeType.Name).Visible = False
                TreeParentName.Enabled = False
                Dim Dt = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & TempParentTreeID)
                ' When the parent row is missing, the parent fields keep whatever ClearControls
                ' left in them.
                If Not IsNothing(Dt) AndAlso Dt.Rows.Count > 0 Then
                    TreeParentID.Text = TempParentTreeID
                    TreeParentName.Text = Dt.Rows(0).Item("TreeName")
                    TreeType.Text = Dt.Rows(0).Item("TreeType")
                    TreeParentID.Text = TempParentTreeID
                    TreeParentNum.Text = Dt.Rows(0).Item("TreeNum")
                    TreeParentName.Text = Dt.Rows(0).Item("TreeName")
                    TreeParentLevel.Text = Dt.Rows(0).Item("TreeLevel")
                    ' The new account sits one level below its parent; for example, a parent at
                    ' TreeLevel 3 gives TreeLevel 4.
                    TreeLevel.Text = OBJ.ToDec(TreeParentLevel.Text) + 1
                End If
            Else
                TreeList1.Columns.ColumnByName(colMobileNo.Name).Visible = False
            End If
            XtraTabControl1.SelectedTabPage = XtraTabPage1
            ' Pre-fills the user's default cost center, but only when the user row sets a nonzero
            ' TreeCostID.
            If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID")
                TreeCostName.Text = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID")))
            End If
            SkipEvent = True
            ' Reloading the tree replaces its data source, and TreeList1_DataSourceChanged
            ' collapses it on each reload. CollapseAll below collapses it again once all defaults
            ' are set.
            FillTree("")
            TreeCurrID.Text = SysCurrID
            TreeCurrName.Text = SysCurrName
            ContCode.EditValue = "+218"
            ContCode.Text = "+218"
            EmpPayrollGroup.Text = ""
            EmpPayrollActive.IsOn = True
            ' When the parent is fixed, focus goes to the account name, because the parent cannot
            ' be changed.
            If TreeParentName.Enabled = False Then TreeName.Select()
            ' Runs after the reset, so the settlement group follows the cleared TreeID, or
            ' TreeParentID when that is 0.
            UpdateShiftSettlementControls()

            TreeList1.CollapseAll()

        End Using

        ' Checked only after the loading scope from BeginLoading has been disposed. If IsLoading
        ' is still True at that point, ReportNew is skipped.
        If Not RecordStatus.IsLoading Then RecordStatus.ReportNew()
    End Sub


    ''' <summary>
    ''' Any new data source starts fully collapsed, whatever triggered the reload.
    ''' </summary>
    Private Sub TreeList1_DataSourceChanged(sender As Object, e As EventArgs) Handles TreeList1.DataSourceChanged
        TreeList1.CollapseAll()
    End Sub


    Private Sub BtnMoveTreeHaraka_Click(sender As Object, e As EventArgs) Handles BtnMoveTreeHaraka.Click
        ' Does nothing unless an existing account is loaded.
        If OBJ.ToDec(TreeID.Text) = 0 Then Exit Sub
        Dim FrmSearchTree1 As New FrmSearchTree
        FrmSearchTree1.Text = "الرجاء إختيار اسم الحساب المراد نقل الحركة اليه"
        FrmSearchTree1.ChildOnly = False
        FrmSearchTree1.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        ' When the program row's TreeType is 1, the search grid is grouped by account type.
        If ProgDr("TreeType") = 1 Then FrmSearchTree1.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        FrmSearchTree1.ShowDialog()
        ' A TreeID of 0 from the search dialog means no target was chosen, and the failure dialog
        ' shows whatever ERR currently holds.
        If FrmSearchTree1.TreeID = 0 Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                "خطأ في نقل حركة الحساب" & vbCrLf & ERR.Trim(),
                "FrmTree.BtnMoveTreeHaraka_Click",
                Me,
                MessageBoxIcon.Error
            )
        Else
            If XtraMessageBox.Show("هـل تريد نقل حركة حساب [ " & TreeNum.Text & " - " & TreeName.Text.Trim() & " ] إلى حساب [ " & FrmSearchTree1.TreeNum & " - " & FrmSearchTree1.TreeName & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                ' The chosen target account comes first and the current account second. A
                ' non-empty returned string is treated as an error.
                ERR = MoveTreeHaraka(OBJ.ToDec(FrmSearchTree1.TreeID), OBJ.ToDec(TreeID.Text))
                If ERR.Trim() <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        "خطأ في نقل حركة الحساب" & vbCrLf & ERR.Trim(),
                        "FrmTree.BtnMoveTreeHaraka_Click",
                        Me,
                        MessageBoxIcon.Error
                    )
                Else
                    XtraMessageBox.Show("تم نقل حركة الحساب بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Melsavel values are recomputed for both the source and the target, because
                    ' the move changes both.
                    SetTreeMelsavel(OBJ.ToDec(TreeID.Text))
                    SetTreeMelsavel(OBJ.ToDec(FrmSearchTree1.TreeID))
                    Dim HistoryText = "نقل حركة الحساب [ " & TreeNum.Text & " - " & TreeName.Text.Trim() & " ] إلى  [ " & FrmSearchTree1.TreeNum & " - " & FrmSearchTree1.TreeName & " ] عند الساعة: " & Now & " "
                    Call SetUserHistory(0, 0, "نقل حركة حساب", HistoryText)
                End If
                ' Runs whether the move succeeded or failed, once the user has confirmed. It
                ' leaves the form on a blank record.
                BtnNew_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a string key for the current print view: the scope, then the active filter.
    ''' Chart-of-accounts forms also append the field names of the visible, printable columns in
    ''' visible order, for example "scope|[TreeLevel] = 2|TreeNum,TreeName".
    ''' </summary>
    Private Function ChartOutputIdentity() As String
        Dim identity = ChartScopeIdentity() & "|" & TreeList1.ActiveFilterString
        If TypeOf Me Is FrmChartOfAccounts Then
            identity = identity & "|" & String.Join(",", TreeList1.Columns.Cast(Of TreeListColumn)() _
                .Where(Function(c) c.Visible AndAlso c.OptionsColumn.Printable <> DefaultBoolean.False) _
                .OrderBy(Function(c) c.VisibleIndex) _
                .Select(Function(c) c.FieldName))
        End If
        Return identity
    End Function

    ''' <summary>
    ''' Returns False as soon as any of these changes: the form is disposed or disposing, the print
    ''' version, the output identity, the bound DataTable, the row count, or the balance identity of
    ''' the source rows.
    ''' </summary>
    Private Function ChartPrintContextCurrent(document As ChartScopedPrintDocument) As Boolean
        If document Is Nothing OrElse IsDisposed OrElse Disposing OrElse
           document.Version <> _chartPrintVersion OrElse
           document.Identity <> ChartOutputIdentity() OrElse
           Not ReferenceEquals(TreeList1.DataSource, document.SourceRows) OrElse
           document.SourceRows.Rows.Count <> document.SnapshotRows.Rows.Count OrElse
           Not ListBalanceIdentityIsCurrent(document.SourceRows, VelratoReadOnlyDataLoader.CaptureCompanySource()) Then Return False

        ' Compares the snapshot with the source row by row and cell by cell, by position. A
        ' reordered source therefore counts as changed, and so does a snapshot column the source
        ' lacks. The balance and balance-text fields are left out of this comparison.
        For i = 0 To document.SnapshotRows.Rows.Count - 1
            For Each column As DataColumn In document.SnapshotRows.Columns
                If column.ColumnName <> ChartBalanceField AndAlso column.ColumnName <> RegisterBalanceTextField AndAlso
                   (Not document.SourceRows.Columns.Contains(column.ColumnName) OrElse
                    Not Object.Equals(document.SourceRows.Rows(i)(column.ColumnName),
                                      document.SnapshotRows.Rows(i)(column.ColumnName))) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Walks the tree depth first and collects the TreeID of every expanded node. Expanded nodes
    ''' under collapsed parents are included, and nodes with a missing or DBNull TreeID are skipped.
    ''' </summary>
    Private Shared Sub CollectExpandedChartNodes(nodes As DevExpress.XtraTreeList.Nodes.TreeListNodes, keys As HashSet(Of Long))
        For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In nodes
            If node.Expanded AndAlso node.GetValue("TreeID") IsNot Nothing AndAlso Not IsDBNull(node.GetValue("TreeID")) Then
                keys.Add(CLng(node.GetValue("TreeID")))
            End If
            CollectExpandedChartNodes(node.Nodes, keys)
        Next
    End Sub

    ''' <summary>
    ''' Builds one print row per ID in visibleIDs, in that order. Cells use the grid text of the
    ''' visible, printable columns, and each column is flagged numeric when its format type is
    ''' Numeric.
    ''' </summary>
    Private Shared Function CreateChartTableLink(system As PrintingSystem, tree As DevExpress.XtraTreeList.TreeList,
                                                 title As String, field As String,
                                                 balances As SilaAccountRegisterBalances,
                                                 visibleIDs As List(Of Long)) As Link
        Dim table As New SilaRtlTablePrint.TableData()
        Dim columns = tree.Columns.Cast(Of TreeListColumn)() _
            .Where(Function(c) c.Visible AndAlso c.OptionsColumn.Printable <> DefaultBoolean.False) _
            .OrderBy(Function(c) c.VisibleIndex).ToArray()
        For Each column In columns
            table.Headers.Add(column.Caption)
            table.Numeric.Add(column.Format.FormatType = FormatType.Numeric)
        Next

        Dim sourceRows = CType(tree.DataSource, DataTable)
        ' Uses the parent map stored on the table when there is one, and otherwise computes it
        ' with ChartParents. Any account that is some row's parent is printed in bold.
        Dim parents = If(TryCast(sourceRows.ExtendedProperties("ChartAuthorizedParents"), Dictionary(Of Long, Long)),
                         ChartParents(sourceRows))
        Dim parentIDs As New HashSet(Of Long)(parents.Values)
        For Each accountID In visibleIDs
            Dim node = tree.FindNodeByKeyID(accountID)
            ' A single unmatched ID aborts the whole link, so no partial printout is produced.
            If node Is Nothing Then Throw New InvalidOperationException("تعذر مطابقة حساب ظاهر مع بيانات الطباعة.")
            Dim values = columns.Select(Function(c) GridText(node, c)).ToArray()
            For i = 0 To columns.Length - 1
                ' In the balance column, an account with more than one visible currency line gets
                ' one line per currency. Each line uses invariant three-decimal format, for
                ' example "1,250.500 name" and "30.000 name". With one line or fewer, the grid
                ' text is kept.
                If columns(i).FieldName = field AndAlso balances IsNot Nothing AndAlso balances.CurrencyLines IsNot Nothing Then
                    Dim currencies As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
                    If balances.CurrencyLines.TryGetValue(accountID, currencies) Then
                        Dim visibleCurrencies = SilaAccountBalanceCellPainter.VisualLines(currencies, balances.Request.BaseCurrencyID)
                        If visibleCurrencies.Count > 1 Then
                            values(i) = String.Join(Environment.NewLine,
                                                   visibleCurrencies.Select(Function(currency) _
                                                       currency.Amount.ToString("n3", Globalization.CultureInfo.InvariantCulture) &
                                                       " " & currency.CurrencyName))
                        End If
                    End If
                End If
            Next
            ' Rows.Count is read before Add, so it is the index of the row about to be added.
            If parentIDs.Contains(accountID) Then table.BoldRows.Add(table.Rows.Count)
            table.Rows.Add(values)
        Next

        ' The font is released when the link is disposed. If link creation throws, it is released
        ' at once.
        Dim header As New Font("Segoe UI", 13, FontStyle.Bold)
        Try
            Dim link = SilaRtlTablePrint.CreateLink(system, table,
                Function(areaArgs) CSng(areaArgs.PageBounds.Top) + 10)
            AddHandler link.Disposed, Sub(s, ev) header.Dispose()
            Return link
        Catch
            header.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Hides the fixed-asset button when the form returns a saved account or runs under a fixed
    ''' parent. Otherwise it is shown only for a saved account under the fixed-asset root, with both
    ''' permissions granted. Any exception hides it.
    ''' </summary>
    Private Sub UpdateFixedAssetTreeButtonState()
        Try
            If BtnOpenFixedAssetCard Is Nothing Then Exit Sub

            If ReturnSavedTreeOnSave OrElse TempParentTreeID <> 0 Then
                BtnOpenFixedAssetCard.Visible = False
                BtnOpenFixedAssetCard.Enabled = False
                Exit Sub
            End If

            Dim CurrentTreeID = OBJ.ToDec(TreeID.Text)
            Dim CanOpenFixedAsset = CurrentTreeID <> 0 AndAlso
                                    FormAccess("الأصول الثابتة", False) AndAlso
                                    FendaTraedAssetUiSupport.HasFixedAssetPermission("BarFixedAssetCard") AndAlso
                                    TempParentTreeID = 0 AndAlso
                                    FendaTraedAssetUiSupport.IsUnderFixedAssetRootAccount(CurrentTreeID)
            BtnOpenFixedAssetCard.Visible = CanOpenFixedAsset
            BtnOpenFixedAssetCard.Enabled = CanOpenFixedAsset
        Catch
            If BtnOpenFixedAssetCard IsNot Nothing Then
                BtnOpenFixedAssetCard.Visible = False
                BtnOpenFixedAssetCard.Enabled = False
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Shows the settlement group only for cash or bank accounts, and clears any settlement account
    ''' otherwise. An exception leaves the controls as they were.
    ''' </summary>
    Private Sub UpdateShiftSettlementControls()
        Try
            If GroupShiftSettlement Is Nothing Then Exit Sub

            Dim AccountType = GetShiftSettlementAccountType()
            Dim IsTreasuryTree = AccountType <> ""
            GroupShiftSettlement.Visible = IsTreasuryTree
            If Not IsTreasuryTree Then
                ShiftSettlementTreeID.Text = 0
                ShiftSettlementTreeName.Text = ""
                Exit Sub
            End If

            LblShiftSettlementTreeName.Text = If(AccountType = "Bank", "حساب تسوية المصرف :", "حساب تسوية الخزينة :")
            If OBJ.ToDec(ShiftSettlementTreeID.Text) = 0 Then
                ShiftSettlementTreeName.Text = ""
            Else
                ShiftSettlementTreeName.Text = SilaShiftService.GetTreeDisplayName(OBJ.ToDec(ShiftSettlementTreeID.Text))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Uses the current account, or its parent when the current account is unsaved. Cash is checked
    ''' before Bank, so an account under both roots counts as Cash. A missing root column or an
    ''' exception gives "".
    ''' </summary>
    Private Function GetShiftSettlementAccountType() As String
        Try
            Dim CurrentTreeID As Long = OBJ.ToDec(TreeID.Text)

            If CurrentTreeID = 0 Then CurrentTreeID = OBJ.ToDec(TreeParentID.Text)

            If CurrentTreeID = 0 OrElse TreeDr Is Nothing Then Return ""

            Dim CashRootID As Long = If(TreeDr.Table.Columns.Contains("TreeID_Khazena"), CLng(OBJ.ToDec(TreeDr("TreeID_Khazena"))), 0L)
            Dim BankRootID As Long = If(TreeDr.Table.Columns.Contains("TreeID_Bank"), CLng(OBJ.ToDec(TreeDr("TreeID_Bank"))), 0L)
            If CashRootID <> 0 AndAlso IsTreeUnderRoot(CurrentTreeID, CashRootID) Then Return "Cash"
            If BankRootID <> 0 AndAlso IsTreeUnderRoot(CurrentTreeID, BankRootID) Then Return "Bank"
        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Only positive levels are cached, so a root whose lookup returns 0 is queried again on the
    ''' next call.
    ''' </summary>
    Private Function TreeRootLevel(rootID As Long) As Long
        Dim cached As Long = 0
        If _treeRootLevels.TryGetValue(rootID, cached) Then Return cached
        Dim resolved As Long = OBJ.ToDec(OBJ.GetValue("SELECT TreeLevel FROM TblTree WHERE TreeID=" & OBJ.ToDec(rootID), "TreeLevel"))
        If resolved > 0 Then _treeRootLevels(rootID) = resolved
        Return resolved
    End Function

    ''' <summary>
    ''' An empty cached name is treated as a miss and read from TblTreeCost instead.
    ''' </summary>
    Private Function TreeCostNameCached(treeCostId As Long) As String
        Dim cached = VelratoInvoiceStartupCache.GetTreeCostName(treeCostId)
        If cached <> "" Then Return cached
        Return OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & treeCostId, "TreeCostName")
    End Function

    ''' <summary>
    ''' Same fallback as TreeCostNameCached: the name is read from TblCurrency when the startup
    ''' cache returns an empty string.
    ''' </summary>
    Private Function CurrencyNameCached(currId As Long) As String
        Dim cached = VelratoInvoiceStartupCache.GetCurrencyName(currId)
        If cached <> "" Then Return cached
        Return OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & currId, "CurrName")
    End Function

End Class
