' Handles two manufacturing-batch actions on the invoice form: switching how shared expenses are
' allocated across batch outputs, and creating the pending invoice header a manufacturing draft
' needs before anything else can be saved. Both capture the connection string, invoice ID and
' document type before awaiting background work. The allocation handler also captures the read
' version and checks ManufacturingBatchContextCurrent before writing results back, so stale
' results are dropped. Each sets a busy flag and clears it in Finally before calling
' ApplyManufacturingBatchUiState. The allocation handler exits unless FatoraID is positive, so the
' header must exist first.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraLayout
Imports DevExpress.XtraWizard
Partial Class FrmFatora
    Inherits XtraForm

    Private Async Sub ManufacturingAllocationModeChanged(sender As Object, e As EventArgs)
        ' A positive FatoraID is required because the draft is saved against an existing invoice
        ' row.
        If Not ManufacturingBatchCanEdit() OrElse
           Not ManufacturingBatchQuantityReady() OrElse OBJ.ToDec(FatoraID.Text, Nothing) <= 0 Then
            Return
        End If

        ' The connection string serves as part of the context key that
        ' ManufacturingBatchContextCurrent compares after each await.
        Dim flowLabel As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim invoiceID As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim documentType As Long = CLng(DocumentType_Sheet)
        ' The read version captured here lets a result that finishes after a newer batch read be
        ' discarded instead of overwriting newer state.
        Dim requestedObserverVersion As Integer = _manufacturingBatchReadVersion
        Dim documentOutputs = GetManufacturingBatchOutputs()
        Dim submittedMode As SilaInvoiceExpenseAllocationMode = ManufacturingBatchAllocationMode
        Dim submittedAnchorMovementID As Long? = ManufacturingBatchAnchorMovementID
        Dim submittedSnapshot = ManufacturingBatchSnapshot
        Dim submittedUseRelativeValue As Boolean = _manufacturingProductsUi.RelativeValue

        ' The flag is raised before refreshing UI state so the controls reflect an edit in
        ' progress across the awaits; Finally lowers it and refreshes again.
        _manufacturingBatchUiMutating = True
        ApplyManufacturingBatchUiState(False)
        Dim transitionInput As New InvoiceInputBlock(Me)
        Try
            For Each item As SilaManufacturingBatchOutput In documentOutputs
                ' An estimated price is fetched only when switching an output into relative-value
                ' allocation and it has no price yet; outputs already relative or already priced
                ' skip the database call.
                If submittedUseRelativeValue AndAlso Not item.UseRelativeValueAllocation AndAlso
                   Not item.EstimatedUnitPrice.HasValue Then
                    ' ItemID and UnitID are copied to locals so the background lambda reads fixed
                    ' values rather than the item object.
                    Dim itemID = item.ItemID
                    Dim unitID = item.UnitID
                    item.EstimatedUnitPrice = Await Task.Run(Function() SilaManufacturingBatchService.ReadEstimatedUnitPrice(
                        flowLabel,
                        itemID,
                        unitID))
                End If

                item.UseRelativeValueAllocation = submittedUseRelativeValue
                ' The two modes use different inputs: relative allocation drops any manual
                ' overhead, while the other mode resets the shared material cost to zero.
                If submittedUseRelativeValue Then
                    item.ManualOverheadAmount = New Decimal?
                Else
                    item.SharedMaterialCost = 0D
                End If
            Next

            Dim draft As VelratoManufacturingBatchDocument
            ' DocumentWait of 0 takes the approved-edit path; the save lambda uses the snapshot
            ' that path supplies, or the submitted snapshot when it supplies Nothing.
            If OBJ.ToDec(DocumentWait.Text, Nothing) = 0D Then
                draft = Await ExecuteApprovedManufacturingEditAsync(
                    requestedObserverVersion,
                    flowLabel,
                    invoiceID,
                    documentType,
                    Function(snapshot) SilaManufacturingBatchService.SaveDraft(
                        flowLabel, invoiceID, documentType, documentOutputs,
                        submittedMode, submittedAnchorMovementID, If(snapshot, submittedSnapshot)),
                    documentOutputs,
                    False)
                ' Nothing means the approved edit did not go ahead, so the allocation controls are
                ' set back to the mode stored on the current batch document.
                If draft Is Nothing Then
                    _manufacturingProductsUi.SetAllocation(
                        _manufacturingBatchDocument.AllocationMode,
                        _manufacturingBatchDocument.UseRelativeValueAllocation)
                ElseIf ManufacturingBatchContextCurrent(
                    requestedObserverVersion, flowLabel, invoiceID, documentType) Then
                    ApplyManufacturingBatchDocument(
                        draft, flowLabel, invoiceID, documentType, Nothing, Nothing)
                End If
            Else
                ' A pending document (DocumentWait not 0) is saved directly, and the form is
                ' marked dirty only if the context is still current.
                draft = Await Task.Run(Function() _
                    SilaManufacturingBatchService.SaveDraft(
                        flowLabel,
                        invoiceID,
                        documentType,
                        documentOutputs,
                        submittedMode,
                        submittedAnchorMovementID,
                        submittedSnapshot))
                If ManufacturingBatchContextCurrent(
                    requestedObserverVersion, flowLabel, invoiceID, documentType) Then
                    ApplyManufacturingBatchDocument(
                        draft, flowLabel, invoiceID, documentType, Nothing, Nothing)
                    is_Dirty = True
                End If
            End If
        Catch ex As Exception
            ' When the context has moved on, the error is not shown and the UI is not reverted, so
            ' a late failure cannot disturb a different invoice.
            If ManufacturingBatchContextCurrent(
                requestedObserverVersion, flowLabel, invoiceID, documentType) Then
                _manufacturingProductsUi.SetAllocation(
                    _manufacturingBatchDocument.AllocationMode,
                    _manufacturingBatchDocument.UseRelativeValueAllocation)
                XtraMessageBox.Show(Me, ex.GetBaseException().Message,
                                    "توزيع المصاريف المشتركة", MessageBoxButtons.OK,
                                    MessageBoxIcon.Error)
            End If
        Finally
            transitionInput.Dispose()
            _manufacturingBatchUiMutating = False
            ApplyManufacturingBatchUiState(False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a usable invoice header exists and the batch snapshot is ready.
    ''' </summary>
    Friend Async Function EnsureManufacturingBatchDraftHeaderAsync() As Task(Of Boolean)
        If Not IsManufacturingBatchUiActive OrElse _manufacturingBatchHeaderCreating Then
            Return False
        End If

        ' For an existing invoice, editing is allowed if it is still pending (DocumentWait 1) or
        ' approved-edit rules permit it.
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0D Then
            Return OBJ.ToDec(DocumentWait.Text, Nothing) = 1D OrElse ManufacturingApprovedEditEligible()
        End If

        If Not SilaPermissionEvaluator.CanExecuteDocument(
            14L, "Create", True) OrElse Not PrepareShiftForSave() Then
            Return False
        End If

        Dim flowLabel As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim documentType As Long = CLng(DocumentType_Sheet)
        Dim customDocumentNumber As String = Nothing
        Dim headerCommitted As Boolean = False
        ' This flag makes a second call return False at the top while the first is still awaiting.
        _manufacturingBatchHeaderCreating = True
        Dim orderPathHeaderOpen As Boolean = False
        Try
            ' Header defaults are written inside a programmatic-update scope; DocumentWait 1 marks
            ' the new invoice as pending.
            Using missingFieldScope = BeginProgrammaticUpdate(False)
                Del.Text = "0"
                DocumentWait.Text = "1"
                FatoraBusy.Text = "1"
                Me.DocumentType.Text = documentType.ToString(CultureInfo.InvariantCulture)
                TalabyaID.Text = TelvaBexModule.OBJ.ToDec(TalabyaID.Text, Nothing)
                TreeID_Khazena.Text = TelvaBexModule.OBJ.ToDec(TreeID_Khazena.Text, Nothing)
                TreeID_Card.Text = TelvaBexModule.OBJ.ToDec(TreeID_Card.Text, Nothing)
                ' Payment editors whose value reads as zero are normalised to "0".
                For Each moneyEditor As Control In New Control() {
                    CurrFatoraAlmadfo, CurrFatoraAlmadfoCard, CurrFatoraAlbaqy,
                    FatoraAlmadfo, FatoraAlmadfoCard, FatoraAlbaqy}
                    If TelvaBexModule.OBJ.ToDec(moneyEditor.Text, Nothing) = 0D Then
                        moneyEditor.Text = "0"
                    End If
                Next
                SaveUser.Text = User
                SaveDate.Text = Format(Now, SysDateFormat)
                SaveTime.Text = Format(Now, "HH:mm:ss")
                ' A non-positive exchange rate defaults to 1.0000, and a non-positive currency
                ' falls back to SysCurrID.
                If TelvaBexModule.OBJ.ToDec(CurrSarf.Text, Nothing) <= 0 Then
                    CurrSarf.Text = "1.0000"
                End If
                If TelvaBexModule.OBJ.ToDec(CurrID.Text, Nothing) <= 0 Then
                    CurrID.Text = CLng(TelvaBexModule.OBJ.ToDec(
                        SysCurrID, Nothing)).ToString(CultureInfo.InvariantCulture)
                End If
                If DocumentDate.EditValue Is Nothing Then DocumentDate.EditValue = Date.Today
            End Using

            ' A document number is allocated only when the user left it blank.
            If DocumentNo.Text.Trim() = "" Then
                customDocumentNumber = Await Task(Of String).Run(Function() VelratoDocumentNumbering.TryAllocate(
                    flowLabel, documentType))
            End If
            ' Cultures and table names are captured on the UI thread and passed into the
            ' background insert.
            Dim saveCulture = CultureInfo.CurrentCulture, saveUiCulture = CultureInfo.CurrentUICulture, numberTable As String = TblFatoraNo, headerUser = CLng(TelvaBexModule.OBJ.ToDec(User, Nothing))
            Dim invoiceHeader = Await Task.Run(Function() OBJ.InsertNewWithIdentityResult(saveCulture, saveUiCulture, flowLabel, "", numberTable, "FatoraID", headerUser, 0L, documentType, numberTable, "FatoraID"))
            If Not String.IsNullOrWhiteSpace(invoiceHeader.ErrorMessage) Then
                Throw New InvalidOperationException(invoiceHeader.ErrorMessage)
            End If
            ' If the connection or document type changed during the insert, the method returns
            ' False without writing the new ID into the form.
            If Not String.Equals(flowLabel, TelvaBexModule.OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
               documentType <> CLng(DocumentType_Sheet) Then
                Return False
            End If

            ' Opening the order-path write is paired with CompleteOrderPathHeaderWrite in Finally,
            ' which receives whether the header was committed.
            BeginOrderPathHeaderWrite()
            orderPathHeaderOpen = True
            Using headerScope = BeginProgrammaticUpdate(False)
                FatoraID.Text = invoiceHeader.Identity.ToString(CultureInfo.InvariantCulture)
                If customDocumentNumber IsNot Nothing Then
                    DocumentNo.Text = customDocumentNumber
                End If
                ' Numbering falls back in order: the allocated custom number, then the next serial
                ' after the previous number (skipped in POS mode), then FatoraID itself; for
                ' example FatoraID 57 with neither gives DocumentNo "57".
                If DocumentNo.Text.Trim = "" AndAlso Sheet_Fatora_POS <> 1 Then
                    DocumentNo.Text = GetNextSerial(VelratoDocumentNumbering.LastSkippingMarked(documentType, invoiceHeader.PreviousDocumentNo))
                End If
                If DocumentNo.Text.Trim = "" Then DocumentNo.Text = FatoraID.Text.Trim
            End Using
            ' Restaurant mode also needs a TalabyaID row, created and written the same way.
            If Sheet_Fatora_Resturant = 1 Then
                Dim talabyaHeader = Await AddItemEntryIdentityRowAsync(
                    True, "TblTalabyaNo", "TalabyaID",
                    TelvaBexModule.OBJ.ToDec(User, Nothing))
                If Not String.IsNullOrWhiteSpace(talabyaHeader.ErrorMessage) Then
                    Throw New InvalidOperationException(talabyaHeader.ErrorMessage)
                End If
                Using headerScope = BeginProgrammaticUpdate(False)
                    TalabyaID.Text = talabyaHeader.Identity.ToString(CultureInfo.InvariantCulture)
                End Using
            End If

            ' A non-empty error string from storing the row is raised as an exception so the Catch
            ' path reports it.
            Dim storageError As String = Await TelvaBexModule.OBJ.AddNewRowByTableNameAsync(
                "TblFatora", Me)
            If Not String.IsNullOrWhiteSpace(storageError) Then
                Throw New InvalidOperationException(storageError)
            End If
            ' The commit flag is set only after the row is stored, so the Catch block clears
            ' FatoraID only when nothing was persisted.
            headerCommitted = True
            is_Dirty = True
            Await RefreshManufacturingBatchReadAsync(
                flowLabel, CLng(invoiceHeader.Identity), documentType, False)
            RefreshInvoiceExpenseUi()
            ' The header may be committed yet this still returns False if the refreshed batch
            ' snapshot is not ready.
            Return ManufacturingBatchSnapshotReady
        Catch ex As Exception
            If Not headerCommitted Then
                Using headerScope = BeginProgrammaticUpdate(False)
                    FatoraID.Text = ""
                End Using
            End If
            XtraMessageBox.Show(Me, ex.GetBaseException().Message,
                                "تعذر إنشاء مسودة التصنيع", MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            Return False
        Finally
            If orderPathHeaderOpen Then
                CompleteOrderPathHeaderWrite(headerCommitted)
            End If
            _manufacturingBatchHeaderCreating = False
            ApplyManufacturingBatchUiState(False)
        End Try
    End Function

End Class
