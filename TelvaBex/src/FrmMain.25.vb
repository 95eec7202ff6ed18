' Ribbon click handlers for the hospital and currency menus of the main form, each creating the
' matching child window and passing it to ShowWorkspaceAwareForm with this form as owner. Most
' handlers first scan My.Application.OpenForms for a window with the same Name and Text. When one
' exists, the fresh instance is disposed and the existing window is restored and raised instead,
' so each caption is open at most once. The service invoice path is shared: the ribbon button and
' OpenHospitalServiceInvoiceFromLab both go through ShowHospitalServiceInvoice, which reuses an
' open Main_Fat invoice window and can hand it a laboratory department. A few handlers check
' permissions first, and the laboratory mapping form opens as a modal dialog instead.
Imports System.Diagnostics.Contracts
Imports System.Linq.Expressions
Imports System.Net.Http
Imports System.Net.WebRequestMethods
Imports System.Numerics
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.Templates
Imports DevExpress.XtraScheduler
Imports Npgsql
Imports ZaldaTor.Core
Imports Telegram.Bot
Imports TwainDotNet
Imports Tesseract


Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub BarCurrencySarf_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarCurrencySarf.ItemClick

        ' When PermissionLicenseAllowed returns False the handler stops before any form is
        ' created, so a refused click leaves no instance to dispose.
        If Not PermissionLicenseAllowed("BarCurrencySarf", True) Then
            Exit Sub
        End If
        ' The new instance exists at this point only so its Name and default Text can be compared
        ' in the scan below; it is disposed again if a match is found.
        Dim frm As New FrmCurrencySarf
        For Each FF As Form In My.Application.OpenForms
            ' Both Name and Text must be equal, so two windows of the same class with different
            ' captions count as different windows.
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                ' Setting WindowState to Normal restores a minimized window, and it also takes a
                ' maximized one back to normal size.
                FF.WindowState = FormWindowState.Normal
                ' Turning TopMost on and straight off raises the window above the others without
                ' leaving it pinned on top.
                FF.TopMost = True
                FF.TopMost = False
                ' The spare instance was never shown and nothing else refers to it, so it is
                ' disposed before leaving.
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalCompany_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalCompany.ItemClick

        ' Same find-or-open pattern as the currency handler, but without a permission check.
        Dim frm As New FrmCompany
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalDoctor_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctor.ItemClick

        Dim frm As New FrmDoctor
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalEiada_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalEiada.ItemClick

        Dim frm As New FrmEiada
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalItem.ItemClick
        Dim fm As New FrmExam
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = fm.Name And fm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                fm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(fm, Me)
    End Sub

    Private Sub BarHospitalDoctorEiada_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctorEiada.ItemClick
        Dim frm As New FrmDocEiada
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalRooms_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalRooms.ItemClick

        Dim frm As New FrmRoom
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalPriceNisba_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalPriceNisba.ItemClick

        Dim frm As New FrmPrice
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalDoctorNisba_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctorNisba.ItemClick
        Dim frm As New FrmPriceExam()
        ' The caption is set before the scan, so it becomes part of the match: with the doctor
        ' list open, clicking the company list finds equal Names but different Texts and opens a
        ' second FrmPriceExam.
        frm.Text = "قوائم أسعار الأطباء"
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                ' Here both assignments set TopMost to False, so the existing window is restored
                ' but this step does not raise it.
                FF.TopMost = False
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ' The default wait form is shown only on the path that creates a new window; a reused
        ' window returns before this line.
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalCompanyNisba_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalCompanyNisba.ItemClick
        Dim frm As New FrmPriceExam()
        frm.Text = "قوائم أسعار الشركات"
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = False
                FF.TopMost = False
                frm.Dispose()
                Return
            End If
        Next
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        ' Making Group_1 visible is the only setup difference between the company price list and
        ' the doctor price list.
        frm.Group_1.Visible = True
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalDoctorItemNisba_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctorItemNisba.ItemClick

        Dim frm As New FrmNisba
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalLabDevice_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalLabDevice.ItemClick
        ' Without the laboratory configuration permission the user gets an information box, and no
        ' form is created.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            XtraMessageBox.Show(Me, "إعداد المختبر يحتاج صلاحية «إعداد المختبر» أو «الأقسام والعيادات».", "إعداد المختبر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' ShowDialog blocks until the mapping form closes, and the Using block then disposes it,
        ' so no open-window scan is done for this form.
        Using frm As New FrmLabTemplateMap()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarHospitalLabNormal_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalLabNormal.ItemClick
        ' Opens the same mapping dialog as BarHospitalLabDevice, without calling
        ' CanConfigureLaboratory first.
        Using frm As New FrmLabTemplateMap()
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarHospitalSick_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalSick.ItemClick

        Dim frm As New FrmSick
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalFileEnter_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalFileEnter.ItemClick
        Dim frm As New FrmSickEwa
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalEsalSick_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalEsalSick.ItemClick
        Dim frm As New FrmSickFatora
        ' The scan compares against the new instance's default Text, because the visit receipt
        ' caption is assigned only after the loop.
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = False
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ' The service search, item search and clear buttons are disabled before the window is
        ' shown, so this receipt starts without them.
        frm.btn_search_khedma.Enabled = False
        frm.btn_search_item.Enabled = False
        frm.btn_clear.Enabled = False
        frm.Text = "إيصال زيارة"
        ' Main_Fat is the same marker that ShowHospitalServiceInvoice searches for, so a receipt
        ' window opened here is also a window that method will reuse.
        frm.FatType = "Main_Fat"
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalKhedma_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalKhedma.ItemClick
        ShowHospitalServiceInvoice()

    End Sub

    ''' <summary>
    ''' The optional parameters default to 0 and empty strings, and an eiadaNo of 0 means no
    ''' laboratory department was passed, which is how the ribbon button calls it.
    ''' </summary>
    Private Sub ShowHospitalServiceInvoice(Optional ByVal eiadaTypeNo As Long = 0, Optional ByVal eiadaNo As Long = 0, Optional ByVal eiadaTypeName As String = "", Optional ByVal eiadaName As String = "")
        Dim frm As New FrmSickFatora
        For Each FF As Form In My.Application.OpenForms
            ' Reuse is decided by type and FatType rather than by Name and Text, so any open
            ' FrmSickFatora marked Main_Fat is reused, whatever its caption.
            If TypeOf FF Is FrmSickFatora AndAlso DirectCast(FF, FrmSickFatora).FatType = "Main_Fat" Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = False
                FF.TopMost = False
                ' Activate is what brings the reused window forward and gives it focus, since both
                ' TopMost assignments here are False.
                FF.Activate()
                frm.Dispose()
                ' An existing window receives the department only through BeginLaboratoryInvoice,
                ' and only when eiadaNo is positive; a plain ribbon click just brings it forward.
                If eiadaNo > 0 Then
                    DirectCast(FF, FrmSickFatora).BeginLaboratoryInvoice(eiadaTypeNo, eiadaNo, eiadaTypeName, eiadaName)
                End If
                Exit Sub
            End If
        Next
        frm.Text = "فـاتـورة الـخـدمـة"
        frm.FatType = "Main_Fat"
        ' A new window gets the department through the Selected properties before it is shown,
        ' instead of through BeginLaboratoryInvoice.
        frm.FormType_Number = 22
        frm.SelectedEiadaTypeNo = eiadaTypeNo
        frm.SelectedEiadaNo = eiadaNo
        frm.SelectedEiadaTypeName = eiadaTypeName
        frm.SelectedEiadaName = eiadaName
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalDoctorCard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctorCard.ItemClick

        Dim frm As New FrmDoctorCard
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    ''' <summary>
    ''' Public entry point that reports refusal by throwing rather than showing a message, so the
    ''' caller must catch UnauthorizedAccessException and InvalidOperationException.
    ''' </summary>
    Public Sub OpenHospitalServiceInvoiceFromLab(ByVal eiadaTypeNo As Long, ByVal eiadaNo As Long, ByVal eiadaTypeName As String, ByVal eiadaName As String)
        ' Configure is called before each IsAllowed check in this file; the user number for the
        ' InvoiceSave check comes from MedicalClinicalSql.UserNo.
        MedicalServicePermissions.Configure()
        If Not MedicalServicePermissions.IsAllowed("InvoiceSave", MedicalClinicalSql.UserNo(), 0) Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية إنشاء فاتورة خدمة.")
        End If
        ' Both numbers must be positive. A zero eiadaNo would make ShowHospitalServiceInvoice
        ' treat the call as a plain open and skip BeginLaboratoryInvoice for a reused window.
        If eiadaTypeNo <= 0 OrElse eiadaNo <= 0 Then
            Throw New InvalidOperationException("اختر قسم المختبر أولاً.")
        End If
        ShowHospitalServiceInvoice(eiadaTypeNo, eiadaNo, eiadaTypeName, eiadaName)
    End Sub

    Private Sub BarHospitalOperationSchedule_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalOperationSchedule.ItemClick
        MedicalServicePermissions.Configure()

        Dim userNo As Long
        ' User is converted to a string and parsed; if it is not a whole number, for example when
        ' it is empty, the handler exits without any message.
        If Not Long.TryParse(Convert.ToString(User), userNo) Then Exit Sub
        ' A refused Read permission also exits without a message.
        If Not MedicalServicePermissions.IsOperationScheduleAllowed("Read", userNo) Then Exit Sub

        ' There is no open-window scan here, so each permitted click creates another schedule
        ' window.
        Dim frm As New FrmOperationSchedule()
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalAdmissionBoard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalAdmissionBoard.ItemClick
        ' ShowSingleHospitalForm does the duplicate check for this board and for the nursing
        ' station.
        ShowSingleHospitalForm(New FrmAdmissionBoard())
    End Sub

    Private Sub BarHospitalNursing_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalNursing.ItemClick
        ShowSingleHospitalForm(New FrmNursingStation())
    End Sub

    Private Sub BarHospitalAmalya_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalAmalya.ItemClick
        ' There is no duplicate scan, so each click opens another FrmAlamalyat, with its minimize
        ' box disabled.
        Dim frm As New FrmAlamalyat
        frm.MinimizeBox = False

        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    ''' <summary>
    ''' Looks up a ribbon item by command name and runs it for ownerForm; an unknown name returns
    ''' without error.
    ''' </summary>
    Friend Sub ExecuteWorkspaceDetailCommand(commandName As String, ownerForm As Form)
        Dim commandItem As DevExpress.XtraBars.BarItem = FindWorkspaceRibbonItem(commandName)
        If commandItem Is Nothing Then Return
        ExecuteWorkspaceRibbonCommand(commandItem, ownerForm)
    End Sub

    Private Sub ShowSingleHospitalForm(frm As Form)
        For Each openForm As Form In My.Application.OpenForms
            ' Matching is by Name only, ignoring Text, and it skips the passed instance itself and
            ' any disposed window still in the collection.
            If openForm IsNot frm AndAlso openForm.Name = frm.Name AndAlso Not openForm.IsDisposed Then
                frm.Dispose()
                ' Only a minimized window is restored, so a maximized one keeps its size, unlike
                ' the inline pattern that always sets Normal.
                If openForm.WindowState = FormWindowState.Minimized Then
                    openForm.WindowState = FormWindowState.Normal
                End If
                ' Activate brings the existing window forward and gives it focus in place of the
                ' TopMost toggle.
                openForm.Activate()
                Return
            End If
        Next

        ShowWorkspaceAwareForm(frm, Me)
    End Sub


    Private Sub BarHospitalEsteqbalHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalEsteqbalHaraka.ItemClick

        Dim frm As New FrmHarakatEsteqbal
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalKhedmaHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalKhedmaHaraka.ItemClick
        Dim frm As New FrmHarakatKhedma()

        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalTreeHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalTreeHaraka.ItemClick
        ' All four account-movement handlers create FrmTreeHaraka and differ only in caption,
        ' permission key and tree parent. Because the caption is set before the scan, each of the
        ' four can be open once at the same time.
        Dim frm As New FrmTreeHaraka()
        frm.HospitalColumns = True
        frm.HospitalReportPermissionKey = "hospital.accountreport.access"
        frm.Text = "حركة حسابات المستشفى"
        ' The tree parent is read from TreeDr before the scan, so this lookup runs even when an
        ' existing window is reused and the new instance is thrown away.
        frm.SelectedTreeParentID = CLng(TreeDr("TreeID_Customer"))

        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalEiadaHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalEiadaHaraka.ItemClick
        Dim frm As New FrmTreeHaraka()
        frm.HospitalColumns = True
        frm.HospitalReportPermissionKey = "hospital.departmentsreport.access"
        frm.Text = "حركة العيادات"
        ' Same setup for the clinics view, using the TreeID_HospitalEiada entry and its own
        ' permission key.
        frm.SelectedTreeParentID = CLng(TreeDr("TreeID_HospitalEiada"))

        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalDoctorHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctorHaraka.ItemClick
        Dim frm As New FrmTreeHaraka()
        frm.HospitalColumns = True
        frm.HospitalReportPermissionKey = "hospital.doctorsreport.access"
        frm.Text = "حركة الأطباء"
        ' Doctors view, using the TreeID_HospitalDoctor entry; its distinct caption keeps it
        ' separate from the other three movement windows.
        frm.SelectedTreeParentID = CLng(TreeDr("TreeID_HospitalDoctor"))

        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalCompanyHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalCompanyHaraka.ItemClick
        Dim frm As New FrmTreeHaraka()
        frm.HospitalColumns = True
        frm.HospitalReportPermissionKey = "hospital.companiesreport.access"
        frm.Text = "حركة الشركات / التأمين"
        ' Companies and insurance view, using the TreeID_HospitalCompany entry and the companies
        ' report permission key.
        frm.SelectedTreeParentID = CLng(TreeDr("TreeID_HospitalCompany"))

        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub

    Private Sub BarHospitalDoctorReport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarHospitalDoctorReport.ItemClick

        ' Same find-or-open pattern as the other plain list windows, matching on Name and the
        ' default Text.
        Dim frm As New FrmDoctorMelsavel
        For Each FF As Form In My.Application.OpenForms
            If FF.Name = frm.Name And frm.Text = FF.Text Then
                FF.WindowState = FormWindowState.Normal
                FF.TopMost = True
                FF.TopMost = False
                frm.Dispose()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(frm, Me)
    End Sub


End Class
