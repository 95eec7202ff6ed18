' Holds the outcome of a reference-schema run, plus an in-memory model of tables, columns,
' indexes, alias types and modules. SilaReferenceSchemaResult carries a status, timing and source
' facts, and name lists for each kind of change, with the model attached internally. RefColumn
' renders T-SQL column fragments for normal and stage tables and a typed placeholder value.
' RefColumn and RefIndex each reduce their definition to a Signature string, so two objects with
' equal strings agree on every attribute folded into it.
Imports System.Text

''' <summary>
''' Every list property is read-only, so callers can append to a list or clear it but cannot replace
''' it, and a new result always starts with empty lists and empty strings.
''' </summary>
Public NotInheritable Class SilaReferenceSchemaResult
    Public Property Status As VelratoReferenceStatus = VelratoReferenceStatus.Ok
    Public Property Message As String = String.Empty
    Public Property Unchanged As Boolean

    Public Property SchemaFingerprint As String = String.Empty
    Public Property QuickSignature As String = String.Empty

    Public Property SourceCollation As String = String.Empty
    Public Property TargetCollation As String = String.Empty
    Public Property SourceVersion As String = String.Empty
    Public Property Statements As Integer
    Public Property Seconds As Double
    Public Property SourceRoundTrips As Integer

    ' What was done.
    Public ReadOnly Property SchemasCreated As New List(Of String)()
    Public ReadOnly Property TypesCreated As New List(Of String)()
    Public ReadOnly Property TablesCreated As New List(Of String)()
    Public ReadOnly Property ColumnsAdded As New List(Of String)()
    Public ReadOnly Property ComputedColumnsAdded As New List(Of String)()
    Public ReadOnly Property TablesRebuilt As New List(Of String)()
    Public ReadOnly Property IndexesCreated As New List(Of String)()
    Public ReadOnly Property IndexesDropped As New List(Of String)()
    Public ReadOnly Property ConstraintsCreated As New List(Of String)()
    Public ReadOnly Property ConstraintsDropped As New List(Of String)()
    Public ReadOnly Property ModulesCreated As New List(Of String)()
    Public ReadOnly Property ModulesReplaced As New List(Of String)()
    Public ReadOnly Property ModulesDropped As New List(Of String)()

    Public ReadOnly Property KeptColumns As New List(Of String)()
    Public ReadOnly Property KeptTables As New List(Of String)()
    Public ReadOnly Property UncompiledObjects As New List(Of String)()

    Public ReadOnly Property NotApplied As New List(Of String)()
    Public ReadOnly Property NotPortable As New List(Of String)()

    Public ReadOnly Property DependencySchemas As New List(Of String)()

    Public ReadOnly Property NotClonedSchemas As New List(Of String)()

    Public ReadOnly Property Warnings As New List(Of String)()

    ''' <summary>
    ''' Friend keeps the model visible only inside this assembly, while the rest of the result stays
    ''' public.
    ''' </summary>
    Friend Property Model As VelratoReferenceModel
End Class

