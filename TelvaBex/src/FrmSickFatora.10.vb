' Deletes hospital service invoices and resets the form for a new one. A delete click runs through
' a wrapper that catches errors and releases the MedicalSaveScope field. It then reloads the
' invoice if its TblKhedma row is now marked deleted. The core step takes a document lock, checks
' the linked journal's review state and the financial lock, and hands off to an inner step. That
' inner step checks permission, existence, confirmation and a reason, then soft-deletes the
' invoice, its movement rows and its journal entries. The new-invoice handler clears controls and
' the grid, then applies defaults from FatType, the user row and any preselected clinic.
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraEditors
Imports CalbeRo.WhatsAppServer
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports DevExpress.XtraSpreadsheet.Commands
Imports Npgsql.PostgresTypes
Imports PrivaFen.ClsOsamaSP
Imports DevExpress.Data.Mask
Imports DevExpress.CodeParser
Imports System.Windows.Forms
Imports DevExpress.Xpo.Helpers
Imports DevExpress.XtraReports.Parameters
Imports System.Data.SqlClient
Imports DevExpress.Office.Utils
Imports DevExpress.XtraScheduler.Drawing
Imports TelvaBex.Operator
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraSpreadsheet.Layout
Imports DevExpress.XtraScheduler
Imports DevExpress.Office.History
Imports DevExpress.XtraScheduler.Tools.Native
Imports DevExpress.Office
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Office.PInvoke
Imports System.Web.UI.WebControls
Imports System.Data.Common
Imports MessagingToolkit.QRCode.Codec
Imports ZaldaTor.Core
Imports DevExpress.XtraPrinting

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Does nothing in medical-order mode. The Finally block runs whether the delete succeeded, was
    ''' cancelled or threw, so the scope stored by the inner step is always disposed and cleared.
    ''' </summary>
    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDelete.Click
        If MedicalOrderMode Then
            Return
        End If

        Try
            DeleteMedicalInvoiceCore(sender, e)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickFatora.BtnDelete_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        Finally
            If MedicalSaveScope IsNot Nothing Then
                MedicalSaveScope.Dispose()
                MedicalSaveScope = Nothing
            End If
            ' A TblKhedma row with Del=1 means the delete went through. The record is reloaded
            ' through FatoraID_KeyDown with Nothing arguments so the form shows its deleted state.
            If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND ISNULL(Del,0)=1") Then
                FatoraID_KeyDown(Nothing, Nothing)
            End If
        End Try
    End Sub

    Private Sub DeleteMedicalInvoiceCore(ByVal sender As Object, ByVal e As EventArgs)
        If OBJ.ToDec(FatoraID.Text) = 0 Then
            Return
        End If
        ' Acquire is passed 5000 as its last argument. A Nothing result means the document could
        ' not be locked for this session, and the delete stops before any check.
        Dim lockSession = VelratoHospitalFinancialScope.Acquire(OBJ.SQLconn, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), 5000)
        If lockSession Is Nothing Then
            XtraMessageBox.Show("المستند قيد الاستخدام أو مقفل من مستخدم آخر. أعد المحاولة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        End If

        Try
            ' The journal id is read from TblKhedma rather than from the QaidID box, so the review
            ' check uses the stored link.
            Dim RecordQaidID = OBJ.ToDec(OBJ.GetValue("SELECT QaidID FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text), "QaidID"))
            ' A negative state means the review could not be verified, and 1 means the journal is
            ' reviewed. Both stop the delete, and any other value lets it continue.
            Dim reviewState = lockSession.RecheckJournalReviewed(RecordQaidID, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text))
            If reviewState < 0 Then
                XtraMessageBox.Show("تعذر التحقق من مراجعة القيد قبل الحذف؛ لا يمكن المتابعة", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If
            If reviewState = 1 Then
                XtraMessageBox.Show("القيد المرتبط بهذا المستند تمت مراجعته (QaidDon=1) ولا يمكن حذفه حتى إلغاء مراجعة القيد.", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If

            Dim lockResult = VelratoHospitalFinancialLock.EvaluateForDocument(OBJ.SQLconn, Nothing, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text))
            If VelratoHospitalFinancialLock.BlocksEditingForUser(OBJ.ToDec(User), lockResult) Then
                XtraMessageBox.Show(lockResult.Reason, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If

            ' The lock session is held during the whole inner delete and disposed in Finally on
            ' every return path.
            DeleteMedicalInvoiceCoreInner(sender, e)
        Finally
            lockSession.Dispose()
        End Try
    End Sub

    Private Sub DeleteMedicalInvoiceCoreInner(ByVal sender As Object, ByVal e As EventArgs)
        If OBJ.ToDec(FatoraID.Text) = 0 Then
            Return
        End If

        ' Evaluates the financial lock again, so the inner step also enforces it on its own.
        Dim lockResult = VelratoHospitalFinancialLock.EvaluateForDocument(OBJ.SQLconn, Nothing, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text))
        If VelratoHospitalFinancialLock.BlocksEditingForUser(OBJ.ToDec(User), lockResult) Then
            XtraMessageBox.Show(lockResult.Reason, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' User 0 skips the permission check. Otherwise the resource check is given the user row's
        ' ChDeleteFat flag. The refusal message appears only when e is not Nothing.
        If User <> 0 AndAlso Not SilaPermissionEvaluator.CanExecuteResource("hospital.invoice", "Delete", (OBJ.ToDec(UserDr("ChDeleteFat")) <> 0)) Then
            If Not IsNothing(e) Then
                XtraMessageBox.Show("لـيـس لـديـك الـصلاحـيـات اللازمـة لـتـنـفـيـذ هـذا الإجـراء", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            Dim SQL = "SELECT * FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND HospitalInfo=N'fat_khedma' AND (HideRow=0 OR HideRow IS NULL) "

            ' Continues if visible fat_khedma movement rows exist or if HasMedicalDeletionRecovery
            ' reports a recovery for this invoice.
            If Not OBJ.CheckRecordExsist(SQL) AndAlso Not HasMedicalDeletionRecovery(OBJ.ToDec(FatoraID.Text)) Then
                XtraMessageBox.Show("عذراً... هــذه الـفـاتـورة غـيـر مـوجـودة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' The default button is No, and any answer other than No goes ahead.
            If XtraMessageBox.Show("هل تريد تأكـيــد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.No Then

                Dim Reas = XtraInputBox.Show("الـرجـاء إدخـال سـبـب حـذف الـفـاتـورة...", "الـحـذف", "")
                ' A blank or whitespace reason aborts before anything is written.
                If String.IsNullOrWhiteSpace(Reas) Then
                    XtraMessageBox.Show("عذراً... يـجـب سـبـب حـذف الـفـاتـورة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                MedicalServicePermissions.Configure()
                ' The scope goes into a form field so that BtnDelete_Click's Finally can dispose
                ' it even if a later step throws.
                MedicalSaveScope = MedicalServiceExecutionService.AcquireInvoiceSave(MedicalClinicalSql.ConnectionString(), OBJ.ToDec(FatoraID.Text), DocumentType_Sheet, OBJ.ToDec(SickNo.Text), MedicalClinicalSql.UserNo())

                Dim deletedReasons = New Dictionary(Of System.Guid, String)()
                ' Validation is called with an empty draft list, and each returned row's
                ' MedicalServiceID is mapped to the trimmed reason. Dictionary.Add throws if the
                ' same id comes back twice.
                For Each deletedRow As DataRow In MedicalSaveScope.ValidateInvoiceChanges(New List(Of MedicalServiceLineDraft)()).Rows
                    deletedReasons.Add(DirectCast(deletedRow("MedicalServiceID"), System.Guid), Reas.Trim())
                Next
                MedicalSaveScope.PrepareInvoiceChanges(New List(Of MedicalServiceLineDraft)(), deletedReasons)

                ' A soft delete: the row stays and is flagged, with user, date and time stored as
                ' formatted strings. Single quotes in the reason are doubled so that "O'Neil" is
                ' written as O''Neil inside the literal.
                Dim CheckCmd = "UPDATE TblKhedma SET Del=1, DeleteUser=" + User + ", DeleteDate='" + Format(Now, "yyyy-MM-dd") + "', DeleteTime='" + Format(Now, "HH:mm:ss") + "', Note=N'" + Reas.Replace("'", "''") + "' WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " "
                HospitalSqlCommand(CheckCmd)

                ' Movement rows are hidden rather than removed, which matches the HideRow filter
                ' used in the existence check.
                HospitalSqlCommand("UPDATE TblFatoraHaraka SET HideRow=1 WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND HospitalInfo=N'fat_khedma' ")

                ' Journal headers are matched either by document type and id or by the journal id
                ' shown in the QaidID box.
                Dim qaidsql = "UPDATE TblQaidNo SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', Del=1 WHERE ((DocumentType=" & DocumentType_Sheet & " AND DocumentID=" & OBJ.ToDec(FatoraID.Text) & ") OR QaidID=" & OBJ.ToDec(QaidID.Text) & ") "
                HospitalSqlCommand(qaidsql)

                Dim SQl1 = "UPDATE TblQaid SET Del=1 WHERE ((DocumentType=" & DocumentType_Sheet & " AND DocumentID=" & OBJ.ToDec(FatoraID.Text) & ") OR QaidID=" & OBJ.ToDec(QaidID.Text) & ") "
                HospitalSqlCommand(SQl1)

                ' Tree synchronisation runs only when the form holds a non-zero journal id.
                If OBJ.ToDec(QaidID.Text) <> 0 Then SetTreeMelsavelByQaidSync(OBJ.ToDec(QaidID.Text))
                MedicalSaveScope.PublishDeletedInvoice(Reas.Trim())

                ' Builds the audit note with the invoice number, the case name and the current
                ' time, and it is recorded in the user history.
                Dim UserNote = "حذف فاتورة خدمة مستشفى رقم [ " & OBJ.ToDec(FatoraID.Text) & " ]" & " للحالة [ " & SickName.Text.Trim() & " ] " & " عند الساعة: " & Now() & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "حذف فاتورة خدمة مستشفى", UserNote)
                ' The admission room-charge link is cleared last, after every soft-delete update
                ' has been issued.
                ClearAdmissionRoomChargeLink(OBJ.ToDec(FatoraID.Text))
            End If

        End If
    End Sub

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        ' Deleted-document indicators are reset before the order-mode check, so they are cleared
        ' even when the handler returns early.
        SilaDeletedDocumentUi.Apply(Me, False)
        DeletedDocumentLable.Visible = False
        StateVerifiedLock.Visible = False

        ' Once an order has been initialized, the form is not reset.
        If MedicalOrderMode AndAlso orderInitialized Then
            Return
        End If

        MedicalDeletionRecoveryMode = False
        BtnSave.Enabled = True
        HospitalFinancialLockBlocksEditing = False
        If HospitalFinancialLockMarker IsNot Nothing Then
            HospitalFinancialLockMarker.Visible = False
        End If
        ClearHospitalLookupCache()

        ' Patient and company fields are cleared only when no clinic number is set, e is not
        ' Nothing, and the user is not a doctor or has no user row.
        If EiadaNo.Text.Trim = "" And Not IsNothing(e) Then
            If IsNothing(UserDr) OrElse UserDr("IsDoctor") = 0 Then
                SickNo.Text = "" : SickName.Text = "" : sick_barcode.Text = "" : TreeID.Text = "" : ComNo.Text = "" : ComName.Text = "" : EnterNo.Text = ""
            End If

            ' Skip_Checked is raised while the two checkboxes are unchecked and then restored. If
            ' it was False it becomes True and goes back to False; if it was already True it stays
            ' True.
            Dim Skip = False
            If Skip_Checked = True Then Skip = True
            If Skip = False Then Skip_Checked = True
            ch_private.Checked = False : ch_company.Checked = False : Group_2.Enabled = False
            If Skip = False Then Skip_Checked = False
        End If

        OBJ.ClearControls(Me, "CLEAR")
        ' The grid is bound to a fresh empty table after ClearControls so no lines from the
        ' previous invoice remain.
        khedmaDt = EmptyKhedmaGridTable()
        GridControl1.DataSource = khedmaDt
        del.Text = "0"
        IDNumber.Text = 0 : ShiftID.Text = "0"
        SaveDate.Text = Format(Now, "yyyy-MM-dd") : SaveTime.Text = Format(Now, "HH:mm:ss")
        ch_doc_call.Checked = False
        ch_hide_melsavel.Checked = True
        ' Main invoices take the normal payment default. Tmp and Ewa invoices force PayMethod to
        ' index 1 and disable it. Any other FatType leaves PayMethod untouched.
        If FatType = "Main_Fat" Then
            GridView1.Columns.ColumnByName("G_ItemSar").Visible = True
            GridView1.Columns.ColumnByName("G_sum").Visible = True
            ApplyNewInvoicePaymentDefault()
        ElseIf FatType = "Tmp_Fat" Then
            GridView1.Columns.ColumnByName("G_ItemSar").Visible = True
            GridView1.Columns.ColumnByName("G_sum").Visible = True
            PayMethod.SelectedIndex = 1 : PayMethod.Enabled = False
        ElseIf FatType = "Ewa_Fat" Then
            PayMethod.SelectedIndex = 1 : PayMethod.Enabled = False
        End If

        VisitFatra.Text = SelectedVisitFatra
        EiadaTypeName.Select()

        If Not IsNothing(UserDr) Then
            If UserDr("IsDoctor") = 1 Then
                EiadaTypeName.Enabled = False
            End If
        End If

        ' A user row with a non-zero AlkhasmType fixes the discount type to that index; otherwise
        ' it starts at index 0.
        If IsNothing(UserDr) OrElse UserDr("AlkhasmType") = 0 Then
            alkhasm_type.SelectedIndex = 0 : alkhasm_type.Enabled = True
        Else
            alkhasm_type.SelectedIndex = UserDr("AlkhasmType") : alkhasm_type.Enabled = False
        End If

        Skip_Event = False
        alkhasm.Enabled = False : alkhasm_nisba.Enabled = False : alkhasm_type.Enabled = False
        Is_Visit_Esal = False : fat_info.Text = "" : visit_type.Text = "" : visit_type.Visible = False
        GridView1.Columns.ColumnByName("G_kmia").OptionsColumn.AllowFocus = True
        ' The price column can take focus only for user 0 or a user whose ChangeSarPay flag is 1.
        If User = 0 OrElse UserDr("ChangeSarPay") = 1 Then GridView1.Columns.ColumnByName("G_ItemSar").OptionsColumn.AllowFocus = True
        ewa_setting()
        ' A clinic preselected outside order mode is copied in and its type and name fields are
        ' locked.
        If SelectedEiadaNo > 0 AndAlso Not MedicalOrderMode Then
            EiadaTypeNo.Text = SelectedEiadaTypeNo.ToString()
            EiadaNo.Text = SelectedEiadaNo.ToString()
            EiadaTypeName.Text = SelectedEiadaTypeName
            EiadaName.Text = SelectedEiadaName
            EiadaTypeName.Enabled = False
            EiadaName.Enabled = False
        End If

    End Sub

End Class
