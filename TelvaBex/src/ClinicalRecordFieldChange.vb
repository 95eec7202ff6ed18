''' <summary>
''' Carries one field's key, display caption, and its old and new text values.
''' </summary>
Public NotInheritable Class ClinicalRecordFieldChange
    Public Property FieldKey As String = ""
    Public Property Caption As String = ""
    Public Property OldValue As String = ""
    Public Property NewValue As String = ""
End Class
