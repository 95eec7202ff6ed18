' Coordinates the invoice form's manufacturing products: queued quantity edits, background batch
' reads and waiting for presentation work to finish. Queued quantity rows are taken one at a time
' and each goes through the product action path, and an output line must end up holding the
' rounded quantity before the next row is taken. Batch reads are tagged with a version counter and
' applied only while version, connection, invoice and sheet still match. Settling snapshots the
' grid, expense and legacy source tasks and awaits them. It then fails if the form context or any
' task reference changed during the wait.
Imports System.IO
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports DevExpress
Imports DevExpress.Export
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports TelvaBex.Sila
Imports TelvaBex.Sila_Report

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True once the pending queue is empty and False when the drain stops early, is
    ''' blocked, or is already running.
    ''' </summary>
    Private Async Function ApplyPendingManufacturingQuantitiesAsync(Optional insideAction As Boolean = False) As Task(Of Boolean)
        If _manufacturingProductsUi Is Nothing Then Return True
        ' A nested call made while a drain is in progress reports False instead of processing the
        ' queue a second time.
        If _manufacturingQuantityAutoApplying Then Return False

        _manufacturingQuantityAutoApplying = True
        Try
            Dim appliedCount = 0

            Do
                ' Caps one call at 64 rows, so with 70 queued rows it returns False and leaves 6
                ' pending.
                If appliedCount >= 64 Then
                    Return Not _manufacturingProductsUi.HasPendingQuantity
                End If

                Dim row = _manufacturingProductsUi.TakePendingQuantityRow()
                If row Is Nothing Then Return True

                appliedCount += 1

                ' Edit permission is checked for every row, so a batch that becomes locked partway
                ' through stops the drain after showing the reason.
                If Not ManufacturingBatchCanEdit() Then
                    XtraMessageBox.Show(Me, ManufacturingBatchEditBlockedReason(), "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If

                Dim outputLineId = row.OutputLineID
                Dim quantity As Decimal
                Dim errorMessage As String = Nothing
                ' A parse failure does not skip the action. It is only acted on by the check after
                ' the action has run.
                Dim parsed = SilaDecimalExpression.TryCalculate(row.QuantityText, quantity, errorMessage)
                ' Rounds to three decimals with midpoint away from zero, so 2.0005 becomes 2.001,
                ' matching the value checked below.
                quantity = Decimal.Round(quantity, 3, MidpointRounding.AwayFromZero)

                Dim actionArgs As New VelratoManufacturingProductActionEventArgs("Quantity", row)
                ' Inside an action, the product action runs directly and the drain then waits for
                ' grid and expense presentation to settle. Otherwise the full action runner
                ' handles it.
                If insideAction Then
                    Await ExecuteManufacturingProductActionAsync(actionArgs)
                    ResetQuantityAcknowledgement()
                    If Not Await SettleProductPresentationAsync(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet)) Then Return False
                ElseIf Not Await RunManufacturingProductActionAsync(actionArgs, True) Then
                    Return False
                End If

                ' Confirms that the output line now carries exactly the rounded quantity. A
                ' mismatch stops the drain with rows still queued.
                If Not parsed OrElse Not _manufacturingProductsUi.HasOutputQuantity(outputLineId, quantity) Then
                    Return False
                End If
            Loop
        Finally
            ' Clears the reentrancy flag on every exit path, including exceptions, so later drains
            ' are not blocked.
            _manufacturingQuantityAutoApplying = False
        End Try
    End Function


    Friend Async Function RefreshManufacturingBatchReadAsync(connection As String, invoice As Long, sheet As Long, Optional force As Boolean = False) As Task
        Dim uiInactiveOrMutating =
            Not IsManufacturingBatchUiActive OrElse
            (_manufacturingBatchUiMutating AndAlso Not force)
        ' A non-forced refresh is skipped while quantity edits are queued and a snapshot already
        ' exists, so queued edits are not replaced by a reload.
        If uiInactiveOrMutating OrElse
           (Not force AndAlso _manufacturingProductsUi.HasPendingQuantity AndAlso ManufacturingBatchSnapshotReady) Then Return
        ' Bumping the version lets an older read that finishes later see that it has been
        ' superseded.
        Dim version = _manufacturingBatchReadVersion + 1
        _manufacturingBatchReadVersion = version
        _manufacturingBatchReadPending = True
        _manufacturingBatchReadFailed = False
        _manufacturingProductsUi.SetStatus("جاري قراءة منتجات التصنيع...", False, False)
        ApplyManufacturingBatchUiState(False)
        Try
            Dim document As VelratoManufacturingBatchDocument
            Dim outputNames As Tuple(Of Dictionary(Of Long, String), Dictionary(Of Long, String))
            ' A positive invoice loads its saved batch. Otherwise an empty document is built with
            ' FatoraID 0, DocumentWait 1 and the joint-cost schema flag.
            If invoice > 0 Then
                document = Await Task.Run(Function() SilaManufacturingBatchService.Load(connection, invoice, sheet))
                ' When output names are already known, empty lookups are passed and no name query
                ' runs.
                If ManufacturingOutputNamesKnown(document.Outputs) Then
                    outputNames = Tuple.Create(New Dictionary(Of Long, String)(), New Dictionary(Of Long, String)())
                Else
                    outputNames = Await Task.Run(Function() ReadManufacturingOutputNames(connection, document.Outputs))
                End If
            Else
                Dim jointCostAvailable = Await Task.Run(Function() SilaManufacturingBatchService.JointCostSchemaAvailable(connection))
                document = New VelratoManufacturingBatchDocument() With {.FatoraID = 0L, .DocumentType = sheet, .DocumentWait = 1, .JointCostAvailable = jointCostAvailable}
                outputNames = Tuple.Create(New Dictionary(Of Long, String)(), New Dictionary(Of Long, String)())
            End If
            If ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then
                ApplyManufacturingBatchDocument(document, connection, invoice, sheet, outputNames.Item1, outputNames.Item2)
            End If
        Catch ex As Exception
            ' Failures from superseded reads are dropped so they cannot overwrite the status of a
            ' newer read.
            If ManufacturingBatchContextCurrent(version, connection, invoice, sheet) Then
                _manufacturingBatchReadPending = False
                _manufacturingBatchReadFailed = True
                _manufacturingBatchReadFailure = ex.GetBaseException().Message
                _manufacturingProductsUi.SetStatus("تعذر قراءة منتجات التصنيع: " & _manufacturingBatchReadFailure, True, False)
                ApplyManufacturingBatchUiState(False)
            End If
        End Try
    End Function

    Private Async Function SettleProductPresentationAsync(connection As String, invoice As Long, sheet As Long) As Task(Of Boolean)
        If IsDisposed OrElse Disposing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
           Not String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           invoice <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse sheet <> CLng(DocumentType_Sheet) Then Return False
        ' The task and version are captured before awaiting so that changes made during the wait
        ' can be detected.
        Dim gridTask = _gridPresentationTask
        Dim fillGridVersion = FillGridRequestVersion
        Await gridTask
        If IsDisposed OrElse Disposing OrElse
           Not String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           invoice <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse sheet <> CLng(DocumentType_Sheet) OrElse
           fillGridVersion <> FillGridRequestVersion Then Return False
        Dim gridState = PendingFatoraGridRead
        ' A grid read whose failure was already reported counts as not settled.
        If gridState IsNot Nothing AndAlso gridState.FailureReported Then Return False
        Dim expenseTask = _expenseApplicationTask
        Dim legacySourceTask = _legacySourceApplicationTask
        Dim sourceVersion = _expenseVersion
        ' The expense version and task references are captured before the await and compared after
        ' it.
        Await Task.WhenAll(expenseTask, legacySourceTask)
        If IsDisposed OrElse Disposing OrElse
           Not String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           invoice <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse sheet <> CLng(DocumentType_Sheet) OrElse
           sourceVersion <> _expenseVersion OrElse
           Not ReferenceEquals(gridTask, _gridPresentationTask) OrElse
           Not ReferenceEquals(expenseTask, _expenseApplicationTask) OrElse
           Not ReferenceEquals(legacySourceTask, _legacySourceApplicationTask) Then Return False
        ' Succeeds only if all three tasks returned True and the expense read is neither pending
        ' nor failed.
        Return gridTask.Result AndAlso expenseTask.Result AndAlso legacySourceTask.Result AndAlso Not _expenseReadPending AndAlso Not _expenseReadFailed
    End Function

    ''' <summary>
    ''' Event handler that discards the runner's Boolean result and passes False, unlike the
    ''' quantity drain, which passes True.
    ''' </summary>
    Private Async Sub ManufacturingProductActionRequested(sender As Object, e As VelratoManufacturingProductActionEventArgs)
        Await RunManufacturingProductActionAsync(e, False)
    End Sub
End Class