'-----------------------------------------------------------------------------------------------------
' Internal: reference model
'-----------------------------------------------------------------------------------------------------
Friend NotInheritable Class RefColumn
    Public Name As String = String.Empty
    Public ColumnId As Integer
    Public TypeSql As String = String.Empty   ' base type + (args); NOT NULL/COLLATE are appended separately
    Public BaseType As String = String.Empty
    Public MaxLength As Integer
    Public Precision As Integer
    Public Scale As Integer
    Public IsNullable As Boolean
    Public IsIdentity As Boolean
    ''' <summary>
    ''' Seed and Increment start at 1, so a column flagged IsIdentity without explicit values
    ''' renders IDENTITY(1,1).
    ''' </summary>
    Public Seed As Long = 1
    Public Increment As Long = 1
    Public IsComputed As Boolean
    Public ComputedDef As String = String.Empty
    Public ComputedPersisted As Boolean
    Public IsRowVersion As Boolean
    Public Collation As String = String.Empty ' column collation, only rendered for string types
    Public DefaultName As String = String.Empty   ' named DEFAULT constraint name
    Public DefaultDef As String = String.Empty    ' default expression

    ''' <summary>
    ''' BaseType is compared case-sensitively, so it must be stored in lowercase: "NVARCHAR" returns
    ''' False and would skip collation handling.
    ''' </summary>
    Public ReadOnly Property IsStringType As Boolean
        Get
            Return BaseType = "char" OrElse BaseType = "varchar" OrElse BaseType = "nchar" OrElse
               BaseType = "nvarchar" OrElse BaseType = "text" OrElse BaseType = "ntext" OrElse BaseType = "sysname"
        End Get
    End Property

    ''' <summary>
    ''' Computed columns compare only by definition text, kept case-sensitive, and the persisted
    ''' flag. Other columns compare by lowercased type, nullability, identity flag and, for string
    ''' types only, lowercased collation. For example, nvarchar(50) NOT NULL with collation
    ''' Latin1_General_CI_AS gives "nvarchar(50)|False|False|latin1_general_ci_as". Name, seed,
    ''' increment, defaults and rowversion are not part of the string.
    ''' </summary>
    Public Function Signature() As String
        If IsComputed Then Return "C|" & ComputedDef & "|" & ComputedPersisted.ToString()
        Return TypeSql.ToLowerInvariant() & "|" & IsNullable.ToString() & "|" & IsIdentity.ToString() &
               "|" & (If(IsStringType, Collation, String.Empty)).ToLowerInvariant()
    End Function

    Public Function ColumnSql(targetCollation As String) As String
        Dim sb As New StringBuilder()
        sb.Append(VelratoReferenceSql.Q(Name)).Append(" ").Append(TypeSql)
        ' COLLATE is written only when the column has a collation that differs from the target's,
        ' ignoring case, so a column that matches the target database default inherits it
        ' implicitly.
        If IsStringType AndAlso Collation.Length > 0 AndAlso
           Not String.Equals(Collation, targetCollation, StringComparison.OrdinalIgnoreCase) Then
            sb.Append(" COLLATE ").Append(Collation)
        End If
        ' Rowversion columns skip IDENTITY and emit NULL only when nullable; otherwise they emit
        ' no nullability clause at all.
        If IsRowVersion Then
            ' timestamp/rowversion: no IDENTITY and never NOT NULL.
            If IsNullable Then sb.Append(" NULL")
        Else
            ' Seed and increment are formatted with the invariant culture, so the emitted SQL does
            ' not depend on the machine locale.
            If IsIdentity Then sb.Append(" IDENTITY(").Append(Seed.ToString(Globalization.CultureInfo.InvariantCulture)).Append(",").Append(Increment.ToString(Globalization.CultureInfo.InvariantCulture)).Append(")")
            sb.Append(If(IsNullable, " NULL", " NOT NULL"))
        End If
        Return sb.ToString()
    End Function

    ' Stage column: same as ColumnSql but without IDENTITY.
    Public Function StageColumnSql(targetCollation As String) As String
        Dim sb As New StringBuilder()
        ' Unlike ColumnSql, this method does not check IsRowVersion, so a non-nullable rowversion
        ' column is rendered here with an explicit NOT NULL.
        sb.Append(VelratoReferenceSql.Q(Name)).Append(" ").Append(TypeSql)
        If IsStringType AndAlso Collation.Length > 0 AndAlso
           Not String.Equals(Collation, targetCollation, StringComparison.OrdinalIgnoreCase) Then
            sb.Append(" COLLATE ").Append(Collation)
        End If
        sb.Append(If(IsNullable, " NULL", " NOT NULL"))
        Return sb.ToString()
    End Function

    ' A typed empty value for the column's type (NULL when the column is nullable).
    Public Function TypedEmptyCast() As String
        ' A nullable column always gets a NULL cast, whatever its base type, so the switch below
        ' only handles NOT NULL columns.
        If IsNullable Then Return "CAST(NULL AS " & TypeSql & ")"
        Dim v As String
        Select Case BaseType
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname" : v = "N''"
            ' xml returns early with CONVERT instead of going through the shared CAST at the end.
            Case "xml" : Return "CONVERT(xml, N'')"
            Case "binary", "varbinary", "image" : v = "0x"
            Case "bit", "tinyint", "smallint", "int", "bigint", "decimal", "numeric", "float", "real", "money", "smallmoney" : v = "0"
            Case "date", "datetime", "smalldatetime", "datetime2", "datetimeoffset" : v = "'1900-01-01'"
            Case "time" : v = "'00:00:00'"
            Case "uniqueidentifier" : v = "'00000000-0000-0000-0000-000000000000'"
            ' A base type not listed here, such as timestamp, still falls back to CAST(NULL AS
            ' type) even though the column is NOT NULL.
            Case Else : v = "NULL"
        End Select
        Return "CAST(" & v & " AS " & TypeSql & ")"
    End Function
End Class

Friend NotInheritable Class RefIndexColumn
    Public Name As String = String.Empty
    Public Descending As Boolean
End Class

Friend NotInheritable Class RefIndex
    Public Name As String = String.Empty
    Public IndexId As Integer
    Public IndexType As Integer             ' 1 clustered, 2 nonclustered
    Public IsUnique As Boolean
    Public IsPrimaryKey As Boolean
    Public IsUniqueConstraint As Boolean
    Public Filter As String = String.Empty
    Public IsDisabled As Boolean
    Public ReadOnly Keys As New List(Of RefIndexColumn)()
    Public ReadOnly Included As New List(Of String)()

    ''' <summary>
    ''' Key columns keep their declared order and direction, while included columns are sorted
    ''' case-insensitively, so reordering the INCLUDE list does not change the signature. Name,
    ''' IndexId and IsDisabled are left out, and Filter is compared verbatim. For example, a
    ''' clustered unique primary key on Id ascending gives "1|True|True|False||id:a,||".
    ''' </summary>
    Public Function Signature() As String
        Dim sb As New StringBuilder()
        sb.Append(IndexType.ToString(Globalization.CultureInfo.InvariantCulture)).Append("|").Append(IsUnique).Append("|").Append(IsPrimaryKey).Append("|").Append(IsUniqueConstraint).Append("|").Append(Filter).Append("|")
        For Each c In Keys : sb.Append(c.Name.ToLowerInvariant()).Append(If(c.Descending, ":d", ":a")).Append(",") : Next
        sb.Append("|")
        For Each c In Included.OrderBy(Function(x) x, StringComparer.OrdinalIgnoreCase) : sb.Append(c.ToLowerInvariant()).Append(",") : Next
        Return sb.ToString()
    End Function
End Class

Friend NotInheritable Class RefTable
    Public Schema As String = String.Empty
    Public Name As String = String.Empty
    Public ObjectId As Integer
    Public ReadOnly Columns As New List(Of RefColumn)()
    Public ReadOnly Indexes As New List(Of RefIndex)()
    Public ReadOnly Checks As New List(Of String())()

    ''' <summary>
    ''' Joins schema and name with a dot and no quoting or case folding.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return Schema & "." & Name
        End Get
    End Property

    ''' <summary>
    ''' Scans the columns in order and returns the first name that matches, ignoring case, or
    ''' Nothing when none matches.
    ''' </summary>
    Public Function FindColumn(name As String) As RefColumn
        For Each c In Columns
            If String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) Then Return c
        Next
        Return Nothing
    End Function
End Class

Friend NotInheritable Class RefAliasType
    Public Schema As String = String.Empty
    Public Name As String = String.Empty
    Public BaseSql As String = String.Empty   ' e.g. "decimal(19,4)"
    Public IsNullable As Boolean
End Class

' A view, procedure or function with its full definition.
Friend NotInheritable Class RefModule
    Public Schema As String = String.Empty
    Public Name As String = String.Empty
    Public ObjectId As Integer
    Public ObjType As String = String.Empty   ' V = view, P = procedure, otherwise function
    Public Definition As String = String.Empty
    ''' <summary>
    ''' Both SET options default to True when the source does not say otherwise.
    ''' </summary>
    Public AnsiNulls As Boolean = True
    Public QuotedIdentifier As Boolean = True
    Public ReadOnly Dependencies As New List(Of String)()

    Public ReadOnly Property Key As String
        Get
            Return Schema & "." & Name
        End Get
    End Property

    ''' <summary>
    ''' Any ObjType other than "V" or "P", including an empty string, maps to FUNCTION.
    ''' </summary>
    Public ReadOnly Property KindWord As String
        Get
            Select Case ObjType
                Case "V" : Return "VIEW"
                Case "P" : Return "PROCEDURE"
                Case Else : Return "FUNCTION"
            End Select
        End Get
    End Property
End Class
