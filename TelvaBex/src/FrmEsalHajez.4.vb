' Loads the receipt-hold form. The Load handler wraps the real loading routine in an ambient
' connection. That routine attaches document-state, classification and account quick-action
' helpers, then settles which sheet the form works on: either a preset sheet ID, or a query of
' sheets for the form's document type with a picker when more than one matches. The chosen sheet
' row supplies the numbering and the default account, cost and percentage IDs kept in Sheet_
' fields, after which a new document is started and, when one was requested, an existing receipt
' is opened. CanUseFastSave reads those sheet fields and the current editor values to decide
' whether a save may take the fast path, and a lazily built gate defers actions while such a save
' runs.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Filled from the sheet row's EsalHajezCurrID column once a sheet has been chosen during load.
    ''' </summary>
    Dim Sheet_EsalHajezCurrID As Long

    ' <summary>DB-free debit side assigned in Sila Fast Save pending mode.</summary>

    Private Sub FrmEsalHajez_LoadEvent(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The ambient connection is opened before loading and ended in Finally, so it is closed
        ' even when loading leaves early through Close and Exit Sub, or throws.
        OBJ.BeginAmbientConnection()
        Try : FrmEsalHajez_Load(sender, e) : Finally : OBJ.EndAmbientConnection() : End Try
    End Sub

    ''' <summary>
    ''' Not bound to the Load event itself, so its many early exits still pass through the caller's
    ''' Finally block.
    ''' </summary>
    Private Sub FrmEsalHajez_Load(sender As Object, e As EventArgs)

        ' Document-state and classification framework.
        VelratoDocumentStateMark.Attach(Me, GroupQema, LblTitel, DeletedDocumentLable, DonDocumentLable, BtnWaithigEsalMesg, ReturnEsalDocumentLable)
        ' The helper is given a predicate evaluated when it is needed: editing state holds when
        ' QaidID is positive, DonDocumentLable is visible and User is non-zero.
        VelratoDocumentEditState.Attach(Me, Function() OBJ.ToDec(QaidID.Text) > 0 AndAlso DonDocumentLable.Visible AndAlso OBJ.ToDec(User) <> 0, QaidID, DonDocumentLable)
        ' Entry classification: attach once.
        If Not _classificationAttached Then
            ' The flag is set before attaching, so loading the same instance again does not attach
            ' the classification binding a second time.
            _classificationAttached = True
            ' The identity lambda reads EsalID and the sheet when it is called, so it follows
            ' whichever receipt is loaded later; the stored-value callback ignores its argument.
            VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
                Function() New VelratoDocumentClassificationIdentity("receipt", OBJ.ToDec(EsalID.Text), OBJ.ToDec(DocumentType_Sheet)),
                Function() "",
                Sub(stored) Return,
                EsalID, DocumentWait, DonDocumentLable)
        End If

        ' Sila Fast Save: warm the schemas here, with the concrete connection
        ' string, so pressing Save does not trigger it.  When Fast Save is
        ' disabled the warmup never runs.
        If VelratoReceiptFastSave.Enabled(ProgDr) Then
            VelratoReceiptFastSave.WarmSchemas(OBJ.SQLconn.ConnectionString)
        End If
        ' Sila Fast Save: the credit side of the receipt is resolved to its
        ' posting account within the save connection and transaction.
        VelratoReceiptFastSave.PartyLeafResolver = Function(partyConnection As SqlConnection, partyTransaction As SqlTransaction, partyID As Long, controlTreeID As Long) _
            VelratoPartyLinkService.ResolvePostingAccountWithin(partyConnection, partyTransaction, partyID, controlTreeID, "", VelratoPartyLinkService.CurrentUserNumber())

        '---------------------------------------------------------------------
        SilaAccountQuickActions.Attach(TreeName_da, TreeID_da,
            Function() HajezQuickActionContext(TreeID_da, TreeName_da), Nothing)

        ' Both party editors get the same wiring, each with a context built from its own ID and
        ' name editors.
        SilaAccountQuickActions.Attach(TreeName_ma, TreeID_ma,
            Function() HajezQuickActionContext(TreeID_ma, TreeName_ma), Nothing)

        ' The license check runs after the helpers are attached; on refusal the form closes and
        ' loading stops before any sheet query.
        If Not GlobalVariables.FormAccess(Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Close()
            Return
        End If

        WindowState = FormWindowState.Normal

        ' Holds the candidate sheet rows; every branch below either leaves at least one row here
        ' or closes the form.
        Dim ReadtblNumTbl As New DataTable

        ' Preset path: the sheet was chosen before the form opened, so the form type is taken from
        ' that sheet rather than the other way round.
        If DocumentType_Sheet <> 0 Then
            ReadtblNumTbl = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
            'Branch scope: do not open a sheet the user's branch cannot see.
            If Not IsNothing(ReadtblNumTbl) AndAlso ReadtblNumTbl.Rows.Count > 0 AndAlso _
               ReadtblNumTbl.Columns.Contains("BranchID") AndAlso _
               Not VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(ReadtblNumTbl.Rows(0)("BranchID"))) Then
                ' Clearing the table makes the next check treat a sheet outside the branch scope
                ' exactly like a missing one.
                ReadtblNumTbl = Nothing
            End If
            If IsNothing(ReadtblNumTbl) OrElse ReadtblNumTbl.Rows.Count = 0 Then
                XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Close() : Exit Sub
            Else
                FormType_Number = OBJ.ToDec(ReadtblNumTbl.Rows(0).Item("DocumentType"))
                SelectedSheetName = ReadtblNumTbl.Rows(0).Item("SheetName")
                SelectedTblEsalNo = ReadtblNumTbl.Rows(0).Item("TblNoName")
            End If
        ElseIf FormType_Number <> 0 Then
            ' The filter is appended to both the sheet query and the picker query: branch scope
            ' first, then the user's group sheets when User is non-zero, then an ORDER BY when the
            ' scope supplies an order key. ORDER BY has to come last because it is concatenated
            ' after the WHERE conditions.
            Dim SheetCondition As String
            SheetCondition = VelratoBranchScope.BookCondition("BranchID")
            If OBJ.ToDec(User) <> 0 Then SheetCondition &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then SheetCondition &= " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
            ReadtblNumTbl = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & SheetCondition)
            Dim GetNumOfDocType As Integer
            If IsNothing(ReadtblNumTbl) OrElse ReadtblNumTbl.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Close() : Exit Sub
            Else
                GetNumOfDocType = ReadtblNumTbl.Rows.Count
                If GetNumOfDocType > 1 Then
                    ' When several sheets match, the picker receives a table built from the rows
                    ' already read, with column i set to 0 on every row.
                    Dim OpenSearch As New FrmSearch
                    Dim Qu As String = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & SheetCondition
                    OpenSearch.Query = Qu
                    Dim sheetDt As New DataTable
                    sheetDt.Columns.Add("i", GetType(Integer))
                    sheetDt.Columns.Add("no", GetType(Long))
                    sheetDt.Columns.Add("name", GetType(String))
                    sheetDt.Columns.Add("Col5", GetType(String))
                    For Each dr As DataRow In ReadtblNumTbl.Rows
                        sheetDt.Rows.Add(0, CLng(OBJ.ToDec(dr("SheetID"))), dr("SheetName"), dr("TblNoName"))
                    Next
                    OpenSearch.DT = sheetDt
                    OpenSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    OpenSearch.Height = 400
                    OpenSearch.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    Try
                        OpenSearch.ShowDialog()
                        ' A zero ReturnedNo is treated as a cancelled choice and closes the form.
                        If OpenSearch.ReturnedNo = 0 Then Close() : Exit Sub
                        DocumentType_Sheet = OBJ.ToDec(OpenSearch.ReturnedNo)
                        SelectedSheetName = OpenSearch.ReturnedName
                        SelectedTblEsalNo = OpenSearch.ReturnedCol5
                    Finally
                        OpenSearch.Dispose()
                    End Try
                    ' Gets the chosen sheet's full row so later code can read columns the picker
                    ' table lacks. It comes from the loaded rows when present and is re-queried by
                    ' ID otherwise. Example: sheets 3 and 7 loaded, user picks 7, so
                    ' Select("SheetID=7") yields one row, which is copied into a new table.
                    Dim rows() As DataRow = ReadtblNumTbl.Select("SheetID=" & DocumentType_Sheet)
                    If rows.Length > 0 Then
                        ReadtblNumTbl = rows.CopyToDataTable()
                    Else
                        ReadtblNumTbl = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
                    End If
                    If IsNothing(ReadtblNumTbl) OrElse ReadtblNumTbl.Rows.Count = 0 Then
                        XtraMessageBox.Show("يجـب إخـتـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Close() : Exit Sub
                    End If
                ElseIf GetNumOfDocType = 1 Then
                    ' A single matching sheet is taken without showing the picker.
                    DocumentType_Sheet = OBJ.ToDec(ReadtblNumTbl.Rows(0).Item("SheetID"))
                    SelectedSheetName = ReadtblNumTbl.Rows(0).Item("SheetName")
                    SelectedTblEsalNo = ReadtblNumTbl.Rows(0).Item("TblNoName")
                End If
            End If
        Else
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Close() : Exit Sub
        End If

        ' Catches cases the branches above let through, such as a preset sheet whose DocumentType
        ' is 0 or whose TblNoName is empty. Every condition is evaluated because Or does not
        ' short-circuit.
        If (IsNothing(ReadtblNumTbl) OrElse ReadtblNumTbl.Rows.Count = 0) Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or SelectedTblEsalNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Close() : Exit Sub
        Else
            Text = SelectedSheetName
            Dim row As DataRow = ReadtblNumTbl.Rows(0)
            '------------------------------------------------------------------------------------
            ' Number editor: numbering follows the sheet row.
            VelratoDocumentNumbering.ApplyNumberEditor(DocumentNo, row)
            'Sheet-scoped branch requirement: one notice per book per session.
            _sheetBranchId = If(ReadtblNumTbl.Columns.Contains("BranchID"),
                                SilaDimensionTags.ToId(row("BranchID")), 0)
            ' _sheetBranchId is 0 when the sheet table has no BranchID column.
            VelratoBranchBookNotice.ShowOnce(Me, CLng(DocumentType_Sheet), _sheetBranchId, SaveStatus, Nothing)
            ' These sheet defaults are set before BtnNew_Click runs below. CanUseFastSave later
            ' checks the Naqaba, Balady and Driver percentage accounts among them.
            Sheet_EsalHajezCurrID = OBJ.ToDec(row("EsalHajezCurrID"))
            Sheet_EsalHajezTreeCostID = OBJ.ToDec(row("EsalHajezTreeCostID"))
            Sheet_EsalHajezTreeID_ma = OBJ.ToDec(row("EsalHajezTreeID_ma"))
            Sheet_EsalHajezTreeID_da = OBJ.ToDec(row("EsalHajezTreeID_da"))
            Sheet_EsalHajezTreeID_ma2 = OBJ.ToDec(row("EsalHajezTreeID_ma2"))
            Sheet_EsalHajezTreeID_da2 = OBJ.ToDec(row("EsalHajezTreeID_da2"))
            Sheet_TreeID_NaqabaNisba = OBJ.ToDec(row("TreeID_NaqabaNisba"))
            Sheet_TreeID_BaladyNisba = OBJ.ToDec(row("TreeID_BaladyNisba"))
            Sheet_TreeID_DriverNisba = OBJ.ToDec(row("TreeID_DriverNisba"))
            Sheet_WelvezoHajezType = OBJ.ToDec(row("WelvezoHajezType"))
            Sheet_EsalHajezPrintCopy = OBJ.ToDec(row("EsalHajezPrintCopy"))
            '------------------------------------------------------------------------------------
            Dim loc1, loc2 As System.Drawing.Point
            loc1 = GroupMa.Location
            loc2 = GroupDa.Location
            ' For type 21, the title, the number table and the debit account, amount and note come
            ' from Temp values set before the form opened. The account text is looked up as
            ' TreeNum-TreeName.
            If FormType_Number = 21 Then
                LblTitel.Text = SelectedSheetName
                VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, System.Drawing.Color.LightGray)
                TblEsalNo = SelectedTblEsalNo
                TreeID_da.Text = TempTreeID
                TreeName_da.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text), "TreeName")
                EsalAlQema.Text = TempAlqema
                EsalNote.Text = TempNote
            End If
            '------------------------------------------------------------------------------------------
            SilaDimensionUi.ApplyProjectField(ProjectName, LabelProject, Nothing, Nothing, -1, ProjectID, ProjectItemID)
            SilaDimensionUi.ApplyBranchField(BranchID, BranchName, LabelBranch, AlqemaText)
            ' BtnNew_Click runs after the field setup. Then, for type 21 with a non-zero
            ' TempTreeID, the Temp values are written again, this time including the discount, and
            ' focus moves to the amount with its text selected.
            BtnNew_Click(Nothing, Nothing)
            If TempTreeID <> 0 Then
                If FormType_Number = 21 Then
                    TreeID_da.Text = TempTreeID
                    Dim QNo As String = "SELECT (CONVERT(nvarchar, TreeNum) + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text)
                    TreeName_da.Text = OBJ.GetValue(QNo, "TreeName")
                    EsalAlQema.Text = TempAlqema
                    EsalAlkhasm.Text = TempAlkasm
                    EsalNote.Text = TempNote
                    EsalAlQema.Select()
                    EsalAlQema.SelectAll()
                End If
            End If
        End If
        ' A pending SelectedEsalID opens that receipt through the key-down handler and is then
        ' reset to 0, so the next opening of the form does not load it again.
        If SelectedEsalID <> 0 Then
            EsalID.Text = SelectedEsalID
            EsalID_KeyDown(Nothing, Nothing, False)
            SelectedEsalID = 0
        End If
    End Sub

    ''' <summary>
    ''' Created on first access, bound to this form and BtnSave, and reused afterwards.
    ''' </summary>
    Private ReadOnly Property FastSaveGate As SilaFastSaveGate
        Get
            If _fastSaveGate Is Nothing Then _fastSaveGate = New SilaFastSaveGate(Me, BtnSave)
            Return _fastSaveGate
        End Get
    End Property
    ''' <summary>
    ''' Returns the gate's Defer result for the given action.
    ''' </summary>
    Private Function DeferWhileFastSaving(action As System.Action) As Boolean
        Return FastSaveGate.Defer(action)
    End Function

    ''' <summary>
    ''' Each check returns False at the first failure, leaving the ordinary save in use. Only
    ''' unsaved documents, with EsalID 0, qualify.
    ''' </summary>
    Private Function CanUseFastSave() As Boolean
        If OBJ.ToDec(EsalID.Text) <> 0 Then Return False
        If Not VelratoReceiptFastSave.Enabled(ProgDr) Then Return False
        ' Only the inward receipt voucher type (21) is eligible; every other
        ' receipt variant keeps the original save path.
        If FormType_Number <> 21 Then Return False
        If IsNothing(TreeDr) Then Return False
        ' The sheet's number table name must pass the fast-save helper's check before the fast
        ' path may use it.
        If Not VelratoReceiptFastSave.IsSafeNumberTable(Convert.ToString(TblEsalNo)) Then Return False
        If OBJ.ToDec(TreeID_ma.Text) <= 0 Then Return False
        If Sheet_TreeID_NaqabaNisba <= 0 OrElse Sheet_TreeID_BaladyNisba <= 0 Then Return False
        ' With driver cost on, a driver account has to be available. That means either type index
        ' 1 and attribute index 1 with a debit account entered, or a positive sheet driver
        ' account. Example: switch on, indices 1 and 0, sheet driver account 0, so the result is
        ' False.
        If ChDriverCost.IsOn AndAlso Not (((WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 1) And OBJ.ToDec(TreeID_da.Text) <> 0) OrElse Sheet_TreeID_DriverNisba > 0) Then Return False

        ' The debit party counts as present when TreeID_da holds a positive ID or a pending party
        ' has been assigned.
        Dim PartyOK = OBJ.ToDec(TreeID_da.Text) > 0 OrElse _pendingPartyDa IsNot Nothing
        ' A non-zero discount needs both a positive TreeID_AlKhasmAlMasmoh in TreeDr and a present
        ' party; a zero discount skips this check.
        If (OBJ.ToDec(EsalAlkhasm.Text) <> 0 AndAlso (OBJ.ToDec(TreeDr("TreeID_AlKhasmAlMasmoh")) <= 0 OrElse Not PartyOK) _
           ) Then
            Return False

        End If
        Return True
    End Function
End Class
