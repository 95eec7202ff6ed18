' Drives the work-order form: loading, its permission and lifecycle helpers, and saving new or
' existing orders. Form_Load attaches the state, edit-lock, classification and account
' quick-action helpers, checks licence access and lays out the grid. It then resets the form
' through BtnNew_Click and either loads a selected order or pre-fills values handed over from an
' invoice. BtnSave_Click inserts when GarmetraAmalID is zero; otherwise it re-reads the stored row
' through TryAuthorizeSavedWorkOrderEdit. IsWorkOrderEditFrameCurrent runs before and after that
' read and again before writing, so an edit only lands on the record, user, connection and scope
' captured when the save began.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Globalization
Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub Form_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Binds the document-state mark to GroupControl1, with DeletedDocumentLable as the
        ' deleted-document indicator.
        VelratoDocumentStateMark.Attach(Me, GroupControl1, Nothing, DeletedDocumentLable)
        VelratoDocumentEditState.AttachWithHint(Me,
            Function()
                ' Lock rule: an unsaved order is never locked, and a saved one locks at state
                ' index 2 or higher. For example, ID 15 at index 2 is locked, while the same order
                ' at index 1 stays editable.
                Return OBJ.ToDec(GarmetraAmalID.Text) > 0 AndAlso GarmetraAmalState.SelectedIndex >= 2
            End Function,
            Function()
                Return "أمر العمل منجز أو موقوف ولا يُعدَّل."
            End Function, Nothing, GarmetraAmalID, GarmetraAmalState)
        ' Keeps the lifecycle mark in step with ID and state changes; the direct call further down
        ' paints it once for the initial values.
        AddHandler GarmetraAmalID.TextChanged, AddressOf RefreshDocumentLifecycleMark
        AddHandler GarmetraAmalState.SelectedIndexChanged, AddressOf RefreshDocumentLifecycleMark
        ClassificationHeader.Visible = SilaDocumentClassification.LabelEnabled()
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function()
                ' Classification key: the "workorder" name, the current ID as Long and document
                ' type 7777, the same type the update SQL filters on.
                Return New VelratoDocumentClassificationIdentity("workorder", CLng(OBJ.ToDec(GarmetraAmalID.Text)), CLng(7777))
            End Function,
            Function()
                ' A non-empty reason is returned only while the deleted label is visible.
                Return If(DeletedDocumentLable.Visible, "المستند محذوف.", "")
            End Function, Nothing, GarmetraAmalID, GarmetraAmalState, DeletedDocumentLable)
        RefreshDocumentLifecycleMark(Nothing, EventArgs.Empty)
        EnsureItemPickerEditors()
        SilaAccountQuickActions.Attach(TreeName, TreeID,
            Function()
                ' The context is built inside a lambda, so tree and order values are read when a
                ' quick action runs, not at load time.
                Return New SilaAccountQuickActionContext With {
            .TreeID = CLng(OBJ.ToDec(TreeID.Text)), .TreeName = TreeName.Text.Trim(), .WorkOrderID = CLng(OBJ.ToDec(GarmetraAmalID.Text)),
            .WorkOrderDocumentType = 7777, .Owner = Me}
            End Function,
            Nothing)
        ' Licence check runs after the helpers are attached; on failure the form closes and the
        ' rest of the load is skipped.
        If Not GlobalVariables.FormAccess(Tag, False) = True Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
            Exit Sub
        End If

        ' Row auto-height works together with per-column wrapping and a memo editor so long cell
        ' text grows the row; each column gets its own RepositoryItemMemoEdit.
        Me.GridView1.OptionsView.RowAutoHeight = True
        For Each col As GridColumn In GridView1.Columns
            Dim column As GridColumn = GridView1.Columns.ColumnByName(col.Name)
            ' Enable word wrapping for each column
            column.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            ' Create a new repository item for wrapping text in the column
            Dim repositoryItemMemoEdit As New RepositoryItemMemoEdit()
            ' Set the column's edit to the repository item
            column.ColumnEdit = repositoryItemMemoEdit
        Next
        ' The document date column is shown with the application-wide SysDateFormat.
        Dim dateColumn As GridColumn = GridView1.Columns.ColumnByName(colDocumentDate.Name)
        dateColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        dateColumn.DisplayFormat.FormatString = SysDateFormat

        ' A user with a non-zero TreeCostID gets that cost centre pre-selected, with its name
        ' looked up from TblTreeCost.
        If Not IsNothing(UserDr) Then
            If UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID")
                TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & UserDr("TreeCostID"), "TreeCostName")
            End If
        End If

        ' The cost-centre field is locked without access to the cost-centre form or when
        ' ChangeTreeCost is 0; BtnSave_Click applies the same condition.
        If Not GlobalVariables.FormAccess("مراكز التكلفة", False) = True OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If

        SilaDimensionUi.ApplyProjectField(ProjectName, LabelProject, ReminderNote, LabelReminderNote, 172, ProjectID, ProjectItemID)

        SilaDimensionUi.ApplyBranchField(BranchID, BranchName, LabelBranch, AmarAmalNote)

        ' The reset must come before loading or pre-filling, otherwise it would clear the values
        ' set below.
        BtnNew_Click(Nothing, Nothing)

        ' ID
        If OBJ.ToDec(SelectedGarmetraAmal) <> 0 Then
            ' Loads the selected order by setting the ID and invoking the key handler with Nothing
            ' arguments, so that handler must tolerate missing sender and event args.
            GarmetraAmalID.Text = SelectedGarmetraAmal
            GarmetraAmalID_KeyDown(Nothing, Nothing)
        Else
            'معلومات أمر العمل المحول من فاتورة المشتريات
            If TempGarmetraAmalWasf.Trim <> "" Then
                ' A handed-over description also switches the order type to index 1.
                AmarAmalWasf.Text = TempGarmetraAmalWasf.Trim
                GarmetraAmalType.SelectedIndex = 1
            End If

            If TempGarmetraAmalName.Trim <> "" Then
                GarmetraAmalName.Text = TempGarmetraAmalName.Trim
            End If
            If TempTreeID <> 0 Then
                TreeID.Text = TempTreeID
            End If
            If TempTreeName.Trim <> "" Then
                TreeName.Text = TempTreeName.Trim
            End If

            ' معلومات أمر العمل المحول من فاتورة المبيعات
            If OBJ.ToDec(TempFatoraID) <> 0 Then
                ' Carries the originating invoice ID and type into the new order.
                FatoraID.Text = TempFatoraID
                FatoraType.Text = TempFatoraType
            End If
        End If

        ' With BarGarmetraAmal at 0 the loaded record stays visible, but cost, close, invoice search
        ' and navigation are disabled.
        If Not IsNothing(UserDr) AndAlso UserDr("BarGarmetraAmal") = 0 Then
            GroupControl3.Enabled = False
            GroupControl4.Enabled = False
            BtnGarmetraAmalTahmelCost.Enabled = False
            BtnAmalCostTahmel.Enabled = False
            BtnGarmetraAmalClose.Enabled = False
            BtnSearchFatora.Enabled = False
            BtnNext.Enabled = False
            BtnPrev.Enabled = False
        End If

    End Sub

    Private Sub FrmGarmetraAmal_FormClosing(sender As Object, e As Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Returns True only while the form is alive and still shows orderID. The current User must
    ''' equal actor, and the connection string and workspace scope identity must match exactly
    ''' (ordinal). A record switch, user change or reconnection between capture and write therefore
    ''' fails the check.
    ''' </summary>
    Private Function IsWorkOrderEditFrameCurrent(ByVal orderID As Long, ByVal source As String, ByVal actor As Long,
        ByVal scopeIdentity As String) As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso
            orderID = CLng(OBJ.ToDec(GarmetraAmalID.Text)) AndAlso actor = CLng(OBJ.ToDec(User)) AndAlso
            String.Equals(source, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso
            String.Equals(scopeIdentity, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Out values are reset first (owner -1, state 0), so a False return never leaves the caller
    ''' with values from an earlier call.
    ''' </summary>
    Private Function TryAuthorizeSavedWorkOrderEdit(ByVal orderID As Long, ByVal source As String, ByVal actor As Long,
        ByVal scopeIdentity As String, ByRef savedOwner As Long, ByRef savedState As Decimal) As Boolean
        savedOwner = -1I
        savedState = 0D
        If Not IsWorkOrderEditFrameCurrent(orderID, source, actor, scopeIdentity) Then Return False
        Using records As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(SilaWorkOrderEditRecordContext.BuildReadQuery(orderID), 30, source, Nothing)
            ' The frame is rechecked after the read. Exactly one row is required; zero or several
            ' rows reject the edit.
            If Not IsWorkOrderEditFrameCurrent(orderID, source, actor, scopeIdentity) OrElse records.Rows.Count <> 1 Then Return False
            Dim recordContext As VelratoPermissionContext = Nothing
            ' The permission key comes from the stored state, not the form's. If
            ' WorkOrderEditActionFor returned "EditDraft", the evaluated key would be
            ' "workorders.order.editdraft".
            If Not SilaWorkOrderEditRecordContext.TryCreate(records.Rows(0), orderID, recordContext) OrElse
                Not SilaPermissionEvaluator.Evaluate(
                    "workorders.order." & VelratoDocumentStateAction.WorkOrderEditActionFor(
                        CDec(OBJ.ToDec(records.Rows(0)("GarmetraAmalState")))).ToLowerInvariant(), recordContext, False).ExecuteAllowed Then
                Return False
            End If
            ' Owner and state are handed back only after every check has passed.
            savedOwner = recordContext.OwnerUserNo
            savedState = CDec(OBJ.ToDec(records.Rows(0)("GarmetraAmalState")))
            Return True
        End Using
    End Function

    ''' <summary>
    ''' A zero GarmetraAmalID inserts a new order; any other value edits the stored one.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As System.EventArgs) Handles BtnSave.Click
        Dim savedOwner As Long
        Dim savedState As Decimal
        ' cond marks a blank name that may be generated: type index 0 with non-zero ItemID and
        ' Kmia. Any other blank name stops the save. When cond is True, the name is built after
        ' the insert.
        Dim cond As Boolean = False
        If GarmetraAmalName.Text.Trim = "" Then
            If GarmetraAmalType.SelectedIndex = 0 And OBJ.ToDec(ItemID.Text) <> 0 And OBJ.ToDec(Kmia.Text) <> 0 Then
                cond = True
            Else
                ' Used to display warning message when control is empty/valid
                XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        ' A negative index means no type is chosen; the popup is opened so the user can pick one.
        If GarmetraAmalType.SelectedIndex < 0 Then
            ' Used to display warning message when control is empty/valid
            XtraMessageBox.Show("الرجـاء التأكد من إدخال نوع أمر العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GarmetraAmalType.Select()
            GarmetraAmalType.ShowPopup()
            Exit Sub
        End If

        ' When the EnterTreeCost setting is 1 and no cost centre is set, users who cannot change
        ' it are blocked. Others are asked; Yes aborts so they can choose one, and No saves
        ' without it.
        If ProgDr("EnterTreeCost") = 1 And OBJ.ToDec(TreeCostID.Text) = 0 Then
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) = True OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                ' Used to display warning message when control is empty/valid
                XtraMessageBox.Show("الرجـاء إختـيار مراكز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If XtraMessageBox.Show("هل تريد إختـيار مركز التكلفة أولا ؟", "رسـالة",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If
        End If

        ' Blank or non-numeric journal IDs are normalised to 0 before saving.
        If OBJ.ToDec(QaidID_GarmetraAmalCost.Text) = 0 Then
            QaidID_GarmetraAmalCost.Text = 0
        End If

        If OBJ.ToDec(QaidID_GarmetraAmalClose.Text) = 0 Then
            QaidID_GarmetraAmalClose.Text = 0
        End If

        ' Loading value = (EntajCostQema / WahadatAsasAltahmel) × entered value, formatted "n3";
        ' the zero-divisor check comes first. Example: 1000 / 200 = 5 per unit, times 3 gives
        ' 15.000.
        If OBJ.ToDec(GarmetraAmalTahmelValue.Text) <> 0 Then
            If OBJ.ToDec(ProgDr("WahadatAsasAltahmel")) = 0 Then
                XtraMessageBox.Show("الرجـاء التأكد من إعداد وحدات أساس التحميل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim WahadaTahmel As Object = OBJ.ToDec(ProgDr("EntajCostQema")) / OBJ.ToDec(ProgDr("WahadatAsasAltahmel"))
            AltahmelQema.Text = OBJ.ToDec(WahadaTahmel * OBJ.ToDec(GarmetraAmalTahmelValue.Text), "n3")
        Else
            AltahmelQema.Text = ""
        End If

        ' Normalises invoice ID and type to numeric text.
        FatoraID.Text = OBJ.ToDec(FatoraID.Text)
        FatoraType.Text = OBJ.ToDec(FatoraType.Text)

        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
            Del.Text = 0
            ' The save operation is opened before the attempt and reported only on success.
            Dim saveOperation = SaveStatus.BeginOperation()
            Dim result As VelratoIdentityInsertResult
            Try
                result = OBJ.SaveNewWorkOrderAtomic(Me, CLng(OBJ.ToDec(User)), cond,
                    ItemName.Text.Trim(), UnitName.Text.Trim(), CDec(OBJ.ToDec(FatoraKmia.Text)), Nothing)
            Catch ex As Exception
                ' On an exception the ID is cleared so the form does not look saved.
                GarmetraAmalID.Text = ""
                FrmVelratoErrorDetails.ShowFailureWithSeverity("لم يتم حفظ السجل.", ex, "FrmGarmetraAmal.BtnSave_Click",
                    Me, "لم يتم حفظ السجل" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
                Exit Sub
            End Try
            ' A non-positive identity and a non-empty error message each count as failure.
            If result.Identity <= 0 OrElse Not String.IsNullOrWhiteSpace(result.ErrorMessage) Then
                GarmetraAmalID.Text = ""
                FrmVelratoErrorDetails.ShowResultFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                    "لم يتم حفظ السجل" & vbCrLf & result.ErrorMessage, "FrmGarmetraAmal.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Invariant formatting keeps the new ID parseable by later ToDec calls.
            GarmetraAmalID.Text = result.Identity.ToString(CultureInfo.InvariantCulture)
            If cond Then
                ' Generated name example: ID 42, item "Chair", FatoraKmia 2.5 and unit "pc" give
                ' "أمر العمل: 42-Chair  الكمية: 2.5 pc".
                GarmetraAmalName.Text = "أمر العمل: " & GarmetraAmalID.Text & "-" & ItemName.Text.Trim & "  الكمية: " & CDec(OBJ.ToDec(FatoraKmia.Text)).ToString("0.###", CultureInfo.CurrentCulture) & " " & UnitName.Text.Trim
            End If

            SaveStatus.ReportSaved(saveOperation, "تم الحفظ")
            SetUserHistory(0, 0, "إضافة أمر عمل", "إضافة أمر العمل [ " & GarmetraAmalID.Text & " - " & GarmetraAmalName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            ' Clears the form for the next order after history is written.
            BtnNew_Click(Nothing, Nothing)
        Else
            ' These four values are captured before any dialog and are compared again by
            ' IsWorkOrderEditFrameCurrent.
            Dim rowID As Long = OBJ.ToDec(GarmetraAmalID.Text)
            Dim source As String = OBJ.SQLconn.ConnectionString
            Dim authorizedUser As Long = OBJ.ToDec(User)
            Dim scopeIdentity As String = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
            ' Coarse gate: at least one edit action is required. The state-specific permission is
            ' checked later against the stored row.
            If Not SilaPermissionEvaluator.CanExecuteResource("workorders.order", "EditDraft", False) AndAlso
                Not SilaPermissionEvaluator.CanExecuteResource("workorders.order", "EditApproved", False) Then
                XtraMessageBox.Show("ليست لديك صلاحية تعديل أمر العمل.", "الصلاحيات",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Del.Text = 0

            ' A blank document number defaults to the order ID.
            If DocumentNo.Text.Trim = "" Then DocumentNo.Text = GarmetraAmalID.Text.Trim()

            ' When e is Nothing (a programmatic call) no confirmation is shown; otherwise only an
            ' explicit No cancels.
            If IsNothing(e) OrElse XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة",
                                            MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.No Then
                Try
                    ' Read or authorisation exceptions are shown as a warning and abort the save.
                    If Not TryAuthorizeSavedWorkOrderEdit(rowID, source, authorizedUser, scopeIdentity,
                        savedOwner, savedState) Then
                        XtraMessageBox.Show("تعذر تعديل هذا السجل ضمن صلاحياتك ونطاق أوامر العمل الحالي.",
                            "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                Catch ex As Exception
                    XtraMessageBox.Show(ex.GetBaseException().Message, "تعذر التحقق من أمر العمل",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try

                Dim visibleOwner As Long
                ' The owner shown in SaveUser must parse and equal the stored owner. For example,
                ' a form showing 5 while the row says 8 aborts.
                If Not Long.TryParse(SaveUser.Text, NumberStyles.Integer, CultureInfo.CurrentCulture,
                        visibleOwner) OrElse visibleOwner <> savedOwner Then
                    XtraMessageBox.Show("تغيرت هوية منشئ أمر العمل. أعد تحميل السجل دون فقد مسودتك قبل التعديل.",
                        "تغير السجل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' Final guard before writing; if it fails, nothing is written and no message
                ' appears.
                If IsWorkOrderEditFrameCurrent(rowID, source, authorizedUser, scopeIdentity) Then
                    ' The query pins ID, document type 7777 and the verified owner, so the row
                    ' update targets only the record just authorised.
                    Dim updateQuery As String = "SELECT TOP(1) * FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=" &
                        rowID.ToString(CultureInfo.InvariantCulture) & " AND DocumentType=7777 AND SaveUser=" &
                        savedOwner.ToString(CultureInfo.InvariantCulture)
                    Dim saveOperation = SaveStatus.BeginOperation()
                    ERR = OBJ.UpdateRowByQuery(updateQuery, Me)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                            "لم يتم تعديل السجل" & vbCrLf & ERR, "FrmGarmetraAmal.BtnSave_Click", Me, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                    ' A second statement under the same filters stamps the editor, date
                    ' (yyyy-MM-dd) and time (HH:mm:ss) and clears all deletion fields.
                    Dim strSQL As String = "UPDATE TblGarmetraAmal SET Del=0, EditUser=" & authorizedUser &
                        ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") &
                    "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE GarmetraAmalID=" & rowID &
                        " AND DocumentType=7777 AND SaveUser=" & savedOwner
                    ERR = OBJ.SqlCommand(strSQL, False)
                    ' The row update has already run at this point, so the message asks for a
                    ' re-read rather than a blind retry.
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                            "لم يتم حفظ السجل" & vbCrLf & ERR, "FrmGarmetraAmal.BtnSave_Click", Me, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    SaveStatus.ReportSaved(saveOperation, "تم الحفظ")
                    ' Refreshes the grid with an empty filter so the edited values appear.
                    FillGrid("")
                    SetUserHistory(0, 0, "تعديل أمر عمل", "تعديل بيانات أمر العمل [ " & OBJ.ToDec(GarmetraAmalID.Text) & " - " & GarmetraAmalName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                End If
            End If
        End If
    End Sub

End Class
