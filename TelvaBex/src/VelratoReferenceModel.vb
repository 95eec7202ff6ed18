''' <summary>
''' Plain data holder for server details, object lists and case-insensitive name lookups; callers
''' fill and read its public fields directly, as it has no logic.
''' </summary>
Friend NotInheritable Class VelratoReferenceModel
    Public ServerVersion As String = String.Empty
    Public Collation As String = String.Empty
    Public ServerName As String = String.Empty
    Public DatabaseName As String = String.Empty

    Public ReadOnly Schemas As New List(Of String)()
    Public ReadOnly Types As New List(Of RefAliasType)()
    Public ReadOnly Tables As New List(Of RefTable)()
    Public ReadOnly Modules As New List(Of RefModule)()
    Public ReadOnly Unsupported As New List(Of String)()

    Public QuickSignature As String = String.Empty
    Public ReadOnly SchemaDependencies As New List(Of String())()

    ''' <summary>
    ''' Unlike the ReadOnly collections, this set can be replaced, and a new set ignores case only
    ''' if built with such a comparer.
    ''' </summary>
    Public Scope As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Names that differ only in case map to the same key here.
    ''' </summary>
    Public ReadOnly TableMap As New Dictionary(Of String, RefTable)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly ModuleMap As New Dictionary(Of String, RefModule)(StringComparer.OrdinalIgnoreCase)
End Class
