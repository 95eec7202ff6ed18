''' <summary>
''' Dialog that lists parties from the database, filtered by name or phone, and returns the chosen
''' party's ID in SelectedPartyId with DialogResult OK. Loading runs when the form is shown and
''' again on Enter in the search box. Every action goes through SafeRun, so a failure shows an error
''' dialog and the form stays open. The Open button is enabled only while a grid row has focus.
''' </summary>
Public Class FrmCrmPickParty
    Private parties As DataTable
    Private loaded As Boolean

    Public Property SelectedPartyId As Long
    Public Sub New()
        InitializeComponent()
        ' The first load waits for the Shown event, so any error dialog appears over a visible
        ' form.
        AddHandler Shown, Sub() SafeRun(AddressOf LoadParties)
    End Sub

    Private Sub SafeRun(ByVal action As Action)
        Try
            action.Invoke()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCrmPickParty", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' With no user number (0) or no user row, listing is allowed. Otherwise at least one present
    ''' link column must be non-null and nonzero. Example: BarParty=0 and BarCustomer=5 returns
    ''' True. If neither column exists, the result is True.
    ''' </summary>
    Private Shared Function CanListParties() As Boolean
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 OrElse UserDr Is Nothing Then
            Return True
        End If

        Dim hasLink = False
        For Each col As String In {"BarParty", "BarCustomer"}
            If Not UserDr.Table.Columns.Contains(col) Then
                Continue For
            End If
            hasLink = True
            If Not IsDBNull(UserDr(col)) AndAlso Convert.ToInt64(UserDr(col)) <> 0 Then
                Return True
            End If
        Next
        Return Not hasLink
    End Function

    Private Sub LoadParties()
        If Not CanListParties() Then
            StatusLabel.Text = "لا تملك صلاحية «البطاقة الموحدة للعميل والمورد» ولا صلاحية حسابات العملاء."
            BtnOpen.Enabled = False
            Return
        End If

        Dim searchText = SearchEdit.Text.Trim()
        Using cn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
            cn.Open()
            ' An empty search text matches every row through @s=N''. Results are capped at 500 and
            ' sorted by name.
            parties = SilaCrmService.Table(cn, Nothing,
                "SELECT TOP(500) PartyID,PartyName,Phone2 FROM dbo.TblParty WHERE ISNULL(Del,0)=0 AND (@s=N'' OR PartyName LIKE @like OR Phone2 LIKE @like) ORDER BY PartyName",
                "@s", searchText, "@like", "%" & searchText & "%")
        End Using
        PartyGrid.DataSource = parties
        ' Formatting and captions are applied only on the first load; later searches just rebind
        ' the data.
        If Not loaded Then
            loaded = True
            FrmCrmEditor.FormatGrid(PartyView, Nothing)
            ' Each entry is "field|caption", and any column the grid lacks is skipped.
            For Each pair In {"PartyName|الاسم", "Phone2|الهاتف"}
                Dim parts = pair.Split("|"c)
                Dim column = PartyView.Columns.ColumnByFieldName(parts(0))
                If column IsNot Nothing Then
                    column.Caption = parts(1)
                End If
            Next
        End If
        StatusLabel.Text = "البطاقات المعروضة " & parties.Rows.Count.ToString("n0") & " — اكتب اسم العميل أو رقم هاتفه ثم اضغط Enter."
        ' After rebinding, the focused row may be gone, for example when there are no results, so
        ' the button state is recomputed.
        UpdateActions()
    End Sub

    Private Sub UpdateActions()
        BtnOpen.Enabled = PartyView.GetFocusedDataRow IsNot Nothing
    End Sub

    Private Function FocusedParty() As DataRow
        Dim row = PartyView.GetFocusedDataRow
        If row Is Nothing Then
            ' SafeRun catches this and shows the message instead of closing the dialog.
            Throw New InvalidOperationException("اختر عميلًا أولًا")
        End If
        Return row
    End Function

    Private Sub AcceptSelection()
        SelectedPartyId = CLng(FocusedParty()("PartyID"))
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub SearchEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchEdit.KeyDown
        If e.KeyCode = Keys.Enter Then
            SafeRun(AddressOf LoadParties)
        End If
    End Sub

    Private Sub PartyView_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles PartyView.FocusedRowChanged
        UpdateActions()
    End Sub

    Private Sub PartyView_DoubleClick(sender As Object, e As EventArgs) Handles PartyView.DoubleClick
        SafeRun(AddressOf AcceptSelection)
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        SafeRun(AddressOf AcceptSelection)
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
