Partial Friend Class VelratoAccountEditorForm

    ' The register may be exported only while the list is still the bound one of this editor
    ' context. When its balance column is shown, the balances must carry the proof the balance read
    ' leaves once every row is written, and that request must still be current; a list without it
    ' is refused rather than exported with balances of unknown scope.
    Private Async Function IsRegisterExportPublishableAsync(data As DataTable) As Task(Of Boolean)
        If data Is Nothing OrElse Not ReferenceEquals(TreeList1.DataSource, data) OrElse Not SameEditorContext() Then Return False
        Dim proof = TryCast(data.ExtendedProperties("RegisterBalanceProof"), SilaScopedAccountBalanceRequest)
        If proof Is Nothing Then Return Not colTreeMelsavel.Visible
        If Not Await Task.Run(Function() SilaScopedAccountBalance.IsCurrentRequest(proof)) Then Return False
        ' The context is checked again, as it can change while the proof is checked off the UI thread.
        Return Not IsDisposed AndAlso ReferenceEquals(TreeList1.DataSource, data) AndAlso SameEditorContext() AndAlso
            data.ExtendedProperties("RegisterBalanceProof") Is proof
    End Function
End Class
