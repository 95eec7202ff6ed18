' Opens the marble-detail editor for one invoice grid line and writes the accepted result back to
' the invoice. EditMarbleAsync reads the document ID, exchange rate and line ID from the form,
' loads the cached catalog and either one group draft for a service line or one draft per selected
' grid line, then shows FrmMarbleEditor modally. A version number taken at the start is compared
' with _shortcutDocumentVersion after the awaits, so a document that changed meanwhile is not
' written to. The guard action from MarbleCompanyGuard is run again after each background step. An
' accepted edit either stores sketch notes alone or reopens the document, saves the drafts and
' refreshes the grid.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraPdfViewer

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Every exception ends in the catch block at the end, including the concurrency exception
    ''' thrown after the dialog. Returns taken before the dialog is accepted leave the invoice
    ''' unchanged.
    ''' </summary>
    Private Async Function EditMarbleAsync(ByVal line As DataRow) As Task
        Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim ownerCompanyScope As String = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        Dim documentRowID As Long = TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)
        Dim documentTypeSheet As Long = DocumentType_Sheet
        ' Snapshot of the document version, later compared with the live field to detect a change
        ' made while an await was pending.
        Dim operationDocumentVersion As Long = _shortcutDocumentVersion
        Dim documentFormType As Object = FormType_Number
        Dim directServiceLineID As Long = TelvaBexModule.OBJ.ToDec(line("IDNumber"), Nothing)
        Dim companyExchangeRate As Decimal = TelvaBexModule.OBJ.ToDec(CurrSarf.Text, Nothing)
        ' The same guard action is handed to the factory service and is also invoked directly
        ' after each awaited step.
        Dim runOnInvoiceGuard As Action = MarbleCompanyGuard(connectionString, userNumber, ownerCompanyScope)
        Dim invoiceFactoryService As SilaMarbleFactoryService = New SilaMarbleFactoryService(connectionString, userNumber, runOnInvoiceGuard)
        Try

            ' Nothing opens for an unsaved document, a line without an ID, or an exchange rate of
            ' zero or less.
            If documentRowID <= 0 OrElse directServiceLineID <= 0 OrElse companyExchangeRate <= 0 Then Return

            ' A False result from waiting on pending posting aborts before any data is loaded.
            If Not Await WaitPendingInvoicePostingAsync("تفاصيل الرخام") Then Return
            runOnInvoiceGuard()
            ' The cache is keyed by connection string and the current catalog version, and the
            ' factory's LoadCatalog is passed as the loader.
            Dim invoiceCatalog As VelratoMarbleCatalog = Await SilaMarbleCatalogCache.LoadAsync(connectionString, SilaMarbleRuntime.CatalogVersion(connectionString), Function() invoiceFactoryService.LoadCatalog())
            Dim directServiceID As Long = TelvaBexModule.OBJ.ToDec(line("ItemID"), Nothing)
            ' Grids without an ExpenseItemType column never count as service mode; the value must
            ' be exactly 1.
            Dim directServiceRelation As Boolean = line.Table.Columns.Contains("ExpenseItemType") AndAlso TelvaBexModule.OBJ.ToDec(line("ExpenseItemType"), Nothing) = 1D
            Dim directServiceMode As Object = directServiceRelation
            ' Example: a line with ExpenseItemType 1 whose ItemID matches a catalog service's
            ' ServiceItemID is a direct service; a marble service child row always is.
            Dim isDirectService As Object = IsMarbleServiceChildRow(line) OrElse (directServiceMode AndAlso invoiceCatalog.Services.Any(Function(item) item.ServiceItemID = directServiceID))
            ' Cut-wage options load in parallel only for non-service lines with a positive item
            ' ID, and the task is awaited after the groups load.
            Dim parentWageTask As Task(Of List(Of VelratoMarbleCutWageOption)) = If(Not isDirectService AndAlso directServiceID > 0, Task.Run(Function() invoiceFactoryService.LoadCutWageOptions(directServiceID)), Nothing)
            Dim directResult As VelratoMarbleGroupDraft = Nothing
            Dim lineCopies As Dictionary(Of Long, VelratoMarbleGroupDraft) = Nothing
            Dim selectedGridLines As List(Of DataRow) = Nothing
            If isDirectService Then
                ' Service lines use a single group found by the line's own ID; other lines load a
                ' dictionary of groups keyed by invoice line ID.
                directResult = Await Task.Run(Function() invoiceFactoryService.LoadGroupForLine(documentRowID, documentTypeSheet, directServiceLineID))
            Else
                selectedGridLines = MarbleEditorGridRows(line, directServiceID, invoiceCatalog)
                Dim invoiceLineIDs As List(Of Long) = selectedGridLines.Select(Function(row) CLng(TelvaBexModule.OBJ.ToDec(row("IDNumber"), Nothing))).ToList()
                lineCopies = Await Task.Run(Function() invoiceFactoryService.LoadGroupsForLines(documentRowID, documentTypeSheet, invoiceLineIDs))
            End If
            Dim parentCutWageOptions As List(Of VelratoMarbleCutWageOption) = Nothing
            If parentWageTask IsNot Nothing Then
                Try
                    ' A failed cut-option load is only traced, so the editor receives Nothing for
                    ' the cut options rather than aborting.
                    parentCutWageOptions = Await parentWageTask
                Catch operationError As Exception
                    Trace.TraceWarning("Velrato marble cut options: {0}", operationError.Message)
                End Try
            End If
            runOnInvoiceGuard()
            ' A document reloaded or closed during loading is abandoned silently.
            If operationDocumentVersion <> _shortcutDocumentVersion OrElse IsDisposed Then Return
            ' True only in service mode when no saved group exists; lineCopies is set only on the
            ' non-service path.
            Dim addNew As Object = lineCopies Is Nothing AndAlso directResult Is Nothing AndAlso CBool(directServiceMode)
            If directResult Is Nothing AndAlso lineCopies Is Nothing Then
                If CBool(directServiceMode) Then
                    ' A service line with no saved group starts from a fresh single-piece draft
                    ' tied to the line.
                    directResult = New VelratoMarbleGroupDraft With {
                        .FatoraID = documentRowID,
                        .SheetID = documentTypeSheet,
                        .PieceCount = 1D,
                        .DirectServiceLineID = directServiceLineID
                    }
                Else
                    directResult = Await BuildNewMarbleDraftAsync(invoiceFactoryService, documentRowID, documentTypeSheet, line, runOnInvoiceGuard, operationDocumentVersion)
                    ' A Nothing draft from the builder ends the whole operation without opening
                    ' the editor.
                    If directResult Is Nothing Then Return
                End If
            End If
            ' Services are copied into a new list with their prices in the document's currency, so
            ' the cached catalog's own Services list is not replaced.
            Dim documentPrice As New MarbleLineClosure(Nothing) With {.ExchangeRate = companyExchangeRate}
            Dim editorCatalog As New VelratoMarbleCatalog With {
                .Version = invoiceCatalog.Version,
                .TechnicianRates = invoiceCatalog.TechnicianRates,
                .Services = invoiceCatalog.Services.Select(Function(item) documentPrice.InDocumentCurrency(item)).ToList()
            }
            Using editor As New FrmMarbleEditor() With {
                .DocumentTypeSheet = documentTypeSheet,
                .DocumentExchangeRate = companyExchangeRate,
                .BaseCurrencyName = Convert.ToString(TelvaBexModule.SysCurrName),
                .IsReturnDocument = documentFormType = 3
            }
                If lineCopies IsNot Nothing Then
                    Dim representativeLines As List(Of VelratoMarbleEditorLine) = New List(Of VelratoMarbleEditorLine)()
                    For Each selectedGridLine In selectedGridLines
                        Dim invoiceLineID As Long = TelvaBexModule.OBJ.ToDec(selectedGridLine("IDNumber"), Nothing)
                        Dim lineDraft As VelratoMarbleGroupDraft = Nothing
                        ' Selected lines with no saved group get a new draft; if any builder call
                        ' returns Nothing the whole edit is abandoned.
                        If Not lineCopies.TryGetValue(invoiceLineID, lineDraft) Then
                            lineDraft = Await BuildNewMarbleDraftAsync(invoiceFactoryService, documentRowID, documentTypeSheet, selectedGridLine, runOnInvoiceGuard, operationDocumentVersion)
                            If lineDraft Is Nothing Then Return
                        End If
                        representativeLines.Add(New VelratoMarbleEditorLine With {
                            .Draft = lineDraft,
                            .LineID = invoiceLineID,
                            .ItemName = If(selectedGridLine.Table.Columns.Contains("ItemName") AndAlso Not selectedGridLine.IsNull("ItemName"), Convert.ToString(selectedGridLine("ItemName")).Trim(), ""),
                            .RowNumber = If(selectedGridLine.Table.Columns.Contains("GridIndex"), CInt(TelvaBexModule.OBJ.ToDec(selectedGridLine("GridIndex"), Nothing)), representativeLines.Count + 1)
                        })
                    Next
                    editor.ConfigureLines(representativeLines, directServiceLineID, editorCatalog, SilaMarbleRuntime.CanViewWages())
                Else
                    editor.Configure(directResult, editorCatalog, SilaMarbleRuntime.CanViewWages(), If(line.Table.Columns.Contains("ItemName") AndAlso Not line.IsNull("ItemName"), Convert.ToString(line("ItemName")).Trim(), ""))
                End If
                editor.ConfigureCut(parentCutWageOptions)
                If CBool(addNew) Then
                    ' A new service draft is seeded from the line's CurrSar and FatoraKmia values.
                    editor.PrimeDirectService(directServiceID, TelvaBexModule.OBJ.ToDec(line("CurrSar"), Nothing), TelvaBexModule.OBJ.ToDec(line("FatoraKmia"), Nothing))
                End If
                ' Cancelling the dialog saves nothing.
                If editor.ShowDialog(Me) <> DialogResult.OK Then Return
                runOnInvoiceGuard()
                ' This exception is caught below and shown through the error dialog.
                If operationDocumentVersion <> _shortcutDocumentVersion Then Throw New DBConcurrencyException("تغيرت الفاتورة؛ أعد فتح المقاسات.")
                ' When DocumentWait is zero and only sketch notes changed, the notes are saved
                ' without reopening the document, but only if every draft carries an
                ' ExpectedVersion.
                If TelvaBexModule.OBJ.ToDec(DocumentWait.Text, Nothing) = 0D AndAlso editor.OnlySketchNotesChanged Then
                    Dim savedDrafts As List(Of VelratoMarbleGroupDraft) = If(lineCopies IsNot Nothing, editor.ResultDrafts, New List(Of VelratoMarbleGroupDraft) From {editor.ResultDraft})
                    If savedDrafts.All(Function(saved) saved.ExpectedVersion.HasValue) Then
                        Dim savedSketches As New Dictionary(Of Guid, String)()
                        Dim savedOperationSketches As New Dictionary(Of Guid, String)()
                        ' Group sketches are keyed by GroupID and operation sketches by
                        ' OperationID, so a repeated ID keeps the last value.
                        For Each savedDraft In savedDrafts
                            savedSketches(savedDraft.GroupID) = savedDraft.SketchMarkup
                            ' Only operations linked to an invoice line (InvoiceLineID above zero)
                            ' have their sketch saved.
                            For Each savedOperation In savedDraft.Operations.Where(Function(op) op.InvoiceLineID > 0L)
                                savedOperationSketches(savedOperation.OperationID) = savedOperation.SketchMarkup
                            Next
                        Next
                        Await Task.Run(Sub() invoiceFactoryService.SaveSketchNotes(documentRowID, documentTypeSheet, savedOperationSketches, savedSketches))
                        runOnInvoiceGuard()
                        ' The fast path skips the document reopening, grid refresh and header
                        ' flags below.
                        Return
                    End If
                End If
                ' When DocumentWait is zero, the approved snapshot hash is captured before
                ' EditTblFatoraCoreAsync and SaveTblQaid run, and a posting wait that returns
                ' False stops before the drafts are saved.
                If TelvaBexModule.OBJ.ToDec(DocumentWait.Text, Nothing) = 0D Then
                    _legacyPreviousApprovedSnapshot = Await Task.Run(Function() LegacyApprovedSnapshotHash(documentRowID, documentTypeSheet, connectionString))
                    Await EditTblFatoraCoreAsync(True, 1, True)
                    SaveTblQaid()
                    If Not Await WaitPendingInvoicePostingAsync("تعذر إعادة فتح الفاتورة للتعديل") Then Return
                End If
                ' Single-group and multi-line edits are saved through separate factory calls that
                ' match how they were loaded.
                If lineCopies Is Nothing Then
                    Dim editedDraft As VelratoMarbleGroupDraft = editor.ResultDraft
                    Await Task.Run(Function() invoiceFactoryService.SaveGroup(editedDraft))
                Else
                    Dim editedDrafts As List(Of VelratoMarbleGroupDraft) = editor.ResultDrafts
                    Await Task.Run(Function() invoiceFactoryService.SaveGroups(editedDrafts))
                End If
                runOnInvoiceGuard()
                ' Drafts are already saved at this point, so a stale or closed form only skips the
                ' local refresh.
                If operationDocumentVersion <> _shortcutDocumentVersion OrElse IsDisposed Then Return
                ' The header flag, HasMarbleDetails and the dirty flag are set before the full
                ' grid refresh, and the document is then passed to EditTblFatoraCoreAsync again.
                AcceptOwnMarbleHeaderFlag(True)
                HasMarbleDetails.Text = "1"
                is_Dirty = True
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)
                Await EditTblFatoraCoreAsync(True, 1, True)
                UpdateMarbleMenuState()
            End Using
        Catch ex As Exception
            ' No dialog is shown once the form is disposed, so failures after closing pass
            ' silently.
            If Not IsDisposed Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.EditMarbleAsync", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Function

End Class
