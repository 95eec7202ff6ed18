' Runs the load sequence of a currency receipt form that handles form types 20 and 19. The handler
' wraps the whole load in one ambient connection. It attaches balance display hooks to both grids,
' document state marks and quick actions on the account fields, then checks the license. It next
' resolves the book either from a preset DocumentType_Sheet or by querying the books of
' FormType_Number and letting the user pick one. It then lays out the form for the type, applies
' prefilled Temp values, and reopens a preselected receipt. A lazily created gate on BtnSave
' serves deferred actions during fast save.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports System.Drawing.Drawing2D

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The ambient connection lets the many queries inside FrmFile_Load share one connection, and
    ''' the Finally ends it even when loading closes the form early through Exit Sub or throws.
    ''' </summary>
    Private Sub FrmFile_LoadEvent(sender As Object, e As EventArgs) Handles MyBase.Load
        OBJ.BeginAmbientConnection()
        Try
            FrmFile_Load(sender, e)
        Finally
            OBJ.EndAmbientConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Every failure path calls Me.Close and then Exit Sub, because Close alone does not stop this
    ''' method from running on.
    ''' </summary>
    Private Sub FrmFile_Load(sender As Object, e As EventArgs)
        ' Existing hooks are disposed before reattaching, so a repeated load does not leave two
        ' hook sets on the same grids.
        If _numberBalanceDa IsNot Nothing Then _numberBalanceDa.Dispose()
        If _numberBalanceMa IsNot Nothing Then _numberBalanceMa.Dispose()
        Dim connString As String = OBJ.SQLconn.ConnectionString
        ' Both grids get the same balance fields, but each lambda captures its own view so the
        ' legacy display writes to the right grid. The getter reads OBJ.SQLconn when it is called,
        ' unlike connString, which holds the string as it was at this point.
        _numberBalanceDa = VelratoNumberDisplayHooks.AttachGrid(
            Me, GridView1, connString, Function() OBJ.SQLconn.ConnectionString,
            VelratoNumberDisplayHooks.ReceiptBalanceFields(),
            Sub(args) VelratoNumberDisplayHooks.ReceiptLegacyDisplay(GridView1, args), Nothing)
        _numberBalanceMa = VelratoNumberDisplayHooks.AttachGrid(
            Me, GridView2, connString, Function() OBJ.SQLconn.ConnectionString,
            VelratoNumberDisplayHooks.ReceiptBalanceFields(),
            Sub(args) VelratoNumberDisplayHooks.ReceiptLegacyDisplay(GridView2, args), Nothing)
        VelratoDocumentStateMark.Attach(Me, GridControl1, LblTitel, DeletedDocumentLable, DonDocumentLable)
        ' Schemas are warmed only when fast save is enabled for ProgDr, but the party resolver is
        ' assigned on every load regardless.
        If VelratoReceiptFastSave.Enabled(ProgDr) Then VelratoReceiptFastSave.WarmSchemas(OBJ.SQLconn.ConnectionString)
        VelratoReceiptFastSave.PartyLeafResolver =
            Function(cn, tr, partyID, controlTreeID)
                Return VelratoPartyLinkService.ResolvePostingAccountWithin(cn, tr, partyID, controlTreeID,
                    "", VelratoPartyLinkService.CurrentUserNumber())
            End Function
        ' The debit and credit account fields pass True to the context builder, while the customer
        ' field below passes False.
        SilaAccountQuickActions.Attach(TreeName_da, TreeID_da,
            Function() CurrencyEsalQuickActionContext(TreeID_da, TreeName_da, True), Nothing)
        SilaAccountQuickActions.Attach(TreeName_ma, TreeID_ma,
            Function() CurrencyEsalQuickActionContext(TreeID_ma, TreeName_ma, True), Nothing)
        SilaAccountQuickActions.Attach(TreeName_Customer, TreeID_Customer,
            Function() CurrencyEsalQuickActionContext(TreeID_Customer, TreeName_Customer, False), Nothing)

        ' FormAccess returning False shows the license warning and closes the form before any book
        ' is looked up.
        If FormAccess(CType(Me.Tag, String), False) = False Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام",
                                "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        BuildChargesTabs()
        Me.WindowState = FormWindowState.Normal
        Dim DT As New DataTable
        ' A preset DocumentType_Sheet loads that one book directly. Otherwise FormType_Number must
        ' be nonzero, and the books of that type, filtered by branch scope and user group, are
        ' offered.
        If DocumentType_Sheet <> 0 Then
            DT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
            ' تحقق الحساب: دفتر المبيعات مشترك أو مرتبط بفرع واحد — دفتر لـ فرع غير
            ' مصرح للمستخدم يبقى مشاهداً (قراءة) فلا يُفتح في جلسة الإدخال.
            If Not IsNothing(DT) AndAlso DT.Rows.Count > 0 AndAlso DT.Columns.Contains("BranchID") _
               AndAlso Not VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(DT.Rows(0)("BranchID"))) Then
                ' Clearing DT sends a book outside the user's branch scope down the same
                ' warning-and-close path as a book that does not exist.
                DT = Nothing
            End If
            If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            End If
            FormType_Number = OBJ.ToDec(DT.Rows(0).Item("DocumentType"), Nothing)
            SelectedSheetName = DT.Rows(0).Item("SheetName")
            SelectedTblEsalNo = DT.Rows(0).Item("TblNoName")
        Else
            If FormType_Number <> 0 Then
                Dim BookCondition As String = VelratoBranchScope.BookCondition("BranchID")
                ' A nonzero user number limits the books to those linked to the user's group, and
                ' a user number of zero skips that filter.
                If OBJ.ToDec(User, Nothing) <> 0 Then
                    BookCondition = BookCondition & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                End If
                ' ORDER BY is appended to BookCondition, so it must stay the last clause. The same
                ' condition is reused in the picker query, which therefore lists books in the same
                ' order. When BookOrderKey returns "0", no ordering is added.
                If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then
                    BookCondition = BookCondition & " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
                End If
                DT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & BookCondition)
                If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                    XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    ' With three matching books, the picker dialog is shown. With exactly one, it
                    ' is taken without prompting. An empty result was already handled above.
                    Dim C As Integer = DT.Rows.Count
                    If C > 1 Then
                        Dim Frm As New FrmSearch
                        Frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & BookCondition
                        Dim DtRes As New DataTable
                        ' The DtRes columns match the aliases in Frm.Query, and the rows are
                        ' prefilled from DT with i set to 0.
                        DtRes.Columns.Add("i", GetType(Integer))
                        DtRes.Columns.Add("no", GetType(Long))
                        DtRes.Columns.Add("name", GetType(String))
                        DtRes.Columns.Add("Col5", GetType(String))
                        For Each Row As DataRow In DT.Rows
                            DtRes.Rows.Add(0, CLng(OBJ.ToDec(Row.Item("SheetID"), Nothing)), Row.Item("SheetName"), Row.Item("TblNoName"))
                        Next
                        Frm.DT = DtRes
                        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                        Frm.Height = 400
                        Frm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                        Try
                            Frm.ShowDialog()
                            ' A ReturnedNo of 0 is treated as a cancelled choice and closes the
                            ' form.
                            If Frm.ReturnedNo = 0 Then
                                Me.Close()
                                Exit Sub
                            Else
                                DocumentType_Sheet = OBJ.ToDec(Frm.ReturnedNo, Nothing)
                                SelectedSheetName = Frm.ReturnedName
                                SelectedTblEsalNo = Frm.ReturnedCol5
                            End If
                        Finally
                            Frm.Dispose()
                        End Try
                        ' This narrows DT to the chosen book so later reads of DT.Rows(0) use it.
                        ' If the returned id is not among the listed rows, the book is queried
                        ' afresh.
                        Dim filtered = DT.Select("SheetID=" & DocumentType_Sheet)
                        If filtered.Length > 0 Then
                            DT = filtered.CopyToDataTable()
                        Else
                            DT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
                        End If
                        If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                            XtraMessageBox.Show("يجـب إخـتـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Me.Close()
                            Exit Sub
                        End If
                    ElseIf C = 1 Then
                        DocumentType_Sheet = OBJ.ToDec(DT.Rows(0).Item("SheetID"), Nothing)
                        SelectedSheetName = DT.Rows(0).Item("SheetName")
                        SelectedTblEsalNo = DT.Rows(0).Item("TblNoName")
                    End If
                End If
            Else
                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            End If
        End If
        ' This is the final guard for every path. It needs a book row, a nonzero form type and
        ' book id, and a non-empty number table name. In the preset path, FormType_Number came
        ' from the book's DocumentType column.
        If IsNothing(DT) OrElse DT.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or SelectedTblEsalNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        Me.Text = SelectedSheetName
        Dim TblSheetDr As DataRow = DT.Rows(0)
        VelratoDocumentNumbering.ApplyNumberEditor(DocumentNo, TblSheetDr)
        ' A TblSheet result without a BranchID column gives branch 0.
        _sheetBranchId = If(DT.Columns.Contains("BranchID"),
                            SilaDimensionTags.ToId(TblSheetDr("BranchID")), 0L)
        VelratoBranchBookNotice.ShowOnce(Me, CLng(DocumentType_Sheet), _sheetBranchId, SaveStatus, Nothing)

        ' The book's default currency, cost centres and accounts are read as Long, and are kept
        ' for later code on this form.
        Sheet_EsalCurrID = CLng(OBJ.ToDec(TblSheetDr("EsalCurrID"), Nothing))
        Sheet_EsalTreeCostID_ma = CLng(OBJ.ToDec(TblSheetDr("EsalTreeCostID_ma"), Nothing))
        Sheet_EsalTreeCostID_da = CLng(OBJ.ToDec(TblSheetDr("EsalTreeCostID_da"), Nothing))

        Sheet_EsalTreeID_ma = CLng(OBJ.ToDec(TblSheetDr("EsalTreeID_ma"), Nothing))
        Sheet_EsalTreeID_da = CLng(OBJ.ToDec(TblSheetDr("EsalTreeID_da"), Nothing))
        ' The original positions are captured before any change, so type 19 can swap the two group
        ' boxes.
        Dim MyMaLocation As Point = GroupMa.Location
        Dim MyDaLocation As Point = GroupDa.Location
        ' For type 20, TempTreeID fills the credit side, and the captions describe selling foreign
        ' currency. For type 19, it fills the debit side, the groups swap places and the captions
        ' describe buying.
        If FormType_Number = 20 Then
            LblTitel.Text = SelectedSheetName
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightSteelBlue)
            TblEsalNo = SelectedTblEsalNo
            TreeID_da.Text = TempTreeID
            TreeName_da.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "TreeName")
            CurrEsalAlQema_da.Text = TempAlqema
            CurrEsalAlQema_ma.Text = TempAlqema
            EsalNote.Text = TempNote
            CurrCost_da.ReadOnly = False
            GroupDa.Text = "دائن - الحساب الذي سُحب منه رصيد العملة الأجنبية المباعة"
            GroupMa.Text = "مدين - الحساب الذي استلمت فيه المبلغ الناتج من البيع"
            IsReEnterQema_ma.Visible = True
            CurrSarf_da.Visible = True
            LblCurrSarf_da.Visible = True
            EsalAlQema_da.Properties.ReadOnly = False
            GroupCustomer.Visible = True
            EsalNote.Height = 72
        ElseIf FormType_Number = 19 Then
            LblTitel.Text = SelectedSheetName
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.Orange)
            TblEsalNo = SelectedTblEsalNo
            GroupDa.Location = MyMaLocation
            GroupMa.Location = MyDaLocation
            TreeID_ma.Text = TempTreeID
            TreeName_ma.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "TreeName")
            CurrEsalAlQema_da.Text = TempAlqema
            CurrEsalAlQema_ma.Text = TempAlqema
            EsalNote.Text = TempNote
            CurrCost_da.ReadOnly = True
            CurrCost_ma.ReadOnly = True
            CurrSarf_ma.Visible = True
            LblCurrSarf_ma.Visible = True
            EsalAlQema_ma.Properties.ReadOnly = False
            GroupMa.Text = "مدين - الحساب الذي استقبلت فيه العملة المشتراة"
            GroupDa.Text = "دائن - الحساب الذي سُحِب منه المبلغ لشراء العملة"
        End If
        ' The project and branch fields are configured after the type layout and before
        ' BtnNew_Click prepares a new document.
        SilaDimensionUi.ApplyProjectField(ProjectName, LabelProject, Nothing, Nothing, -1, ProjectID, ProjectItemID)
        SilaDimensionUi.ApplyBranchField(BranchID, BranchName, LabelBranch, AlqemaText_da)
        BtnNew_Click(Nothing, Nothing)

        ' The account, amounts and note were already set above. They are applied again here after
        ' BtnNew_Click, so the prefill holds whatever that handler does to the fields.
        If TempTreeID <> 0 Then
            If FormType_Number = 20 Then
                TreeID_da.Text = TempTreeID
                TreeName_da.Text = OBJ.GetValue("SELECT (CONVERT(nvarchar, TreeNum) + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "TreeName")
                ' Both inner branches call the same helper, so the balance text does not depend on
                ' the type here.
                If FormType_Number = 19 Then
                    TreeMelsavel_da.Text = CurrencyBranchBalanceText()
                ElseIf FormType_Number = 20 Then
                    TreeMelsavel_da.Text = CurrencyBranchBalanceText()
                End If
                CurrEsalAlQema_da.Text = TempAlqema
                CurrEsalAlQema_ma.Text = TempAlqema
                EsalNote.Text = TempNote
                ' For type 20, a nonzero KhazenaID of the user fills the debit side. For type 19
                ' (below), it fills the credit side, which is always the side opposite TempTreeID.
                If FormType_Number = 20 AndAlso UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr.Item("KhazenaID"), Nothing) <> 0 Then
                    TreeID_ma.Text = UserDr.Item("KhazenaID")
                    TreeName_ma.Text = OBJ.GetValue("SELECT (CONVERT(nvarchar, TreeNum) + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "TreeName")
                    If FormType_Number = 20 Then
                        TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                    ElseIf FormType_Number = 19 Then
                        TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                    End If
                End If
            ElseIf FormType_Number = 19 Then
                TreeID_ma.Text = TempTreeID
                TreeName_ma.Text = OBJ.GetValue("SELECT (CONVERT(nvarchar, TreeNum) + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "TreeName")
                If FormType_Number = 20 Then
                    TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                ElseIf FormType_Number = 19 Then
                    TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                End If
                CurrEsalAlQema_da.Text = TempAlqema
                CurrEsalAlQema_ma.Text = TempAlqema
                EsalNote.Text = TempNote
                If FormType_Number = 19 AndAlso UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr.Item("KhazenaID"), Nothing) <> 0 Then
                    TreeID_da.Text = UserDr.Item("KhazenaID")
                    TreeName_da.Text = OBJ.GetValue("SELECT (CONVERT(nvarchar, TreeNum) + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "TreeName")
                    If FormType_Number = 19 Then
                        TreeMelsavel_da.Text = CurrencyBranchBalanceText()
                    ElseIf FormType_Number = 20 Then
                        TreeMelsavel_da.Text = CurrencyBranchBalanceText()
                    End If
                End If
            End If
            ' Balances are queued only after both account sides have been filled.
            QueueCurrencyBranchBalances()
            If TempCurrID <> 0 Then
                CurrID_da.Text = TempCurrID
                CurrID_ma.Text = TempCurrID
                ' A nonzero TempCurrSarf is passed through CurrencyRateOrOne. Otherwise the
                ' currency's stored CurrSarf from TblCurrency is used. Both sides then show the
                ' same rate at four decimals.
                If TempCurrSarf <> 0 Then
                    CurrSarf_da.Text = OBJ.ToDec(CurrencyRateOrOne(TempCurrID, TempCurrSarf), "n4")
                    CurrSarf_ma.Text = OBJ.ToDec(CurrencyRateOrOne(TempCurrID, TempCurrSarf), "n4")
                Else
                    Dim Currsarf As Object = CurrencyRateOrOne(TempCurrID, OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(TempCurrID, Nothing), "CurrSarf"))
                    CurrSarf_da.Text = OBJ.ToDec(Currsarf, "n4")
                    CurrSarf_ma.Text = OBJ.ToDec(Currsarf, "n4")
                End If
                ' Only the text before the first hyphen is kept, so "USD - Dollar" becomes "USD".
                ' A name without a hyphen is kept whole.
                CurrName_da.Text = TempCurrName.Split("-"c)(0).Trim
                CurrName_ma.Text = TempCurrName.Split("-"c)(0).Trim
                ' The amount handlers are called directly so that the derived values are
                ' recalculated with the currency and rate just set.
                CurrEsalAlQema_da_TextChanged(Nothing, Nothing)
                CurrEsalAlQema_ma_TextChanged(Nothing, Nothing)
            End If
        End If
        ' The foreign rate field is refreshed on every load, whether or not prefilled values were
        ' applied.
        UpdateForeignRateField()
        ' A preselected receipt is opened through the key-down lookup. SelectedEsalID is then
        ' cleared so the next load does not reopen it.
        If SelectedEsalID <> 0 Then
            EsalID.Text = SelectedEsalID
            EsalID_KeyDown(Nothing, Nothing, False)
            SelectedEsalID = 0
        End If
    End Sub

    ''' <summary>
    ''' The gate is created on first access and bound to this form and BtnSave, and the same
    ''' instance is returned afterwards.
    ''' </summary>
    Private ReadOnly Property FastSaveGate As SilaFastSaveGate
        Get
            If _fastSaveGate Is Nothing Then _fastSaveGate = New SilaFastSaveGate(Me, BtnSave)
            Return _fastSaveGate
        End Get
    End Property

    ''' <summary>
    ''' Passes the action to the gate's Defer and returns the Boolean that Defer reports.
    ''' </summary>
    Private Function DeferWhileFastSaving(ByVal action As System.Action) As Boolean
        Return FastSaveGate.Defer(action)
    End Function

End Class
