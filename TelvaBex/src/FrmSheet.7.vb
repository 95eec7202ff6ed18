' Maintains the records of TblSheet through one form: loading, saving, soft-deleting, printing and
' resetting them. Form_Load checks access and sets visibility, then calls BtnNew_Click to start a
' new entry. BtnSave_Click either inserts a row, then links it to a user group, or updates the
' loaded row. Calls share form-level state: ERR holds the last error text, _numberingReady is set
' on load, _loadedNextNumber is reset on each new entry, and _branchSchemaReady is cached.
' BtnNew_Click runs again after each insert and delete, so the form always returns to a blank
' entry with refreshed grids.
Imports DevExpress.XtraEditors
Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Turns StopFatoraQaid off, reads TblTreeStatic against the form, then refills the account
    ''' names. BtnNew_Click calls it only when a book name is on screen.
    ''' </summary>
    Public Sub GetTreeStatic()
        StopFatoraQaid.IsOn = False

        OBJ.GetDataRowByQuery("SELECT * FROM TblTreeStatic", Me)

        FillSheetAccountNames()
    End Sub

    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Access is checked first; when it is refused, the form closes before any control or grid
        ' is loaded.
        If GlobalVariables.FormAccess(Me.Tag, False) = False Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        ' Only the setting value 1 shows the checkbox; every other value hides it.
        If ProgDr("SystemEdit_Welvezo") = 1 Then
            ChEsalSarfDriver.Visible = True
        Else
            ChEsalSarfDriver.Visible = False
        End If
        ApplyBranchControls()

        ' The numbering readiness is stored before ApplyNumberingVisibility runs, and before the
        ' first new entry.
        _numberingReady = NumberingSchemaReady()
        ApplyNumberingVisibility()

        BtnNew_Click(Nothing, Nothing)

    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        ' Validation covers only the controls in GroupControl1.
        If Not CheckValidation(GroupControl1) Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If XtraTabPageFatora.PageVisible = True Then
            ' When the invoice tab is visible and StopFatoraQaid is on, the four tab pages are
            ' cleared and the paper type is reset before the save reads the form.
            If StopFatoraQaid.IsOn = True Then
                OBJ.ClearControls(XtraTabPage_Pay, "CLEAR")
                OBJ.ClearControls(XtraTabPage_Shra, "CLEAR")
                OBJ.ClearControls(XtraTabPage_Entaj, "CLEAR")
                OBJ.ClearControls(XtraTabPage_Jard, "CLEAR")
                PaperType.SelectedIndex = 0
            End If
        End If

        ' Numbering is prepared before any database write; a False result stops the save with
        ' nothing written.
        If Not PrepareNumberingForSave() Then
            Exit Sub
        End If

        Del.Text = 0

        ' The saving user and date are filled only when empty, so an edited record keeps its
        ' original values.
        If OBJ.ToDec(SaveUser.Text, Nothing) = 0 Then SaveUser.Text = User
        If SaveDate.Text.Trim = "" Then
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
        End If

        ' Either switch, with no store chosen (0 or blank), opens the store picker before the save
        ' goes on.
        If Fatora_POS.IsOn = True Then
            If OBJ.ToDec(FatoraStoreID.Text, Nothing) = 0 Then StoreName_ButtonClick(Nothing, Nothing)
        End If

        If Fatora_Masrof.IsOn = True Then
            If OBJ.ToDec(FatoraStoreID.Text, Nothing) = 0 Then StoreName_ButtonClick(Nothing, Nothing)
        End If

        ' SheetID 0 means the record is new and takes the insert path.
        If OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
            ' Soft-deleted rows (Del=1) don't block a name. Single quotes are doubled, so a name
            ' such as O'Hara stays inside the N'...' literal.
            If OBJ.CheckRecordExsist("SELECT SheetID FROM TblSheet WHERE SheetName=" & "N'" & SheetName.Text.Trim.Replace("'", "''") & "'" & " AND Del<>1") Then
                XtraMessageBox.Show("اسـم الدفتـر هذا موجود مسبقـاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Del.Text = 0
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")

            Dim insertOperation = SaveStatus.BeginOperation()
            ' The insert returns both an error message and the new identity. Either an error or an
            ' identity of 0 stops the save before the dependent tables are written.
            Dim insertResult = OBJ.AddNewRowByTableNameWithIdentityCached("TblSheet", "SheetID", OBJ.ToDec(User, Nothing), Me, 0, 0)
            ERR = insertResult.ErrorMessage
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmSheet.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            SheetID.Text = insertResult.Identity
            If OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("لم يتم حفظ السجل بشكل صحيح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The book's table and its order workflow are saved only after the new SheetID is
            ' known.
            SaveSheetTable()
            SaveSheetOrderWorkflow()
            ' Picks the user's group. If that is null or 0, it takes group 1 when that exists,
            ' otherwise the smallest positive group. For example, with groups 3 and 5 and no group
            ' 1, @g becomes 3. The link is inserted only if it is missing, so a repeated save adds
            ' no duplicate.
            Dim SqlText As Object = "DECLARE @g bigint = (SELECT TOP(1) GroupNo FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing) & "); " & _
                            "IF ISNULL(@g,0)=0 SET @g = ISNULL((SELECT TOP(1) GroupNo FROM TblSecurity WHERE GroupNo=1),(SELECT MIN(GroupNo) FROM TblSecurity WHERE GroupNo>0)); " & _
                            "IF @g IS NOT NULL AND NOT EXISTS(SELECT 1 FROM TblGroupAndSheet x WHERE x.GroupNo=@g AND x.SheetID=" & OBJ.ToDec(SheetID.Text, Nothing) & ") " & _
                            "INSERT [TblGroupAndSheet] ([GroupNo], [SheetID]) VALUES (@g," & OBJ.ToDec(SheetID.Text, Nothing) & ")"
            ERR = OBJ.SqlCommand(SqlText, False)
            If ERR <> "" Then
                XtraMessageBox.Show("توجد مشكلة في إضافة دفاتر المجموعة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' The group's books are part of the user's cached rights: dropped, so the next write reads them again.
            SilaPermissionEvaluator.Invalidate()

            ' Success is reported only when the group link worked; the history entry and the form
            ' reset happen either way.
            If ERR = "" Then
                SaveStatus.ReportSaved(insertOperation, "تم الحفظ")
            End If
            SetUserHistory(0, 0, "إضافة دفتر", "إضافة الدفتر [ " & OBJ.ToDec(SheetID.Text, Nothing) & " - " & SheetName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            BtnNew_Click(Nothing, Nothing)
        Else
            ' A call with e = Nothing, from code, skips the confirmation. Otherwise, any answer
            ' but No goes on.
            If IsNothing(e) = True OrElse XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.No Then
                Dim updateOperation = SaveStatus.BeginOperation()
                ERR = OBJ.UpdateRowByTableName("TblSheet", "SheetID", SheetID.Text, Me, False, False, Nothing)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR, "FrmSheet.BtnSave_Click", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' The row is marked not deleted and its delete fields are cleared, so saving a
                ' soft-deleted book restores it. The edit date here is written as yyyy-MM-dd, not
                ' SysDateFormat.
                Dim saveTechnicalState As Object = "UPDATE TblSheet SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing)
                ERR = OBJ.SqlCommand(saveTechnicalState, False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmSheet.BtnSave_Click", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ' The workflow is saved only after both updates succeed; the session cache is then
                ' cleared so later reads see the change.
                SaveSheetOrderWorkflow()
                SaveStatus.ReportSaved(updateOperation, "تم الحفظ")
                VelratoReadOnlyDataLoader.ClearSessionCache()

                FillGrid("")
                SetUserHistory(0, 0, "تعديل دفتر", "تعديل بيانات الدفتر [ " & OBJ.ToDec(SheetID.Text, Nothing) & " - " & SheetName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            End If
        End If
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Nothing to delete when no record is loaded.
        If OBJ.ToDec(SheetID.Text, Nothing) = 0 Then Exit Sub
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.No Then
            ' A book referenced as DocumentType in TblQaid or TblFatoraHaraka cannot be deleted.
            If OBJ.CheckRecordExsist("SELECT DocumentType FROM TblQaid WHERE DocumentType=" & OBJ.ToDec(SheetID.Text, Nothing)) Then
                XtraMessageBox.Show("لا يمكـن حذف الدفتر لأن لديه حركة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If OBJ.CheckRecordExsist("SELECT DocumentType FROM TblFatoraHaraka WHERE DocumentType=" & OBJ.ToDec(SheetID.Text, Nothing)) Then
                XtraMessageBox.Show("لا يمكـن حذف الدفتر لأن لديه حركة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' A book equal to the value in the DocumentType field is also refused.
            If OBJ.ToDec(SheetID.Text, Nothing) = OBJ.ToDec(DocumentType.Text, Nothing) Then
                XtraMessageBox.Show("لا يمكـن حذف الدفتر لأنه دفتر إفتراضي", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The row is only flagged Del=1 with delete audit fields, so the duplicate-name check
            ' and a later save can treat it as gone or restore it.
            Dim SqlText As Object = "UPDATE TblSheet SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing)
            ERR = OBJ.SqlCommand(SqlText, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR, "FrmSheet.BtnDelete_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim SheetTable As String = TblNoName.Text.Trim
            ' The book's own table is dropped only when its name ends with _ and the id; for
            ' SheetID 12 the name must end in "_12". The drop's error text is not checked.
            If SheetTable.EndsWith("_" & OBJ.ToDec(SheetID.Text, Nothing)) Then
                OBJ.SqlCommand("DROP TABLE " & SheetTable & " ", False)
            End If

            SetUserHistory(0, 0, "حذف دفتر", "حذف الدفتر [ " & OBJ.ToDec(SheetID.Text, Nothing) & " - " & SheetName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            BtnNew_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click

        ' The reset runs inside the loading scope, and ReportNew follows only after that scope
        ' closes.
        Using SaveStatus.BeginLoading()
            ' The DocumentType tags are set before ClearControls receives the same "CLEAR" marker,
            ' so they decide how those two fields take part in the clear.
            If SheetName.Text.Trim <> "" Then
                DocumentType.Tag = "CLEAR"
                DocumentTypeName.Tag = "CLEAR"
                GetTreeStatic()
            Else
                DocumentType.Tag = "*"
                DocumentTypeName.Tag = "*"
            End If

            OBJ.ClearControls(Me, "CLEAR")

            GridControl1.DataSource = Nothing
            GridControl2.DataSource = Nothing
            FatoraSarType.SelectedIndex = 0
            PaperType.SelectedIndex = 0
            ' The audit fields are set to empty text (DBNull's string form), which BtnSave_Click
            ' reads as unsaved.
            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString

            DocumentTypeName.Select()
            FillGrid("")
            FillGridItemGroup()

            ' -1 marks that no next number is loaded, before a prefix is suggested and the preview
            ' is rebuilt.
            _loadedNextNumber = -1
            SuggestPrefixForNewBook()
            RefreshNumberPreview()
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' Builds the print header from a fixed title, the current user caption and the current time,
    ''' plus the grid's active filter.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "قائمة الدفاتر",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        frame.AddGridFilter(GridView1)
        Return frame
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click

        ' Prints GridControl1 right-to-left into FrmReport's viewer. The document is created after
        ' it is assigned to the viewer, and the history entry is written only after the modal
        ' dialog closes.
        Dim PrintingSystem As New DevExpress.XtraPrinting.PrintingSystem()
        Dim preLink As New DevExpress.XtraPrinting.PrintableComponentLink(PrintingSystem)
        PrintingSystem.Links.Add(preLink)

        preLink.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(preLink)
        preLink.RightToLeftLayout = True
        VelratoReportFrame.Apply(preLink, BuildPrintFrame())
        PrintingSystem.ExportOptions.PrintPreview.DefaultFileName = "قائمة الدفاتر"
        FrmReport.docViewer.DocumentSource = preLink
        FrmReport.docViewer.Refresh()
        preLink.CreateDocument()
        FrmReport.docViewer.Refresh()

        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""

        FrmReport.ShowDialog()

        SetUserHistory(0, 0, "طباعة الدفاتر", "طباعة قائمة الدفاتر  عند الساعة: " & Now & " ")

    End Sub

    ''' <summary>
    ''' Only a True result is cached. A False result or a swallowed exception is checked again on
    ''' the next call.
    ''' </summary>
    Private Function BranchSchemaReadyOnce() As Boolean
        If _branchSchemaReady Then Return True
        Try
            If VelratoBranchService.SchemaReady(VelratoFinancialStatementsSchemaService.ResolveConnectionString("")) Then
                _branchSchemaReady = True
            End If
        Catch
        End Try
        Return _branchSchemaReady
    End Function


    Private Sub ApplyBranchControls()
        Dim branchShown As Boolean
        Try
            ' Any exception from the settings or schema check hides the branch controls.
            branchShown = VelratoBranchSettings.IsEnabled() AndAlso BranchSchemaReadyOnce()
        Catch
            branchShown = False
        End Try

        ApplyBranchLayout(branchShown)
        ApplyBulkBranchMove(branchShown)
    End Sub

    Private Sub ApplyBranchLayout(ByVal shown As Boolean)
        LabelBranch.Visible = shown
        BranchName.Visible = shown
        ' خصص مساحة للفرع فقط عند التفعيل ووسّع بقية الحقول في الوضع الافتراضي.
        BasicsLayout.ColumnStyles(4).Width = If(shown, 45.0F, 0.0F)
        BasicsLayout.ColumnStyles(5).Width = If(shown, 25.0F, 0.0F)
    End Sub

    ''' <summary>
    ''' Returns an empty string when the branch schema is not ready, so callers can always append
    ''' it. The SQL expects the main table aliased as a. The list form shows the shared-branch text
    ''' in place of a null name.
    ''' </summary>
    Private Function BranchNameSelectSql(Optional ByVal forList As Boolean = False) As String
        If Not BranchSchemaReadyOnce() Then Return ""
        If forList Then
            Return ", ISNULL((SELECT TOP(1) BranchName FROM TblBranch WHERE BranchID=a.BranchID), N'مشترك لكل الفروع') AS BranchName "
        End If
        Return ", (SELECT TOP(1) BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName "
    End Function

    ''' <summary>
    ''' Multi-select follows branch visibility. The selection mode is always set to whole rows, so
    ''' it is ready whenever multi-select is on.
    ''' </summary>
    Private Sub ApplyBulkBranchMove(ByVal shown As Boolean)
        BtnMoveBooks.Visible = shown
        GridView1.OptionsSelection.MultiSelect = shown
        GridView1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
    End Sub

End Class
