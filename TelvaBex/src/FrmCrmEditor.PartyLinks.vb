Imports DevExpress.XtraEditors

Partial Public Class FrmCrmEditor

    ''' <summary>
    ''' A changed client refreshes the deal and case choices to that client's records; a chosen
    ''' deal or case that does not belong to the client is cleared.
    ''' </summary>
    Private Sub SyncPartyIntoNewDetails()
        Dim party = PartyId()
        For Each field In {"DealId", "CaseId"}
            Dim editor = If(editors.ContainsKey(field), TryCast(editors(field), LookUpEdit), Nothing)
            If editor Is Nothing Then Continue For
            Dim choices = SilaCrmDesktop.ReferenceData(service, field, party)
            editor.Properties.DataSource = choices
            If editor.EditValue IsNot Nothing AndAlso Not IsDBNull(editor.EditValue) AndAlso
               Not choices.AsEnumerable().Any(Function(row) Convert.ToInt64(row("ID")) = Convert.ToInt64(editor.EditValue)) Then editor.EditValue = Nothing
        Next
    End Sub

    ''' <summary>Opens the chosen client's card; no client opens nothing.</summary>
    Private Sub OpenParty(id As Long)
        If id <= 0 Then Return
        Using editor As New FrmCrmEditor(service, "Party", id)
            editor.ShowDialog(Me)
        End Using
    End Sub

End Class
