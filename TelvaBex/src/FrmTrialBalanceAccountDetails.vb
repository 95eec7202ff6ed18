''' <summary>
''' Shows one account's trial-balance movement rows in a grid, headed by the request's date range,
''' debit and credit totals, and a note on whether the rows still match the loaded balance.
''' </summary>
Public Class FrmTrialBalanceAccountDetails

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Sub BindDetails(details As DataTable, request As SilaTrialBalanceRequest, accountName As String, debit As Decimal, credit As Decimal, reconciled As Boolean)
        If details Is Nothing Then Throw New ArgumentNullException(NameOf(details))
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))

        Text = "تفاصيل حركة الحساب — " & accountName
        LblAccount.Text = accountName
        LblSummary.Text = request.FromDate.ToString("yyyy-MM-dd") &
            " إلى " & request.ToDate.ToString("yyyy-MM-dd") &
            " | مدين: " & debit.ToString("n3") &
            " | دائن: " & credit.ToString("n3")
        LblReconciliation.Text = If(reconciled,
            "الحركة مطابقة لنتيجة الحساب المحمّلة",
            "تغيرت البيانات؛ يجب تحديث الميزان")

        ViewDetails.BeginDataUpdate()
        Try
            ' Binds a copy so later changes to the caller's table don't reach the grid; Finally
            ' pairs EndDataUpdate with BeginDataUpdate even if binding fails.
            GridDetails.DataSource = details.Copy()
        Finally
            ViewDetails.EndDataUpdate()
        End Try
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

End Class
