Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaManufacturingBatchService

    ''' <summary>
    ''' Saves a draft's output list inside the caller's transaction: the allocation mode and
    ''' anchor are stored, stored outputs the list no longer holds are deleted, unsaved outputs
    ''' (OutputLineID 0) are added and stored ones updated, then the draft costs are refreshed.
    ''' </summary>
    Private Shared Sub SaveDraft(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
                                 outputs As IEnumerable(Of SilaManufacturingBatchOutput),
                                 mode As SilaInvoiceExpenseAllocationMode, anchor As Long?)
        RequireTransaction(con, tx)
        Dim list = If(outputs, Enumerable.Empty(Of SilaManufacturingBatchOutput)()).ToList()
        Dim document = Load(con, tx, invoice, sheet, True)
        EnsureMetadata(con, tx, invoice, sheet, mode, anchor)
        For Each stored In document.Outputs.Where(Function(o) Not list.Any(Function(x) x.OutputLineID = o.OutputLineID)).ToList()
            DeleteOutput(con, tx, invoice, sheet, stored.OutputLineID)
        Next
        For Each output In list
            If output.OutputLineID = 0 Then
                AddOutput(con, tx, invoice, sheet, output)
            Else
                UpdateOutput(con, tx, invoice, sheet, output)
            End If
        Next
        RefreshDraftCosts(con, tx, invoice, sheet, mode)
    End Sub
    ''' <summary>
    ''' True for the manufacturing memo (form type 14): its header is the legacy TblFatora row that
    ''' the batch tables hang on, so a legacy write to it meets the batch writer guard.
    ''' </summary>
    Friend Shared Function IsLegacyTable(baseType As Integer) As Boolean
        Return baseType = SilaDocumentTypes.Manufacturing
    End Function

    ''' <summary>
    ''' Called once a memo header write committed on the legacy path: the caller's header row takes
    ''' the committed state, so its pending changes are accepted. A row not in a table is left as is.
    ''' </summary>
    Friend Shared Sub ObserveCommittedInvoiceHeader(original As DataRow)
        If original IsNot Nothing AndAlso original.RowState <> DataRowState.Detached Then original.AcceptChanges()
    End Sub
End Class
