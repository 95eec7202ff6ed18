' Manages three areas of the invoice form: the link between an invoice and a medical admission
' number, the in-patient medicine dispensing tab, and the order-path combo, along with locating
' the final invoice a proforma was converted into. Admission links go through a guarded table that
' is read and written with parameterised SQL, and an admission number can be soft-deleted or
' revived there. The order-path controls depend on shared fields: the snapshot, the refresh
' version, and the write-pending and known-missing flags. A save must call
' BeginOrderPathHeaderWrite before it starts and CompleteOrderPathHeaderWrite when it ends, and
' refreshes are posted through BeginInvoke. The proforma lookup reads a conversion pointer from
' the note and resolves it, first through the shared order path and then by the note's id and
' title.
Imports System.IO
Imports System.Drawing.Printing
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Runtime.InteropServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Globalization
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Text
Imports System.Data.SqlClient
Imports DevExpress.Utils


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns the trimmed EnterNo of the active link row, or its EwaID as text when EnterNo is
    ''' blank; for example, EnterNo "  " with EwaID 42 gives "42". Invalid arguments, a missing
    ''' table, no matching row and any exception all give "", so callers cannot tell "no link" from
    ''' "failed".
    ''' </summary>
    Private Shared Function ReadInvoiceAdmissionNo(ByVal connectionString As String, ByVal documentType As Long, ByVal documentId As Long) As String
        If String.IsNullOrWhiteSpace(connectionString) OrElse documentType <= 0 OrElse documentId <= 0 Then Return ""
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The OBJECT_ID guard lets this run on databases without the link table; there it
                ' selects NULL, which maps to "" below.
                Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblInvoiceAdmissionLink', N'U') IS NULL SELECT NULL ELSE SELECT TOP (1) ISNULL(NULLIF(LTRIM(RTRIM(EnterNo)), N''), CONVERT(nvarchar(50), EwaID)) FROM dbo.TblInvoiceAdmissionLink WHERE DocumentType = @doctype AND FatoraID = @fatora AND ISNULL(Del, 0) <> 1", connection)
                    command.Parameters.Add("@doctype", SqlDbType.BigInt).Value = documentType
                    command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = documentId
                    Dim scalar = command.ExecuteScalar()
                    If scalar Is Nothing OrElse scalar Is DBNull.Value Then Return ""
                    Return Convert.ToString(scalar, CultureInfo.InvariantCulture).Trim()
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A non-positive enterNo soft-deletes the active link and stamps the delete user, date and
    ''' time. A positive one updates the existing row or inserts a new one. Returns True once the
    ''' batch has run, False on invalid arguments or any exception.
    ''' </summary>
    Private Shared Function WriteInvoiceAdmissionLink(ByVal connectionString As String, ByVal documentType As Long,
                                                      ByVal documentId As Long, ByVal enterNo As Long,
                                                      ByVal userNo As Long) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) OrElse documentType <= 0 OrElse documentId <= 0 Then Return False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' The UPDATE matches rows whatever their Del value, so a soft-deleted link is
                ' revived (Del=0, delete stamps cleared) rather than duplicated. @@ROWCOUNT must
                ' directly follow that UPDATE so the INSERT happens only when no row existed.
                Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblInvoiceAdmissionLink', N'U') IS NULL RETURN; IF @ewa <= 0 BEGIN UPDATE dbo.TblInvoiceAdmissionLink SET Del = 1, DeleteUser = @user, DeleteDate = CONVERT(date, GETDATE()), DeleteTime = CONVERT(time(7), GETDATE()) WHERE DocumentType = @doctype AND FatoraID = @fatora AND ISNULL(Del, 0) <> 1; RETURN; END; UPDATE dbo.TblInvoiceAdmissionLink SET EwaID = @ewa, EnterNo = CONVERT(nvarchar(50), @ewa), Del = 0, EditUser = @user, EditDate = CONVERT(date, GETDATE()), EditTime = CONVERT(time(7), GETDATE()), DeleteUser = NULL, DeleteDate = NULL, DeleteTime = NULL WHERE DocumentType = @doctype AND FatoraID = @fatora; IF @@ROWCOUNT = 0 INSERT INTO dbo.TblInvoiceAdmissionLink (DocumentType, FatoraID, EwaID, EnterNo, SaveUser, SaveDate, SaveTime, Del) VALUES (@doctype, @fatora, @ewa, CONVERT(nvarchar(50), @ewa), @user, CONVERT(date, GETDATE()), CONVERT(time(7), GETDATE()), 0);", connection)
                    command.Parameters.Add("@doctype", SqlDbType.BigInt).Value = documentType
                    command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = documentId
                    command.Parameters.Add("@ewa", SqlDbType.BigInt).Value = enterNo
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    command.ExecuteNonQuery()
                    ' True is also returned when the table is absent, because the batch simply
                    ' returns.
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Button index 1 passes 0 to ChangeInvoiceAdmission; any other button opens the admissions
    ''' picker instead.
    ''' </summary>
    Private Sub InvoiceAdmissionNo_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles InvoiceAdmissionNo.ButtonClick
        If e.Button.Index = 1 Then
            ChangeInvoiceAdmission(0)
            Return
        End If
        Using picker As New FrmMedicalAdmissions()
            picker.ConnectionString = MedicalClinicalSql.ConnectionString()
            picker.MinimizeBox = False
            ' Cancelling the picker or getting a non-positive number leaves the invoice's
            ' admission untouched.
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return
            If picker.ReturnedEnterNo <= 0 Then Return
            ChangeInvoiceAdmission(picker.ReturnedEnterNo)
        End Using
    End Sub

    Private Sub InvoiceAdmissionNo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles InvoiceAdmissionNo.KeyDown
        ' A Nothing argument lets code call this handler directly to apply the typed number
        ' without a key press.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ChangeInvoiceAdmission(OBJ.ToDec(InvoiceAdmissionNo.Text))
        End If
    End Sub
    ' ───────── ewaa adwiya tab: in-patient medicine dispensing ─────────
    Private Sub ApplyInpatientDispenseTab()
        ' The tab appears only when every condition holds: form type 1, a positive sheet equal to
        ' the pharmacy sheet, the dispense table present, the Hospital scope available and the
        ' admission-access permission. Otherwise it is hidden and the applied marker is reset to
        ' 0, so the next qualifying call sets the tab up again.
        If Not (Me.FormType_Number = 1 AndAlso Me.DocumentType_Sheet > 0 AndAlso
                Me.DocumentType_Sheet = HospitalInpatientSettings.PharmacySheetID() AndAlso
                VelratoInpatientDispenseService.TableExists() AndAlso
                VelratoModuleAccessService.ScopeAvailable("Hospital") AndAlso
                SilaPermissionEvaluator.Evaluate("hospital.admission.access", False).ExecuteAllowed) Then
            XtraTabPageEwaaAdwiya.PageVisible = False
            _ewaaDispenseSheetApplied = 0
            Return
        End If
        ' _ewaaDispenseSheetApplied records the sheet the tab was prepared for. The grid, the
        ' number box and the hint are reset only when that sheet changes, so repeated calls keep a
        ' loaded list.
        If Not _ewaaDispenseSheetApplied = Me.DocumentType_Sheet Then
            _ewaaDispenseSheetApplied = Me.DocumentType_Sheet
            XtraTabPageEwaaAdwiya.PageVisible = True
            GridControlEwaa.DataSource = Nothing
            EwaaEnterNo.Text = ""
            LabelControlEwaaStatus.Text = "اكتب رقم الدخول ثم اضغط Enter لعرض الأدوية."
        End If
    End Sub

    Private Sub EwaaEnterNo_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EwaaEnterNo.ButtonClick
        PickEwaaAdmission()
    End Sub

    Private Sub EwaaEnterNo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EwaaEnterNo.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then LoadEwaaDispenseList()
    End Sub

    Private Sub BtnEwaaShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEwaaShow.Click
        LoadEwaaDispenseList()
    End Sub

    Private Sub PickEwaaAdmission()
        ' Picking is ignored while the tab is hidden.
        If Not XtraTabPageEwaaAdwiya.PageVisible Then Return
        Using picker As New FrmMedicalAdmissions()
            picker.ConnectionString = MedicalClinicalSql.ConnectionString()
            picker.MinimizeBox = False
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return
            If picker.ReturnedEnterNo <= 0 Then Return
            EwaaEnterNo.Text = picker.ReturnedEnterNo.ToString(CultureInfo.InvariantCulture)
        End Using
        ' Reached only after a positive number was chosen, because the earlier Returns skip it;
        ' the picker is already disposed by then.
        LoadEwaaDispenseList()
    End Sub
    Private Sub DocumentDate_FutureGuard(ByVal sender As Object, ByVal e As EventArgs) Handles DocumentDate.Validated
        SilaDocumentDateGuard.WarnIfFarFuture(Me, DocumentDate)
    End Sub

    ''' <summary>
    ''' The result is cached in _orderPathKind, where a negative value means not yet computed. When
    ''' FormType_Number is 0 and a sheet is set, the kind is read from TblSheet.DocumentType; for
    ''' example, sheet 12 with DocumentType 5 gives kind 5, so the method returns True. Only kinds
    ''' 1, 5 and 17 qualify.
    ''' </summary>
    Private Function OrderPathAppliesToThisDocument() As Boolean
        If _orderPathKind < 0 Then
            Dim kind As Integer = OBJ.ToDec(FormType_Number)
            If kind = 0 AndAlso CLng(OBJ.ToDec(DocumentType_Sheet)) > 0 Then
                kind = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & CLng(OBJ.ToDec(DocumentType_Sheet)).ToString(CultureInfo.InvariantCulture), "DocumentType"))
            End If
            _orderPathKind = kind
        End If

        Return _orderPathKind = 1 OrElse _orderPathKind = 5 OrElse _orderPathKind = 17
    End Function

    Private Sub ApplyOrderPathAvailability()
        Dim applies As Boolean = OrderPathAppliesToThisDocument()
        LabelOrderPath.Visible = applies
        OrderPathCombo.Visible = applies
        BtnOrderPathHistory.Visible = applies
    End Sub


    Private Sub FatoraID_OrderPathEditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FatoraID.EditValueChanged
        ' During a pending save, BeginOrderPathHeaderWrite has already reset this state and set
        ' known-missing, so the reset is skipped to keep that flag.
        If Not _orderPathHeaderWritePending Then
            _orderPathHeaderKnownMissing = False
            ' Bumps the refresh version, drops the snapshot and disables both controls until a
            ' refresh supplies new data.
            _orderPathRefreshVersion += 1
            _orderPathSnapshot = Nothing
            OrderPathCombo.Enabled = False
            BtnOrderPathHistory.Enabled = False
        End If
        QueueOrderPathRefresh()
    End Sub

    Private Sub DeletedDocumentLable_OrderPathVisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DeletedDocumentLable.VisibleChanged
        ApplyOrderPathMutationState()
    End Sub

    Private Sub QueueOrderPathRefresh()
        ' _orderPathRefreshQueued lets only one BeginInvoke be posted at a time. BeginInvoke needs
        ' a live window handle, so nothing is queued before the handle exists or after disposal.
        If Not _orderPathRefreshQueued AndAlso Not IsDisposed AndAlso IsHandleCreated Then
            _orderPathRefreshQueued = True
            BeginInvoke(New MethodInvoker(AddressOf RunQueuedOrderPathRefresh))
        End If
    End Sub

    Private Function CreateOrderPathService() As VelratoFatoraOrderPathService
        Return New VelratoFatoraOrderPathService(OBJ.SQLconn.ConnectionString)
    End Function

    ''' <summary>
    ''' Call before saving the header. Setting pending and known-missing makes CanChangeOrderPath
    ''' return False, and bumping the version and clearing the snapshot drop any earlier status.
    ''' _orderPathUpdatingUi marks the combo change as programmatic.
    ''' </summary>
    Private Sub BeginOrderPathHeaderWrite()
        _orderPathHeaderWritePending = True
        _orderPathHeaderKnownMissing = True
        _orderPathRefreshVersion += 1
        _orderPathSnapshot = Nothing
        _orderPathUpdatingUi = True
        Try
            SetOrderPathComboValue(Nothing, "جاري حفظ الفاتورة")
        Finally
            _orderPathUpdatingUi = False
        End Try

        ApplyOrderPathMutationState()
    End Sub

    ''' <summary>
    ''' Must follow BeginOrderPathHeaderWrite. On success the flags clear and a refresh is queued.
    ''' On failure known-missing stays True, which keeps the combo locked, and the combo is emptied
    ''' with a failure tooltip.
    ''' </summary>
    Private Sub CompleteOrderPathHeaderWrite(ByVal savedSuccessfully As Boolean)
        _orderPathHeaderWritePending = False
        _orderPathHeaderKnownMissing = Not savedSuccessfully

        If savedSuccessfully Then
            QueueOrderPathRefresh()
            Return
        End If

        _orderPathSnapshot = Nothing
        _orderPathUpdatingUi = True
        Try
            SetOrderPathComboValue(Nothing, "تعذر حفظ الفاتورة")
        Finally
            _orderPathUpdatingUi = False
        End Try

        ApplyOrderPathMutationState()
    End Sub

    Private Sub SetOrderPathComboValue(ByVal status As SilaFatoraOrderPathStatus?, ByVal toolTip As String)
        ' Status values are one-based while combo indexes are zero-based, so status 3 selects
        ' index 2; Nothing selects -1, meaning no selection.
        OrderPathCombo.SelectedIndex = If(status.HasValue, CInt(status.Value) - 1, -1)
        OrderPathCombo.ToolTip = toolTip

        BtnOrderPathHistory.ToolTip = "عرض الأرشيف"

        ' ApplyOrderPathMutationState runs last and recomputes the enabled state and the combo
        ' tooltip from the current flags.
        ApplyOrderPathMutationState()
    End Sub

    ''' <summary>
    ''' Checks run in this order: store-managed path, save pending or failed or refresh running,
    ''' unsaved invoice (id ≤ 0), deleted invoice, then permission. User 0 skips the permission
    ''' check; other users need Edit rights on this form type.
    ''' </summary>
    Private Function CanChangeOrderPath() As Boolean
        If _storeManagedOrderPath Then Return False
        If _orderPathHeaderWritePending OrElse _orderPathHeaderKnownMissing OrElse _orderPathRefreshInProgress Then Return False
        If CLng(OBJ.ToDec(FatoraID.Text)) <= 0 Then Return False
        If OBJ.ToDec(Del.Text) = 1 OrElse DeletedDocumentLable.Visible Then Return False
        If OBJ.ToDec(TelvaBexModule.User) = 0 Then Return True

        Return SilaPermissionEvaluator.CanExecuteDocument(Me.FormType_Number, "Edit", True)
    End Function

    Private Sub ApplyOrderPathMutationState()
        OrderPathCombo.Enabled = CanChangeOrderPath()
        ' History is available only when a snapshot with at least one history entry exists, so it
        ' stays enabled even on deleted invoices that can no longer be changed.
        BtnOrderPathHistory.Enabled = _orderPathSnapshot IsNot Nothing AndAlso _orderPathSnapshot.History.Count > 0

        ' The tooltip names the first matching reason, tested in roughly the same order as
        ' CanChangeOrderPath; when nothing blocks, it shows the caption of the current status.
        If _storeManagedOrderPath Then
            OrderPathCombo.ToolTip = "إدارة الحالة والإلغاء من قائمة طلبات المتجر"
        ElseIf _orderPathHeaderWritePending Then
            OrderPathCombo.ToolTip = "جاري حفظ الفاتورة"
        ElseIf _orderPathHeaderKnownMissing Then
            OrderPathCombo.ToolTip = "تعذر حفظ الفاتورة"
        ElseIf CLng(OBJ.ToDec(FatoraID.Text)) <= 0 Then
            OrderPathCombo.ToolTip = "احفظ الفاتورة أولاً"
        ElseIf OBJ.ToDec(Del.Text) = 1 OrElse DeletedDocumentLable.Visible Then
            OrderPathCombo.ToolTip = "الفاتورة محذوفة، الأرشيف متاح للعرض فقط"
        ElseIf Not CanChangeOrderPath() Then
            OrderPathCombo.ToolTip = "ليس لديك صلاحية تعديل الفاتورة"
        ElseIf _orderPathSnapshot Is Nothing OrElse Not _orderPathSnapshot.CurrentStatus.HasValue Then
            OrderPathCombo.ToolTip = "لم يتم تحديد مسار الطلب"
        Else
            OrderPathCombo.ToolTip = "الحالة الحالية: " & VelratoFatoraOrderPathService.GetStatusCaption(_orderPathSnapshot.CurrentStatus.Value)
        End If
    End Sub

    ''' <summary>
    ''' Puts the combo back to the snapshot's status (status value minus one, or -1) under the
    ''' updating flag, then shows the message only if it is not blank.
    ''' </summary>
    Private Sub RestoreOrderPathSelection(ByVal message As String)
        _orderPathUpdatingUi = True
        Try
            If _orderPathSnapshot IsNot Nothing AndAlso _orderPathSnapshot.CurrentStatus.HasValue Then
                OrderPathCombo.SelectedIndex = CInt(_orderPathSnapshot.CurrentStatus.Value) - 1
            Else
                OrderPathCombo.SelectedIndex = -1
            End If
        Finally
            _orderPathUpdatingUi = False
        End Try

        If Not String.IsNullOrWhiteSpace(message) Then
            DevExpress.XtraEditors.XtraMessageBox.Show(message, "مسار الطلب", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub LinkOrderPathToConvertedFinalSales(ByVal targetDocumentType As Long, ByVal targetFatoraId As Long)
        ' Proforma types 5 and 17, an unsaved invoice and non-positive target ids are ignored.
        If FormType_Number = 5 OrElse FormType_Number = 17 OrElse CLng(OBJ.ToDec(FatoraID.Text)) <= 0 OrElse targetDocumentType <= 0 OrElse targetFatoraId <= 0 Then
            Return
        End If

        Try
            Dim summary = CreateOrderPathService().LinkConvertedInvoice(Me.DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), targetDocumentType, targetFatoraId)
            ' TargetAlreadyLinked means the target keeps its existing order path; the user only
            ' gets a warning.
            If summary.Outcome = SilaFatoraOrderPathLinkOutcome.TargetAlreadyLinked Then
                DevExpress.XtraEditors.XtraMessageBox.Show("الفاتورة النهائية مرتبطة مسبقاً بمسار طلب مختلف؛ لم يتم استبداله", "مسار الطلب", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' A failure is shown as a warning because the converted invoice has already been
            ' created at this point.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تم إنشاء الفاتورة، لكن تعذر ربط مسار الطلب بها.", ex, "FrmFatora.LinkOrderPathToConvertedFinalSales", Me, "تم إنشاء الفاتورة، لكن تعذر ربط مسار الطلب بها." & Environment.NewLine & ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ' ======== Proforma detection and the converted-pointer ========
    Private Function IsProformaBook() As Boolean
        ' Form types 5, 13, 17 and 18 count as proforma books.
        Return FormType_Number = 5 OrElse FormType_Number = 13 OrElse FormType_Number = 17 OrElse FormType_Number = 18
    End Function

    Private Sub HideProformaConversionUi()
        ' The Nothing checks allow this to run before the buttons exist.
        _convertedWatchReturn = False
        If BtnConvertedLink IsNot Nothing Then BtnConvertedLink.Visible = False
        If BtnUndoConversion IsNot Nothing Then BtnUndoConversion.Visible = False
    End Sub

    Private Shared Function Num(ByVal value As Long) As String
        ' Ids are formatted with the invariant culture because they are concatenated into SQL
        ' text.
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

    ' The one proforma record of this document, or nothing.
    Private Function ReadProformaRow() As ProformaRow
        Dim id As Long = OBJ.ToDec(FatoraID.Text)
        If id <= 0 Then Return Nothing
        ' Anything other than exactly one matching row gives Nothing.
        Dim dt = OBJ.GetDataTable("SELECT Del, DocumentWait, FatoraNote, OrderPathID FROM TblFatora WHERE FatoraID=" & Num(id) & " AND DocumentType=" & Num(Me.DocumentType_Sheet))
        If IsNothing(dt) OrElse dt.Rows.Count <> 1 Then Return Nothing
        Dim row = dt.Rows(0)
        Return New ProformaRow With {
          .Del = OBJ.ToDec(row("Del")),
          .Wait = OBJ.ToDec(row("DocumentWait")),
          .Note = Convert.ToString(row("FatoraNote")),
          .OrderPathID = OBJ.ToDec(row("OrderPathID"))}
    End Function

    Private Sub ClearConvertedTarget()
        _convertedTargetSheet = 0
        _convertedTargetFatora = 0
        _convertedTargetBook = 0
        _convertedTargetSheetName = String.Empty
        _convertedTargetNumber = String.Empty
        _convertedTargetDeleted = False
        _convertedNoteId = 0
        _convertedNoteTitle = String.Empty
    End Sub

    ' Loads the resolved row into the converted-target fields.
    Private Sub TakeConvertedTarget(ByVal row As DataRow)
        _convertedTargetSheet = OBJ.ToDec(row("SheetID"))
        _convertedTargetFatora = OBJ.ToDec(row("FatoraID"))
        _convertedTargetBook = OBJ.ToDec(row("Book"))
        _convertedTargetSheetName = Convert.ToString(row("SheetName"))
        Dim numberText As String = Convert.ToString(row("DocumentNo")).Trim()
        ' Uses DocumentNo when it is non-blank and non-zero, otherwise the FatoraID; for example,
        ' DocumentNo "0" with FatoraID 57 gives "57".
        _convertedTargetNumber = If(numberText.Length <> 0 AndAlso OBJ.ToDec(numberText) <> 0, numberText, Num(_convertedTargetFatora))
        _convertedTargetDeleted = OBJ.ToDec(row("Del")) = 1
    End Sub

    Private Function ResolveConvertedTarget(ByVal row As ProformaRow, ByVal pattern As System.Text.RegularExpressions.Regex) As ProformaTarget
        ' Every call starts from cleared target fields, so outcomes other than Found leave them
        ' empty.
        ClearConvertedTarget()
        If row Is Nothing Then Return ProformaTarget.NoPointer
        Dim currentId As Long = OBJ.ToDec(FatoraID.Text)
        Dim ownBook As Long = Me.DocumentType_Sheet
        Dim match As System.Text.RegularExpressions.Match = LastMatch(pattern, row.Note)
        If match.Success Then
            ' NumberStyles.None accepts plain digits only. A failed parse leaves _convertedNoteId
            ' at 0, which turns off the id filter and the fallback.
            Long.TryParse(match.Groups("id").Value, Globalization.NumberStyles.None, CultureInfo.InvariantCulture, _convertedNoteId)
            _convertedNoteTitle = match.Groups("title").Value
        End If

        ' Primary: the sales documents that share the proforma's order path, except the
        ' proforma itself; the note's id is tried first, then the whole group, narrowed
        ' by the note's title when several rows remain.
        If row.OrderPathID > 0 AndAlso (FormType_Number = 5 OrElse FormType_Number = 17) Then
            ' s.DocumentType=1 limits candidates to sheets of book 1, and the NOT clause excludes
            ' the proforma's own row.
            Dim pathBase As String =
                "SELECT f.DocumentType AS SheetID, s.DocumentType AS Book, s.SheetName, f.FatoraID, f.DocumentNo, f.Del " &
                "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType " &
                "WHERE f.OrderPathID=" & Num(row.OrderPathID) & " AND s.DocumentType=1 AND " &
                "NOT (f.DocumentType=" & Num(ownBook) & " AND f.FatoraID=" & Num(currentId) & ")"
            Dim pathDt As DataTable = OBJ.GetDataTable(
                pathBase & If(_convertedNoteId > 0, " AND f.FatoraID=" & Num(_convertedNoteId), String.Empty))
            ' If the note's id matches nothing in the group, the query is retried for the whole
            ' group.
            If _convertedNoteId > 0 AndAlso (IsNothing(pathDt) OrElse pathDt.Rows.Count = 0) Then
                pathDt = OBJ.GetDataTable(pathBase)
            End If
            If Not IsNothing(pathDt) AndAlso pathDt.Rows.Count > 0 Then
                ' Narrowing by title happens only when several rows remain and a title exists.
                ' Exactly one row gives Found; zero or several give Ambiguous. For example, three
                ' rows with one title match gives Found.
                Dim narrowed() As DataRow = If(pathDt.Rows.Count > 1 AndAlso _convertedNoteTitle.Length > 0, NamedRows(pathDt, _convertedNoteTitle), pathDt.Select())
                If narrowed.Length = 1 Then
                    TakeConvertedTarget(narrowed(0))
                    Return ProformaTarget.Found
                End If
                Return ProformaTarget.Ambiguous
            End If
        End If

        ' Fallback: the sales or purchase invoice the note's id names, narrowed by
        ' the note's title.
        If _convertedNoteId <= 0 Then Return ProformaTarget.NoPointer
        Dim titleDt As DataTable = OBJ.GetDataTable(
            "SELECT f.DocumentType AS SheetID, s.DocumentType AS Book, s.SheetName, f.FatoraID, f.DocumentNo, f.Del " &
            "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType " &
            "WHERE f.FatoraID=" & Num(_convertedNoteId) & " AND s.DocumentType IN (1,2)")
        ' A Nothing table counts as NotFound; an empty group above falls through to this fallback.
        If IsNothing(titleDt) Then Return ProformaTarget.NotFound
        Dim resolved() As DataRow = NamedRows(titleDt, _convertedNoteTitle)
        If resolved.Length = 0 Then Return ProformaTarget.NotFound
        If resolved.Length > 1 Then Return ProformaTarget.Ambiguous
        TakeConvertedTarget(resolved(0))
        Return ProformaTarget.Found
    End Function

    ''' <summary>
    ''' Keeps the last match, so a later conversion line in the note wins over an earlier one. With
    ''' no match, or a Nothing text, the result is Match.Empty, whose Success is False.
    ''' </summary>
    Private Shared Function LastMatch(ByVal pattern As System.Text.RegularExpressions.Regex, ByVal text As String) As System.Text.RegularExpressions.Match
        Dim current As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Match.Empty

        For Each match As System.Text.RegularExpressions.Match In pattern.Matches(If(text, String.Empty))
            current = match
        Next

        Return current
    End Function

    ' Strips the conversion and release pointer lines from the note.
    Friend Shared Function StripProformaConversionLines(ByVal note As String) As String
        ' Nothing or an empty note is returned unchanged.
        If String.IsNullOrEmpty(note) Then Return note

        Dim kept As New List(Of String)
        ' CRLF is turned into LF before splitting, so both line-ending styles produce the same
        ' lines. Lines matching either pointer pattern are dropped, and the rest are rejoined with
        ' Environment.NewLine and trimmed; for example, "Paid" followed by a conversion line gives
        ' "Paid".
        For Each noteLine As String In note.Replace(ControlChars.CrLf, ControlChars.Lf).Split(ControlChars.Lf)
            If Not ConvertedNoteRegex.IsMatch(noteLine) AndAlso
               Not ReleasedNoteRegex.IsMatch(noteLine) Then kept.Add(noteLine)
        Next

        Return String.Join(Environment.NewLine, kept).Trim()
    End Function
End Class
