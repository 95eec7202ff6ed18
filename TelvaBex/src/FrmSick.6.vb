' Handles the patient file form's keyboard shortcuts, its action buttons and its "More" menu. Most
' actions first check that SickNo holds a nonzero number of a patient not marked deleted in
' TblSick, then open a dialog for that patient: admission, invoice, visit receipt, payment
' receipt, services search or the account chart. Print actions build the patient card or QR report
' and either print it at once or preview it, depending on the mouse button. A patient number
' handed in through PrepareWorkspacePatient is stored and loaded only once, when the form is first
' shown.
Imports System.Web
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Imports DevExpress.XtraPivotGrid
Imports DevExpress.Data.PivotGrid
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Native
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors.Transition
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Management

Imports DevExpress.Utils.DPI
Imports DevExpress.XtraEditors.TextEditController
Imports DevExpress.XtraEditors.TextEdit
Imports System.IO.Compression

Imports MicroVision.Message.Whatsapp.Client
Imports MicroVision.Message.Types
Imports DevExpress.Drawing

Imports Npgsql
Imports System.Security.Cryptography.X509Certificates
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Xpo.DB.Helpers
Imports MessagingToolkit.QRCode.Codec
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraReports.Native
Imports System.Data.OleDb
Imports DevExpress.XtraEditors.Controls
Imports System.Linq.Expressions

