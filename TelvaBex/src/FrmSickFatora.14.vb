' Handlers for the patient invoice screen's item grid, its cascading department-type, department
' and doctor pickers, and its patient and invoice lookups. Each picker opens FrmSearch with a
' query built from the choice above it. A TextChanged handler clears the fields below when a
' higher choice changes, unless Skip_Event is set. Clicks on a picker's delete button are marked,
' so the Click that follows is swallowed instead of reopening the picker. Loading a patient resets
' the form through BtnNew_Click and then fills the patient, company, tree and admission values and
' any preselected department.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' The hit test uses the mouse location of the double-click, so only a double-click inside
        ' a data row counts.
        Dim hitInfo = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(TryCast(e, DevExpress.Utils.DXMouseEventArgs).Location)

        If hitInfo.InRow Then
            ' A click with no column under it compares "N/A", which never matches, so nothing
            ' happens.
            If If(hitInfo.Column Is Nothing, "N/A", hitInfo.Column.Name) = "colItemName" Then
                ' The item-name column is only focusable after this double-click, and the
                ' FocusedColumnChanged handler turns focus off again as soon as the user leaves
                ' it.
                GridView1.Columns.ColumnByName("colItemName").OptionsColumn.AllowFocus = True
                GridView1.FocusedColumn = GridView1.Columns.ColumnByName("colItemName")
            End If
        End If
    End Sub
    Private Sub GridView1_FocusedColumnChanged(sender As Object, e As FocusedColumnChangedEventArgs) Handles GridView1.FocusedColumnChanged
        ' PrevFocusedColumn is the column just left, so each value is reformatted once, when
        ' editing of that cell ends.
        If Not IsNothing(e.PrevFocusedColumn) Then
            If e.PrevFocusedColumn.Name = "colItemName" Then
                GridView1.Columns.ColumnByName("colItemName").OptionsColumn.AllowFocus = False
            ElseIf e.PrevFocusedColumn.Name = "G_kmia" Then
                Dim text = VelratoNumberDisplayHooks.LegacyCellText(GridView1, GridView1.FocusedRowHandle, e.PrevFocusedColumn)
                ' The quantity cell is written back through the "0.000" format. Zero or unparsable
                ' text is left as typed.
                If OBJ.ToDec(text) <> 0 Then GridView1.SetFocusedRowCellValue(e.PrevFocusedColumn, OBJ.ToDec(text, "0.000"))
            ElseIf e.PrevFocusedColumn.Name = "G_ItemSar" OrElse e.PrevFocusedColumn.Name = "G_sums" Then
                Dim text = VelratoNumberDisplayHooks.LegacyCellText(GridView1, GridView1.FocusedRowHandle, e.PrevFocusedColumn)
                ' Both amount columns are written back with the "n3" format, under the same
                ' non-zero rule as the quantity.
                If OBJ.ToDec(text) <> 0 Then GridView1.SetFocusedRowCellValue(e.PrevFocusedColumn, OBJ.ToDec(text, "n3"))
            End If
        End If
    End Sub
    Private Sub GridControl1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridControl1.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' When BlockIfLocked returns True the document cannot be edited, so the focused row is
            ' kept.
            If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
        End If
    End Sub
    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' The delete-button click is marked here so that EiadaTypeName_Click consumes it
            ' instead of opening the picker. The fields are then cleared through the Delete-key
            ' path.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            Dim f As New FrmSearch
            f.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
            f.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
            Try
                f.ShowDialog()
                ' A ReturnedNo of 0 means the dialog closed without a choice, so the current type
                ' is kept.
                If f.ReturnedNo = 0 Then Exit Sub
                ' Setting the number fires EiadaTypeNo_TextChanged, which clears the department
                ' and doctor below it.
                EiadaTypeNo.Text = f.ReturnedNo
                EiadaTypeName.Text = f.ReturnedName
            Finally
                f.Dispose()
            End Try
        End If
    End Sub
    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' VB gives And higher precedence than Or, so this reads (Enter with empty text) Or Up Or
        ' Down. Enter on a filled field does nothing.
        If e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' The fields are cleared only when the editor is not in Standard (free-typing) style;
            ' in Standard style Backspace and Delete edit the text normally.
            If EiadaTypeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                EiadaTypeName.Text = ""
                EiadaTypeNo.Text = ""
            End If
        End If
    End Sub
    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        ' This swallows the Click that follows a delete-button press marked in the ButtonClick
        ' handler.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaTypeName.Properties.TextEditStyle <> TextEditStyles.Standard Then EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        If Not Skip_Event Then
            ' Clear department selection and dependent values from the specialty.
            EiadaNo.Text = ""
            EiadaName.Text = ""
            DocNo.Text = ""
            DocName.Text = ""
        End If
    End Sub
    Private Sub EiadaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            ' A user who is not a doctor must choose a department type first. With no type chosen
            ' the picker stays closed.
            If IsDoctor = False AndAlso OBJ.ToDec(EiadaTypeNo.Text) = 0 Then Exit Sub

            Dim f As New FrmSearch
            ' A doctor user sees only the departments linked to their own doctor record through
            ' TblDocEiada, whatever type is selected.
            If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
                Dim Str As String = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name" & " FROM TblEiada WHERE  EiadaNo IN (SELECT  EiadaNo FROM TblDocEiada WHERE DocNo=(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & "))"
                f.Query = Str
            Else
                f.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
            End If
            f.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
            Try
                f.ShowDialog()
                If f.ReturnedNo = 0 Then Exit Sub
                ' Setting EiadaNo fires EiadaNo_TextChanged, so the previously chosen doctor is
                ' cleared.
                EiadaNo.Text = f.ReturnedNo
                EiadaName.Text = f.ReturnedName
            Finally
                f.Dispose()
            End Try
        End If
    End Sub
    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        If e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If EiadaName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                EiadaName.Text = ""
                EiadaNo.Text = ""
            End If
        End If
    End Sub
    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaName.Properties.TextEditStyle <> TextEditStyles.Standard Then EiadaName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' Changing the department invalidates the doctor, because doctors are listed per
        ' department.
        If Not Skip_Event Then
            DocNo.Text = ""
            DocName.Text = ""
        End If
    End Sub

    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            OpenDoctorPicker(False)
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens until a department is chosen. The first count finds non-deleted doctors
    ''' linked to the department, limited to the user's own doctor when the user is a doctor. The
    ''' second count keeps only those with a price category or price list. When silentWhenEmpty is
    ''' True and no priced doctor exists, focus simply moves to services entry instead of showing a
    ''' message.
    ''' </summary>
    Private Sub OpenDoctorPicker(silentWhenEmpty As Boolean)
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then
            Dim doctorFilter As String = ""
            If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
                doctorFilter = " AND a.DocNo=(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & ")"
            End If
            Dim baseCount As Object = "SELECT COUNT(*) AS n FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo=b.DocNo " & "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & doctorFilter

            Dim deptDocCount As Object = OBJ.ToDec(OBJ.GetValue(baseCount, "n"))
            ' The pricing condition is appended to the count query, which already ends in a WHERE
            ' clause. The picker lists only doctors for whom this count is non-zero.
            If OBJ.ToDec(OBJ.GetValue(baseCount & " AND (ISNULL(b.PriceNo,0)>0 OR ISNULL(b.PriceExamNo,0)>0)", "n")) = 0 Then
                If silentWhenEmpty Then
                    FocusServicesEntry()
                ElseIf deptDocCount = 0 Then
                    XtraMessageBox.Show("لا يوجد طبيب مرتبط بهذا القسم." & vbCrLf & "اربط الطبيب بالقسم من شاشة «الأطباء والأقسام» ثم أعد المحاولة.",
                                        "اختيار الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    XtraMessageBox.Show("يوجد " & deptDocCount & " طبيب مرتبط بهذا القسم لكن بلا فئة سعرية ولا قائمة أسعار، لذلك لا يظهر هنا." & vbCrLf & "حدد الفئة السعرية أو قائمة الأسعار من بطاقة الطبيب ثم أعد المحاولة.",
                                        "اختيار الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Sub
            End If

            Dim f As New FrmSearch
            If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
                Dim Str As Object = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name" &
" FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo" &
" WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND (ISNULL(b.PriceNo,0)>0 OR ISNULL(b.PriceExamNo,0)>0)" &
" AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text) &
"  AND a.DocNo =(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & ")"
                f.Query = Str
            Else
                f.Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name" &
" FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo" &
" WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND (ISNULL(b.PriceNo,0)>0 OR ISNULL(b.PriceExamNo,0)>0)" &
" AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
            End If
            f.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
            Try
                f.ShowDialog()
                ' Cancelling the dialog leaves without moving focus. Only an actual choice goes on
                ' to services entry.
                If f.ReturnedNo = 0 Then Exit Sub
                DocNo.Text = f.ReturnedNo
                DocName.Text = f.ReturnedName
            Finally
                f.Dispose()
            End Try

            FocusServicesEntry()
        End If
    End Sub

    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter on an empty doctor field opens the picker in silent mode, so a department with
            ' no priced doctor moves straight to services entry without a message.
            If DocName.Text.Trim = "" Then
                OpenDoctorPicker(True)
            Else
                FocusServicesEntry()
            End If
        ElseIf e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If DocName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                DocName.Text = ""
                DocNo.Text = ""
            End If
        End If
    End Sub

    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DocName.Properties.TextEditStyle <> TextEditStyles.Standard Then DocName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        ' Once a medical order has been initialized the patient cannot be changed from this field.
        If MedicalOrderMode AndAlso orderInitialized Then Exit Sub
        Try
            Dim Sick_Parameter As Object
            ' A Nothing argument skips the key checks and reloads whatever number is in SickNo. A
            ' keystroke only loads on Enter with an existing, non-deleted patient; otherwise the
            ' search opens.
            If Not IsNothing(e) AndAlso e.KeyCode = Keys.Enter Then
                Dim Sick_No As Object = OBJ.ToDec(SickNo.Text)
                If Sick_No = 0 OrElse OBJ.CheckRecordExsist("SELECT SickNo FROM TblSick WHERE SickNo=" & Sick_No & " AND Del<>1") = False Then
                    OpenSickSearch()
                    Exit Sub
                End If
            ElseIf Not IsNothing(e) Then
                Exit Sub
            End If
            ClearHospitalLookupCache()
            ' The number is captured before BtnNew_Click resets the form, because the reset and
            ' the clearing below would otherwise lose it.
            Sick_Parameter = OBJ.ToDec(SickNo.Text)
            BtnNew_Click(Nothing, Nothing)
            SickNo.Text = ""
            SickName.Text = ""
            sick_barcode.Text = ""
            TreeID.Text = ""
            ComNo.Text = ""
            ComName.Text = ""
            If OBJ.ToDec(Sick_Parameter) <> 0 Then
                Dim DQ As Object
                DQ = "SELECT SickNo, SickBarcode, SickName, ChPrivate, ChCompany, TreeID, ComNo, (SELECT TOP(1) ComName FROM TblCompany where a.ComNo=ComNo) AS ComName" & " FROM TblSick a WHERE SickNo=" & Sick_Parameter & " AND Del<>1"
                Dim previousSkipChecked = Skip_Checked
                ' Skip_Checked is raised only while the row is copied into the form, and the
                ' Finally block restores its previous value even when the query fails.
                Skip_Checked = True
                Try
                    OBJ.GetDataRowByQuery(DQ, Me)
                Finally
                    Skip_Checked = previousSkipChecked
                End Try
                ComNo.Text = OBJ.ToDec(ComNo.Text)
                melsavel.Text = OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeMelsavel"), "n3")
                ' This takes the newest non-deleted admission that has no FileExit flag. When
                ' there is none, ToDec of the empty result gives 0.
                EnterNo.Text = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) EnterNo FROM TblEwa WHERE SickNo=" & Sick_Parameter & " AND Del<>1 AND FileExit<>1 ORDER BY EnterNo DESC", "EnterNo"))
                ApplyNewInvoicePaymentDefault()
                ' A private patient disables Group_2 and a company patient enables it. If neither
                ' box is checked, the group's enabled state is left as it was.
                If ch_private.Checked Then
                    Group_2.Enabled = False
                ElseIf ch_company.Checked Then
                    Group_2.Enabled = True
                End If
                If SelectedEiadaTypeNo <> 0 Then
                    ' The type number is set before the department number, because its TextChanged
                    ' handler clears EiadaNo. The department number is then set after that
                    ' clearing, and the names last.
                    EiadaTypeNo.Text = SelectedEiadaTypeNo.ToString()
                End If
                If SelectedEiadaNo <> 0 Then
                    EiadaNo.Text = SelectedEiadaNo.ToString()
                End If
                If SelectedEiadaTypeName <> "" Then
                    EiadaTypeName.Text = SelectedEiadaTypeName
                    ' A department supplied from outside is locked against change for this
                    ' invoice.
                    EiadaTypeName.Enabled = False
                End If
                If SelectedEiadaName <> "" Then
                    EiadaName.Text = SelectedEiadaName
                    EiadaName.Enabled = False
                End If

            End If

        Catch ex As Exception
            ' Any failure during the lookup or load is reported through the error-details form
            ' with the handler's name, and the partly reset form is left as it is.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickFatora.SickNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        ' Only MedicalOrderMode is checked here, so the search is blocked in that mode even before
        ' the order is initialized.
        If MedicalOrderMode Then Exit Sub
        OpenSickSearch()
    End Sub

    Private Sub FatoraID_DoubleClick(sender As Object, e As EventArgs) Handles FatoraID.DoubleClick
        If MedicalOrderMode Then Exit Sub
        ' The current invoice ID text is passed to OpenFatoraSearch.
        OpenFatoraSearch(FatoraID.Text)
    End Sub


End Class
