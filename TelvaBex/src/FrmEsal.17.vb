' Handlers in this part of the receipt form do four things: reviewing or locking the displayed
' receipt, picking a work order, picking a driver, and a few resets. They work through the form's
' EsalID and QaidID text boxes and the FormType_Number and DocumentType_Sheet values. Form type 8
' reviews through a snapshot that is captured, confirmed, rechecked and committed by
' SilaReceiptReviewStateCommand. Other form types update the QaidDon flag in TblQaidNo directly.
' After a state change or a quick action, the receipt is reloaded through EsalID_KeyDown(Nothing,
' Nothing, False).
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmEsal
    Inherits XtraForm

    ''' <summary>
    ''' Builds the quick-action context from the given account editors and the form's currency and
    ''' work-order fields. CurrName keeps only the text before the first hyphen, so "12-Local" gives
    ''' "12". The document type 7777 matches the one the work-order picker below uses. AfterClose
    ''' reloads the receipt only when one is loaded.
    ''' </summary>
    Private Function EsalQuickActionContext(idEditor As TextEdit, nameEditor As ComboBoxEdit) As SilaAccountQuickActionContext
        Dim context As New SilaAccountQuickActionContext()
        context.TreeID = OBJ.ToDec(idEditor.Text)
        context.TreeName = nameEditor.Text.Trim()
        context.CurrID = OBJ.ToDec(CurrID.Text)
        context.CurrName = CurrName.Text.Split("-"c)(0).Trim()
        context.WorkOrderID = OBJ.ToDec(GarmetraAmalID.Text)
        context.WorkOrderDocumentType = 7777L
        context.Owner = Me
        context.AfterClose = Sub()
                                 If OBJ.ToDec(EsalID.Text) <> 0 Then
                                     EsalID_KeyDown(Nothing, Nothing, False)
                                 End If
                             End Sub
        Return context
    End Function
    ''' <summary>
    ''' A right-click on Save runs the same review/lock toggle as clicking DonDocumentLable.
    ''' </summary>
    Private Sub BtnSave_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnSave.MouseDown
        If e.Button = MouseButtons.Right Then
            DonDocumentLable_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when all of these hold: the form is alive and of type 8, both ID boxes
    ''' parse as integers equal to the snapshot's receipt and journal, the sheet matches, and the
    ''' command still treats the snapshot as current. It is checked after the confirmation dialog
    ''' and again after the commit, to detect that the user moved to another document meanwhile.
    ''' </summary>
    Private Function CollectionReviewFrameMatches(ByVal snapshot As SilaReceiptReviewStateCommand.Snapshot) As Boolean
        If snapshot Is Nothing OrElse IsDisposed OrElse Disposing OrElse FormType_Number <> 8 Then
            Return False
        End If

        Dim currentEsalID As Long
        Dim currentQaidID As Long
        ' Invariant integer parsing fails on empty or decimal text such as "12.0", which makes the
        ' frame count as changed.
        Return Long.TryParse(
                   EsalID.Text, System.Globalization.NumberStyles.Integer,
                   System.Globalization.CultureInfo.InvariantCulture, currentEsalID) AndAlso
               Long.TryParse(
                   QaidID.Text, System.Globalization.NumberStyles.Integer,
                   System.Globalization.CultureInfo.InvariantCulture, currentQaidID) AndAlso
               currentEsalID = snapshot.ReceiptID AndAlso
               currentQaidID = snapshot.JournalID AndAlso
               DocumentType_Sheet = snapshot.SheetID AndAlso
               SilaReceiptReviewStateCommand.IsCurrentSnapshot(snapshot)
    End Function
    ''' <summary>
    ''' Steps, in order: parse the IDs, capture a snapshot, ask for confirmation, recheck the frame,
    ''' commit, recheck again, write history, reload, then show any message the commit left. Each
    ''' early exit stops before anything is written, except the second recheck, which comes after
    ''' the commit.
    ''' </summary>
    Private Sub ChangeCollectionReceiptReview()
        Dim receiptID As Long
        Dim containerID As Long
        ' If either box does not hold an integer, the method leaves without any message.
        If Not Long.TryParse(
                   EsalID.Text, System.Globalization.NumberStyles.Integer,
                   System.Globalization.CultureInfo.InvariantCulture, receiptID) OrElse
           Not Long.TryParse(
                   QaidID.Text, System.Globalization.NumberStyles.Integer,
                   System.Globalization.CultureInfo.InvariantCulture, containerID) Then
            Exit Sub
        End If

        Dim snapshotError = ""
        ' On failure TryCaptureCurrent returns Nothing and puts the reason in snapshotError, which
        ' is shown as a warning.
        Dim snapshot = SilaReceiptReviewStateCommand.TryCaptureCurrent(
            receiptID, DocumentType_Sheet, containerID, snapshotError)
        If snapshot Is Nothing Then
            XtraMessageBox.Show(
                Me, snapshotError, "مراجعة الإيصال",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' TargetState 1 selects the lock wording and any other value the unlock wording. The same
        ' text goes into the confirmation and the user history.
        Dim lockTextAdj = If(snapshot.TargetState = 1,
                             "مراجعة وقفل الحركة", "إلغاء مراجعة الحركة")
        If XtraMessageBox.Show(
               Me,
               "هل تريد تأكيد " & lockTextAdj & " للإيصال رقم " &
               snapshot.ReceiptID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ؟",
               "مراجعة الإيصال", MessageBoxButtons.YesNo,
               MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If
        ' The confirmation dialog is modal but the displayed receipt can still change. Committing
        ' a snapshot of a receipt that is no longer shown is refused here.
        If Not CollectionReviewFrameMatches(snapshot) Then
            XtraMessageBox.Show(
                Me,
                "تغير الإيصال المعروض منذ التأكيد. أعد تحميل الإيصال والتأكيد.",
                "مراجعة الإيصال",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' waitFormVisible makes the Finally block close only a wait form that actually opened.
        ' reviewCommitted lets the Catch block say whether the change was saved before the error.
        Dim waitFormVisible = False
        Dim reviewCommitted = False
        Try
            Try
                ' A failure to show the wait form is ignored, and the review goes on without it.
                SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
                waitFormVisible = True
            Catch
            End Try

            Dim isNowLocked As Boolean = False
            ' On failure the method exits here, and the Finally block still closes the wait form.
            ' snapshotError is reused as the output message of TryCommit.
            If Not SilaReceiptReviewStateCommand.TryCommit(snapshot, isNowLocked, snapshotError) Then
                XtraMessageBox.Show(
                    Me, snapshotError, "مراجعة الإيصال",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            reviewCommitted = True
            ' The change is already saved at this point. If another document is now displayed,
            ' history and reload are skipped so that the new document is not overwritten or
            ' reloaded.
            If Not CollectionReviewFrameMatches(snapshot) Then
                XtraMessageBox.Show(
                    Me,
                    "تم حفظ تغيير المراجعة. تغير المستند المعروض؛ أعد تحميل الإيصال.",
                    "مراجعة الإيصال",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The history entry uses the snapshot's receipt ID rather than the current box text.
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, snapshot.ReceiptID, lockTextAdj,
                                            lockTextAdj &
                                            " [ " & LblTitel.Text & " ] " &
                                            "رقم: [ " &
                                            snapshot.ReceiptID.ToString(
                                                System.Globalization.CultureInfo.InvariantCulture) &
                                            " ] عند الساعة: " & Now())

            ' Reloads the receipt so that the form shows the new review state.
            EsalID_KeyDown(Nothing, Nothing, False)

            ' After a successful commit, TryCommit may still leave a message in snapshotError; it
            ' is shown as information.
            If snapshotError <> "" Then
                XtraMessageBox.Show(
                    Me, snapshotError, "مراجعة الإيصال",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch
            ' Catches errors from the commit, the history write or the reload, and picks the
            ' message from reviewCommitted.
            XtraMessageBox.Show(
                Me,
                If(reviewCommitted,
                   "تم حفظ تغيير المراجعة؛ تعذر تحديث السجل أو العرض. أعد تحميل الإيصال.",
                   "تعذرت عملية المراجعة. أعد تحميل الإيصال قبل التأكيد مجددًا."),
                "مراجعة الإيصال",
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
        Finally
            If waitFormVisible Then
                Try
                    SplashScreenManager.CloseDefaultWaitForm()
                Catch
                End Try
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Form type 8 goes through the snapshot path above. All other types read and flip the QaidDon
    ''' flag of the linked journal directly.
    ''' </summary>
    Private Sub DonDocumentLable_Click(sender As Object, e As EventArgs) Handles DonDocumentLable.Click

        If FormType_Number = 8 Then
            ChangeCollectionReceiptReview()
            Exit Sub
        End If

        ' A saved receipt with no linked journal first gets an empty journal relinked. A positive
        ' returned ID is written into QaidID so that the lookup below finds it. A failure shows
        ' details and stops.
        If OBJ.ToDec(QaidID.Text) = 0 AndAlso OBJ.ToDec(EsalID.Text) > 0 Then
            Try
                Dim relinkedJournalID = SilaReceiptLifecycle.RelinkEmptyJournalCommitted(OBJ.SQLconn.ConnectionString, OBJ.ToDec(EsalID.Text), DocumentType_Sheet)
                If relinkedJournalID > 0 Then QaidID.Text = relinkedJournalID
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز قيد الإيصال لفك القفل.", ex, "FrmEsal.DonDocumentLable_Click", Me, ex.Message, "")
                Exit Sub
            End Try
        End If
        ' The current lock flag of the linked journal is read. It picks the permission key, the
        ' wording and the new value.
        Dim LockSt = OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), "QaidDon"))
        Dim LockAction = VelratoDocumentStateAction.LockActionFor(LockSt)
        ' The permission check runs only when UserDr is set. With UserDr Nothing the toggle
        ' proceeds without it.
        If Not IsNothing(UserDr) AndAlso Not _
            SilaPermissionEvaluator.CanLockDocument(VelratoDocumentStateAction.ReceiptLockKey(FormType_Number, LockAction)) Then
            XtraMessageBox.Show("عذرًا... لا تملك صلاحية «" &
                                If(LockAction = "Unlock", "فتح القفل", "قفل وفتح") & "» هذا النوع من المستندات.", "رسـالة",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' LockSt 0 becomes 1 and 1 becomes 0. Any other value keeps an empty wording and NewLockSt
        ' 0, so confirming writes 0.
        Dim IsNowLockedText As String = ""
        Dim NewLockSt As Integer = 0
        If LockSt = 0 Then
            IsNowLockedText = "مـراجـعـة وقفل الحركة"
            NewLockSt = 1
        ElseIf LockSt = 1 Then
            IsNowLockedText = "إلغـاء مـراجـعـة الحركة"
            NewLockSt = 0
        End If

        ' Any answer other than No continues.
        If XtraMessageBox.Show("هـل تريد تأكيد " & IsNowLockedText & " للمستند المعروض ؟", "رسـالة",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.No Then

            Try
                SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
            Catch
            End Try

            Dim QaidIDC As Object = OBJ.ToDec(QaidID.Text)
            OBJ.SqlCommand("UPDATE TblQaidNo SET QaidDon=" & NewLockSt & " WHERE QaidID=" & QaidIDC, False)
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), IsNowLockedText,
                                            IsNowLockedText & " [ " & LblTitel.Text & " ] " & "رقم: [ " &
                                            OBJ.ToDec(EsalID.Text) & " ]   عند الساعة: " & Now() & " ")
            ' Reloads the receipt so the label and fields show the updated lock state.
            EsalID_KeyDown(Nothing, Nothing, False)


            Try
                SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try

        End If

    End Sub
    ''' <summary>
    ''' A click on the delete button is marked first, so the Click handler consumes it instead of
    ''' opening the picker. It is then handled as a Delete key. A read-only editor only notifies the
    ''' user.
    ''' </summary>
    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If GarmetraAmalName.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        ' The previous text is kept for the change-history entry at the end.
        Dim TempOldValue As String = GarmetraAmalName.Text.Trim
        Dim TempGarmetraAmal As DataTable

        ' When the picker returns ID 0, the work-order fields are left as they were. State 3 is
        ' refused with a warning and the method exits before anything is filled or logged.
        Using FrmSearchGarmetraAmal As New FrmSearchGarmetraAmal
            FrmSearchGarmetraAmal.DocumentTypeNumber = 7777
            FrmSearchGarmetraAmal.ShowDialog()
            If FrmSearchGarmetraAmal.TempGarmetraAmalID = 0 Then
            ElseIf OBJ.ToDec(FrmSearchGarmetraAmal.TempGarmetraAmalState) = 3 Then
                XtraMessageBox.Show("أمر العمل هذا موقوف, الرجاء التأكد", "رسـالة",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                GarmetraAmalID.Text = FrmSearchGarmetraAmal.TempGarmetraAmalID
                GarmetraAmalState.Text = FrmSearchGarmetraAmal.TempGarmetraAmalState
                GarmetraAmalName.Text = FrmSearchGarmetraAmal.TempGarmetraAmalID & " - " & FrmSearchGarmetraAmal.TempGarmetraAmalName
                ' A selected work order sets GarmetraAmalHarakaType to index 1. Clearing it in
                ' KeyDown sets -1.
                GarmetraAmalHarakaType.SelectedIndex = 1
            End If
            ' Loads the full work-order row by the ID and document type returned from the picker,
            ' for the project and account fill below.
            TempGarmetraAmal = OBJ.GetDataTable("SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" &
                                           OBJ.ToDec(FrmSearchGarmetraAmal.TempGarmetraAmalID) & " AND DocumentType=" &
                                           OBJ.ToDec(FrmSearchGarmetraAmal.TempDocumentType) & "")
        End Using

        ' Project fields are always filled from the work order. Account fields are filled only
        ' when the account ID is still 0, so an account the user chose is not replaced.
        If Not IsNothing(TempGarmetraAmal) AndAlso TempGarmetraAmal.Rows.Count > 0 Then
            SilaDimensionUi.FillProjectFromWorkOrder(TempGarmetraAmal.Rows(0), ProjectID, ProjectName, ProjectItemID)

            ' Form types 8 and 12 fill the _da account set and call ReceiptBranchBalanceText with
            ' False. Type 9 fills the _ma set with True. Other types fill only the project.
            If FormType_Number = 8 Or FormType_Number = 12 Then
                If OBJ.ToDec(TreeID_da.Text) = 0 Then
                    TreeID_da.Text = OBJ.ToDec(TempGarmetraAmal.Rows(0).Item("TreeID"))
                    ' The display name is built in SQL as TreeNum, a hyphen, then TreeName.
                    TreeName_da.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" _
                                                    & OBJ.ToDec(TreeID_da.Text), "TreeName")
                    TreeCostID_da.Text = OBJ.ToDec(TempGarmetraAmal.Rows(0).Item("TreeCostID"))
                    TreeCostName_da.Text = GetStaticTreeCostName(TreeCostID_da.Text)
                    If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                        TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                    Else
                        TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                    End If

                    ApplyTreeContactInfo(TreeID_da.Text)

                    ' Contact info and the currency balances are refreshed for the newly set
                    ' account.
                    RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_da.Text))
                End If

            ElseIf FormType_Number = 9 Then
                If OBJ.ToDec(TreeID_ma.Text) = 0 Then
                    TreeID_ma.Text = OBJ.ToDec(TempGarmetraAmal.Rows(0).Item("TreeID"))
                    TreeName_ma.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" _
                                                    & OBJ.ToDec(TreeID_ma.Text), "TreeName")
                    TreeCostID_ma.Text = OBJ.ToDec(TempGarmetraAmal.Rows(0).Item("TreeCostID"))
                    TreeCostName_ma.Text = GetStaticTreeCostName(TreeCostID_ma.Text)
                    If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                        TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                    Else
                        TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                    End If

                    ApplyTreeContactInfo(TreeID_ma.Text)

                    RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_ma.Text))
                End If

            End If
        End If

        ' History is written only for a saved receipt (EsalID not 0) and only when the trimmed
        ' text actually changed.
        Dim NewAmalName = GarmetraAmalName.Text.Trim
        If OBJ.ToDec(EsalID.Text) <> 0 AndAlso NewAmalName <> TempOldValue Then
            Dim AlertMsg = "تعديل أمر العمل في [ " & LblTitel.Text & " ] " &
                           "رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  " &
                           "من: [ " & TempOldValue & " ] " &
                           "إلى: [ " & NewAmalName & " ]  عند الساعة: " & Now() & " "
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "تعديل أمر العمل", AlertMsg)
        End If

    End Sub
    ''' <summary>
    ''' Up or Down opens the picker. Back or Delete clears the ID, state, name and movement type
    ''' together, unless the editor is read-only or in standard typing mode.
    ''' </summary>
    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If GarmetraAmalName.ReadOnly Then
                VelratoDocumentEditState.NotifyAttempt(Me)
                Exit Sub
            End If
            If GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                GarmetraAmalID.Text = ""
                GarmetraAmalState.Text = ""
                GarmetraAmalName.Text = ""
                GarmetraAmalHarakaType.SelectedIndex = -1
            End If
        End If
    End Sub
    ''' <summary>
    ''' A click opens the picker, except for a delete-button click already consumed or when the
    ''' editor allows typing.
    ''' </summary>
    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Colors the work-order name by state: 0 none, 1 orange, 2 green, 3 coral. Any other value
    ''' keeps the previous color.
    ''' </summary>
    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.Empty)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.LightCoral)
        End If

    End Sub
    ''' <summary>
    ''' Forces the book picker, clears the form through BtnNew, resets the sheet to 0, and reruns
    ''' the load. The sheet is reset after BtnNew_Click so the load starts without a chosen sheet.
    ''' </summary>
    Private Sub LblTitel_DoubleClick(sender As Object, e As EventArgs) Handles LblTitel.DoubleClick
        _forceBookPicker = True
        BtnNew_Click(Nothing, Nothing)
        DocumentType_Sheet = 0
        FrmEsal_Load(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Clears only the receipt, document number and journal identifiers. All other entered values
    ''' stay on screen, no longer tied to a saved receipt or journal.
    ''' </summary>
    Private Sub BtnCopyEsal_Click(sender As Object, e As EventArgs) Handles BtnCopyEsal.Click
        EsalID.Text = ""
        DocumentNo.Text = ""
        QaidID.Text = ""
    End Sub

    Private Sub WelvezoSafy_EditValueChanged(sender As Object, e As EventArgs) Handles WelvezoSafy.EditValueChanged
        ' While SkipSetNisba is True, CurrEsalAlQema is not overwritten. Otherwise it mirrors
        ' WelvezoSafy with three decimals.
        If SkipSetNisba <> True Then
            CurrEsalAlQema.Text = OBJ.ToDec(WelvezoSafy.Text, "n3")
        End If
    End Sub
    ''' <summary>
    ''' The driver picker lists only drivers with Del=0. A returned number of 0 leaves the current
    ''' driver unchanged.
    ''' </summary>
    Private Sub WelvezoDriverName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) _
        Handles WelvezoDriverName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            WelvezoDriverName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If WelvezoDriverName.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If
        Dim OldValue = WelvezoDriverName.Text.Trim
        Using FrmSearch As New FrmSearch
            FrmSearch.Query = "SELECT DISTINCT i=0, WelvezoDriverID As no, WelvezoDriverName AS name " &
                              "FROM TblWelvezoDriver WHERE Del=0"
            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "السائق"
            FrmSearch.ShowDialog()
            If FrmSearch.ReturnedNo = 0 Then Exit Sub
            WelvezoDriverID.Text = FrmSearch.ReturnedNo
            WelvezoDriverName.Text = FrmSearch.ReturnedName
        End Using

        Dim NewValue = WelvezoDriverName.Text.Trim

    End Sub
    Private Sub WelvezoDriverName_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles WelvezoDriverName.KeyDown
        ' Enter on an empty name, or Up or Down, opens the picker.
        If (e.KeyCode = Keys.Enter And WelvezoDriverName.Text.Trim = "") _
           Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then

            WelvezoDriverName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Name and ID are cleared together, so no ID stays behind without its name. In
            ' standard typing mode the key edits the text normally.
            If WelvezoDriverName.Properties.TextEditStyle <> TextEditStyles.Standard Then

                WelvezoDriverName.Text = ""
                WelvezoDriverID.Text = ""

            End If
        End If
    End Sub
    ''' <summary>
    ''' As with the work order, a consumed delete-button click does not reopen the picker.
    ''' </summary>
    Private Sub WelvezoDriverName_Click(sender As Object, e As EventArgs) Handles WelvezoDriverName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If WelvezoDriverName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            WelvezoDriverName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

End Class
