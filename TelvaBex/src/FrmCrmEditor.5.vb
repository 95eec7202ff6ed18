' Helpers for the editor form: two pass a specific panel to ArrangeFields, one hands LoadFields to
' Run, and one reloads the DealId and CaseId lookups for the current PartyId.
Partial Public Class FrmCrmEditor
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ArrangeFieldsPhone()
        ArrangeFields(FieldsPanel)
    End Sub

    Private Sub ArrangeFieldsAdvanced()
        ArrangeFields(AdvancedPanel)
    End Sub

    Private Sub LoadDataAsync()
        Run(AddressOf LoadFields)
    End Sub

    Private Sub RefreshDealCaseReferences()
        For Each fieldName In {"DealId", "CaseId"}
            ' Fields with no entry in editors are skipped, so either lookup may be missing.
            If Not editors.ContainsKey(fieldName) Then Continue For

            Dim lookUp = CType(editors(fieldName), DevExpress.XtraEditors.LookUpEdit)
            lookUp.Properties.DataSource = SilaCrmDesktop.ReferenceData(service, fieldName, PartyId())
            ' Clearing the value keeps an earlier selection from carrying over after rebinding.
            lookUp.EditValue = Nothing
        Next
    End Sub

End Class
