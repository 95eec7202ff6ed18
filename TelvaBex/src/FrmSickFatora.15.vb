' Loads an invoice or an admission into the patient invoice form when its number is entered, and
' keeps the payment default and the balance display in step with it. Entering an invoice number
' checks it, resets the form through BtnNew_Click, then takes one of three paths: an unfinished
' deletion, a deleted invoice with no service lines, or a normal load of the header and grid.
' Entering an admission number resets the form and fills the patient fields from that admission.
' Header loads and grid binding run with Skip_Event set, so ApplyNewInvoicePaymentDefault does
' nothing while they run.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FatoraID_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraID.KeyDown
        ' Once a medical order has been initialized, typing in the invoice number box no longer
        ' reloads anything.
        If MedicalOrderMode AndAlso orderInitialized Then Exit Sub
        Try
            If IsNothing(e) = False Then
                ' Enter, Up or Down opens the search instead of loading when the number is zero,
                ' or when it is absent from TblKhedma and has no pending deletion recovery.
                ' AndAlso binds tighter than OrElse here. Other keys skip this check and go on to
                ' the load below.
                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                    Dim selectedFatoraId = OBJ.ToDec(FatoraID.Text)
                    If selectedFatoraId = 0 OrElse Not OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE FatoraID=" & selectedFatoraId & "") AndAlso Not HasMedicalDeletionRecovery(selectedFatoraId) Then
                        OpenFatoraSearch(FatoraID.Text)
                        Exit Sub
                    End If
                End If
            End If
            ClearHospitalLookupCache()
            ' The number is read before BtnNew_Click, so the later steps use the typed value
            ' whatever the reset does to the field.
            Dim id As Object = OBJ.ToDec(FatoraID.Text)
            Dim isMedicallyDeleted As Object = id > 0 AndAlso OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE FatoraID=" & id & " AND ISNULL(Del,0)=1")
            BtnNew_Click(Nothing, Nothing)
            If OBJ.ToDec(id) = 0 Then Exit Sub
            ' An invoice whose deletion did not finish loads only its header, in deleted mode.
            ' Saving is disabled, the recovery flag is set, and the user is told to press delete
            ' to complete it.
            If HasMedicalDeletionRecovery(id) Then
                Skip_Event = True
                LoadMedicalInvoiceHeader(id, True)
                Skip_Event = False
                MedicalDeletionRecoveryMode = True
                BtnSave.Enabled = False
                ApplyHospitalFinancialLockUi()
                XtraMessageBox.Show(Me, _
                                    "حذف هذه الفاتورة لم يكتمل. اضغط زر الحذف لإكمال العملية مع الاحتفاظ بأرشيف الخدمات.", _
                                    "استكمال حذف فاتورة", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' For a deleted invoice the HideRow filter is left out, so its archived service lines
            ' are listed too. Only fat_khedma lines are returned, ordered by IDNumber, and i
            ' numbers them 1, 2, 3 in that order.
            Dim Qstr As Object = "SELECT " & MedicalIdentityProjection() & "a.ItemID, a.ItemName, a.EiadaTypeNo, a.EiadaNo, a.DocNo, FORMAT(a.Kmia, '0.000') AS Kmia, FORMAT(a.Sar, 'n3') AS ItemSar, FORMAT(Sum, 'n3') AS Sum, FORMAT(a.Almadfo, 'n3') AS Almadfo, FORMAT(a.SumAlmadfo, 'n3') AS SumAlmadfo, a.KhedmaDate, a.LineIndex, c.EiadaTypeName, b.EiadaName, sick.SickName AS SickName, sick.SickBarcode AS SickBarcode, sick.TreeID AS TreeID, sick.ChPrivate AS ChPrivate, sick.ChCompany AS ChCompany, (SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=f.ComNo) AS ComName, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) AS DocName, (SELECT TOP(1) ExamNo FROM TblItem WHERE ItemID=a.ItemID) AS ExamNo, f.FatoraInfo, ROW_NUMBER() OVER (ORDER BY a.IDNumber) AS i FROM TblFatoraHaraka a JOIN TblEiada b ON a.EiadaNo =b.EiadaNo JOIN TblEiadaType c ON b.EiadaTypeNo=c.EiadaTypeNo JOIN TblKhedma f ON a.FatoraID=f.FatoraID OUTER APPLY (SELECT TOP(1) s.SickName, s.SickBarcode, s.TreeID, s.ChPrivate, s.ChCompany FROM TblSick s WHERE s.SickNo=f.SickNo) sick WHERE a.FatoraID=" & OBJ.ToDec(id) & " " & If(isMedicallyDeleted, "", "AND (a.HideRow=0 OR a.HideRow IS NULL) ") & "AND a.HospitalInfo=N'fat_khedma' " & "ORDER BY a.IDNumber"
            khedmaDt = OBJ.GetDataTable(Qstr)
            ' A deleted invoice with no lines at all still shows its header and an empty grid,
            ' with save and delete disabled.
            If isMedicallyDeleted AndAlso (khedmaDt Is Nothing OrElse khedmaDt.Rows.Count = 0) Then
                LoadMedicalInvoiceHeader(id, True)
                GridControl1.DataSource = khedmaDt
                DeletedDocumentLable.Visible = True
                SilaDeletedDocumentUi.Apply(Me, True)
                BtnSave.Enabled = False
                BtnDelete.Enabled = False
                Exit Sub
            End If
            ' A missing or empty result for a live invoice means the number matched no service
            ' lines, so the user is warned and the form stays reset.
            If IsNothing(khedmaDt) OrElse khedmaDt.Rows.Count = 0 Then
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـفـاتـورة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If khedmaDt.Rows.Count > 0 Then
                For r = 0 To (khedmaDt.Rows.Count - 1)
                    ' Blank or NULL doctor names get a fixed placeholder label before binding, so
                    ' the grid never shows an empty doctor cell.
                    If IsDBNull(khedmaDt.Rows.Item(r)("DocName")) OrElse khedmaDt.Rows.Item(r)("DocName") = "" Then
                        khedmaDt.Rows(r)("DocName") = "بدون"
                    End If
                Next
                ' Skip_Event wraps the header load and the grid binding so that change handlers do
                ' not react to values being filled in.
                Skip_Event = True
                LoadMedicalInvoiceHeader(id, isMedicallyDeleted)
                GridControl1.DataSource = khedmaDt
                Skip_Event = False
            End If
            ' The balance comes from the tree row whose id is in TreeID.Text after the header
            ' load, and is formatted to three decimals.
            melsavel.Text = OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeMelsavel"), "n3")
            ' Only the first row's FatoraInfo decides whether the invoice is a visit receipt. Each
            ' of three visit types gets its own colour, and any other text keeps the current
            ' colour.
            If Convert.ToString(khedmaDt.Rows(0)("FatoraInfo")).Trim = "esal_visit" Then
                Is_Visit_Esal = True
                visit_type.Visible = True

                If visit_type.Text = "كشف" Then
                    visit_type.ForeColor = Color.LightCoral
                ElseIf visit_type.Text = "مراجعة" Then
                    visit_type.ForeColor = Color.LightGreen
                ElseIf visit_type.Text = "حجز مبدئي" Then
                    visit_type.ForeColor = Color.Orange
                End If
            Else
                Is_Visit_Esal = False
                visit_type.Visible = False
            End If

            ' A company invoice with no discount, paid by method 0 or 2, has its discount fields
            ' locked. The plain And operators evaluate every condition.
            If OBJ.ToDec(ComNo.Text) <> 0 And OBJ.ToDec(alkhasm.Text) = 0 And (CurrentPayMethodValue() = 0 OrElse CurrentPayMethodValue() = 2) Then
                alkhasm.Enabled = False
                alkhasm_nisba.Enabled = False
                alkhasm_type.Enabled = False
            End If
            ewa_setting()
            ApplyHospitalFinancialLockUi()
            ' The deleted-document state is applied after the financial lock, so for a deleted
            ' invoice save and delete end up disabled whatever the lock set.
            DeletedDocumentLable.Visible = isMedicallyDeleted
            SilaDeletedDocumentUi.Apply(Me, isMedicallyDeleted)
            If isMedicallyDeleted Then
                BtnSave.Enabled = False
                BtnDelete.Enabled = False
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickFatora.FatoraID_KeyDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub QaidID_DoubleClick(sender As Object, e As EventArgs) Handles QaidID.DoubleClick
        If MedicalOrderMode Then Exit Sub
        OpenQaidSearch(QaidID.Text)
    End Sub
    Private Sub EnterNo_DoubleClick(sender As Object, e As EventArgs) Handles EnterNo.DoubleClick
        If MedicalOrderMode Then Exit Sub
        OpenEnterSearch(EnterNo.Text)
    End Sub

    ''' <summary>
    ''' This follows the invoice number handler, except that the admission must exist with Del other
    ''' than 1. There is no deletion recovery path.
    ''' </summary>
    Private Sub EnterNo_KeyDown(sender As Object, e As KeyEventArgs) Handles EnterNo.KeyDown
        If MedicalOrderMode AndAlso orderInitialized Then Exit Sub
        Try
            If IsNothing(e) = False Then
                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                    Dim selectedEwaNo = OBJ.ToDec(EnterNo.Text)
                    If selectedEwaNo = 0 OrElse Not OBJ.CheckRecordExsist("SELECT EnterNo FROM TblEwa WHERE EnterNo=" & selectedEwaNo & " AND Del<>1") Then
                        OpenEnterSearch(EnterNo.Text)
                        Exit Sub
                    End If
                End If
            End If
            Dim id As Object = OBJ.ToDec(EnterNo.Text)
            BtnNew_Click(Nothing, Nothing)
            ' The patient fields are cleared explicitly after the reset, so a zero or unmatched
            ' admission number leaves no earlier patient shown.
            SickNo.Text = ""
            SickName.Text = ""
            sick_barcode.Text = ""
            TreeID.Text = ""
            If OBJ.ToDec(id) = 0 Then Exit Sub
            Dim strQuery As Object = "SELECT a.SickNo, a.SickBarcode, a.SickName, a.TreeID, " & "ChPrivate, ChCompany, a.ComNo, " & "b.EnterNo, (SELECT TOP(1) ComName FROM TblCompany where a.ComNo=ComNo) AS ComName " & "FROM TblSick a " & "JOIN TblEwa b ON a.SickNo =b.SickNo " & "WHERE b.EnterNo =" & id & " AND b.Del<>1"
            OBJ.GetDataRowByQuery(strQuery, Me)
            ' A private patient disables Group_2 and a company patient enables it. If neither box
            ' is checked, Group_2 keeps its current state.
            If ch_private.Checked = True Then
                Group_2.Enabled = False
            Else
                If ch_company.Checked = True Then
                    Group_2.Enabled = True
                End If
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickFatora.EnterNo_KeyDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub EnterNo_TextChanged(sender As Object, e As EventArgs) Handles EnterNo.TextChanged
        If InvoiceSaveInProgress Then Exit Sub
        ' A zero number turns an Ewa_Fat back into Main_Fat, and any nonzero number makes it
        ' Ewa_Fat. A zero number leaves any other type, such as Tmp_Fat, unchanged.
        If OBJ.ToDec(EnterNo.Text) = 0 And FatType = "Ewa_Fat" Then
            FatType = "Main_Fat"
        ElseIf OBJ.ToDec(EnterNo.Text) <> 0 Then
            FatType = "Ewa_Fat"
        End If
        ApplyNewInvoicePaymentDefault()
    End Sub

    ''' <summary>
    ''' Runs only for an unsaved invoice, with FatoraID at zero, and never during Skip_Event or a
    ''' save.
    ''' </summary>
    Private Sub ApplyNewInvoicePaymentDefault()
        If Skip_Event OrElse InvoiceSaveInProgress OrElse OBJ.ToDec(FatoraID.Text) <> 0 Then Exit Sub
        If FatType = "Main_Fat" AndAlso Not MedicalOrderMode Then
            Dim selectedTreeId = OBJ.ToDec(TreeID.Text)
            ' A TreeID of zero counts as the outside-clinic doctor account. For example, TreeID 0
            ' always gives index 0.
            Dim selectedSickIsDoctor = selectedTreeId = 0 OrElse (TreeDr IsNot Nothing AndAlso selectedTreeId = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada")))
            ' User 0 is treated as allowed to post deferred invoices even without a UserDr row.
            Dim isAdmin = User = 0 OrElse (UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("AllowFatoraAjel")) <> 0)
            ' Main invoices default to index 0 when the patient is a doctor, when the user may not
            ' defer, or when service search is disabled. Otherwise they default to index 1, and
            ' the user can change it.
            PayMethod.SelectedIndex = If(selectedSickIsDoctor OrElse Not isAdmin OrElse Not btn_search_khedma.Enabled, 0, 1)
            PayMethod.Enabled = True
        ElseIf MedicalOrderMode OrElse FatType = "Tmp_Fat" OrElse FatType = "Ewa_Fat" Then
            ' Order, temporary and admission invoices are forced to index 1 and locked.
            PayMethod.SelectedIndex = 1
            PayMethod.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rereads the patient's account and balance on its own connection, using a bigint parameter
    ''' for the patient number.
    ''' </summary>
    Private Sub RefreshPatientAccountBalance()
        Dim patientId As Long = OBJ.ToDec(SickNo.Text)
        ' A zero or negative patient number leaves TreeID and the balance untouched.
        If patientId <= 0 Then Exit Sub

        Try
            Dim accountTable As New DataTable
            Using cmn As New SqlConnection(OBJ.SQLconn.ConnectionString)
                Using cmd As New SqlCommand("SELECT s.TreeID,t.TreeMelsavel FROM TblSick s LEFT JOIN TblTree t ON t.TreeID=s.TreeID WHERE s.SickNo=@Patient AND ISNULL(s.Del,0)<>1", cmn)
                    cmd.Parameters.Add("@Patient", SqlDbType.BigInt).Value = patientId
                    Using adp As New SqlDataAdapter(cmd)
                        adp.Fill(accountTable)
                    End Using
                End Using
            End Using

            ' Exactly one live patient row with a linked balance is required. A deleted patient, a
            ' missing tree row (LEFT JOIN yields NULL) or a NULL balance raises an error, and
            ' TreeID and melsavel keep their old values.
            If accountTable.Rows.Count <> 1 OrElse accountTable.Rows(0).IsNull("TreeMelsavel") Then
                Throw New InvalidOperationException("تعذر قراءة الحساب المالي المرتبط بالحالة.")
            End If

            TreeID.Text = Convert.ToString(accountTable.Rows(0)("TreeID"))
            melsavel.Text = OBJ.ToDec(accountTable.Rows(0)("TreeMelsavel"), "n3")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("لم يتم تحديث الرصيد المعروض.", ex, "FrmSickFatora.RefreshPatientAccountBalance", Me, "لم يتم تحديث الرصيد المعروض." & vbCrLf & ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub melsavel_TextChanged(sender As Object, e As EventArgs) Handles melsavel.TextChanged
        ' A positive balance is shown in LightCoral, a negative one in LightGreen, and zero
        ' restores the default background.
        If OBJ.ToDec(melsavel.Text) > 0 Then
            melsavel.BackColor = Color.LightCoral
        ElseIf OBJ.ToDec(melsavel.Text) < 0 Then
            melsavel.BackColor = Color.LightGreen
        Else
            melsavel.BackColor = Nothing
        End If
        If OBJ.ToDec(melsavel.Text) = 0 Then
            Dim rasedcolor As Color = melsavel.BackColor
        End If
    End Sub

    Private Sub GridView1_ValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles GridView1.ValidatingEditor
        Dim View As DevExpress.XtraGrid.Views.Base.ColumnView = sender
        Dim col As GridColumn = If(TypeOf e Is DevExpress.XtraGrid.Views.Grid.EditFormValidateEditorEventArgs, _
                                      DirectCast(e, DevExpress.XtraGrid.Views.Grid.EditFormValidateEditorEventArgs).Column, _
                                      Nothing)
        If col Is Nothing Then col = View.FocusedColumn
        ' Only an empty string is rejected. A null value passes this check, and any non-empty text
        ' is accepted here.
        If Not IsNothing(e.Value) AndAlso e.Value.ToString = "" Then e.Valid = False
    End Sub
End Class