Partial Public Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Maps function keys to the form's buttons. Each handler is called with Nothing for sender and
    ''' args, so they must not read them. In Windows Forms the form only sees these keys while a
    ''' child control has focus when KeyPreview is on.
    ''' </summary>
    Private Sub FrmSick_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then BtnSave_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F11 Then btn_edit_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F12 Then BtnDelete_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F1 Then BtnNew_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F3 Then BtnSearchSick_Click(Nothing, Nothing)
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub btn_sick_esal_Click(sender As Object, e As EventArgs) Handles btn_sick_ewa.Click
        ' A blank or non-numeric SickNo converts to 0 and is rejected before any query runs.
        If OBJ.ToDec(SickNo.Text) = 0 Then
            XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim dt As DataTable = OBJ.GetDataTable("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text))
        ' An empty result means no TblSick row has this number. Unlike the other handlers, this
        ' query does not filter on Del.
        If dt.Rows.Count > 0 Then
            ' The required fields are checked in a fixed order (residence, mobile, mother's name,
            ' guarantor name, guarantor mobile), and only the first missing one is reported. The
            ' mobile fields are trimmed, so a value of spaces counts as empty.
            If IsDBNull(dt.Rows(0)("SickPlace")) OrElse dt.Rows(0)("SickPlace") = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن مـكان إقامة الـمـريــض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If IsDBNull(dt.Rows(0)("Mobile")) OrElse dt.Rows(0)("Mobile").ToString.Trim = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـمـريــض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If IsDBNull(dt.Rows(0)("MotherName")) OrElse dt.Rows(0)("MotherName") = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن إدخـال اسـم الأم", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If IsDBNull(dt.Rows(0)("KafilName")) OrElse dt.Rows(0)("KafilName") = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن التـأكـد مـن إدخـال اسـم الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If IsDBNull(dt.Rows(0)("KafilMobile")) OrElse dt.Rows(0)("KafilMobile").ToString.Trim = "" Then
                XtraMessageBox.Show("الرجــاء التـأكـد مـن رقـم هـاتــف الـكـفـيـل", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            ' The wait form is raised before the admission dialog is built, so it covers that
            ' dialog's load time.
            SplashScreenManager.ShowDefaultWaitForm()

            Dim f As New FrmSickEwa
            f.SelectedSickNo = OBJ.ToDec(SickNo.Text)
            f.MinimizeBox = False
            f.ShowDialog()
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btn_sick_fatora_Click(sender As Object, e As EventArgs) Handles btn_sick_fatora.Click

        ' The permission check is skipped when there is no user row. A flag value of 0 in the user
        ' row refuses the action.
        If Not IsNothing(Userdr) Then
            If Userdr("BarHospitalKhedma") = 0 Then
                XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        If OBJ.ToDec(SickNo.Text) = 0 Then
            XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' ISNULL(Del,0)<>1 treats a NULL Del as not deleted, so only rows with Del = 1 are
        ' excluded.
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1") Then
            SplashScreenManager.ShowDefaultWaitForm()
            Dim f As New FrmSickFatora With {.FatType = "Main_Fat", .SelectedSickNo = OBJ.ToDec(SickNo.Text), .MinimizeBox = False}
            f.ShowDialog()
            ' After the invoice dialog closes, SickNo_KeyDown runs with Nothing arguments. This is
            ' the same handler that FrmSick_WorkspaceShown uses with Enter to load a patient.
            SickNo_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Opens the same invoice form as btn_sick_fatora_Click, but titled as a visit receipt. Its
    ''' service search, item search and clear buttons are disabled, and it uses a separate
    ''' permission flag.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles btn_sick_esal.Click

        If Not IsNothing(Userdr) Then
            If Userdr("BarHospitalEsalSick") = 0 Then
                XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        If OBJ.ToDec(SickNo.Text) = 0 Then
            XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1") Then
            SplashScreenManager.ShowDefaultWaitForm()
            Dim f As New FrmSickFatora
            f.btn_search_khedma.Enabled = False
            f.btn_search_item.Enabled = False
            f.btn_clear.Enabled = False
            f.Text = "إيصال زيارة"
            f.FatType = "Main_Fat"
            f.SelectedSickNo = OBJ.ToDec(SickNo.Text)
            f.MinimizeBox = False
            f.ShowDialog()
            SickNo_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btn_esal_qabd_Click(sender As Object, e As EventArgs) Handles btn_esal_qabd.Click

        If OBJ.ToDec(SickNo.Text) = 0 Then
            XtraMessageBox.Show("الرجــاء إخـتـيـار حـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1") Then

            ' When the patient's tree account matches the one configured in TreeDr for the outside
            ' clinic, add_tree_num runs. This happens before the receipt permission check below.
            If TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada") Then
                add_tree_num()
            End If

            If Not IsNothing(Userdr) Then
                If Userdr("BarEsalQabd") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If

            Dim f As New FrmEsal With {.Name = "إيـصـال قـبـض", .Text = "إيـصـال قـبـض", .FormType_Number = 8, .MinimizeBox = False}
            f.IsHospitalEsal = True
            ' Links the receipt to the patient's newest admission, that is, the highest EnterNo
            ' that is neither deleted nor discharged (FileExit). Earlier open admissions are
            ' ignored.
            f.SelectedEnterNo = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) EnterNo FROM TblEwa WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND Del<>1 AND FileExit<>1 ORDER BY EnterNo DESC", "EnterNo"))
            f.TempTreeID = OBJ.ToDec(TreeID.Text)
            ' The receipt is shown with this form as its owner, unlike the other dialogs here.
            f.ShowDialog(Me)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الـمـلـف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    Private Sub btn_search_alkhadamat_Click(sender As Object, e As EventArgs) Handles btn_search_alkhadamat.Click
        Dim F As New FrmSearchFatKhedma
        F.SickNo = OBJ.ToDec(SickNo.Text)
        F.SearchType = "All_Fat"
        ' The search dialog reports the chosen invoice through its FatNo property. A value of 0
        ' means nothing was chosen, and then no invoice is opened.
        F.ShowDialog()

        If OBJ.ToDec(F.FatNo) <> 0 Then
            SplashScreenManager.ShowDefaultWaitForm()
            Dim frm As New FrmSickFatora With {.FatNo = CLng(F.FatNo)}
            frm.ShowDialog()
            frm.Frm_load = 1
        End If
    End Sub

    ''' <summary>
    ''' Keeps ChPrivate and ChCompany mutually exclusive. The company card button is enabled only
    ''' while ChCompany is checked. Setting Checked here raises this handler again for the other
    ''' box. For example, unchecking ChPrivate checks ChCompany, and the nested call finds ChCompany
    ''' checked and changes nothing more, so the recursion stops after one level. Skip_Checked lets
    ''' callers set both boxes without this logic running.
    ''' </summary>
    Private Sub ChPrivate_CheckedChanged(sender As Object, e As EventArgs) Handles ChPrivate.CheckedChanged, ChCompany.CheckedChanged
        If Skip_Checked Then Exit Sub

        ' TryCast returns Nothing for a sender that is not a CheckEdit. Only the two boxes listed
        ' in Handles raise this handler.
        Dim chk As CheckEdit = TryCast(sender, CheckEdit)
        If chk.Name = "ChPrivate" Then
            If ChPrivate.Checked = False Then
                ChCompany.Checked = True : ChPrivate.Checked = False
                btn_company_card.Enabled = True
            Else
                ChPrivate.Checked = True : ChCompany.Checked = False
                btn_company_card.Enabled = False
            End If
        ElseIf chk.Name = "ChCompany" Then
            If ChCompany.Checked = False Then
                ChPrivate.Checked = True : ChCompany.Checked = False
                btn_company_card.Enabled = False
            Else
                ChCompany.Checked = True : ChPrivate.Checked = False
                btn_company_card.Enabled = True
            End If
        End If
    End Sub

    Private Sub btn_show_tree_Click(sender As Object, e As EventArgs) Handles btn_show_tree.Click

        If Not IsNothing(Userdr) Then
            If Userdr("BarTree") = 0 Then
                XtraMessageBox.Show("لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام", "الأمـأن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        ' With no tree account (TreeID empty or 0) the button does nothing.
        If OBJ.ToDec(TreeID.Text) <> 0 Then
            SplashScreenManager.ShowDefaultWaitForm()
            Dim frm As Form = SilaAccountScreens.CreateChart()
            frm.MinimizeBox = False
            frm.ShowDialog()
        End If
    End Sub

    Private Sub TreeID_TextChanged(sender As Object, e As EventArgs) Handles TreeID.TextChanged
        ' A zero or non-numeric TreeID clears both fields. Setting TreeID.Text to "" raises
        ' TextChanged again only if the text actually changes. That second pass sees 0 and text
        ' that is already empty, so it ends there.
        If OBJ.ToDec(TreeID.Text) = 0 Then TreeID.Text = "" : TreeName.Text = "" : Exit Sub

        Dim val As String = OBJ.GetValue("SELECT TOP(1) TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")

        ' An unknown TreeID leaves TreeName blank and TreeID unchanged.
        If val <> "" Then TreeName.Text = val : Exit Sub

        TreeName.Text = ""
    End Sub

    Private Sub BtnPrint_sick_card_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint_sick_card.MouseDown
        Try
            ' The join with TblSickNo and the a.Del=0 filter mean a patient missing from
            ' TblSickNo, or deleted, gets the warning below.
            Dim dt As DataTable = OBJ.GetDataTable("SELECT * FROM TblSick a JOIN TblSickNo b ON a.SickNo =b.SickNo WHERE a.SickNo =" & OBJ.ToDec(SickNo.Text) & " AND a.Del=0 ")

            If dt.Rows.Count = 0 Then
                XtraMessageBox.Show("عذراً... الرجاء التـأكـد مـن إختـيـار اسـم الحـالة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A new PrinterSettings reports the system default printer, so the card prints there.
            ' The QR label instead uses the configured code printer.
            Dim set1 As New System.Drawing.Printing.PrinterSettings
            Dim printer As String = set1.PrinterName

            Dim Report As New Rpt_sick_card
            VelratoReportBranding.ApplyFooter(Report)
            Report.DataSource = dt
            Report.PrinterName = printer
            ' AgeMonths may not exist in the result, so DBNull is passed in that case. The age
            ' parameter is worked out from BirthDate, that value and today's date.
            Dim ageMonthsValue As Object = If(dt.Columns.Contains("AgeMonths"), dt.Rows(0)("AgeMonths"), DBNull.Value)
            Report.Parameters("age").Value = VelratoPatientAge.PrintParameter(dt.Rows(0)("BirthDate"), ageMonthsValue, Now.Date)
            Report.Parameters("UserName").Value = User
            Report.CreateDocument()

            ' A Nothing argument counts as a left click, so code callers print directly. A left
            ' click prints without a dialog and logs a print entry. A right click previews and
            ' logs a view entry.
            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                Report.PrinterName = printer
                Dim tool As New ReportPrintTool(Report, False)
                tool.Print(printer)
                Dim Str As String = "طباعة كرت مريض [ " & OBJ.ToDec(SickNo.Text) & " - " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " "
                SetUserHistory(0, OBJ.ToDec(SickNo.Text), "طباعة كرت مريض", Str)

            ElseIf e.Button = MouseButtons.Right Then
                FrmReport.docViewer.DocumentSource = Report
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
                SetUserHistory(0, OBJ.ToDec(SickNo.Text), "عرض كرت مريض", "عرض كرت مريض [ " & OBJ.ToDec(SickNo.Text) & " - " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            End If

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSick.BtnPrint_sick_card_MouseDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        Dim SickName As String = ""
        If Me.SickName.Text.Trim <> "" Then SickName = Me.SickName.Text.Trim

        OpenSickSearch(SickName)
    End Sub


    Private Sub BtnPrintQRCode_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrintQRCode.MouseDown
        Try
            ' Reads the printer used for code labels from the program settings row, ProgDr.
            Dim codeprinter As String = ProgDr("CodePrinter")
            Dim Report As New RptQRCode
            ' A patient number of 0 exits silently, with no message.
            If OBJ.ToDec(SickNo.Text) = 0 Then Exit Sub
            Report.Parameters("HarakaID").Value = OBJ.ToDec(SickNo.Text)

            ' Only the preview path calls CreateDocument. The print tool builds the document
            ' itself when printing.
            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                Report.PrinterName = codeprinter
                Dim tool As New ReportPrintTool(Report, False)
                tool.Print(codeprinter)

            ElseIf e.Button = MouseButtons.Right Then

                Report.CreateDocument()
                FrmReport.docViewer.DocumentSource = Report
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSick.BtnPrintQRCode_MouseDown", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub Grp_name_VisibleChanged(sender As Object, e As EventArgs) Handles Grp_name.VisibleChanged
        SyncNamePartsRow()
    End Sub

    ''' <summary>
    ''' Shows or hides the name-parts row. The group height changes by exactly the row height: 316 −
    ''' 282 = 34, which matches row 1's height of 34 or 0, so the layout below does not shift.
    ''' </summary>
    Private Sub SyncNamePartsRow()
        NamePartsLabel.Visible = Grp_name.Visible
        Editors.RowStyles(1).Height = If(Grp_name.Visible, 34, 0)
        EditorsGroup.Height = If(Grp_name.Visible, 316, 282)
    End Sub

    Private Sub BtnMore_Click(sender As Object, e As EventArgs) Handles BtnMore.Click
        ' Opens the popup at the button's top-right corner in screen coordinates.
        MoreMenu.ShowPopup(BtnMore.PointToScreen(New Point(BtnMore.Width, 0)))
    End Sub

    Private Sub MoreMenuItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles MoreAllowEdit.ItemClick, MoreServices.ItemClick, MoreShowTree.ItemClick,
               MorePrintCard.ItemClick, MorePreviewCard.ItemClick,
               MorePrintQr.ItemClick, MorePreviewQr.ItemClick

        ' Builds synthetic mouse arguments so that the menu items reuse the mouse-down handlers.
        ' The left-click argument prints and the right-click argument previews, through the same
        ' branches as a real click.
        Dim leftClick As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
        Dim rightClick As New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)

        If e.Item Is MoreAllowEdit Then
            btn_allow_edit_Click(btn_allow_edit, EventArgs.Empty)
        ElseIf e.Item Is MoreServices Then
            btn_search_alkhadamat_Click(btn_search_alkhadamat, EventArgs.Empty)
        ElseIf e.Item Is MoreShowTree Then
            btn_show_tree_Click(btn_show_tree, EventArgs.Empty)
        ElseIf e.Item Is MorePrintCard Then
            BtnPrint_sick_card_MouseDown(BtnPrint_sick_card, leftClick)
        ElseIf e.Item Is MorePreviewCard Then
            BtnPrint_sick_card_MouseDown(BtnPrint_sick_card, rightClick)
        ElseIf e.Item Is MorePrintQr Then
            BtnPrintQRCode_MouseDown(BtnPrintQRCode, leftClick)
        ElseIf e.Item Is MorePreviewQr Then
            BtnPrintQRCode_MouseDown(BtnPrintQRCode, rightClick)
        End If
    End Sub

    ''' <summary>
    ''' Stores the patient to open when the form is shown. Negative numbers are clamped to 0, which
    ''' means "nothing to load".
    ''' </summary>
    Public Sub PrepareWorkspacePatient(sickNoValue As Long)
        _workspaceSickNoToLoad = Math.Max(0L, sickNoValue)
    End Sub

    Private Sub FrmSick_WorkspaceShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Reads the pending number and clears it before loading, so a later Shown event does not
        ' reload the same patient. The load then simulates pressing Enter in the SickNo field.
        If _workspaceSickNoToLoad <= 0 Then Exit Sub

        Dim sickNoToLoad = _workspaceSickNoToLoad
        _workspaceSickNoToLoad = 0L
        SickNo.Text = sickNoToLoad.ToString
        SickNo_KeyDown(SickNo, New KeyEventArgs(Keys.Enter))
    End Sub

End Class
