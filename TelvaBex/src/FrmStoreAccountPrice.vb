' A modal dialog chooses which price level applies to one account, or clears the account's own
' setting so that group or fallback pricing applies. Run checks store availability and edit
' permission, gives a new form the repository and account, and shows it modally. Load reads the
' account name, its currency and both the account and group price modes. Describe then shows the
' effective price source whenever the choice changes. Save checks permission again and writes the
' account policy.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class FrmStoreAccountPrice
    Private repo As VelratoStoreRepository
    Private accountID As Long
    ''' <summary>
    ''' Stays DBNull when the account's group has no price policy, and Describe reads it.
    ''' </summary>
    Private groupMode As Object = DBNull.Value

    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository, account As Long)
        VelratoStoreAvailability.RequireAvailable()
        If Not repository.CanEditAccountPrice(account) Then Throw New InvalidOperationException("تهيئة المتجر أو صلاحية الحساب غير متاحة.")
        Using form As New FrmStoreAccountPrice()
            form.repo = repository
            form.accountID = account
            form.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStoreAccountPrice_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If repo Is Nothing Then Return
        ' Rows(0) expects the account to exist. Policy keys are matched as the text form of TreeID
        ' and TreeGroup.
        Dim row = repo.Read("SELECT a.TreeName,c.CurrName,ap.PriceMode AccountMode,gp.PriceMode GroupMode FROM dbo.TblTree a LEFT JOIN dbo.TblCurrency c ON c.CurrID=a.TreeCurrID LEFT JOIN sila_store.PricePolicy ap ON ap.PolicyKind='account' AND ap.PolicyKey=CONVERT(nvarchar(200),a.TreeID) LEFT JOIN sila_store.PricePolicy gp ON gp.PolicyKind='group' AND gp.PolicyKey=CONVERT(nvarchar(200),a.TreeGroup) COLLATE DATABASE_DEFAULT WHERE a.TreeID=@id", "@id", accountID).Rows(0)
        AccountValue.Text = Convert.ToString(row("TreeName"))
        CurrencyValue.Text = Convert.ToString(row("CurrName"))
        groupMode = row("GroupMode")
        ' Index 0 means no account-specific mode, and a stored mode m shows as index m+1, so mode
        ' 2 selects index 3.
        PriceChoice.SelectedIndex = If(IsDBNull(row("AccountMode")), 0, CInt(row("AccountMode")) + 1)
        Describe()
    End Sub

    Private Sub Describe()
        If PriceChoice.SelectedIndex > 0 Then SourceValue.Text = "سعر خاص بهذا الحساب: " & PriceChoice.Text : Return
        If Not IsDBNull(groupMode) Then
            Dim level = CInt(groupMode)
            ' Level 0 means no price, and levels 1 to 3 pick an ordinal name. A level above 3
            ' would be out of the array's range.
            SourceValue.Text = "مجموعة العميل: " & If(level = 0, "بلا سعر", "السعر " & New String() {"", "الأول", "الثاني", "الثالث"}(level))
        Else
            SourceValue.Text = "سياسة المسجل في الصنف، ثم افتراضي المتجر"
        End If
    End Sub

    Private Sub PriceChoice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PriceChoice.SelectedIndexChanged
        Describe()
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try
            ' Permission is checked again because it may have changed while the dialog was open.
            If Not repo.CanEditAccountPrice(accountID) Then Throw New InvalidOperationException("تغيرت التهيئة أو صلاحية الحساب؛ أعد فتح البطاقة.")
            ' Reverses the Load mapping: index 0 saves Nothing, and index 3 saves mode 2.
            repo.SavePolicy("account", accountID.ToString(CultureInfo.InvariantCulture), If(PriceChoice.SelectedIndex = 0, CType(Nothing, Integer?), PriceChoice.SelectedIndex - 1))
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' SQL errors show only their error number, while other errors show their own message.
            Dim message = If(TypeOf ex Is SqlException, "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " & CType(ex, SqlException).Number.ToString(), ex.Message)
            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub FrmStoreAccountPrice_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes the form only without modifier keys and only when
        ' VelratoEscClose.ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub
End Class
