''' <summary>
''' Decides which field names are technical identifiers or row numbers. It also hides such grid
''' columns so users cannot see them or show them again. SilaWorkspaceGridColumnDefinition relies on
''' IsTechnicalFieldName.
''' </summary>
Public NotInheritable Class SilaWorkspaceUiPolicy
    Private Shared ReadOnly TechnicalFieldNames As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase) From {
        "RecordID", "StoreID", "SheetID", "TreeID", "FatoraID", "EsalID", "QaidID", "CurrencyID", "BaseDocumentType", "RowNo"
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Matching trims the name and ignores case, so " recordid " counts as technical; a null or
    ''' blank name does not.
    ''' </summary>
    Public Shared Function IsTechnicalFieldName(fieldName As String) As Boolean
        If String.IsNullOrWhiteSpace(fieldName) Then
            Return False
        End If

        Return TechnicalFieldNames.Contains(fieldName.Trim())
    End Function

    ''' <summary>
    ''' Besides hiding the column, this removes it from the customization form and blocks show/hide
    ''' and editing, so users cannot bring it back.
    ''' </summary>
    Public Shared Sub HideTechnicalColumn(column As DevExpress.XtraGrid.Columns.GridColumn)
        If column Is Nothing Then
            Return
        End If

        column.Visible = False
        column.OptionsColumn.ShowInCustomizationForm = False
        column.OptionsColumn.AllowShowHide = False
        column.OptionsColumn.AllowEdit = False
    End Sub
End Class
