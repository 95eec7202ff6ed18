' Handles the doctor card's lookup controls: picking the clinic's doctor, finding a patient file
' or an invoice by number, and opening the visits, prescription, service-order, history,
' account-report and scanner dialogs. Choosing a doctor or patient goes through shared helpers
' such as ConfirmMedicalNavigation, PrepareMedicalView, OpenMyOutpatient and
' CommitWorkingSelection, which guard pending work and reload the view. Double-click and picker
' handlers for SickNo and FatoraID first fill the text box and then call the matching KeyDown
' handler with Nothing, which that handler treats as an Enter press. The clinic number, type and
' name come from EiadaNo, EiadaName and TblEiada, and they decide which specialty modules and tabs
' are shown.
Imports System.Windows
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmDoctorCard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Other handlers also call this with Nothing arguments. It stops while ShowingPatient is set
    ''' or when navigation is declined. A delete-button press is sent on to DocName_KeyDown as a
    ''' Delete key. Any other press opens FrmSearch, which lists doctors for the current clinic.
    ''' </summary>
    Private Sub DocName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If ShowingPatient Then Return
        If Not ConfirmMedicalNavigation() Then Return
        ' Before the Delete key is forwarded, the press is marked so that the Click that follows
        ' can recognise it and consume it.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Return
        End If
        ' There is no doctor list to show until a clinic number is present.
        If OBJ.ToDec(EiadaNo.Text, Nothing) = 0 Then Return
        Dim F As New FrmSearch
        ' A user flagged IsDoctor = 1 sees only the doctor linked to their own TblUser row. Every
        ' other user sees every doctor assigned to the clinic. Rows marked deleted in TblDocEiada
        ' or TblDoctor are left out in both cases.
        If Not IsNothing(UserDr) AndAlso UserDr("IsDoctor") = 1 Then
            Dim Query As String = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name " &
                                    "FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo " &
                                  "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing) &
                                    "  AND a.DocNo =(SELECT TOP(1) DocNo FROM TblUser WHERE UserNo=" & User & ")"
            F.Query = Query
        Else
            Dim Query As String = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name " &
                                    "FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo " &
                                  "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text, Nothing)
            F.Query = Query
        End If
        F.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"

        Try
            F.ShowDialog()
            ' A ReturnedNo of 0 means nothing was picked. This Return still runs the Finally
            ' disposal, but it skips the reset, commit and tab refresh below, so the previous
            ' selection stays in place.
            If F.ReturnedNo = 0 Then Return
            DocNo.Text = F.ReturnedNo
            DocName.Text = F.ReturnedName
        Finally
            F.Dispose()
        End Try
        ' These steps run in order only after a new doctor is written into DocNo and DocName. Any
        ' encounter picked earlier is dropped before the new selection is committed and the tabs
        ' are rebuilt.
        ResetMedicalEncounterSelection()
        CommitWorkingSelection()
        SetMedicalTabsBySpecialty()
    End Sub
    Private Sub DocName_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DocName.KeyDown
        ' And binds tighter than Or, so this reads as (Enter with empty text) or Up or Down.
        ' Pressing Enter while the box holds text does not open the picker.
        If e.KeyCode = Keys.Enter And DocName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
            Return
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            DocName.Text = ""
            DocNo.Text = ""
            CommitWorkingSelection()

        End If
    End Sub
    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        ' The mark set in DocName_ButtonClick for a delete-button press is consumed here, so the
        ' same click does not reopen the picker right after the field was cleared.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            DocName_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    Private Sub SickNo_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SickNo.KeyDown
        ' A Nothing argument means another handler made the call, and it counts as Enter. Real key
        ' presses other than Enter are ignored.
        If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Return
        Dim selectedSickNo As Long = OBJ.ToDec(SickNo.Text, Nothing)
        ' A file number of zero or below does nothing.
        If selectedSickNo > 0 Then
            Try
                ' If navigation is declined, the previous identity is put back, so SickNo does not
                ' show a patient that was never loaded.
                If Not ConfirmMedicalNavigation() Then
                    RestoreContextIdentity()
                    Return
                End If
                ' The doctor, clinic and clinic type come from WorkspaceSession, not from the
                ' form's text boxes. Without a session, only the patient number is set.
                Dim selectedVisit As New MedicalVisitContext With {.SickNo = selectedSickNo}
                If WorkspaceSession IsNot Nothing Then
                    selectedVisit.DocNo = WorkspaceSession.DoctorNo
                    selectedVisit.EiadaNo = WorkspaceSession.ClinicNo
                    selectedVisit.EiadaTypeNo = WorkspaceSession.ClinicTypeNo
                End If
                ApplyPreparedMedicalView(PrepareMedicalView(selectedVisit, True), True)
            Catch ex As Exception
                RestoreContextIdentity()
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.SickNo_KeyDown", Me, ex.Message, Windows.Forms.MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub

    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        ' A result of zero from the input box ends the lookup.
        Dim inSickNo = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم مـلـف الحـالة...", "الـبـحـث عـن مـلـف", ""), Nothing)
        If inSickNo = 0 Then Return

        ' The file must exist in TblSick and not be marked deleted before it is loaded through
        ' SickNo_KeyDown.
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(inSickNo, Nothing)) Then
            SickNo.Text = inSickNo
            SickNo_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub FatoraID_DoubleClick(sender As Object, e As EventArgs) Handles FatoraID.DoubleClick
        ' Despite its name, inSickNo holds an invoice number here. It is checked against
        ' non-deleted TblKhedma rows.
        Dim inSickNo = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم الـفـاتـورة...", "الـبـحـث عـن فـاتـورة", ""), Nothing)
        If inSickNo = 0 Then Return

        If OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE ISNULL(Del,0)<>1 AND FatoraID=" & OBJ.ToDec(inSickNo, Nothing)) Then
            FatoraID.Text = inSickNo
            FatoraID_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـفـاتـورة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub FatoraID_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles FatoraID.KeyDown
        ' The same Nothing-means-Enter convention as SickNo_KeyDown applies here.
        If e IsNot Nothing AndAlso e.KeyCode <> Keys.Enter Then Return
        Dim billID As Long = OBJ.ToDec(FatoraID.Text, Nothing)
        If billID > 0 Then
            Try
                ' The invoice number is sent as a parameter. Exactly one non-deleted TblKhedma row
                ' must match; zero rows or several rows throw, and the Catch below handles it.
                Dim dt As DataTable = WorkspaceQuery("SELECT SickNo FROM dbo.TblKhedma WHERE FatoraID=@bill AND ISNULL(Del,0)<>1",
                                                      WorkspaceId("@bill", billID))
                If dt.Rows.Count <> 1 Then Throw New InvalidOperationException("المقابلة غير موجودة.")
                OpenMyOutpatient(CLng(dt.Rows(0)("SickNo")), billID)
            Catch ex As Exception
                RestoreContextIdentity()
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.FatoraID_KeyDown", Me, ex.Message, Windows.Forms.MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub



    ''' <summary>
    ''' A doctor must be chosen first. The visits dialog is filtered by the current clinic and
    ''' doctor. Only an OK result passes the chosen patient and invoice on to
    ''' LoadVisitFromVisitsList.
    ''' </summary>
    Private Sub BtnShowVisits_Click(sender As Object, e As EventArgs) Handles BtnShowVisits.Click
        Try
            If OBJ.ToDec(DocNo.Text, Nothing) = 0 Then
                XtraMessageBox.Show("الرجاء اختيار الطبيب أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Using F As New FrmDoctorCardVisits
            F.SelectedEiadaNo = OBJ.ToDec(EiadaNo.Text, Nothing)
            F.SelectedDocNo = OBJ.ToDec(DocNo.Text, Nothing)
            F.SelectedDocName = DocName.Text.Trim
            If F.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                LoadVisitFromVisitsList(F.ReturnedSickNo, F.ReturnedFatoraID)
            End If
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.BtnShowVisits_Click", Me, ex.Message, Windows.Forms.MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        ' Pick returns 0 when nothing is chosen. Otherwise the number is written with the
        ' invariant culture and loaded through the SickNo_KeyDown path.
        Dim selectedSickNo As Long = HospitalPatientPickerUi.Pick(Me, "", True)
        If selectedSickNo = 0 Then Return
        SickNo.Text = selectedSickNo.ToString(CultureInfo.InvariantCulture)
        SickNo_KeyDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The prescription opens in one of two ways. With no invoice number, it is tied to the current
    ''' visit's encounter and admission. With an invoice number, it works against that invoice.
    ''' </summary>
    Private Sub btn_prescription_Click(sender As Object, e As EventArgs) Handles btn_prescription.Click
        If Not btn_prescription.Enabled Then Return
        If OBJ.ToDec(FatoraID.Text, Nothing) = 0 Then
            ' The visit-based path needs a loaded visit with both an admission number and a
            ' patient number. The visit must also be owned by the current WorkspaceSession, and
            ' the form must not be in overview-only or failed-load state.
            If CurrentVisit Is Nothing OrElse CurrentVisit.EnterNo = 0 OrElse CurrentVisit.SickNo = 0 _
               OrElse PatientOverviewOnly OrElse MedicalDataLoadFailed OrElse WorkspaceSession Is Nothing OrElse Not WorkspaceSession.Owns(CurrentVisit) Then
                XtraMessageBox.Show(Me,
                                    "افتح مقابلة للمريض، أو اختر «متابعة جديدة» من ملف الإيواء، ثم اضغط «الوصفة».",
                                    "الوصفة",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                Return
            End If

            If Not HospitalInpatientSettings.StructuredPrescriptionEnabled() Then
                XtraMessageBox.Show(Me,
                                    "لتفعيل وصفة مرضى الإيواء: الإعدادات ← «المستشفى والإيواء» ← «الوصفة من المخزن وجدول العلاج».",
                                    "الوصفة",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                Return
            End If
            If Not FrmPrescription.StructuredPrescriptionAvailable() Then
                XtraMessageBox.Show(Me, "جدول العلاج غير جاهز؛ شغّل تحديث قاعدة البيانات أولًا.", "الوصفة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' An EncounterID of 0 means the card has not been saved yet. It is saved first so that
            ' FrmPrescription receives a real encounter, and nothing opens if the save fails.
            If CurrentVisit.EncounterID = 0 AndAlso Not TrySaveDoctorCard(False) Then Return

            Using F As New FrmPrescription
                F.EncounterID = CurrentVisit.EncounterID
                F.EnterNo = CurrentVisit.EnterNo
                F.SickNo = CurrentVisit.SickNo
                F.DocNo = CurrentVisit.DocNo
                F.EiadaNo = CurrentVisit.EiadaNo
                F.ShowDialog(Me)
            End Using
        Else
            Using F As New FrmPrescription
                F.FatNo = OBJ.ToDec(FatoraID.Text, Nothing)
                F.ShowDialog(Me)
                ' The prescription grid is reloaded only when the dialog reports a saved
                ' prescription.
                If F.PrescriptionSaved Then
                    GetPres(False)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Checks run in this order: load state, visit ownership, permission, navigation confirmation,
    ''' chosen patient, then patient existence. The first three throw, and the Catch below reports
    ''' them.
    ''' </summary>
    Private Sub btn_sick_fatora_Click(sender As Object, e As EventArgs) Handles btn_sick_fatora.Click
        Try
            If MedicalDataLoadFailed Then Throw New InvalidOperationException("أعد تحميل الحالة بنجاح قبل طلب الخدمات.")
            If PatientOverviewOnly OrElse WorkspaceSession Is Nothing OrElse Not WorkspaceSession.Owns(CurrentVisit) Then
                Throw New InvalidOperationException("اختر مقابلة الطبيب العامل قبل طلب الخدمات.")
            End If
            ' AndAlso binds tighter than OrElse. Access is refused when the BarHospitalKhedma
            ' module permission is unavailable. For any User other than 0, it is also refused when
            ' the user row lacks that column or holds zero there. User 0 skips the per-user check.
            If Not VelratoModuleAccessService.PermissionAvailable("BarHospitalKhedma") OrElse
               User <> 0 AndAlso (UserDr Is Nothing OrElse
                                  Not UserDr.Table.Columns.Contains("BarHospitalKhedma") OrElse
                                  OBJ.ToDec(UserDr("BarHospitalKhedma"), Nothing) = 0) Then
                Throw New UnauthorizedAccessException("ليس لديك صلاحية فتح فاتورة الخدمات.")
            End If
            If Not ConfirmMedicalNavigation() Then Return

            If OBJ.ToDec(SickNo.Text, Nothing) = 0 Then
                XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE ISNULL(Del,0)<>1 AND SickNo=" & OBJ.ToDec(SickNo.Text, Nothing)) Then

                Using F As New FrmSickFatora
                    F.MedicalOrderMode = True
                    F.FatType = "Tmp_Fat"
                    F.OpenServicesOnShow = True
                    F.SelectedEnterNo = CurrentVisit.EnterNo
                    F.SelectedSourceEncounterID = CurrentVisit.EncounterID
                    F.SelectedSourceInvoiceNo = CurrentVisit.FatoraID
                    ' This fetches the clinic type that the service-order form needs along with
                    ' the clinic and doctor it is given.
                    Dim SqlQ As String = "SELECT TOP(1) a.EiadaTypeNo, a.EiadaTypeName " &
                                         "FROM TblEiadaType a JOIN TblEiada b ON a.EiadaTypeNo=b.EiadaTypeNo " &
                                         "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing)
                    Dim DT = OBJ.GetDataTable(SqlQ)
                    ' With a clinic chosen but no live clinic type row, nothing opens and Using
                    ' still disposes the form.
                    If DT.Rows.Count = 0 AndAlso OBJ.ToDec(EiadaNo.Text, Nothing) <> 0 Then Return
                    ' With no clinic chosen, only the patient and visit fields are passed and the
                    ' clinic and doctor fields stay unset.
                    If OBJ.ToDec(EiadaNo.Text, Nothing) <> 0 Then
                        F.SelectedEiadaTypeNo = DT.Rows(0)("EiadaTypeNo")
                        F.SelectedEiadaNo = EiadaNo.Text
                        F.SelectedDocNo = DocNo.Text
                        F.SelectedEiadaTypeName = DT.Rows(0)("EiadaTypeName")
                        F.SelectedEiadaName = EiadaName.Text
                        F.SelectedDocName = DocName.Text
                    End If

                    F.SelectedSickNo = OBJ.ToDec(SickNo.Text, Nothing)
                    F.MinimizeBox = False
                    F.ShowDialog(Me)
                End Using
                ' Worklists are refreshed after the order form closes. The early Return on a
                ' missing clinic type skips this.
                RefreshMedicalWorklists()
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmDoctorCard.btn_sick_fatora_Click", Me, ex.Message, Windows.Forms.MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists the patient's non-deleted invoices, newest first by IDNumber, with clinic and doctor
    ''' names looked up per row. Picking one loads it through FatoraID_KeyDown.
    ''' </summary>
    Private Sub btn_visit_doc_count_Click(sender As Object, e As EventArgs) Handles btn_visit_doc_count.Click
        If OBJ.ToDec(SickNo.Text, Nothing) = 0 Then Return
        Dim FSearch As New FrmSearchSickHistory
        FSearch.Text += SickName.Text.Trim

        Dim SqlQ = "SELECT FatoraID, VisitNo, a.EiadaNo, (SELECT TOP(1) EiadaName FROM TblEiada WHERE EiadaNo=a.EiadaNo AND ISNULL(Del,0)<>1) AS EiadaName, " &
                        "a.DocNo, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo AND ISNULL(Del,0)<>1) AS DocName, " &
                        "SaveDate, VisitType " &
                    "FROM TblKhedma a WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing) & "  AND ISNULL(Del,0)<>1 ORDER BY IDNumber DESC"
        Dim DT = OBJ.GetDataTable(SqlQ)
        For i As Integer = 0 To DT.Rows.Count - 1
            ' For rows labelled as a service invoice, the label is replaced with the first visible
            ' fat_khedma item name on that invoice. This costs one query per such row.
            If DT.Rows(i)("VisitType") = "فاتورة خدمة" Then
                Dim Q = "SELECT TOP(1) ItemName FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(DT.Rows(i)("FatoraID"), Nothing) & " AND (HideRow=0 OR HideRow IS NULL)" &
                            " AND HospitalInfo=N'fat_khedma'"
                DT.Rows(i)("VisitType") = OBJ.GetValue(Q, "ItemName")
            End If
        Next
        FSearch.GridControl1.DataSource = DT
        FSearch.ShowDialog()
        ' A FatNo of 0 means the history dialog closed without a choice.
        If OBJ.ToDec(FSearch.FatNo, Nothing) <> 0 Then
            FatoraID.Text = FSearch.FatNo
            FatoraID_KeyDown(Nothing, Nothing)
        End If
        FSearch.Dispose()
    End Sub
    Private Sub btn_kashf_hesab_Click(sender As Object, e As EventArgs) Handles btn_kashf_hesab.Click
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        ' The doctors' movement report opens with hospital columns shown and is scoped to the tree
        ' number in doc_tree_num.
        Dim F As New FrmTreeHaraka With {.Text = "تقرير حركة الأطباء", .HospitalColumns = True, .SelectedTreeID = OBJ.ToDec(doc_tree_num.Text, Nothing)}
        F.ShowDialog()
        F.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the form's caption in bold 18-point Segoe UI, right-aligned, in a 750 by 40 box at
    ''' offset 10,10 of a printed page's marginal header.
    ''' </summary>
    Sub Link_CreateMarginalHeaderArea(ByVal sender As Object, ByVal e As DevExpress.XtraPrinting.CreateAreaEventArgs)
        Dim TB As DevExpress.XtraPrinting.TextBrick = e.Graph.DrawString(Text, System.Drawing.Color.Black, New System.Drawing.RectangleF(10, 10, 750, 40), DevExpress.XtraPrinting.BorderSide.None)
        TB.Font = New System.Drawing.Font("Segoe UI", 18, System.Drawing.FontStyle.Bold)
        TB.StringFormat = New DevExpress.XtraPrinting.BrickStringFormat(StringAlignment.Far)
    End Sub
    ''' <summary>
    ''' Opens the visits list for the current doctor and clinic purely for viewing; the dialog's
    ''' result is not read.
    ''' </summary>
    Private Sub BtnPrint_wait_list_Click(sender As Object, e As EventArgs)
        Dim FSearch As New FrmDoctorCardVisits
        FSearch.SelectedDocNo = OBJ.ToDec(DocNo.Text, Nothing)
        FSearch.SelectedEiadaNo = OBJ.ToDec(EiadaNo.Text, Nothing)
        FSearch.SelectedDocName = DocName.Text.Trim
        FSearch.ShowDialog(Me)
        FSearch.Dispose()
    End Sub
    Private Sub btn_scan_Click(sender As Object, e As EventArgs) Handles btn_scan.Click
        OpenVerifiedInvoiceScanner()
    End Sub
    ''' <summary>
    ''' Reads the clinic type from TblEiada for the current clinic number. This runs a query on
    ''' every call.
    ''' </summary>
    Private Function GetCurrentEiadaTypeNo() As Long
        Return OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) EiadaTypeNo FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing), "EiadaTypeNo"), Nothing)
    End Function
    Private Function GetCurrentEiadaNo() As Long
        Return OBJ.ToDec(EiadaNo.Text, Nothing)
    End Function
    ''' <summary>
    ''' The clinic name typed on the form is used when present. Otherwise it is read from TblEiada.
    ''' </summary>
    Private Function GetCurrentEiadaName() As String
        If EiadaName.Text.Trim <> "" Then Return EiadaName.Text.Trim
        Return OBJ.GetValue("SELECT TOP(1) EiadaName FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaNo=" & GetCurrentEiadaNo(), "EiadaName").ToString.Trim
    End Function

    ''' <summary>
    ''' A clinic number of zero or below clears the specialty modules. Any other number reloads them
    ''' from the clinic's number, type and name. Visibility is reapplied in both cases, so tabs left
    ''' over from a previous clinic are updated as well.
    ''' </summary>
    Private Sub SetMedicalTabsBySpecialty(Optional ByVal EiadaTypeNoValue As Long = 0, Optional ByVal PatientAge As Long = 0, Optional ByVal PatientGender As String = "")
        If GetCurrentEiadaNo() <= 0 Then
            ActiveSpecialtyModules.Clear()
        Else
            ActiveSpecialtyModules = MedicalSpecialtySettingsService.LoadModules(
            MedicalClinicalSql.ConnectionString(),
            GetCurrentEiadaNo(),
            GetCurrentEiadaTypeNo(),
            GetCurrentEiadaName()).ToList()
        End If

        ApplyClinicalDetailVisibility()
    End Sub


End Class
