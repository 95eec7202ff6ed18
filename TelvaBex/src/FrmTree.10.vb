' Handles the lookup fields on the account-tree form: the shift settlement account, the parent
' account, the account type and loading an existing account by name. Each field works the same
' way: ButtonClick opens a search dialog and copies the chosen row into the form's ID, number and
' name boxes. KeyDown opens that dialog on Enter with empty text or on Up/Down, and clears the
' field on Back/Delete. Click opens the dialog only when the editor is not in Standard text style.
' A delete-button press is marked in ButtonClick and consumed by the Click that follows, so
' clearing a field does not reopen its dialog.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports Newtonsoft.Json


Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True when the account is the root itself or lies beneath it, and False for a zero ID
    ''' or any exception. For a root at level 2 the query tests the row's TreeID_3 column against
    ''' rootID.
    ''' </summary>
    Private Function IsTreeUnderRoot(ByVal treeIDValue As Long, ByVal rootID As Long) As Boolean
        Try
            If OBJ.ToDec(treeIDValue) = 0 OrElse OBJ.ToDec(rootID) = 0 Then Return False
            If OBJ.ToDec(treeIDValue) = OBJ.ToDec(rootID) Then Return True
            Dim rootLevel As Long = TreeRootLevel(rootID)
            Dim treeLevelOfTreeID As String = "TreeID_" & (rootLevel + 1).ToString
            Dim query = "SELECT TOP(1) TreeID FROM ViewTree WHERE TreeID=" & OBJ.ToDec(treeIDValue) & " AND " & treeLevelOfTreeID & "=" & OBJ.ToDec(rootID)
            ' A result that converts to zero counts as not under the root.
            Return OBJ.ToDec(OBJ.GetValue(query, "TreeID")) <> 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub ShiftSettlementTreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ShiftSettlementTreeName.ButtonClick
        ' Clears the field through KeyDown's Delete branch after marking the click, so the Click
        ' handler that follows returns early.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ShiftSettlementTreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim shiftSettlementAccountType As String = GetShiftSettlementAccountType()
        ' An empty account type means the record has no settlement side, so no dialog opens.
        If shiftSettlementAccountType = "" Then Return
        ' The search root is the TreeDr column that matches the type: TreeID_Bank for "Bank",
        ' otherwise TreeID_Khazena.
        Dim rootID As Long = If(shiftSettlementAccountType = "Bank", OBJ.ToDec(TreeDr.Item("TreeID_Bank")), OBJ.ToDec(TreeDr.Item("TreeID_Khazena")))
        Dim rootLevel As Long = TreeRootLevel(rootID)
        ' Uses the same level-column naming as IsTreeUnderRoot, so the dialog offers the same
        ' accounts that check would accept.
        Dim rootLevelText As String = "TreeID_" & (rootLevel + 1).ToString
        Dim selectedTreeID As Long = OBJ.ToDec(TreeID.Text)

        ' The filter drops the current account and the root. It keeps only accounts under the root
        ' and drops any account that is a parent of another, which leaves leaf accounts only.
        Dim frm As New FrmSearchTree With {
            .Text = "اختيار حساب التسوية",
            .ChildOnly = False,
            .SQLConditional = " WHERE a.TreeID<>" & OBJ.ToDec(selectedTreeID) &
                              " AND a.TreeID<>" & OBJ.ToDec(rootID) &
                              " AND a.TreeID IN (SELECT TreeID FROM ViewTree WHERE " & rootLevelText & "=" & OBJ.ToDec(rootID) & ")" &
                              " AND a.TreeID NOT IN (SELECT TreeParentID FROM TblTree WHERE ISNULL(TreeParentID,0)<>0)"
        }

        frm.PrepareForDialog()
        frm.ShowDialog()
        ' A zero TreeID means the dialog closed without a choice, so the previous settlement
        ' account stays.
        If frm.TreeID <> 0 Then
            ShiftSettlementTreeID.Text = frm.TreeID
            ShiftSettlementTreeName.Text = frm.TreeName
        End If
    End Sub

    Private Sub ShiftSettlementTreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles ShiftSettlementTreeName.KeyDown
        If (e.KeyCode = Keys.Enter AndAlso ShiftSettlementTreeName.Text.Trim() = "") _
            OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ShiftSettlementTreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ' ID 0 marks "no settlement account". Unlike the parent field, clearing here does not
            ' depend on the text style.
            ShiftSettlementTreeID.Text = 0
            ShiftSettlementTreeName.Text = ""
        End If
    End Sub

    Private Sub ShiftSettlementTreeName_Click(sender As Object, e As EventArgs) Handles ShiftSettlementTreeName.Click
        ' Skips the Click raised right after a delete-button press, so the cleared field stays
        ' empty.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If

        If ShiftSettlementTreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then ShiftSettlementTreeName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub BtnOpenFixedAssetCard_Click(sender As Object, e As EventArgs) Handles BtnOpenFixedAssetCard.Click
        ' Refreshes the button state afterwards, since the card opened from this account may
        ' change it.
        FendaTraedAssetUiSupport.OpenFixedAssetCardFromTree(OBJ.ToDec(TreeID.Text))
        UpdateFixedAssetTreeButtonState()
    End Sub

    Private Sub TreeParentName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeParentName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeParentName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim frm As New FrmSearchTree
        ' Lists only accounts that are already parents of some row. TreeParentName falls back to
        ' the account's own name when it has no parent.
        frm.SQLQuery = "SELECT *, ISNULL((SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID IN (SELECT TreeParentID FROM TblTree) "
        frm.ShowDialog()
        If frm.TreeID <> 0 Then
            TreeParentID.Text = frm.TreeID
            TreeParentNum.Text = frm.TreeNum
            TreeParentName.Text = frm.TreeName
            TreeParentLevel.Text = frm.TreeLevel
            ' A child sits one level below its parent: a parent at level 3 gives TreeLevel 4.
            TreeLevel.Text = OBJ.ToDec(TreeParentLevel.Text) + 1
            ' Keeps an account type the user already entered and inherits the parent's type only
            ' when the field is blank.
            If TreeType.Text.Trim() = "" Then
                TreeType.Text = frm.TreeType
            End If
            ' When an existing account is loaded, BtnNew_Click runs after the parent fields are
            ' set. Otherwise focus moves to the name box.
            If OBJ.ToDec(TreeID.Text) <> 0 Then
                BtnNew_Click(Nothing, Nothing)
            Else
                TreeName.Select()
            End If
            UpdateShiftSettlementControls()

            ' A cancelled tree refresh is swallowed so the chosen parent stays on the form.
            Try
                FillTree("")
            Catch ex As TaskCanceledException
            End Try
        End If
    End Sub

    Private Sub TreeParentName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeParentName.KeyDown
        ' And binds tighter than Or, so this reads as (Enter with empty text) or Up or Down. All
        ' three operands are always evaluated.
        If e.KeyCode = Keys.Enter And TreeParentName.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeParentName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso TreeParentName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeParentID.Text = 0
            TreeParentNum.Text = ""
            TreeParentLevel.Text = ""
            TreeParentName.Text = ""
        End If
    End Sub

    Private Sub TreeParentName_Click(sender As Object, e As EventArgs) Handles TreeParentName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If

        If TreeParentName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeParentName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeType_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeType.ButtonClick
        ' All three type handlers do nothing unless ProgDr("TreeType") is 1.
        If ProgDr("TreeType") <> 1 Then Exit Sub
        Dim frm As New FrmSearch
        ' Offers each distinct type already used in TblTree, with constant zero i and no columns
        ' alongside the name.
        frm.Query = "SELECT DISTINCT TreeType AS name, i=0, no=0 FROM TblTree"
        frm.GridView1.Columns.ColumnByName(frm.colName.Name).Caption = "نوع الحسـاب"
        frm.ShowDialog()
        ' An empty return means no choice was made, so the typed type stays.
        If frm.ReturnedName <> "" Then
            TreeType.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub TreeType_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeType.KeyDown
        If ProgDr("TreeType") <> 1 Then Exit Sub
        If e.KeyCode = Keys.Enter And TreeType.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeType_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeType.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeType.Text = ""
        End If
    End Sub

    Private Sub TreeType_Click(sender As Object, e As EventArgs) Handles TreeType.Click
        If ProgDr("TreeType") <> 1 Then Exit Sub
        If TreeType.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeType_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' All three name handlers are switched off when SupportsCurrencyRegister is true.
        If SupportsCurrencyRegister Then Exit Sub
        Dim saveStatePublished As Boolean
        ' Leaving through Exit Sub inside Using still disposes the loading scope.
        Using RecordStatus.BeginLoading()
            If TempParentTreeID <> 0 Then
                Exit Sub
            End If
            Dim frm As New FrmSearchTree
            ' Searches only among accounts that share the current parent.
            frm.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeParentID.Text)
            frm.ChildOnly = False
            frm.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            frm.ShowDialog()
            If frm.TreeID <> 0 Then
                TreeID.Text = frm.TreeID
                ' A non-empty ERR from loading the row aborts before any button or settlement
                ' state is refreshed.
                ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), Me)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTree.TreeName_ButtonClick", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If

                UpdateFixedAssetTreeButtonState()
                UpdateShiftSettlementControls()
                saveStatePublished = True
            End If
        End Using
        ' ReportLoaded runs only after the loading scope has closed and only when a row loaded
        ' without error. A cancelled dialog or a failed read skips it.
        If saveStatePublished Then
            RecordStatus.ReportLoaded()
        End If
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        If SupportsCurrencyRegister Then Exit Sub
        If e.KeyCode = Keys.Enter And TreeName.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName.Text = ""
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        If SupportsCurrencyRegister Then Exit Sub
        If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName_ButtonClick(Nothing, Nothing)
    End Sub
End Class
