' Shows a dialog for the online store's special price policies, each keyed by a customer account
' or a customer group, and for linking store users to customer accounts. Run checks availability
' and a permission, then opens the form modally with the repository and an optional starting
' account. The load step fills the pickers and the grid. Picking a grid row copies its values into
' the editors. Save writes the policy and rebinds the grid. The shared loading flag keeps grid
' focus events from overwriting the editors while data is being bound.
Option Strict On

Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Public Class FrmStorePolicies

    Private repo As VelratoStoreRepository
    Private startAccount As Long
    Private loading As Boolean

    ''' <summary>
    ''' The availability check and the Demand call both run before the form is created, and Demand
    ''' uses a connection that is disposed before the dialog opens. An accountID of 0 means no
    ''' starting account.
    ''' </summary>
    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository, Optional accountID As Long = 0)
        VelratoStoreAvailability.RequireAvailable()
        Using conn = repository.Open()
            repository.Demand(conn, Nothing, "ChStorePrices")
        End Using
        Using form As New FrmStorePolicies
            form.repo = repository
            form.startAccount = accountID
            form.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStorePolicies_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A form created without Run has no repository, so loading is skipped.
        If repo Is Nothing Then Return
        SilaStoreDesktop.Translate(PoliciesView)
        Act(
            Sub()
                loading = True
                Try
                    PolicyAccount.Bind(repo, startAccount)
                    CustomerAccount.Bind(repo, startAccount)
                    ' The group list holds the distinct, non-empty TreeGroup values of rows that
                    ' are not deleted.
                    For Each row As DataRow In repo.Read("SELECT DISTINCT TreeGroup FROM dbo.TblTree WHERE ISNULL(Del,0)=0 AND ISNULL(TreeGroup,N'')<>N'' ORDER BY TreeGroup").Rows
                        GroupChoice.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(CStr(row(0)), CStr(row(0)), 3))
                    Next
                    SwitchKind()
                    Reload()
                Finally
                    loading = False
                End Try
            End Sub, "")
    End Sub

    ''' <summary>
    ''' Every caller passes an empty done, so each action sets its own status text. Any exception
    ''' becomes status text and a warning box. A SqlException shows only its error number.
    ''' </summary>
    Private Sub Act(action As Action, done As String)
        Try
            action.Invoke()
            If done <> "" Then StatusLabel.Text = done
        Catch ex As Exception
            Dim message = If(TypeOf ex Is SqlException, "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " & DirectCast(ex, SqlException).Number.ToString, ex.Message)
            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub Reload()
        Dim data = repo.Read(PoliciesSql)
        ' Setting DataSource can move the focused row, so the flag suppresses
        ' PoliciesView_FocusedRowChanged while rebinding.
        loading = True
        Try
            PoliciesGrid.DataSource = data
        Finally
            loading = False
        End Try
        StatusLabel.Text = If(data.Rows.Count = 0, "لا توجد أسعار خاصة بعد؛ كل العملاء على سعر المسجل في الصنف ثم افتراضي المتجر.", data.Rows.Count.ToString & " سعرًا خاصًا محفوظًا.")
    End Sub

    Private Sub SwitchKind()
        ' Index 0 shows the account picker and index 1 the group picker. Any other index hides
        ' both.
        PolicyAccount.Visible = KindChoice.SelectedIndex = 0
        GroupChoice.Visible = KindChoice.SelectedIndex = 1
    End Sub

    Private Sub KindChoice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles KindChoice.SelectedIndexChanged
        SwitchKind()
    End Sub

    Private Sub PoliciesView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles PoliciesView.FocusedRowChanged
        If loading Then Return
        Dim row = PoliciesView.GetFocusedDataRow()
        If row Is Nothing Then Return
        Act(
            Sub()
                Dim kind = CStr(row("PolicyKind"))
                Dim key = CStr(row("PolicyKey"))
                ' Any kind other than "account" is treated as a group.
                KindChoice.SelectedIndex = If(kind = "account", 0, 1)
                If kind = "account" Then
                    Dim accountID As Long
                    If Long.TryParse(key, accountID) Then PolicyAccount.Bind(repo, accountID)
                Else
                    GroupChoice.EditValue = key
                End If
                ' The price list keeps index 0 for "no special price", so a stored PriceMode of 2
                ' selects index 3.
                PriceChoice.SelectedIndex = CInt(row("PriceMode")) + 1
            End Sub, "")
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Act(
            Sub()
                Dim kind = If(KindChoice.SelectedIndex = 0, "account", "group")
                Dim key = If(kind = "account",
                             If(PolicyAccount.SelectedID > 0, PolicyAccount.SelectedID.ToString(CultureInfo.InvariantCulture), ""),
                             Convert.ToString(GroupChoice.EditValue))
                If key = "" Then Throw New InvalidOperationException(If(kind = "account", "اختر حساب العميل.", "اختر مجموعة العملاء."))
                ' Index 0 passes Nothing, which the success message treats as removing the policy.
                ' Otherwise the mode is the index minus one, so index 3 saves 2. This is the
                ' reverse of the row-to-editor mapping.
                repo.SavePolicy(CStr(KindChoice.EditValue), key, If(PriceChoice.SelectedIndex = 0, CType(Nothing, Integer?), PriceChoice.SelectedIndex - 1))
                Reload()
                StatusLabel.Text = If(PriceChoice.SelectedIndex = 0, "حُذف السعر الخاص؛ يعود إلى افتراضي المتجر.", "حُفظ السعر: " & PriceChoice.Text & ".")
            End Sub, "")
    End Sub

    Private Sub LinkButton_Click(sender As Object, e As EventArgs) Handles LinkButton.Click, UnlinkButton.Click
        ' Both buttons share this handler, and the sender decides between linking and unlinking.
        Dim link = sender Is LinkButton
        Act(
            Sub()
                If CustomerAccount.SelectedID <= 0 Then Throw New InvalidOperationException("اختر حساب العميل في سيلا.")
                ' The external user text is trimmed before it is mapped.
                repo.MapCustomer(ExternalEdit.Text.Trim, CustomerAccount.SelectedID, link)
                StatusLabel.Text = If(link, "رُبط مستخدم المتجر بحساب العميل.", "أُلغي ربط مستخدم المتجر بهذا الحساب.")
            End Sub, "")
    End Sub

    Private Sub FrmStorePolicies_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape without modifiers closes the form only when ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub

    ''' <summary>
    ''' The left join finds an account's name only for account policies whose key equals TreeID as
    ''' text. Group policies, and keys with no matching account, show the key itself as PolicyName.
    ''' The COLLATE clauses make the text comparison use one collation on both sides.
    ''' </summary>
    Private Const PoliciesSql As String = "SELECT p.PolicyKind,p.PolicyKey,CASE WHEN t.TreeID IS NOT NULL THEN t.TreeName COLLATE DATABASE_DEFAULT ELSE p.PolicyKey COLLATE DATABASE_DEFAULT END PolicyName,p.PriceMode FROM sila_store.PricePolicy p LEFT JOIN dbo.TblTree t ON p.PolicyKind='account' AND CONVERT(nvarchar(200),t.TreeID) COLLATE DATABASE_DEFAULT=p.PolicyKey COLLATE DATABASE_DEFAULT ORDER BY p.PolicyKind,PolicyName"

End Class
