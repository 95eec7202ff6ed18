' Links the open invoice to a hospital admission entry number and lists the admission's medicines
' that are waiting to be dispensed, so they can be inserted into the invoice. Each database read
' runs inside Task.Run, and afterwards the code checks IsDisposed/Disposing before it touches any
' control. _admLinkSavedEnterNo holds the saved link that edits fall back to, and
' _ewaaInvoiceShown stops the same invoice from being looked up twice. When an admission row is
' found and TreeID is still 0, the patient's account fills TreeID and TreeName.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports DevExpress.Utils.MVVM
Imports DevExpress.XtraEditors
Imports TelvaBex.BillClass
Imports TelvaBex.ClsTelegram
Imports TelvaBex.clsWhatsApp
Imports TelvaBex.DBSQLServerModuleConnectionString
Imports TelvaBex.FrmExceptions
Imports TelvaBex.FrmOperationsTypesOperations
Imports TelvaBex.FrmWeighbridge
Imports TelvaBex.ReceiveModule
Imports TelvaBex.Report
Imports TelvaBex.Report.DsClass
Imports TelvaBex.VelratoGlobal
Imports TelvaBex.VelratoGlobal.ClsGeneralDataSet
Imports TelvaBex.VelratoGlobal.VelratoGlobalEnums
Imports TelvaBex.VelratoGlobalModule
Imports TelvaBex.TelvaBexModule
Imports TelvaBex.StockMove_Class
Imports TelvaBex.SystemSetting
Imports TelvaBex.VatClass
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Tesseract

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Sub ChangeInvoiceAdmission(enterNo As Long)
        If InvoiceAdmissionNo.Visible Then
            Dim newEnterNoForInvoice As Long = OBJ.ToDec(FatoraID.Text)
            ' This is the text the box falls back to. With a saved number of 57 it is "57". With
            ' no saved number (0 or less) it is empty, so falling back clears the box.
            Dim enterNoText As String = If(_admLinkSavedEnterNo > 0, _admLinkSavedEnterNo.ToString(CultureInfo.InvariantCulture), "")
            ' The link is locked when DonDocumentLable is visible, or when the invoice has an id
            ' and DocumentWait is not 1. For example, FatoraID 15 with DocumentWait 0 is locked,
            ' while DocumentWait 1 is still editable.
            If DonDocumentLable.Visible OrElse (newEnterNoForInvoice > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then
                InvoiceAdmissionNo.Text = enterNoText
                If enterNo <> _admLinkSavedEnterNo Then
                    XtraMessageBox.Show("هذه الفاتورة معتمدة؛ لا يمكن تغيير رقم الدخول.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return
            ElseIf enterNo > 0 Then
                Dim enterResult As DataTable = Nothing
                Await Task.Run(Sub()
                                   ' The branch clause is appended to the WHERE condition, so an
                                   ' entry number that the clause excludes is handled the same as
                                   ' one that does not exist.
                                   enterResult = MedicalClinicalSql.GetDataTable($"SELECT TreeID,[TreeNameText] FROM dbo.Vw_AdmissionNo WHERE EnterNo = {enterNo}{TelvaBexModule.AdmHospitalBranchFilterAndClause()}")
                               End Sub)
                ' The form can close while the query is running, so the method stops before it
                ' touches any disposed control.
                If IsDisposed OrElse Disposing Then Exit Sub
                If enterResult Is Nothing OrElse enterResult.Rows.Count = 0 Then
                    InvoiceAdmissionNo.Text = enterNoText
                    XtraMessageBox.Show("رقم الدخول غير موجود. اخترْه من قائمة دخولات الإيواء.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                Else
                    InvoiceAdmissionNo.Text = enterNo.ToString(CultureInfo.InvariantCulture)
                    ' The patient's account is only filled in when no account has been chosen yet,
                    ' so a chosen TreeID is never overwritten.
                    If OBJ.ToDec(TreeID.Text) = 0 Then
                        Dim patientTreeID = OBJ.ToDec(enterResult.Rows(0)!TreeID)
                        If patientTreeID > 0 Then
                            TreeID.Text = patientTreeID
                            TreeName.Text = Convert.ToString(enterResult.Rows(0)!TreeNameText, CultureInfo.CurrentCulture)
                        End If
                    End If
                End If
            Else
                InvoiceAdmissionNo.Text = ""
            End If

            ' Only an invoice that already has an id is written back. This covers both a validated
            ' number and a cleared box, because the locked and not-found paths returned earlier.
            If newEnterNoForInvoice > 0 Then
                Await PersistInvoiceAdmissionLinkAsync(True)
            End If
        End If
    End Sub

    Private Async Function ReadPrintAdmissionNoAsync(
        fatoraId As Long,
        printContext As InvoicePrintReadContext
    ) As Task(Of String)
        ' A missing or zero id falls back to SelectedFatoraID.
        If fatoraId <= 0 Then fatoraId = OBJ.ToDec(SelectedFatoraID)
        ' The journal's settings are read here on the calling thread, and each call builds its own
        ' clsFatoras on the worker.
        Dim connectionString = printContext.Journal.ConnectionString
        Dim documentType = printContext.Journal.DocumentType
        Return Await Task.Run(Function()
            Dim jr As New clsFatoras With {.ConnectionString = connectionString, .DocumentType = documentType}
            Return jr.SelectAdmissionNoText(fatoraId).Trim
        End Function)
    End Function

    Private Async Sub ShowInvoiceEnterNo(sender As Object, e As EventArgs) Handles FatoraID.TextChanged
        ' The lookup only runs while the medicines tab is visible.
        If XtraTabPageEwaaAdwiya.PageVisible Then
            Dim newFatoraID As Long = OBJ.ToDec(FatoraID.Text)
            Dim newtype As Long = DocumentType_Sheet
            ' The id is recorded even when it is 0 or less, so repeated text changes that leave
            ' the same id do not query again.
            If newFatoraID = _ewaaInvoiceShown Then Exit Sub
            _ewaaInvoiceShown = newFatoraID
            If newFatoraID <= 0 Then Exit Sub
            Dim foundEnterNo As Long = 0
            Await Task.Run(Sub()
                               Dim jr As New clsFatoras With {.ConnectionString = MedicalClinicalSql.ConnectionString()}
                               ' The entry number is COST_CENTER1 of the first row whose TYPE
                               ' equals DocumentType_Sheet. Exit Sub leaves only the lambda.
                               Dim t4 = jr.SelectDocLocalVisit(newFatoraID)
                               If t4 Is Nothing OrElse t4.Rows.Count = 0 Then Exit Sub
                               For Each row As DataRow In t4.Rows
                                   If OBJ.ToDec(row!TYPE) <> newtype Then Continue For
                                   foundEnterNo = OBJ.ToDec(row!COST_CENTER1)
                                   Exit Sub
                               Next
                           End Sub)
            If IsDisposed OrElse Disposing Then Exit Sub
            ' If FatoraID changed while the lookup ran, for example moving from invoice 10 to 11,
            ' the result for 10 is dropped. A result of 0 is dropped as well.
            If newFatoraID <> CLng(OBJ.ToDec(FatoraID.Text)) OrElse foundEnterNo <= 0 Then Exit Sub
            EwaaEnterNo.Text = foundEnterNo.ToString(CultureInfo.InvariantCulture)
            LabelControlEwaaStatus.Text = "هذه الفاتورة لمريض الدخول رقم " & foundEnterNo.ToString(CultureInfo.InvariantCulture) & "."
        End If
    End Sub

    Private Async Sub LoadEwaaDispenseList()
        If XtraTabPageEwaaAdwiya.PageVisible Then
            Dim enterNoValue = OBJ.ToDec(EwaaEnterNo.Text)
            If enterNoValue <= 0 Then
                LabelControlEwaaStatus.Text = "اكتب رقم الدخول ثم اضغط Enter لعرض الأدوية."
            Else
                LabelControlEwaaStatus.Text = "جارٍ عرض الأدوية..."
                ' This is decided before the await, so the account lookup runs only when no
                ' account was chosen at that moment.
                Dim usePatientTreeEwaa As Boolean = OBJ.ToDec(TreeID.Text) = 0
                Dim allEwaa As DataTable = Nothing
                Dim admEwaa As DataTable = Nothing
                Await Task.Run(Sub()
                                   allEwaa = MedicalClinicalSql.GetDataTable($"EXEC dbo.sp_GetWaitUsingDrugsByAdmissionNo {enterNoValue};")
                                   If usePatientTreeEwaa Then
                                       admEwaa = MedicalClinicalSql.GetDataTable($"SELECT TreeID,[TreeNameText] FROM dbo.Vw_AdmissionNo WHERE EnterNo = {enterNoValue}{TelvaBexModule.AdmHospitalBranchFilterAndClause()}")
                                   End If
                               End Sub)
                If IsDisposed OrElse Disposing Then Exit Sub
                ' The grid is bound even when the result is Nothing, which clears any earlier
                ' list.
                GridControlEwaa.DataSource = allEwaa
                If usePatientTreeEwaa AndAlso admEwaa IsNot Nothing AndAlso admEwaa.Rows.Count > 0 Then
                    Dim patientTreeID = OBJ.ToDec(admEwaa.Rows(0)!TreeID)
                    If patientTreeID > 0 Then
                        TreeID.Text = patientTreeID
                        TreeName.Text = Convert.ToString(admEwaa.Rows(0)!TreeNameText, CultureInfo.CurrentCulture)
                    End If
                End If

                ' The status text tells an empty result apart from a list that is ready for
                ' selection.
                If allEwaa Is Nothing OrElse allEwaa.Rows.Count = 0 Then
                    LabelControlEwaaStatus.Text = "لا توجد أدوية تنتظر الصرف لهذا الدخول."
                Else
                    LabelControlEwaaStatus.Text = "حدد الأدوية ثم أدرجها في الفاتورة؛ الحساب حساب المريض إن لم تختر حسابًا."
                End If
            End If
        End If

    End Sub

    Private Async Sub BtnEwaaInsert_Click(sender As Object, e As EventArgs) Handles BtnEwaaInsert.Click
        Await InsertSelectedEwaaMedicinesAsync()
        Return
    End Sub

    Private Async Sub GridViewEwaa_DoubleClick(sender As Object, e As EventArgs) Handles GridViewEwaa.DoubleClick
        ' The mouse position is converted to grid coordinates, so only a double-click that lands
        ' on a row counts.
        Dim hitInfo = GridViewEwaa.CalcHitInfo(GridViewEwaa.GridControl.PointToClient(Control.MousePosition))
        ' A negative focused handle is not a data row, so nothing is inserted.
        If hitInfo Is Nothing OrElse Not hitInfo.InRow OrElse GridViewEwaa.FocusedRowHandle < 0 Then Exit Sub

        ' The selection is reduced to the double-clicked row, so only that medicine is inserted.
        GridViewEwaa.ClearSelection()
        GridViewEwaa.SelectRow(GridViewEwaa.FocusedRowHandle)
        Await InsertSelectedEwaaMedicinesAsync()
        Return
    End Sub

End Class
