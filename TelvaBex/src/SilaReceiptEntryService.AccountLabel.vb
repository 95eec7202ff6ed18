Partial Public NotInheritable Class SilaReceiptEntryService
    ' An account's name in guillemets for a refusal message. An account that cannot be read
    ' gives "«»", which the callers drop.
    Private Shared Function SafeAccountLabel(ByVal treeId As Integer, ByVal logContext As SilaAiLogContext) As String
        Return "«" & TreeFacts(treeId, logContext).Name & "»"
    End Function
End Class
