' Edits the draft manufacturing batch behind this form and opens the marble dimension editor for a
' grid row. Raw-material changes go through SilaManufacturingBatchService, either as SQL
' statements or as a field set to insert. Before any background work, the form state is copied
' into locals: connection string, document ID and type, read version, assigned output line and
' snapshot. The returned document is applied only if that captured context is still current.
' Failures come back as message strings, and an empty string means success. The store change
' checks draft state and permissions, runs its UPDATE through the SQL path, then logs, refreshes
' and re-saves the document.
Imports System.Globalization
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports ZaldaTor.Core.Domain.Core.Math
Imports PrivaFen

Partial Public Class FrmFatora

    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function SetManufacturingBatchRawStoreAsync(rawLineID As Long, newStoreID As Long, itemID As Long,
                                                             itemName As String, oldStoreName As String,
                                                             newStoreName As String) As Task
        ' Line IDs of zero or below are ignored without any message.
        If rawLineID <= 0 Then Exit Function
        ' Allows the change only while the document is an open draft: the approval label is
        ' hidden, DocumentWait equals exactly 1 and Del is not 1. For example, DocumentWait 0 or
        ' Del 1 shows the notice and stops.
        If DonDocumentLable.Visible OrElse OBJ.ToDec(DocumentWait.Text) <> 1 OrElse OBJ.ToDec(Del.Text) = 1 Then
            XtraMessageBox.Show(Me, "ألغِ اعتماد المذكرة وافتح مسودتها قبل تغيير مخزن الخامة.", "خامات التصنيع",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        ' The first check reads the ChangeStore column of the loaded user row and is skipped when
        ' UserDr is Nothing. The next check uses the permission evaluator but lets user number 0
        ' pass.
        If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChangeStore")) = 0 Then
            XtraMessageBox.Show(Me, "ليس لديك صلاحية تغيير مخزن الخامة.", "خامات التصنيع", MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
            Exit Function
        End If

        If Not SilaPermissionEvaluator.CanExecuteLegacyField("ChangeStore", False) AndAlso
           VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> 0 Then
            XtraMessageBox.Show(Me, "ليس لديك صلاحية تغيير مخزن الخامة.", "خامات التصنيع", MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
            Exit Function
        End If

        ' The WHERE clause limits the update to this line of this document and type, and skips
        ' rows whose IsEntajRow is set. Every value is a Long formatted with the invariant
        ' culture, so only plain digits are concatenated into the SQL.
        Dim updateError As String =
                Await RunManufacturingBatchRawSqlAsync(True, New String() {
                    "UPDATE dbo.TblFatoraHaraka SET StoreID=" & newStoreID.ToString(CultureInfo.InvariantCulture) &
                    " WHERE IDNumber=" & rawLineID.ToString(CultureInfo.InvariantCulture) &
                    " AND FatoraID=" & CLng(OBJ.ToDec(FatoraID.Text)).ToString(CultureInfo.InvariantCulture) &
                    " AND DocumentType=" & CLng(DocumentType_Sheet).ToString(CultureInfo.InvariantCulture) &
                    " AND ISNULL(IsEntajRow,0)=0"})

        ' An empty string from RunManufacturingBatchRawSqlAsync means success. Any other text is
        ' the error to show.
        If updateError <> "" Then
            XtraMessageBox.Show(Me, updateError, "تعذر تغيير مخزن الخامة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End If

        ' These steps run only after a successful update: mark the form dirty, record the old and
        ' new store names in the user history, clear item details, rebuild the raw grid, then save
        ' through EditTblFatoraCoreAsync.
        is_Dirty = True
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل مخزن خامة التصنيع",
                       "تعديل مخزن الخامة: " & "[ " & itemID & " - " & itemName & " ]" & " من: " & "[ " & oldStoreName &
                       " ]" & " إلى: [ " & newStoreName & " ]")
        ClearItemDetails(False)
        RefreshManufacturingBatchRawGrid()
        Await EditTblFatoraCoreAsync(True, 1, True)
    End Function

    Private Async Function RunManufacturingBatchRawSqlAsync(useAsyncIO As Boolean,
                                                           statements As IEnumerable(Of String)) As Task(Of String)
        ' Returns a user-facing message instead of throwing until the snapshot has been read and
        ' the quantities are confirmed.
        If Not ManufacturingBatchSnapshotReady OrElse Not ManufacturingBatchQuantityReady() Then
            Return "انتظر اكتمال قراءة المنتجات وأكد كمياتها قبل تعديل الخامات."
        End If

        ' The form state is captured here on the calling thread, so the Task.Run lambda never
        ' touches controls. The captured read version lets the code detect a newer read that
        ' started during the await.
        Dim connectionStringSync As String = OBJ.SQLconn.ConnectionString
        Dim documentIDSync As Long = CLng(OBJ.ToDec(FatoraID.Text))
        Dim documentTypeSync As Long = CLng(DocumentType_Sheet)
        Dim currentContextIDSync As Integer = _manufacturingBatchReadVersion
        Dim statementsSync As String() = statements.ToArray()
        Dim assignedOutputLineIDSync As Long = ManufacturingBatchAssignedOutputLineID
        Dim snapshotSync As String = ManufacturingBatchSnapshot
        Try
            Dim documentOwner As VelratoManufacturingBatchDocument
            ' useAsyncIO chooses between a background thread and a blocking call on the current
            ' thread. Both paths produce the same document.
            If useAsyncIO Then
                documentOwner = Await Task.Run(Function()
                                                   Return SilaManufacturingBatchService.ExecuteRawDraft(
                                                            connectionStringSync, documentIDSync, documentTypeSync,
                                                            statementsSync, assignedOutputLineIDSync, snapshotSync)
                                               End Function)
            Else
                documentOwner =
                    SilaManufacturingBatchService.ExecuteRawDraft(connectionStringSync, documentIDSync, documentTypeSync,
                                                                statementsSync, assignedOutputLineIDSync,
                                                                snapshotSync)
            End If
            ' If a newer read or another document took over meanwhile, the result is discarded,
            ' yet the function still returns "" as success.
            If ManufacturingBatchContextCurrent(currentContextIDSync, connectionStringSync, documentIDSync,
                                                documentTypeSync) Then
                ApplyManufacturingBatchDocument(documentOwner, connectionStringSync, documentIDSync,
                                                documentTypeSync, Nothing, Nothing)
            End If
            Return ""
        Catch ex As Exception
            ' GetBaseException gives the innermost exception's message, so wrapped service errors
            ' reach the user directly.
            Return ex.GetBaseException().Message
        End Try
    End Function

    Private Async Function InsertManufacturingBatchRawFieldsAsync(useAsyncIO As Boolean,
                                                                  fieldsToInsert As IEnumerable(
                                                                      Of KeyValuePair(Of String, Object))) As Task(Of String)
        If Not ManufacturingBatchSnapshotReady OrElse Not ManufacturingBatchQuantityReady() Then
            Return "انتظر اكتمال قراءة المنتجات وأكد كمياتها قبل إضافة الخامة."
        End If

        Dim connectionStringSync As String = OBJ.SQLconn.ConnectionString
        Dim documentIDSync As Long = CLng(OBJ.ToDec(FatoraID.Text))
        Dim documentTypeSync As Long = CLng(DocumentType_Sheet)
        Dim currentContextIDSync As Integer = _manufacturingBatchReadVersion
        Dim assignedOutputLineIDSync As Long = ManufacturingBatchAssignedOutputLineID
        Dim snapshotSync As String = ManufacturingBatchSnapshot
        ' The lambda inserts the values from this array, never from the caller's sequence.
        Dim fieldsSnapshot As KeyValuePair(Of String, Object)() = PrivaFen.MainLibalary.EvnolorLibalary.SnapshotFieldValues(fieldsToInsert).ToArray()
        Try
            ' The dictionary is built inside the lambda. A duplicate key in the snapshot throws
            ' there, and the Catch below turns it into a returned message.
            Dim createDocument As Func(Of VelratoManufacturingBatchDocument) = Function() SilaManufacturingBatchService.InsertRawDraft(
                    connectionStringSync, documentIDSync, documentTypeSync,
                    fieldsSnapshot.ToDictionary(Function(field) field.Key, Function(field) field.Value), assignedOutputLineIDSync, snapshotSync)
            Dim documentOwner As VelratoManufacturingBatchDocument =
                    If(useAsyncIO, Await Task.Run(createDocument), createDocument())
            If ManufacturingBatchContextCurrent(currentContextIDSync, connectionStringSync, documentIDSync,
                                                documentTypeSync) Then
                ApplyManufacturingBatchDocument(documentOwner, connectionStringSync, documentIDSync,
                                                documentTypeSync, Nothing, Nothing)
            End If
            Return ""
        Catch ex As Exception
            Return ex.GetBaseException().Message
        End Try
    End Function

    ''' <summary>
    ''' Runs once the form is shown. It skips the read while the initial invoice load is pending or
    ''' the batch UI is inactive, and sets the UI state before awaiting the read.
    ''' </summary>
    Private Async Sub ManufacturingBatchShown(sender As Object, e As EventArgs) Handles Me.Shown
        If HasPendingInvoiceInitialLoad() OrElse Not IsManufacturingBatchUiActive Then Exit Sub
        ApplyManufacturingBatchUiState(True)
        Await RefreshManufacturingBatchReadAsync(OBJ.SQLconn.ConnectionString,
                                                 CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet), False)
    End Sub

    ''' <summary>
    ''' Entry point for other code to re-read the batch using the form's current document ID and
    ''' type.
    ''' </summary>
    Friend Async Sub RefreshManufacturingBatchReadFromCurrentContext()
        If Not IsManufacturingBatchUiActive Then Exit Sub
        Await RefreshManufacturingBatchReadAsync(OBJ.SQLconn.ConnectionString,
                                                 CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet), False)
    End Sub

    Private Async Sub MarbleDimensionsClick(sender As Object, e As ItemClickEventArgs) _
        Handles BarMarbleDimensions.ItemClick
        ' Needs the marble feature enabled for this connection and Edit permission on this form's
        ' document type. Otherwise the click does nothing.
        If Not SilaMarbleRuntime.IsEnabled(OBJ.SQLconn.ConnectionString) OrElse
           Not SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Edit", False) Then Exit Sub
        Dim sourceRow As DataRow = GridView1.GetFocusedDataRow()
        If sourceRow Is Nothing Then Exit Sub
        ' Clone copies only the schema, and ImportRow adds a copy of the focused row.
        ' EditMarbleAsync therefore receives a row in a detached one-row table, not the grid's own
        ' row.
        Dim itemsTable As DataTable = sourceRow.Table.Clone()
        itemsTable.ImportRow(sourceRow)
        ' The edit runs inside RunTrackedUserItemEntryAsync as an async delegate.
        Await RunTrackedUserItemEntryAsync(
            Async Function()
                Await EditMarbleAsync(itemsTable.Rows(0))
            End Function)
    End Sub

End Class
