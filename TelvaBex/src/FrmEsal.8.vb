' Prepares the receipt form when it loads. It attaches the grid display hooks and account helpers,
' then checks the user's access. Next it settles on one book (sheet): an explicit sheet id, the
' only book left after branch and user-group filtering, or one picked by the user. It copies that
' book's defaults into form fields, arranges the screen for document type 8, 9 or 12, and starts a
' new entry. Values passed in through the Temp* and Selected* fields are then applied on top. Any
' failure to settle on a book shows a warning and closes the form.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing.Reader
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Charts.Model
Imports DevExpress.Data.ExpressionEditor
Imports DevExpress.Diagram.Core.Shapes.Native
Imports DevExpress.Utils.MVVM.Services
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPivotGrid.PLinq.Expressions
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraScheduler.Outlook.Interop
Imports MessagingToolkit.QRCode.Codec
Imports Renci.SshNet
Imports Telegram.Bot.Requests
Imports Telegram.Bot.Types
Imports TwainDotNet.TwainNative
Imports TwainDotNet.WinFroms

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmEsal_Load(sender As Object, e As EventArgs)

        ' Dispose the previous hook before attaching again, so a second Load call leaves only one
        ' display hook bound to GridView1.
        If _receiptNumberDisplay IsNot Nothing Then _receiptNumberDisplay.Dispose()
        ' The connection string is passed twice: once as a value and once as a function, so the
        ' hook can read it again later. The lambda supplies the legacy display text for receipt
        ' columns.
        _receiptNumberDisplay = VelratoNumberDisplayHooks.AttachGrid(Me, GridView1, OBJ.SQLconn.ConnectionString, Function() OBJ.SQLconn.ConnectionString, VelratoNumberDisplayHooks.ReceiptBalanceFields(),
            Sub(args As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) VelratoNumberDisplayHooks.ReceiptLegacyDisplay(GridView1, args), Nothing)

        ' The watermark on GridControl1 follows BtnWaithigEsalMesg.Visible and is re-evaluated
        ' through the function, not fixed at attach time.
        SilaPendingDocumentWatermark.Attach(GridControl1, Function() BtnWaithigEsalMesg.Visible,
            BtnWaithigEsalMesg)
        VelratoDocumentStateMark.Attach(Me, GridControl1, LblTitel,
            DeletedDocumentLable, DonDocumentLable, BtnWaithigEsalMesg)
        ' Schema warming runs only when fast save is enabled for the current ProgDr.
        If VelratoReceiptFastSave.Enabled(ProgDr) Then
            VelratoReceiptFastSave.WarmSchemas(OBJ.SQLconn.ConnectionString)
        End If
        ' The resolver is assigned through the type name, so every load replaces it. It resolves a
        ' party's posting account inside the caller's connection and transaction, using an empty
        ' string and the current user number.
        VelratoReceiptFastSave.PartyLeafResolver = Function(partyConnection As SqlConnection, partyTransaction As SqlTransaction, partyID As Long, controlTreeID As Long) VelratoPartyLinkService.ResolvePostingAccountWithin(partyConnection, partyTransaction, partyID, controlTreeID, "", VelratoPartyLinkService.CurrentUserNumber())

        ' The da and ma account fields each get quick actions. Their context is built lazily from
        ' the matching id/name pair.
        SilaAccountQuickActions.Attach(TreeName_da, TreeID_da, Function() EsalQuickActionContext(TreeID_da, TreeName_da), Nothing)
        SilaAccountQuickActions.Attach(TreeName_ma, TreeID_ma, Function() EsalQuickActionContext(TreeID_ma, TreeName_ma), Nothing)

        ' The previous flag values are saved, so the Finally block restores them. Any Exit Sub
        ' inside the Try still runs Finally.
        Dim PrevLoading As Boolean = IsLoadingEsal, PrevProgramatic As Boolean = IsProgrammaticUpdate
        IsLoadingEsal = True
        IsProgrammaticUpdate = True
        ' Runs before the Try, so the hospital group's visibility is set even when access is
        ' refused below.
        GroupHospital.Visible = HospitalAdmissionLinkAllowed()
        Try
            ' Access is looked up by the form's Tag. When it is denied, a warning is shown and the
            ' form closes.
            If Not GlobalVariables.FormAccess(CType(Me.Tag, String), False) Then

                XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close() : Exit Sub
            Else
                Me.WindowState = FormWindowState.Normal

                Dim Res As New DataTable

                ' Book resolution has three paths: an explicit sheet id, a document type that
                ' lists candidate books, or neither, which closes the form.
                If DocumentType_Sheet <> 0 Then
                    Res = GetEsalSheetById(DocumentType_Sheet)
                    ' If the book's branch is outside the allowed scope, Res is cleared. The next
                    ' line then reports a missing book and closes the form.
                    If Not IsNothing(Res) AndAlso Res.Rows.Count > 0 AndAlso Res.Columns.Contains("BranchID") AndAlso Not VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(Res.Rows(0)("BranchID"))) Then Res = Nothing
                    If IsNothing(Res) OrElse Res.Rows.Count = 0 Then XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
                    FormType_Number = OBJ.ToDec(Res.Rows(0)("DocumentType"))
                    SelectedSheetName = Res.Rows(0)("SheetName")
                    SelectedTblEsalNo = Res.Rows(0)("TblNoName")
                ElseIf FormType_Number <> 0 Then
                    ' BookWhere is appended right after the DocumentType condition, here and in
                    ' the picker query below. It must therefore be empty or start with its own
                    ' connector.
                    Dim BookWhere As String = VelratoBranchScope.BookCondition("BranchID")
                    ' With a nonzero user, only books linked to that user's group through
                    ' TblGroupAndSheet are kept.
                    If OBJ.ToDec(User) <> 0 Then BookWhere = BookWhere & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    ' The ORDER BY is added to BookWhere itself, so it also ends the picker query
                    ' built from BookWhere.
                    If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then BookWhere = BookWhere & " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
                    Res = GetEsalSheetsByDocumentType(FormType_Number, BookWhere)

                    If IsNothing(Res) OrElse Res.Rows.Count = 0 Then XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
                    Dim Count As Integer = Res.Rows.Count
                    ' Example: three books are returned and the session branch owns exactly one.
                    ' Res is narrowed to that row and Count becomes 1, so the picker is skipped.
                    ' _forceBookPicker disables this narrowing.
                    If Count > 1 AndAlso Not _forceBookPicker Then
                        Dim SessionBook As DataRow = VelratoBranchScope.SingleSessionBranchBook(Res, "BranchID")
                        If SessionBook IsNot Nothing Then
                            ' Clone copies only the schema, and ImportRow adds the one session
                            ' row. Res therefore keeps all its columns.
                            Dim Filtered As DataTable = Res.Clone()
                            Filtered.ImportRow(SessionBook)
                            Res = Filtered
                            Count = 1
                        End If
                    End If
                    ' The force flag is cleared right after use, so it applies to one load only.
                    _forceBookPicker = False
                    If SilaBranchSession.Active() Then LblTitel.ToolTip = "انقر مرتين لاختيار دفتر آخر"
                    ' With several books left, the user picks one. A ReturnedNo of 0 means nothing
                    ' was chosen, and the form closes.
                    If Count > 1 Then
                        Dim Fsh As New FrmSearch()
                        ' Col5 carries TblNoName so the picked book's number-table name comes back
                        ' with the choice.
                        Dim SQ As String = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5" &
                                           VelratoBranchScope.BookBranchPickerColumn("TblSheet.BranchID") &
                                           " FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & BookWhere
                        Fsh.Query = SQ
                        Fsh.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                        VelratoBranchScope.ShowBookBranchColumn(Fsh)
                        Fsh.Height = 400
                        Fsh.Text = "الـرجـاء إخـتـيـار دفـتـر"
                        ' Results are read inside the Using block, before the picker form is
                        ' disposed.
                        Using Fsh
                            Fsh.ShowDialog()
                            If Fsh.ReturnedNo = 0 Then Me.Close() : Exit Sub
                            DocumentType_Sheet = OBJ.ToDec(Fsh.ReturnedNo)
                            SelectedSheetName = Fsh.ReturnedName
                            SelectedTblEsalNo = Fsh.ReturnedCol5
                        End Using

                        ' The sheet is read again by id because the picker returns only id, name
                        ' and Col5. The steps below need the book's full row.
                        Res = GetEsalSheetById(DocumentType_Sheet)
                        If IsNothing(Res) OrElse Res.Rows.Count = 0 Then XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
                    ElseIf Count = 1 Then
                        ' With one book, its row is already in Res and is used directly. It must
                        ' carry the same columns read below.
                        DocumentType_Sheet = OBJ.ToDec(Res.Rows(0)("SheetID"))
                        SelectedSheetName = Res.Rows(0)("SheetName")
                        SelectedTblEsalNo = Res.Rows(0)("TblNoName")
                    End If
                Else
                    XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
                End If

                ' Final guard. A usable row, a document type, a sheet id and a non-empty
                ' number-table name are all required before any of them is used.
                If (IsNothing(Res) OrElse Res.Rows.Count = 0) Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or SelectedTblEsalNo = "" Then XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
                Me.Text = SelectedSheetName
                Dim NoRow As DataRow = Res.Rows(0)
                VelratoDocumentNumbering.ApplyNumberEditor(DocumentNo, NoRow)
                ' The branch defaults to 0 when the sheet row has no BranchID column.
                _sheetBranchId = If(Res.Columns.Contains("BranchID"),
                                    SilaDimensionTags.ToId(NoRow("BranchID")), 0L)
                VelratoBranchBookNotice.ShowOnce(Me, CLng(DocumentType_Sheet), _sheetBranchId, SaveStatus, Nothing)
                ' The book's default currency, cost-centre and account ids are kept in Sheet_*
                ' fields for later steps.
                Sheet_EsalCurrID = OBJ.ToDec(NoRow("EsalCurrID"))
                Sheet_EsalTreeCostID_ma = OBJ.ToDec(NoRow("EsalTreeCostID_ma"))
                Sheet_EsalTreeCostID_da = OBJ.ToDec(NoRow("EsalTreeCostID_da"))
                Sheet_EsalTreeID_ma = OBJ.ToDec(NoRow("EsalTreeID_ma"))
                Sheet_EsalTreeID_da = OBJ.ToDec(NoRow("EsalTreeID_da"))
                Sheet_EsalTreeID_ma2 = OBJ.ToDec(NoRow("EsalTreeID_ma2"))
                Sheet_EsalTreeID_da2 = OBJ.ToDec(NoRow("EsalTreeID_da2"))
                Sheet_ChEsalSarfDriver = OBJ.ToDec(NoRow("ChEsalSarfDriver"))
                ' Grid row order depends on the type. For type 9, GroupMa goes to row 1 and
                ' GroupDa to row 3; for 8 and 12 it is the reverse.
                ReceiptBodyGrid.SetRow(GroupDa, If(FormType_Number = 9, 3, 1))
                ReceiptBodyGrid.SetRow(GroupMa, If(FormType_Number = 9, 1, 3))
                ' Each type gets its own title colour and pre-fills the account side that receives
                ' TempTreeID: da for 8 and 12, ma for 9.
                If FormType_Number = 8 Then
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, System.Drawing.Color.MediumSeaGreen)
                    TblEsalNo = SelectedTblEsalNo
                    TreeID_da.Text = TempTreeID
                    TreeName_da.Text = GetTreeDisplayName(TreeID_da.Text, True)
                    CurrEsalAlQema.Text = TempAlqema
                    EsalNote.Text = TempNote
                    XtraTabPageFatora.Text = "فواتير المبيعات"
                ElseIf FormType_Number = 9 Then
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, System.Drawing.Color.LightCoral)
                    TblEsalNo = SelectedTblEsalNo
                    ' When Load is raised as an event (e is not Nothing), type 9 applies the same
                    ' row order set above again.
                    If Not IsNothing(e) Then ReceiptBodyGrid.SetRow(GroupDa, 3) : ReceiptBodyGrid.SetRow(GroupMa, 1)
                    TreeID_ma.Text = TempTreeID
                    TreeName_ma.Text = GetTreeDisplayName(TreeID_ma.Text, True)
                    CurrEsalAlQema.Text = TempAlqema
                    EsalNote.Text = TempNote
                    XtraTabPageFatora.Text = "فواتير المشتريات"
                ElseIf FormType_Number = 12 Then
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, System.Drawing.Color.LightBlue)
                    TblEsalNo = SelectedTblEsalNo
                    TreeID_da.Text = TempTreeID
                    TreeName_da.Text = GetTreeDisplayName(TreeID_da.Text, True)
                    CurrEsalAlQema.Text = TempAlqema
                    EsalNote.Text = TempNote
                End If
                ' The invoices tab is shown unless SystemType is 4. The driver-sheet check below
                ' runs later and can hide it again.
                If ProgDr("SystemType") <> 4 Then XtraTabPageFatora.PageVisible = True

                ' When work orders are not visible, their controls are both disabled and hidden,
                ' so they cannot take input.
                If Not SilaReportDimensions.WorkOrdersVisible() Then

                    GarmetraAmalName.Enabled = False : GarmetraAmalHarakaType.Enabled = False
                    GarmetraAmalName.Visible = False : GarmetraAmalHarakaType.Visible = False
                    LabelControl37.Visible = False
                    LabelControl56.Visible = False
                End If
                SilaDimensionUi.ApplyProjectField(ProjectName, LabelProject, Nothing, Nothing, -1, ProjectID, ProjectItemID)
                SilaDimensionUi.ApplyBranchField(BranchID, BranchName, LabelBranch, Nothing)

                ' Driver sheets lock the amount and swap the invoices tab for the Welvezo tab.
                If (Sheet_ChEsalSarfDriver = 1) Then
                    CurrEsalAlQema.ReadOnly = True
                    XtraTabPageWelvezo.PageVisible = True
                    XtraTabPageFatora.PageVisible = False
                Else
                    CurrEsalAlQema.ReadOnly = False
                    XtraTabPageWelvezo.PageVisible = False
                End If

                ' A new entry is started after the book setup. Caller-supplied values are applied
                ' again below, but only when TempTreeID is nonzero.
                BtnNew_Click(Nothing, Nothing)

                If TempTreeID <> 0 Then


                    ' For types 8 and 12, TempTreeID fills the da side. The user's KhazenaID, when
                    ' nonzero, fills the ma side, each with its branch balance text.
                    If FormType_Number = 8 Or FormType_Number = 12 Then
                        TreeID_da.Text = TempTreeID
                        TreeName_da.Text = GetTreeDisplayName(TreeID_da.Text, True)
                        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                        Else
                            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                        End If
                        ' Per-currency balances are refreshed for the account just placed on the
                        ' da side.
                        RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_da.Text))
                        CurrEsalAlQema.Text = TempAlqema
                        CurrEsalAlkhasm.Text = TempAlkasm
                        EsalNote.Text = TempNote
                        ' Focus and selection are put on the amount so the user can overwrite it
                        ' at once.
                        CurrEsalAlQema.Select()
                        CurrEsalAlQema.SelectAll()

                        If (FormType_Number = 8 Or FormType_Number = 12) AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("KhazenaID")) <> 0 Then
                            TreeID_ma.Text = UserDr("KhazenaID")
                            TreeName_ma.Text = GetTreeDisplayName(TreeID_ma.Text, True)
                            If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                                TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                            Else
                                TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                            End If
                        End If
                    ElseIf FormType_Number = 9 Then
                        TreeID_ma.Text = TempTreeID
                        TreeName_ma.Text = GetTreeDisplayName(TreeID_ma.Text, True)
                        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                        Else
                            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                        End If
                        RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_ma.Text))
                        CurrEsalAlQema.Text = TempAlqema
                        CurrEsalAlkhasm.Text = TempAlkasm
                        EsalNote.Text = TempNote
                        CurrEsalAlQema.Select()
                        CurrEsalAlQema.SelectAll()

                        If FormType_Number = 9 AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("KhazenaID")) <> 0 Then
                            TreeID_da.Text = UserDr("KhazenaID")
                            TreeName_da.Text = GetTreeDisplayName(TreeID_da.Text, True)
                            If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                                TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                            Else
                                TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                            End If
                        End If
                    End If

                    ' Invoice, expense and item links from the caller are copied into the form's
                    ' hidden fields.
                    FatoraID.Text = OBJ.ToDec(TempFatoraID)
                    FatoraType.Text = OBJ.ToDec(TempFatoraType)
                    FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID)
                    ItemID.Text = OBJ.ToDec(TempItemID)
                    ' A caller currency replaces the default. TempCurrSarf is used when nonzero;
                    ' otherwise the rate comes from TblCurrency.
                    If TempCurrID <> 0 Then
                        CurrID.Text = TempCurrID
                        If TempCurrSarf <> 0 Then
                            CurrSarf.Text = OBJ.ToDec(CurrencyRateOrOne(TempCurrID, TempCurrSarf), "n4")
                        Else
                            ' The first lookup asks GetValue for the CurrCost field. If that
                            ' yields 0, the same query is read for the CurrSarf field. The result
                            ' is formatted to four decimals.
                            Dim ASar = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(TempCurrID), "CurrCost"))

                            If ASar = 0 Then
                                ASar = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(TempCurrID), "CurrSarf"))
                            End If
                            CurrSarf.Text = OBJ.ToDec(CurrencyRateOrOne(TempCurrID, ASar), "n4")
                        End If

                        ' Only the text before the first dash is kept, so "USD - Dollar" becomes
                        ' "USD". Text with no dash is kept whole after trimming.
                        CurrName.Text = TempCurrName.Split("-"c)(0).Trim
                        ' The amount handler is called directly so totals that depend on the new
                        ' rate are recalculated.
                        CurrEsalAlQema_TextChanged(Nothing, Nothing)
                    End If
                End If

                ' A preselected work order is loaded only when it matches
                ' TempGarmetraAmalDocumentType. The movement type is then set to index 1.
                If SelectedGarmetraAmalID <> 0 Then
                    Dim sql As String = "SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(SelectedGarmetraAmalID) & " AND DocumentType=" & OBJ.ToDec(TempGarmetraAmalDocumentType) & ""
                    Dim oDt As DataTable = OBJ.GetDataTable(sql)
                    If Not IsNothing(oDt) AndAlso oDt.Rows.Count > 0 Then
                        GarmetraAmalID.Text = oDt.Rows(0).Item("GarmetraAmalID")
                        GarmetraAmalState.Text = oDt.Rows(0).Item("GarmetraAmalState")
                        GarmetraAmalName.Text = GarmetraAmalID.Text & " - " & oDt.Rows(0).Item("GarmetraAmalName")
                        GarmetraAmalHarakaType.SelectedIndex = 1
                    End If
                End If

                ' Hospital admission linking applies only to type 8 receipts, and only when the
                ' link is allowed.
                If IsHospitalEsal AndAlso FormType_Number = 8 AndAlso SelectedEnterNo <> 0 AndAlso HospitalAdmissionLinkAllowed() Then
                    EnterNo.Text = SelectedEnterNo
                    LoadHospitalEnterNoAccount()
                End If

                ' Driver sheets take the city, list price and driver values passed in from the
                ' caller. The city name is looked up by id.
                If (Sheet_ChEsalSarfDriver = 1) Then
                    WelvezoNaqlCityID.Text = SelectedWelvezoNaqlCityID
                    WelvezoNaqlCityName.Text = OBJ.GetValue("SELECT WelvezoNaqlCityName FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=" & SelectedWelvezoNaqlCityID, "WelvezoNaqlCityName")
                    WelvezoNaqlListPrice.Text = SelectedWelvezoNaqlListPrice
                    ' When SelectedWelvezoHajezType is 0, WelvezoHomola is fixed from
                    ' SelectedWelvezoHajezKmia and locked. WelvezoSafy takes the driver value to
                    ' three decimals.
                    If SelectedWelvezoHajezType = 0 Then
                        WelvezoHomola.Text = SelectedWelvezoHajezKmia
                        WelvezoHomola.ReadOnly = True
                        WelvezoSafy.Text = OBJ.ToDec(SelectedDriverQema, "n3")
                    End If
                    WelvezoDriverName.Select()
                    WelvezoDriverName.SelectAll()
                End If

                ' An existing receipt is opened through its key handler with False as the third
                ' argument. SelectedEsalID is then reset so a later load does not reopen it.
                If SelectedEsalID <> 0 Then
                    EsalID.Text = SelectedEsalID
                    EsalID_KeyDown(Nothing, Nothing, False)
                    SelectedEsalID = 0
                End If

                ' Rows are synced last, after every field above has its final value.
                SyncReceiptRows()

            End If
        Finally
            ' The caller's loading and programmatic-update flags are restored on every exit path.
            IsLoadingEsal = PrevLoading : IsProgrammaticUpdate = PrevProgramatic
        End Try

    End Sub

End Class
