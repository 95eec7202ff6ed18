' Sends debt-reminder SMS messages for the accounts and balances shown in GridView1, after a
' series of guards that can each stop the send. The handler checks that the report is current,
' then user permission and SMS settings, and builds message rows from the grid. It then lets the
' user edit the stored template, saves it, fills each row using the company title, and asks for
' confirmation before the awaited bulk send.
Imports System.Data.SqlClient
Imports System.Text
Imports Bunifu.UI.WinForms
Imports Bunifu.UI.WinForms.BunifuButton
Imports DevExpress.Data
Imports DevExpress.LookAndFeel
Imports PrivaFen
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors


Partial Public Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Sub BtnSendSMS_Click(sender As Object, e As EventArgs) Handles BtnSendSMS.Click
        ' Exits without any message unless the balance output is current and the report is
        ' complete.
        If Not BalanceOutputIsCurrent() OrElse Not _balanceReport.AllComplete Then Return

        ' With no user row loaded, the permission check is skipped; otherwise a BarSendSMS value
        ' of 0 blocks sending.
        If Not IsNothing(UserDr) Then
            If UserDr("BarSendSMS") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Dim validationMessage As String = ""
        If Not SMS_Sender.HasValidSmsSettings(validationMessage) Then
            XtraMessageBox.Show("يرجى التحقق من إعدادات SMS في البرنامج", "إرسال الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim mySMS_List = SMS_Sender.BuildMelsavelSMSRowsFromGridView(GridView1)
        If mySMS_List.Count = 0 Then
            XtraMessageBox.Show("لا توجد بيانات للإرسال", "إرسال الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim returnedText As String
        Using reviewForm As New FrmMultiLineInputBox
            reviewForm.Text = "مراجعة رسالة SMS"
            reviewForm.LblText.Text = "الـرجـاء مراجعة أو تعديل نص الرسالة..."
            reviewForm.TempReturnedText = GetLastMelsavelSmsTemplate()
            reviewForm.ShowDialog()
            returnedText = reviewForm.TempReturnedText
        End Using

        ' The dialog signals cancellation by returning the literal text "Cancel".
        If returnedText = "Cancel" Then
            Exit Sub
        End If

        ' If() turns a Nothing result into an empty string so that Trim cannot fail.
        Dim smsTemplate = If(returnedText, "").Trim
        If smsTemplate = "" Then
            XtraMessageBox.Show("لا يمكن إرسال رسالة بدون نص", "إرسال الرسائل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The edited template is stored before sending so that later runs start from it; a failed
        ' save aborts the send.
        If Not SaveLastMelsavelSmsTemplate(smsTemplate) Then
            Exit Sub
        End If

        Dim companyName As String = System.Convert.ToString(
            VelratoReadOnlyDataLoader.GetCachedScalar("TblInfo.Titel", "SELECT Titel FROM TblInfo", 30))

        For Each smsRow In mySMS_List
            smsRow.SMS_CustomMessage = SMS_Sender.BuildMelsavelSmsTemplateMessage(smsRow, smsTemplate, companyName)
        Next

        ' The list is known to be non-empty here, so the preview is the first filled-in message.
        Dim templateMessage As String = If(mySMS_List.Count > 0, mySMS_List(0).SMS_CustomMessage, "")

        If XtraMessageBox.Show(
            "هـل تريد تأكيد إرسال مطالبة بالديون للحسابات والأرصدة المعروضة ؟" & vbCrLf &
            "عدد الرسائل: " & mySMS_List.Count & vbCrLf & vbCrLf &
            "نموذج أول رسالة:" & vbCrLf & templateMessage,
            "إرسال الرسائل", MessageBoxButtons.YesNo, MessageBoxIcon.Warning
        ) = DialogResult.No Then
            Exit Sub
        End If

        ' Disabling the button stops a second send from starting during the await; Finally
        ' re-enables it even if sending throws.
        BtnSendSMS.Enabled = False
        Try
            Await SMS_Sender.SendMelsavelSMSRowsWithUiAsync(mySMS_List)
        Finally
            BtnSendSMS.Enabled = True
        End Try
    End Sub


End Class
