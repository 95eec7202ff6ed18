' Loading the form settles which book (sheet) the operation belongs to, then prepares the grid
' table, permissions, register dates and any preselected record. A preset DocumentType_Sheet is
' checked against branch scope and this form's document type. Otherwise the user's allowed books
' are listed, and the remembered book, a search dialog or the only book is chosen. Any failure
' shows a message and closes the form before the rest runs. The chosen ID is stored in
' lastOperationSheetID so a later load can reuse it.
Imports DevExpress.XtraEditors

Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmAlamalyat_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dt As New DataTable
        If DocumentType_Sheet <> 0 Then
            dt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
            ' Clearing dt when the branch scope refuses the book sends it down the same rejection
            ' path as a missing book.
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 AndAlso dt.Columns.Contains("BranchID") AndAlso Not VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(dt.Rows(0)("BranchID"))) Then
                dt = Nothing
            End If
            ' The book must also belong to this form type, so a sheet of another DocumentType is
            ' refused.
            If IsNothing(dt) OrElse dt.Rows.Count = 0 OrElse OBJ.ToDec(dt.Rows(0)("DocumentType")) <> FormType_Number Then
                XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
                Exit Sub
            Else
                SelectedSheetName = dt.Rows(0)("SheetName")
            End If
        Else
            Dim branchCond As String = VelratoBranchScope.BookCondition("BranchID")
            ' A nonzero User limits the books to those linked to that user's group.
            If OBJ.ToDec(User) <> 0 Then branchCond += " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            ' The ORDER BY is appended to branchCond, so the search dialog query built from it is
            ' ordered the same way. A key of "0" adds no ordering.
            If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then branchCond += " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
            dt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & branchCond)

            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
                Exit Sub
            Else
                ' The remembered book is used only if it is among the allowed rows. With exactly
                ' one row, that row is taken whatever was remembered.
                Dim rememberedRows As DataRow() = If(lastOperationSheetID > 0, dt.Select("SheetID=" & lastOperationSheetID), New DataRow() {})
                If dt.Rows.Count > 1 AndAlso rememberedRows.Length = 1 Then
                    DocumentType_Sheet = lastOperationSheetID
                    SelectedSheetName = rememberedRows(0)("SheetName").ToString()
                ElseIf dt.Rows.Count > 1 Then
                    Dim myFrm As New FrmSearch()
                    myFrm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & branchCond
                    myFrm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    myFrm.Height = 400
                    myFrm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    myFrm.ShowDialog()
                    ' A ReturnedNo of 0 means the dialog closed without a pick.
                    If myFrm.ReturnedNo = 0 Then
                        Me.Close()
                        Exit Sub
                    End If
                    DocumentType_Sheet = OBJ.ToDec(myFrm.ReturnedNo)
                    SelectedSheetName = myFrm.ReturnedName
                Else
                    DocumentType_Sheet = OBJ.ToDec(dt.Rows(0)("SheetID"))
                    SelectedSheetName = dt.Rows(0)("SheetName")
                End If
            End If
        End If
        ' Catches a chosen row whose SheetID converts to 0.
        If DocumentType_Sheet = 0 Then
            XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If
        lastOperationSheetID = OBJ.ToDec(DocumentType_Sheet)
        OperationSheetName.Text = SelectedSheetName
        ' The second function returns a blocking message while the operation number is 0 and the
        ' user lacks create permission, and an empty string otherwise.
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor, Function() New VelratoDocumentClassificationIdentity("operation", OBJ.ToDec(AmalyaNo.Text), 0), Function() If(OBJ.ToDec(AmalyaNo.Text) = 0 AndAlso Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecuteResource("hospital.operations", "Create", OBJ.ToDec(UserDr("BarHospitalAmalya")) <> 0), "لا تملك صلاحية إنشاء العمليات.", ""), Nothing, AmalyaNo, QaidID, ClassificationEditor.DocumentClassification)

        MyDt.Columns.Add("IDNumber", GetType(Integer))
        MyDt.Columns.Add("AmalyaNo", GetType(Integer))
        MyDt.Columns.Add("DocType", GetType(String))
        MyDt.Columns.Add("DocNo", GetType(Integer))
        MyDt.Columns.Add("DocName", GetType(String))
        MyDt.Columns.Add("DocAlqema", GetType(Decimal))

        SaveDate.Text = Format(Now.Date, "yyyy-MM-dd")
        ' Without edit access, the value column cannot take focus, and the register tab and search
        ' button are hidden.
        If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat")) <> 0) Then
            GridView1.Columns.ColumnByName(G_doc_alqema.Name).OptionsColumn.AllowFocus = False
            TabRegister.PageVisible = False
            BtnSearch.Visible = False
        End If
        ' The flag stays set while both dates change and is reset in Finally even if an assignment
        ' throws. The register is then bound once below.
        bindingRegisterDates = True
        Try
            RegisterToDate.EditValue = Now.Date
            ' The default range is the last 30 days, ending today.
            RegisterFromDate.EditValue = Now.Date.AddDays(-30)
        Finally
            bindingRegisterDates = False
        End Try
        If TabRegister.PageVisible Then BindOperationsRegister()
        ' A preselected operation number wins over an entry number. The KeyDown handlers are
        ' called with Nothing arguments to load that record.
        If SelectedAmalyaNo <> 0 Then
            AmalyaNo.Text = SelectedAmalyaNo
            AmalyaNo_KeyDown(Nothing, Nothing)
        ElseIf SelectedEnterNo <> 0 Then
            EnterNo.Text = SelectedEnterNo
            EnterNo_KeyDown(Nothing, Nothing)
        End If
        UpdateOperationTotals()
        ' With no entry loaded, focus goes to the entry search button. Otherwise it goes to the
        ' next field to fill.
        If OBJ.ToDec(EnterNo.Text) = 0 Then
            StatusLabel.Text = "عملية جديدة: اختر ملف الدخول من زر البحث بجانبه، ثم القسم والعملية."
            BtnSearchSick.Select()
        Else
            EiadaTypeName.Select()
        End If
    End Sub

End Class
