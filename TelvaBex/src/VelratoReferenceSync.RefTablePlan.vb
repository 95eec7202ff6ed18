Imports System.Text

''' <summary>
''' Per-table sync entry (§5.1): identity, eligibility, the plan hash + staging
''' DDL + copy columns, the per-column fingerprint groups, the live/stage/source
''' fingerprints, and every per-run scratch field. Internal to the sync.
''' </summary>
Friend NotInheritable Class RefTablePlan
    Public Schema As String = String.Empty
    Public Name As String = String.Empty
    ''' <summary>Live-target drop order (FK topological).</summary>
    Public Ordinal As Integer

    ''' <summary>Eligibility (§2.1).</summary>
    Public Included As Boolean
    Public SkipReason As String = String.Empty

    ''' <summary>Plan hash.</summary>
    Public PlanHash As String = String.Empty

    ''' <summary>Staging DDL (§2.2).</summary>
    Public StageDdl As String = String.Empty

    Public CopyColumns As String = String.Empty

    ''' <summary>Per-column fingerprint groups (one BINARY_CHECKSUM per group).</summary>
    Public ReadOnly FpGroups As New List(Of String)()

    ''' <summary>
    ''' When empty, the fingerprint carries a NULL max value instead of a MAX aggregate.
    ''' </summary>
    Public MaxExpr As String = String.Empty
    Public OrderBy As String = String.Empty
    Public InsertColumns As String = String.Empty
    Public InsertSelect As String = String.Empty
    Public HasIdentity As Boolean
    Public IsLate As Boolean
    Public ExcludedInfo As String = String.Empty

    ''' <summary>Live-target fingerprint snapshot (loop-constant).</summary>
    Public LiveFp As String = String.Empty
    Public LiveStamp As DateTime?

    ''' <summary>Stage fingerprint cache.</summary>
    Public StagedFp As String = String.Empty
    Public StagedStamp As DateTime?

    ''' <summary>This run's copied row count.</summary>
    Public RowsCopied As Long

    ''' <summary>Initial pre-copy source fingerprint (the source is not re-read for verification).</summary>
    Public SourceFp As String = String.Empty
    Public SourceRows As Long

    ''' <summary>This run's table-group stamp (§5.2).</summary>
    Public Stamp As DateTime?

    ''' <summary>First-copy / schema-drift tables reload even on a stamp tie (§5.4).</summary>
    Public ForceReload As Boolean

    Public ReadOnly Property Key As String
        Get
            Return Schema & "." & Name
        End Get
    End Property

    Public ReadOnly Property StageName As String
        Get
            ' Schema and name are joined with a double underscore, so dbo and Codes give
            ' dbo__Codes inside the single staging schema.
            Return Schema & "__" & Name
        End Get
    End Property

    Public ReadOnly Property LiveQ As String
        Get
            Return VelratoReferenceSql.Q(Schema, Name)
        End Get
    End Property

    Public ReadOnly Property StageQ As String
        Get
            Return VelratoReferenceSql.Q("velrato_ref_stg", StageName)
        End Get
    End Property

    ''' <summary>Effective fingerprint: stage when present, else live.</summary>
    Public ReadOnly Property EffectiveFp As String
        Get
            ' An empty StagedFp means there is no stage fingerprint, so the live fingerprint is
            ' used instead.
            Return If(StagedFp.Length > 0, StagedFp, LiveFp)
        End Get
    End Property

    ''' <summary>Assembles a fingerprint SELECT over <paramref name="qualifiedTable"/> (fingerprint SQL is assembled, data never parameterized).</summary>
    Public Function FingerprintSql(qualifiedTable As String) As String
        ' COUNT_BIG returns bigint, which matches the Long that FingerprintFrom reads. COUNT would
        ' return int and could overflow on very large tables.
        Dim b As New StringBuilder("SELECT COUNT_BIG(*) AS c")
        For g As Integer = 0 To FpGroups.Count - 1
            ' The aliases k0, k1, ... follow FpGroups order and are read back by the same names in
            ' FingerprintFrom. Reordering or editing the groups between the query and the read
            ' would pair checksums with the wrong slots.
            b.Append(", CHECKSUM_AGG(BINARY_CHECKSUM(").Append(FpGroups(g)).Append(")) AS k").Append(g.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Column m always exists. It holds NULL when MaxExpr is empty, and the sql_variant cast
        ' gives it the same type whatever expression is used.
        b.Append(", ").Append(If(MaxExpr.Length = 0, "CAST(NULL AS sql_variant)", "CAST(MAX(" & MaxExpr & ") AS sql_variant)")).Append(" AS m FROM ").Append(qualifiedTable)
        Return b.ToString()
    End Function

    ''' <summary>Stringifies one fingerprint row; <paramref name="rows"/> returns the count.</summary>
    Public Function FingerprintFrom(row As System.Data.DataRow, ByRef rows As Long) As String
        ' The count is returned through rows and also leads the fingerprint string, so a change in
        ' row count alone changes the fingerprint.
        rows = Convert.ToInt64(row("c"), System.Globalization.CultureInfo.InvariantCulture)
        Dim s As New StringBuilder()
        s.Append(rows.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append("|")
        For g As Integer = 0 To FpGroups.Count - 1
            Dim kv As Object = row("k" & g.ToString(System.Globalization.CultureInfo.InvariantCulture))
            If g > 0 Then s.Append(",")
            ' CHECKSUM_AGG yields NULL when there are no rows, so NULL is written as "n". For
            ' example, 3 rows with k0=17 and k1 NULL give "3|17,n|" followed by m.
            s.Append(If(kv Is DBNull.Value, "n", Convert.ToString(kv, System.Globalization.CultureInfo.InvariantCulture)))
        Next
        s.Append("|").Append(VelratoReferenceSql.Stringify(row("m")))
        Return s.ToString()
    End Function

End Class
