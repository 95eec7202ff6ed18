' Holds a snapshot of one database's account-card schema: an identity label, whether TblTreeStatic
' exists, a card-membership flag and a case-insensitive set of column names. Every query is
' answered from this stored snapshot without touching the database.
Imports System.Data.SqlClient

Public NotInheritable Class SilaAccountCardsSchemaCapabilities
    Private ReadOnly _columns As HashSet(Of String)

    Friend Sub New(
        databaseIdentity As String,
        hasTreeStaticTable As Boolean,
        columns As IEnumerable(Of String),
        Optional hasCardMembership As Boolean = False)

        Me.DatabaseIdentity = If(databaseIdentity, String.Empty)
        Me.HasTreeStaticTable = hasTreeStaticTable
        Me.HasCardMembership = hasCardMembership
        ' A null column list becomes an empty set. Names that differ only in case collapse into
        ' one entry.
        _columns = New HashSet(Of String)(If(columns, Array.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
    End Sub

    Public ReadOnly Property DatabaseIdentity As String
    Public ReadOnly Property HasTreeStaticTable As Boolean
    Public ReadOnly Property HasCardMembership As Boolean

    Public ReadOnly Property HasIdNumber As Boolean
        Get
            Return HasColumn("IDNumber")
        End Get
    End Property

    Public Function HasRootColumn(columnName As String) As Boolean
        ' A root column counts only when the tree static table also exists.
        Return HasTreeStaticTable AndAlso HasColumn(columnName)
    End Function

    Friend Function Describe() As String
        ' Columns are sorted so the text stays stable between runs. HasCardMembership is left out
        ' of the text.
        Dim columnList = String.Join(",", _columns.OrderBy(Function(value) value, StringComparer.OrdinalIgnoreCase))
        Return $"Database={DatabaseIdentity}; TblTreeStatic={HasTreeStaticTable.ToString()}; Columns={columnList}"
    End Function

    ''' <summary>
    ''' Every capability reports false.
    ''' </summary>
    Friend Shared Function Empty(databaseIdentity As String) As SilaAccountCardsSchemaCapabilities
        Return New SilaAccountCardsSchemaCapabilities(databaseIdentity, False, Array.Empty(Of String)(), False)
    End Function

    Private Function HasColumn(columnName As String) As Boolean
        ' A null or blank name returns false without a lookup.
        Return Not String.IsNullOrWhiteSpace(columnName) AndAlso _columns.Contains(columnName)
    End Function

End Class
