' Part of the doctor card form: it exposes two numeric properties, fills the prescription box from
' the visit's prescription rows, prepares the clinic session on load, resets the card on New,
' prints or previews a saved visit report, and lets the user pick a clinic through a search
' dialog. Shared flags (Skip_Event, ShowingPatient, InternalMedicalNavigation) stop handlers from
' reacting while the form fills its own controls. CurrentVisit decides which report the Print
' button produces. Picking a clinic changes EiadaNo, and its TextChanged handler then refills or
' clears the doctor fields.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Windows.Forms
Imports ZaldaTor.Core.Support

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property Frm_load() As Long
        Get
            Return _Frm_load
        End Get
        Set(ByVal value As Long)
            _Frm_load = value
        End Set
    End Property
    Public Property SelectedSickNo() As Long
        Get
            Return _SelectedSickNo
        End Get
        Set(ByVal value As Long)
            _SelectedSickNo = value
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds Prescription.Text from the non-deleted TblPresVisit rows of the current FatoraID.
    ''' With preserveSavedNarrative set and no rows, the existing text is kept; otherwise an empty
    ''' result clears the box. For example, two rows give an "Rx:" header line followed by two lines
    ''' of five fields, each field separated by four spaces.
    ''' </summary>
    Public Sub GetPres(Optional preserveSavedNarrative As Boolean = False)
        Dim dt As DataTable
        dt = OBJ.GetDataTable("SELECT * FROM TblPresVisit WHERE ISNULL(Del,0)=0 AND FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing))

        ' A Nothing table leaves the box untouched, whatever the flag says.
        If dt Is Nothing Then Return
        If preserveSavedNarrative AndAlso dt.Rows.Count = 0 Then Return
        Prescription.Text = If(dt.Rows.Count = 0, "", "Rx:" & vbCrLf)
        For iii = 0 To dt.Rows.Count - 1
            ' Column names are read exactly as stored, including "Frquency".
            Dim tt As String = dt.Rows(iii)("MedicationName") & "    " & dt.Rows(iii)("Dose") & "    " & dt.Rows(iii)("Route") & "    " & dt.Rows(iii)("Frquency") & "    " & dt.Rows(iii)("Duration")
            Prescription.Text += tt & vbCrLf
        Next iii
    End Sub

    ''' <summary>
    ''' Only forwards to OpenMyOutpatient with the patient and invoice numbers.
    ''' </summary>
    Private Sub LoadVisitFromVisitsList(SickNoValue As Long, FatoraIDValue As Long)
        OpenMyOutpatient(SickNoValue, FatoraIDValue)
    End Sub

    Private Sub FrmDoctorCard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Suggestion events are hooked before the Try, so they stay in place even if session setup
        ' throws.
        HookMedicalSuggestionEvents()
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(WorklistSearch, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.18F))
        Try
            InitializeMyClinicSession()
            SetClinicalButtonsState()
        Catch ex As Exception
            ' On failure the form stays open, the flag is set, and the error text goes to the
            ' worklist status. Button states are still refreshed so they reflect the failed load.
            MedicalDataLoadFailed = True
            WorklistStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmDoctorCard.FrmDoctorCard_Load", "تعذر تجهيز مكان العمل: " & ex.Message)
            SetClinicalButtonsState()
        End Try
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        TrySaveDoctorCard(False)
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        If Not ConfirmMedicalNavigation() Then Exit Sub
        ' Skip_Event stays true while controls are cleared, so txt_EiadaNo_TextChanged exits
        ' instead of refilling the doctor fields. It is reset before the visit context is rebuilt.
        Skip_Event = True
        MedicalDataLoadFailed = False
        OBJ.ClearControls(Me, "CLEAR")
        ClearPatientClinicalProfileControls()
        ClearDoctorVisitMedicalDataControls()
        Prescription.Text = ""
        ClearHistoryPhysical(Nothing)
        HistoryPhysicalBaseline = ""
        ' After clearing, the new card starts with del "0" and visit_don "1".
        del.Text = "0"
        visit_don.Text = "1"
        Skip_Event = False
        CurrentEncounterID = 0
        ' A fresh context has zero EnterNo and FatoraID, which BtnPrint_MouseDown relies on for
        ' routing.
        CurrentVisit = New MedicalVisitContext()
        ClinicalContextLabel.Text = ""
        SetClinicalButtonsState()
        SetMedicalTabsBySpecialty(0, 0, "")
    End Sub

    Private Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        Try
            ' Routing: an admission (EnterNo > 0) without an invoice goes to the clinical report.
            ' So does an invoice with no live TblKhedma row for the same doctor and clinic. Only
            ' the remaining cases build the saved visit report below.
            If CurrentVisit.EnterNo > 0 AndAlso CurrentVisit.FatoraID = 0 Then
                BtnClinicalReport_Click(sender, EventArgs.Empty)
                Exit Sub
            End If
            If CurrentVisit.FatoraID > 0 AndAlso Not OBJ.CheckRecordExsist("SELECT IDNumber FROM TblKhedma WHERE FatoraID=" & CurrentVisit.FatoraID & " AND DocNo=" & CurrentVisit.DocNo & " AND EiadaNo=" & CurrentVisit.EiadaNo & " AND ISNULL(Del,0)<>1") Then
                BtnClinicalReport_Click(sender, EventArgs.Empty)
                Exit Sub
            End If

            ' If preparation returns False, the method stops without a message of its own.
            If Not PrepareSavedMedicalReport() Then Exit Sub


            Dim qry_rep As String
            ' Joins patient, service, doctor and clinic, skipping deleted rows in each. The
            ' service SaveDate comes first, aliased as VisitDate.
            qry_rep = "SELECT b.SaveDate AS VisitDate,* FROM TblSick a JOIN TblKhedma b ON a.SickNo =b.SickNo JOIN TblDoctor c ON b.DocNo =c.DocNo JOIN TblEiada d ON b.EiadaNo =d.EiadaNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND ISNULL(d.Del,0)<>1 " & _
                      "AND b.FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " AND ISNULL(a.Del,0)=0 "
            Dim dt As DataTable
            dt = OBJ.GetDataTable(qry_rep)
            If dt.Rows.Count = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عذراً... هــذه الزيـارة غـيـر مـوجـودة, الرجاء التـأكـد مـن حـفـظ الزيارة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                ' A new PrinterSettings carries the system default printer name, which is used for
                ' both printing and the report.
                Dim ps As New System.Drawing.Printing.PrinterSettings
                Dim PrinterName As String = ps.PrinterName

                Dim report_view As New Rpt_visit_report_A4
                VelratoReportBranding.ApplyFooter(report_view)
                report_view.DataSource = dt


                report_view.PrinterName = PrinterName
                ' Birth date and age in months are read in two separate lookups.
                ' VelratoPatientAge.PrintParameter combines them relative to today's date.
                Dim SickBirthdate As String = "SELECT BirthDate FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(dt.Rows(0)("SickNo"), Nothing)
                Dim Birthdate As String = OBJ.GetValue(SickBirthdate, "BirthDate")
                Dim SickBirthdateMonth As String = "SELECT AgeMonths FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(dt.Rows(0)("SickNo"), Nothing)
                Dim AgeMonth As String = OBJ.GetValue(SickBirthdateMonth, "AgeMonths")
                report_view.Parameters("age").Value = VelratoPatientAge.PrintParameter(Birthdate, AgeMonth, Now.Date)
                report_view.Parameters("UserName").Value = UserCaption
                report_view.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
                report_view.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
                report_view.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
                ' The logo path is the application startup folder plus "rsc" plus the ImagePath
                ' stored in TblInfo.
                report_view.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")
                report_view.CreateDocument()

                ' A Nothing e (a call from code) or a left click prints straight to the printer. A
                ' right click opens the preview dialog. Any other button builds the document but
                ' neither prints nor logs it.
                If IsNothing(e) OrElse e.Button = Windows.Forms.MouseButtons.Left Then
                    report_view.PrinterName = PrinterName
                    Dim printTool = New DevExpress.XtraReports.UI.ReportPrintTool(report_view)
                    printTool.Print(PrinterName)
                    SetUserHistory(0, OBJ.ToDec(FatoraID.Text, Nothing), "طباعة تقرير زيارة طبيب", "طباعة تقرير زيارة طبيب للفاتورة رقم [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة: " & Now & " ")
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    FrmReport.docViewer.DocumentSource = report_view
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()
                    SetUserHistory(0, OBJ.ToDec(FatoraID.Text, Nothing), "عرض تقرير زيارة طبيب", "عرض تقرير زيارة طبيب للفاتورة رقم [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة: " & Now & " ")
                End If
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.BtnPrint_MouseDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub


    Private Sub EiadaName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        ' Does nothing while a patient is being shown, or when the user declines to leave the
        ' current visit.
        If ShowingPatient OrElse Not ConfirmMedicalNavigation() Then Exit Sub
        ' A click on the delete glyph is marked and replayed as a Delete key press, which clears
        ' the clinic fields.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim frmSrch As New FrmSearch
        ' Doctor users see only the clinics linked in TblDocEiada to the doctor of the signed-in
        ' user. Other users see every non-deleted clinic.
        If Not IsNothing(UserDr) AndAlso UserDr.Item("IsDoctor") = 1 Then
            Dim doc_clinic As String
            doc_clinic = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaNo IN (SELECT  EiadaNo FROM TblDocEiada WHERE DocNo=(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & TelvaBex.User & "))"
            frmSrch.Query = doc_clinic
        Else
            frmSrch.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 "
        End If

        frmSrch.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        Try
            frmSrch.ShowDialog()
            ' A ReturnedNo of 0 means nothing was chosen. The Finally block disposes the dialog in
            ' both cases, and the reset steps after the Try run only when a clinic was picked.
            If frmSrch.ReturnedNo = 0 Then Exit Sub
            EiadaNo.Text = frmSrch.ReturnedNo
            EiadaName.Text = frmSrch.ReturnedName
        Finally
            frmSrch.Dispose()
        End Try
        ' A new clinic invalidates the selected encounter and resets the specialty tabs to their
        ' default.
        ResetMedicalEncounterSelection()
        CommitWorkingSelection()
        SetMedicalTabsBySpecialty(0, 0, "")

    End Sub

    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        ' And binds tighter than Or: the search opens on Enter with an empty box, or on Up or Down
        ' regardless of text.
        If e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then EiadaName_ButtonClick(Nothing, Nothing)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace and Delete clear the name and number only when the editor is not in
            ' free-typing (Standard) style.
            If Not EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                EiadaName.Text = ""
                EiadaNo.Text = ""
            End If
        End If
    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        ' Swallows the click that follows a delete-glyph press, so clearing does not reopen the
        ' search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If Not EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub txt_EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' Suppressed during programmatic fills, internal navigation and patient display, so loaded
        ' doctor values are not overwritten.
        If Skip_Event OrElse InternalMedicalNavigation OrElse ShowingPatient Then Exit Sub
        ' With a linked doctor in the workspace session, that doctor fills the fields; otherwise
        ' they are cleared for a new choice.
        If WorkspaceSession IsNot Nothing AndAlso WorkspaceSession.LinkedDoctorNo > 0 Then
            DocNo.Text = WorkspaceSession.LinkedDoctorNo.ToString()
            DocName.Text = WorkspaceSession.DoctorName
        Else
            DocNo.Text = ""
            DocName.Text = ""
        End If
    End Sub

End Class
