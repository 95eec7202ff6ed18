' Sets up the voucher form when it loads and decides which ledger book (a TblSheet row) it works
' on: either one already given, the only book the user may use, or one the user picks in a
' FrmSearch dialog. Once a book is chosen, its settings drive the form: numbering, branch,
' currency, cost centre, title, grid editors, dimension columns and quick entry mode. BtnNew_Click
' then starts a blank document. The last steps fill that document from whatever the calling screen
' left in shared fields: a settlement account, a voucher to reopen, a work-order or
' reservation-refund posting, or an opening draft. Each step that fails to settle a book shows a
' warning, closes the form and exits.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Data.SqlClient

#Region "FrmQaidMaly"
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs every setup step in order. The book must be resolved before BtnNew_Click, and the
    ''' request-driven steps must come after it.
    ''' </summary>
    Private Sub FrmQaid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The connection string is stored only when OBJ and its connection exist; otherwise
        ' _qaidPrintNumberSource keeps its earlier value.
        If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then _qaidPrintNumberSource = OBJ.SQLconn.ConnectionString
        ' The watermark test is a lambda, so it reads the fields each time it runs. Example:
        ' QaidID 15, DocumentWait 1, Del 0 shows the mark; Del 1 or QaidID 0 hides it.
        SilaPendingDocumentWatermark.Attach(GridControl1, Function() OBJ.ToDec(QaidID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 AndAlso OBJ.ToDec(Del.Text, Nothing) <> 1, DocumentWait, QaidID, Del)
        VelratoDocumentStateMark.Attach(Me, GridControl1, LblTitel, DeletedDocumentLable, DonDocumentLable, TarhelQaidLable)
        colTreeParentName.Caption = SilaSubLedgerDisplay.ParentCaption()
        ' These delegates are set on SilaQaidLineSqlWriter each time the form loads. Each one
        ' builds its SQL against the column expression "a.TreeID", so the writer's queries need
        ' that alias.
        SilaQaidLineSqlWriter.TreeParentNameSql = Function(legacy As String) SilaSubLedgerDisplay.ParentNameSql("a.TreeID", legacy)
        SilaQaidLineSqlWriter.PartyNameSql = Function() VelratoPartyLinkService.PartyNameSql("a.TreeID")
        SilaQaidLineSqlWriter.PartyIdentitySql = Function(control As Boolean) VelratoPartyLinkService.PartyIdentitySql("a.TreeID", control)
        ' Resolves a party to its posting account inside the caller's own connection and
        ' transaction, so the lookup sees rows not yet committed. It passes an empty string and
        ' the current user number.
        SilaQaidLineSqlWriter.PartyLeafResolver = Function(partyConnection As SqlConnection, partyTransaction As SqlTransaction, partyID As Long, controlTreeID As Long) VelratoPartyLinkService.ResolvePostingAccountWithin(partyConnection, partyTransaction, partyID, controlTreeID, "", VelratoPartyLinkService.CurrentUserNumber())
        ' The context lambda runs when an action fires, so it reads the account ID and name as
        ' they stand at that moment.
        SilaAccountQuickActions.Attach(TreeName, TreeID, Function() QaidQuickActionContext(TreeID, TreeName), Nothing)
        SilaAccountQuickActions.Attach(TreeName_Erad, TreeID_Erad, Function() QaidQuickActionContext(TreeID_Erad, TreeName_Erad), Nothing)
        ' IsQaidFirst copies the group's enabled state now, and the handler below keeps it in step
        ' with every later change.
        IsQaidFirst.Enabled = GroupQaidRow.Enabled
        AddHandler GroupQaidRow.EnabledChanged, Sub(openingSender As Object, openingArgs As EventArgs)
                                                    IsQaidFirst.Enabled = GroupQaidRow.Enabled
                                                End Sub
        ' The same licence message serves both access checks below.
        Dim Msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
        ' "=" binds tighter than "Or", so this branch runs when BarQaidTaswya is true or
        ' MardodPayShra is True. It checks a fixed access key instead of the form's Tag.
        If BarQaidTaswya Or MardodPayShra = True Then 'تسويات
            If FormAccess("الإيصالات", False) = False Then XtraMessageBox.Show(Msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
            GroupErad.Visible = True
        ElseIf BarQaidTaswya = False Then
            ' Reached only when both flags are false. Access is checked against the form's Tag,
            ' and the top panel is then shrunk.
            If FormAccess(Me.Tag, False) = False Then XtraMessageBox.Show(Msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
            PanelTop.Height = 115
            GroupQaidRow.Visible = False
        End If
        ' The multi-currency licence can only reveal BtnAutoQaid here; nothing hides it.
        If FormAccess("تعدد العملات", False) = True Then BtnAutoQaid.Visible = True
        Me.WindowState = FormWindowState.Normal
        Dim Sheet As New DataTable, Sheet_DR As DataRow
        Dim LineQaid_Rase2_Repo As RepositoryItemMemoEdit
        Dim Textmemo_RepositoryItemTextEdit As RepositoryItemTextEdit
        ' 1) حدد الدفتر أولا 
        If DocumentType_Sheet <> 0 Then
            ' With a preset book, only that one row is loaded. If branch scope forbids it, Sheet
            ' is cleared, and the next check closes the form with the "create a book first"
            ' message.
            Sheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
            If Not IsNothing(Sheet) AndAlso Sheet.Rows.Count > 0 AndAlso Sheet.Columns.Contains("BranchID") _
                AndAlso Not VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(Sheet.Rows(0)("BranchID"))) Then Sheet = Nothing
            If IsNothing(Sheet) OrElse Sheet.Rows.Count = 0 Then
                XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
            Else
                ' The form type is taken from the book, so a preset book wins over any
                ' FormType_Number set earlier.
                FormType_Number = OBJ.ToDec(Sheet.Rows(0)("DocumentType"), Nothing)
                SelectedSheetName = Sheet.Rows(0)("SheetName")
                SelectedTblQaidlNo = Sheet.Rows(0)("TblNoName")
            End If
        ElseIf FormType_Number <> 0 Then
            'ربط الفورم بدفتر - استخدام TblGroupAndSheet لتحديد الدفاتر المسموحة
            Dim where As String = VelratoBranchScope.BookCondition("BranchID")
            ' When User is non-zero, the list is limited to books linked to that user's group in
            ' TblGroupAndSheet.
            If OBJ.ToDec(User, Nothing) <> 0 Then where &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            ' The ORDER BY goes inside "where", and "where" is reused in the search query below,
            ' so the dialog gets the same filter and order.
            If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then where &= " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
            Sheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & where)
            ' 2) إختار دفتر
            If IsNothing(Sheet) OrElse Sheet.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
            Else
                ' Two or more books need a user choice, and exactly one is taken directly. The
                ' zero case has already closed the form.
                Select Case Sheet.Rows.Count
                    Case 2 To Integer.MaxValue
                        Dim Fs As New FrmSearch, sheetQuery As String = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & where : Fs.Query = sheetQuery
                        ' Labels is handed to BookBranchLabel for every row. A branch label is
                        ' filled only when the book table has BranchID and a branch session is
                        ' active; otherwise it is "".
                        Dim Tbl As New DataTable, Labels As New System.Collections.Generic.Dictionary(Of Long, String), hasBranch = Sheet.Columns.Contains("BranchID")
                        ' The dialog table holds i (always 0), no = SheetID, name = SheetName,
                        ' Col5 = TblNoName and Col6 = the branch label. ReturnedCol5 therefore
                        ' gives back the book's TblNoName.
                        Tbl.Columns.Add("i", GetType(Integer)) : Tbl.Columns.Add("no", GetType(Long)) : Tbl.Columns.Add("name", GetType(String)) : Tbl.Columns.Add("Col5", GetType(String)) : Tbl.Columns.Add("Col6", GetType(String))
                        For Each R As DataRow In Sheet.Rows
                            Dim bl = If(hasBranch AndAlso SilaBranchSession.Active(), VelratoBranchScope.BookBranchLabel(CLng(OBJ.ToDec(R("BranchID"), Nothing)), Labels), "")
                            Tbl.Rows.Add(0, CLng(OBJ.ToDec(R("SheetID"), Nothing)), R("SheetName"), R("TblNoName"), bl)
                        Next
                        Fs.DT = Tbl : Fs.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر" : VelratoBranchScope.ShowBookBranchColumn(Fs) : Fs.Height = 400 : Fs.Text = "الـرجـاء إخـتـيـار دفـتـر"
                        Try
                            Fs.ShowDialog()
                            ' ReturnedNo 0 means no book was chosen, so the form closes. Otherwise
                            ' the book ID, name and TblNoName are taken from the dialog.
                            If Fs.ReturnedNo = 0 Then Me.Close() : Exit Sub Else DocumentType_Sheet = OBJ.ToDec(Fs.ReturnedNo, Nothing) : SelectedSheetName = Fs.ReturnedName : SelectedTblQaidlNo = Fs.ReturnedCol5
                        Finally
                            ' Disposal sits in Finally, so the dialog is released even when the
                            ' cancel branch closes the form and exits.
                            Fs.Dispose()
                        End Try

                        ' Narrows Sheet to the chosen row so that Sheet.Rows(0) below is that
                        ' book. If the row is not among those already loaded, it is re-read from
                        ' the database.
                        Dim n1() As System.Data.DataRow = Sheet.Select("SheetID=" & DocumentType_Sheet)

                        If n1.Length > 0 Then
                            Sheet = n1.CopyToDataTable
                        Else
                            Sheet = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
                        End If

                        If IsNothing(Sheet) OrElse Sheet.Rows.Count = 0 Then
                            XtraMessageBox.Show("يجـب إخـتـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
                        End If

                    Case 1
                        ' A single allowed book is used without showing the dialog.
                        DocumentType_Sheet = OBJ.ToDec(Sheet.Rows(0)("SheetID"), Nothing)
                        SelectedSheetName = Sheet.Rows(0)("SheetName") : SelectedTblQaidlNo = Sheet.Rows(0)("TblNoName")
                End Select
            End If
        Else
            ' Neither a preset book nor a form type was given, so there is nothing to choose from.
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
        End If
        ' Final guard: all four values must be set. For example, a book whose TblNoName is empty
        ' still closes the form, even though its row exists.
        If (IsNothing(Sheet) OrElse Sheet.Rows.Count = 0) Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or SelectedTblQaidlNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Me.Close() : Exit Sub
        End If

        ' Me.Name takes the title text before the title is replaced below. Sheet_DR, the first
        ' row, supplies every book setting that follows.
        Me.Name = LblTitel.Text : Sheet_DR = Sheet.Rows(0)
        VelratoDocumentNumbering.ApplyNumberEditor(DocumentNo, Sheet_DR)
        ' The branch ID falls back to 0 when the book table has no BranchID column.
        _sheetBranchId = If(Sheet.Columns.Contains("BranchID"), SilaDimensionTags.ToId(Sheet_DR("BranchID")), 0L)
        VelratoBranchBookNotice.ShowOnce(Me, CLng(DocumentType_Sheet), _sheetBranchId, SaveStatus, Nothing)
        Sheet_QaidCurrID = OBJ.ToDec(Sheet_DR("QaidCurrID"), Nothing)
        Sheet_QaidTreeCostID = OBJ.ToDec(Sheet_DR("QaidTreeCostID"), Nothing)
        Sheet_QaidBottomNote = Sheet_DR("QaidBottomNote").ToString : Sheet_QaidDocumentSing = Sheet_DR("QaidDocumentSing").ToString
        ' The decimal flag converts to Boolean, so any non-zero IsQaidFirst counts as true. When
        ' there is no user, or the flag is set, all three controls are shown.
        If IsNothing(User) Or OBJ.ToDec(Sheet_DR("IsQaidFirst"), Nothing) Then BtnGetTreeMelsavel.Visible = True : IsQaidFirst.Visible = True : BtnFinalQaid.Visible = True

        If BarQaidTaswya Then
            ' Settlement titles depend on the type: "QaidTaswyaCard" gets the card title, and any
            ' other type gets the treasury title.
            LblTitel.Text = If(BarQaidTaswya_Type = "QaidTaswyaCard", "تسوية بطاقة", "تسوية خزينة") : Me.Text = LblTitel.Text 'عنوان الشاشة 2
        Else
            LblTitel.Text = SelectedSheetName
        End If
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightSlateGray)
        GridView1.OptionsView.RowAutoHeight = True
        LineQaid_Rase2_Repo = New RepositoryItemMemoEdit
        LineQaid_Rase2_Repo.WordWrap = True
        GridControl1.RepositoryItems.Add(LineQaid_Rase2_Repo)
        For Each column As GridColumn In GridView1.Columns
            ' Every column wraps its cell text, and together with RowAutoHeight, rows grow to fit
            ' long entries.
            GridView1.Columns.ColumnByName(column.Name).AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
        Next
        ' The memo editor goes on the note column only when no editor has been assigned to it yet.
        If IsNothing(colNote.ColumnEdit) Then colNote.ColumnEdit = LineQaid_Rase2_Repo

        ' One text editor instance is shared by the five amount columns, and a null value shows as
        ' blank text.
        Textmemo_RepositoryItemTextEdit = New RepositoryItemTextEdit With {.AutoHeight = False, .NullText = ""} : GridControl1.RepositoryItems.Add(Textmemo_RepositoryItemTextEdit)
        colCurrma.ColumnEdit = Textmemo_RepositoryItemTextEdit
        colCurrda.ColumnEdit = Textmemo_RepositoryItemTextEdit
        colCurrSarf.ColumnEdit = Textmemo_RepositoryItemTextEdit
        colma.ColumnEdit = Textmemo_RepositoryItemTextEdit
        colda.ColumnEdit = Textmemo_RepositoryItemTextEdit

        If BarQaidTaswya Then ApplySettlementBoxLayout()

        ' حقل المشروع يظهر من الرأس ويُضاف كعمود في شاشة المكونات (مشروط بالإعداد)
        If SilaDimensionUi.ApplyProjectField(QaidProjectName, LabelQaidProject, Note, LabelControl9, -1, QaidProjectID, QaidProjectItemID) Then
            colProjectName.Visible = True
            colProjectName.VisibleIndex = colTreeCostName.VisibleIndex + 1
            If SilaDimensionUi.ProjectItemsReady() Then
                colProjectItemName.Visible = True : colProjectItemName.VisibleIndex = colProjectName.VisibleIndex + 1
            End If
        End If
        If BarQaidTaswya Then QaidSettlementApplyProjectColumn()
        SilaDimensionUi.ApplyBranchField(BranchID, BranchName, LabelBranch, ReminderNote)

        ' وضع التسجيل السريع الاختياري (Quick Entry Mode).
        QaidQuickInitializeMode()
        ' If quick-mode setup has closed the form, nothing further may run on it.
        If QaidQuickInitFailedClose() Then Exit Sub
        QaidAttachLayoutHook()
        AddDirtyEvent(Me)

        ' This runs only after the book and its settings are in place. The settlement and loading
        ' steps below fill the new blank document, so they must stay after this call.
        BtnNew_Click(Nothing, Nothing)

        ' Cost-centre and work-order columns are hidden by report-dimension settings. Work-order
        ' editors are also disabled, so they cannot be filled.
        If Not SilaReportDimensions.CostCentersVisible() Then GridView1.Columns.ColumnByName(colTreeCostName.Name).Visible = False
        If Not SilaReportDimensions.WorkOrdersVisible() Then
            GarmetraAmalName.Enabled = False : GarmetraAmalHarakaType.Enabled = False : GroupGarmetraAmal.Visible = False
            GridView1.Columns.ColumnByName(colGarmetraAmalName.Name).Visible = False
            GridView1.Columns.ColumnByName(colGarmetraAmalHarakaType.Name).Visible = False
        End If

        ' The column plan and header-enter hooks are attached only in quick grid mode, after the
        ' new document exists.
        If QaidQuickGridEnabled Then QaidAttachColumnPlan() : QaidAttachHeaderEnter()

        If BarQaidTaswya Then
            'تسويات
        Else
            LabelControl8.Visible = False : KhazenaMelsavelAlbaky.Visible = False 'عند فتح الشاشة بخلاف التسويات
        End If

        If BarQaidTaswya Then 'تسويات
            BtnSetAsDon.Visible = True
            If ProgDr("SystemEdit_Resturant") = 1 Then BtnClearTalabyaNo.Visible = True
            'بداية تحديد الخزينة أو الكاش المركزي المرتبط بالمستخدم لربطه افتراضيا في حركات التسوية
            If Not IsNothing(UserDr) Then
                ' The default settlement account comes from the user row: KhazenaID for treasury
                ' settlements and CardKhazenaID for card settlements. Without a user row it is 0.
                If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                    TreeID_QaidTaswya = OBJ.ToDec(UserDr("KhazenaID"), Nothing)
                ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                    TreeID_QaidTaswya = OBJ.ToDec(UserDr("CardKhazenaID"), Nothing)
                End If
            Else
                TreeID_QaidTaswya = 0
            End If
            'أو تحديد الخزينة المنسوخة من تكوين الدفتر بخيار حساب التسوية
            If SelectedQaidTaswyaTreeID <> 0 Then TreeID_QaidTaswya = SelectedQaidTaswyaTreeID
            'إخفاء حقول أمر العمل
            GroupGarmetraAmal.Visible = False
            ' The value box shows only when SettlementTable is hidden. The date option is always
            ' shown for settlements.
            TxtUserKhazenaQema.Visible = Not SettlementTable.Visible : ChKhazenaQemaDate.Visible = True
            TxtUserKhazenaQema.BringToFront() : ChKhazenaQemaDate.BringToFront()
            TxtUserKhazenaQema.Text = "" : TxtUserKhazenaQema.Tag = "" : LabelMa.Text = "القيمــة :" : Currda.ReadOnly = False : Currda.Select()
            Currma.Visible = False
            ' With account 0 or an unknown ID, no row is expected. The form then stays open with a
            ' warning so the account can be chosen by hand.
            Dim TreeDS = OBJ.GetDataTable("SELECT TreeID, TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & TreeID_QaidTaswya)
            Dim treeBound = Not IsNothing(TreeDS) AndAlso TreeDS.Rows.Count > 0
            If treeBound Then
                TreeID.Text = OBJ.ToDec(TreeDS.Rows(0)("TreeID"), Nothing)
                TreeName.Text = TreeDS.Rows(0)("TreeName")
            Else
                XtraMessageBox.Show("لا توجد خزينة مربوطة بهذا المستخدم؛ اربطها من بطاقة المستخدم أو اختر الحساب من خانة الحساب.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            If SelectedQaidTaswyaDocumentDate.HasValue Then DocumentDate.EditValue = SelectedQaidTaswyaDocumentDate.Value.Date
            If SelectedQaidTaswyaUseDateMode Then
                ' A blank or whitespace-only saved time falls back to "00:00". For example, "  "
                ' becomes "00:00" and " 14:30 " becomes "14:30". The time is then normalised with
                ' date mode on.
                SaveTime.Text = If(Not IsNothing(SelectedQaidTaswyaSaveTime) AndAlso SelectedQaidTaswyaSaveTime.Trim() <> "", SelectedQaidTaswyaSaveTime.Trim(), "00:00")
                ChKhazenaQemaDate.Checked = True : NormalizeQaidTaswyaSaveTime()
            End If
            ' The balance is refreshed only when an account row was found.
            If treeBound Then RefreshQaidTaswyaMelsavel(TreeDS.Rows(0)("TreeName").ToString())
        End If

        'تحميل الإيصال المستدعى من شاشة الإيصالات
        If SelectedQaidID <> 0 Then QaidID.Text = SelectedQaidID : QaidID_KeyDown(Nothing, Nothing, False) : SelectedQaidID = 0
        If SelectedQaidMalyID <> 0 Then QaidMalyID.Text = SelectedQaidMalyID : QaidMalyID_KeyDown(Nothing, Nothing, False) : SelectedQaidMalyID = 0
        'تحميل أمر العمل المستدعى من شاشة حجوزات أوامر العمل
        If SelectedGarmetraAmalID <> 0 Then
            ' The work order must match both the ID and the document type handed over by the
            ' bookings screen.
            Dim GarmetraAmalCmd As String = "SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(SelectedGarmetraAmalID, Nothing) & " AND DocumentType=" & OBJ.ToDec(TempGarmetraAmalDocumentType, Nothing)
            Dim GarmetraAmalDT As DataTable = OBJ.GetDataTable(GarmetraAmalCmd)
            If Not IsNothing(GarmetraAmalDT) AndAlso GarmetraAmalDT.Rows.Count > 0 Then
                GarmetraAmalID.Text = GarmetraAmalDT.Rows(0)("GarmetraAmalID") : GarmetraAmalState.Text = GarmetraAmalDT.Rows(0)("GarmetraAmalState") : GarmetraAmalName.Text = GarmetraAmalID.Text & " - " & GarmetraAmalDT.Rows(0)("GarmetraAmalName") : GarmetraAmalHarakaType.SelectedIndex = 1
            End If
        End If
        If TempGarmetraAmalQaidType <> "" Then
            Dim CmdCheckQaid As String = "SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(SelectedGarmetraAmalQaidID, Nothing) & " AND Del<>1"
            ' If the work order already has a voucher that is not deleted, it is reopened instead
            ' of a duplicate being built.
            If SelectedGarmetraAmalQaidID <> 0 AndAlso OBJ.CheckRecordExsist(CmdCheckQaid) Then
                QaidID.Text = SelectedGarmetraAmalQaidID : QaidID_KeyDown(Nothing, Nothing, False) : SelectedGarmetraAmalQaidID = 0
            Else
                ' Any type that is not listed here skips the prompt and goes straight to
                ' GarmetraAmalQaid.
                If TempGarmetraAmalQaidType = "TahmelCost" Then
                    ' Answering No closes the form with nothing created. CloseGarmetraAmal goes
                    ' straight to GarmetraAmalQaid without asking.
                    If XtraMessageBox.Show("هـل تريد تأكيد تحميل أمر العمل بتكلفة الصنع الإضافية ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then Me.Close() : Exit Sub
                ElseIf TempGarmetraAmalQaidType = "CloseGarmetraAmal" Then
                ElseIf TempGarmetraAmalQaidType = "AmalTahmelCost" Then
                    If XtraMessageBox.Show("هـل تريد تأكيد تحميل أمر العمل بتكلفة العمل ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then Me.Close() : Exit Sub
                End If
                GarmetraAmalQaid(TempGarmetraAmalQaidType)
            End If
        End If
        'إكمال عمل إيصال حجز من ترجيع قيمة الحجز 
        If TempEsalHajezQaidType <> "" Then
            ' The refund path also checks SelectedGarmetraAmalQaidID for an existing posting, so the
            ' same rule applies: reopen an existing, not-deleted voucher rather than build a
            ' duplicate.
            Dim CmdCheckQaid As String = "SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(SelectedGarmetraAmalQaidID, Nothing) & " AND Del<>1"
            If SelectedGarmetraAmalQaidID <> 0 AndAlso OBJ.CheckRecordExsist(CmdCheckQaid) Then
                QaidID.Text = SelectedGarmetraAmalQaidID : QaidID_KeyDown(Nothing, Nothing, False) : SelectedGarmetraAmalQaidID = 0
            Else
                ' Each refund type asks for confirmation with the reservation receipt number.
                ' Answering No closes the form with nothing created, and any other type goes
                ' straight to ReturnEsalHajezQaid.
                If TempEsalHajezQaidType = "TahmelCost" Then
                    If XtraMessageBox.Show("هـل تريد تأكيد ترجيع كامل قيمة إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then Me.Close() : Exit Sub
                ElseIf TempEsalHajezQaidType = "ReturnEsalHajezNisba" Then
                    If XtraMessageBox.Show("هـل تريد تأكيد ترجيع قيمة عائد النقابة وخدمات البلدية من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then Me.Close() : Exit Sub
                ElseIf TempEsalHajezQaidType = "ReturnEsalHajezDriver" Then
                    If XtraMessageBox.Show("هـل تريد تأكيد ترجيع قيمة مستحقات السائق من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then Me.Close() : Exit Sub
                End If
                ReturnEsalHajezQaid(TempEsalHajezQaidType)
            End If
        End If
        If _qaidOpeningStartMode.HasValue Then
            ' The opening mode is cleared before the draft is built so it runs once. Exit Sub then
            ' skips the BtnGetTreeMelsavel step below.
            Dim qaidOpeningMode = _qaidOpeningStartMode.Value : _qaidOpeningStartMode = Nothing : QaidCreateOpeningDraft(qaidOpeningMode) : Exit Sub
        End If
        ' The tree-balance load runs last, only when its flag is set and no opening draft was
        ' started.
        If GetTreeMelsavel_Click Then BtnGetTreeMelsavel_Click(Nothing, Nothing)

    End Sub

End Class
#End Region
