Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService

    ''' <summary>
    ''' The source entries a settlement or revaluation reads may be used only by the user the
    ''' request is saved under, on the branch captured at the start, and only when the user's
    ''' branch scope hides none of them (no document filter applies); anything else refuses.
    ''' </summary>
    Private Shared Function RevaluationRecordAllowed(table As DataTable, exclude As Long, branchID As Long, baseCurrency As Long, saveUser As Long) As Boolean
        If table Is Nothing OrElse baseCurrency <= 0 Then Return False
        If saveUser <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then Return False
        If branchID <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then Return False
        If VelratoBranchScope.DocumentCondition("n.BranchID") <> "" Then Return False
        ' Rows of the excluded entry, or in the base currency, are not sources.
        Return table.Rows.Cast(Of DataRow)().All(Function(row) Convert.ToInt64(row("QaidID")) <> exclude AndAlso Convert.ToInt64(row("CurrID")) <> baseCurrency)
    End Function

    ''' <summary>Posts the saved revaluation entry in the caller's transaction; "" on success, else the reason.</summary>
    Private Shared Function PostRevaluationDocument(connection As SqlConnection, transaction As SqlTransaction, saved As SilaQaidBatchCommitResult, sheet As Long, actor As Long) As String
        If saved Is Nothing OrElse saved.QaidID <= 0 Then Return "REVALUATION_POST_FAILED"
        Dim reason As String = ""
        If SilaQaidDocumentCommandService.TrySetPostingStateWithin(connection, transaction, saved.QaidID, sheet, 0, actor, reason) Then Return ""
        Return If(String.IsNullOrEmpty(reason), "REVALUATION_POST_FAILED", reason)
    End Function

    ''' <summary>
    ''' The stored record of a new opening entry in the given number table. An entry that is not
    ''' saved yet has no stored row to build a record from, so there is none (Nothing), and the
    ''' stored-manual check that receives it refuses.
    ''' </summary>
    Private Shared Function CreateStoredCommandRecord(numberTableName As String) As VelratoJournalCommandRecordContext
        Return Nothing
    End Function
End Class
