''' <summary>
''' Plain property bags with no behavior: one describes a canonical business field, where it lives
''' in the database and whether it is sensitive, and the other maps each role of an accounts view to
''' a column name.
''' </summary>
Public Class SilaCanonicalFieldDefinition
    Public Property CanonicalName As String
    Public Property Domain As String
    Public Property ObjectName As String
    Public Property ColumnName As String
    Public Property DisplayName As String
    Public Property BusinessMeaning As String
    Public Property ValueKind As String
    Public Property IsDirectColumn As Boolean
    Public Property IsSensitive As Boolean
End Class

''' <summary>
''' Each property holds a column name as text, one per role such as debit, credit, currency or
''' document, and nothing here checks that those columns exist.
''' </summary>
Public Class SilaAccountsViewBinding
    Public Property TreeIdColumn As String
    Public Property TreeNameColumn As String
    Public Property DateColumn As String
    Public Property QaidIdColumn As String
    Public Property DetailIdColumn As String
    Public Property DocumentTypeColumn As String
    Public Property DocumentIdColumn As String
    Public Property CurrencyIdColumn As String
    Public Property CurrencyNameColumn As String
    Public Property DebitColumn As String
    Public Property CreditColumn As String
    Public Property DocumentNoColumn As String
    Public Property DocumentNameColumn As String
    Public Property NoteColumn As String
    Public Property DeleteColumn As String
    Public Property WaitColumn As String
End Class
