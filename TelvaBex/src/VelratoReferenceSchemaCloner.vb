' Reads a SQL Server database catalog into a VelratoReferenceModel with one multi-result query,
' then alters a target database so that its schemas in scope match the source. ApplyDifference
' works in a fixed order: schemas and alias types, table classification and rebuild drops, removal
' of obsolete indexes and defaults, new tables and columns, modules, computed columns and
' defaults, a retry of failed modules, and indexes last. Every DDL statement goes through Exec or
' ExecBatch, which count successes in Statements and record failures in NotApplied instead of
' throwing; only lost connections propagate. A shared Ctx carries the target session, result,
' options, target collation, the critical flag and the failed indices of the last batch.
' Fingerprint hashes the in-scope part of the source model, and StoreFingerprint writes it to the
' target catalog row.
Imports System.Data.SqlClient
Imports System.Text

Partial Public NotInheritable Class VelratoReferenceSchemaCloner

    ''' <summary>
    ''' Collects one row per failed statement in ExecBatch: the zero-based statement index, the
    ''' error number and the message, which the column type cuts at 2000 characters.
    ''' </summary>
    Private Const BatchErrorsTable As String = _
        "DECLARE @e TABLE (i int, n int, m nvarchar(2000));"

    ''' <summary>
    ''' Returns one row of counts and CHECKSUM_AGG values over user tables, columns, indexes, module
    ''' definitions, defaults, computed columns, schemas and user types. It serves as a cheap change
    ''' signal, but different catalogs can produce equal checksums. The schema_id range 5 to 16383
    ''' leaves out the built-in schemas and the fixed database role schemas. CatalogSql appends this
    ''' query as its last result set.
    ''' </summary>
    Friend Shared ReadOnly Property QuickSignatureSql() As String
        Get
            Return "SELECT (SELECT COUNT_BIG(*) FROM sys.tables t WHERE t.is_ms_shipped = 0) AS nt, " & _
                   "(SELECT CHECKSUM_AGG(BINARY_CHECKSUM(s.name, t.name, c.name, c.column_id, c.user_type_id, " & _
                   "c.max_length, c.precision, c.scale, c.is_nullable, c.is_identity, c.is_computed, " & _
                   "c.collation_name)) " & _
                   " FROM sys.columns c JOIN sys.tables t ON t.object_id = c.object_id AND t.is_ms_shipped = 0 " & _
                   "JOIN sys.schemas s ON s.schema_id = t.schema_id) AS cc, " & _
                   "(SELECT CHECKSUM_AGG(BINARY_CHECKSUM(s.name, t.name, i.name, i.type, i.is_unique, " & _
                   "i.is_primary_key, i.is_unique_constraint, i.has_filter, ISNULL(i.filter_definition, N''), " & _
                   "ic.key_ordinal, ic.is_descending_key, ic.is_included_column, c.name)) " & _
                   " FROM sys.indexes i JOIN sys.tables t ON t.object_id = i.object_id AND t.is_ms_shipped = 0 " & _
                   "JOIN sys.schemas s ON s.schema_id = t.schema_id  JOIN sys.index_columns ic ON ic.object_id = " & _
                   "i.object_id AND ic.index_id = i.index_id JOIN sys.columns c ON c.object_id = ic.object_id AND " & _
                   "c.column_id = ic.column_id WHERE i.index_id > 0) AS ci, " & _
                   "(SELECT CHECKSUM_AGG(BINARY_CHECKSUM(s.name, o.name, o.type, m.definition)) " & _
                   " FROM sys.objects o JOIN sys.schemas s ON s.schema_id = o.schema_id JOIN sys.sql_modules m " & _
                   "ON m.object_id = o.object_id WHERE o.is_ms_shipped = 0 AND o.type IN ('V','FN','IF','TF','P')" & _
                   ") AS cm, " & _
                   "(SELECT CHECKSUM_AGG(BINARY_CHECKSUM(d.name, d.definition, s.name, t.name, d.parent_column_id)) " & _
                   " FROM sys.default_constraints d JOIN sys.tables t ON t.object_id = d.parent_object_id AND " & _
                   "t.is_ms_shipped = 0 JOIN sys.schemas s ON s.schema_id = t.schema_id) AS cd, " & _
                   "(SELECT CHECKSUM_AGG(BINARY_CHECKSUM(s.name, t.name, x.name, x.definition, x.is_persisted)) " & _
                   " FROM sys.computed_columns x JOIN sys.tables t ON t.object_id = x.object_id AND " & _
                   "t.is_ms_shipped = 0 JOIN sys.schemas s ON s.schema_id = t.schema_id) AS cp, " & _
                   "(SELECT COUNT_BIG(*) FROM sys.schemas WHERE schema_id > 4 AND schema_id < 16384) AS ns, " & _
                   "(SELECT COUNT_BIG(*) FROM sys.types WHERE is_user_defined = 1) AS nty"
        End Get
    End Property

    ''' <summary>
    ''' Writes every column of the row as name=value; in column order, using invariant culture and
    ''' "n" for a null. For example, nt 12 and a null cc give "nt=12;cc=n;".
    ''' </summary>
    Friend Shared Function QuickSignatureText(row As DataRow) As String
        Dim sb As New StringBuilder()
        For Each dc As DataColumn In row.Table.Columns
            sb.Append(dc.ColumnName).Append("=").Append(If(row.IsNull(dc), "n", Convert.ToString(row(dc), System.Globalization.CultureInfo.InvariantCulture))).Append(";")
        Next
        Return sb.ToString()
    End Function

    Private Shared Function CatalogSql() As String
        ' The result sets come back in this order, and ReadModel reads them by position: metadata,
        ' schemas (dbo is listed by name because its id is below the range), alias types, tables,
        ' columns, indexes, index columns, defaults, check constraints, modules, dependencies,
        ' counts of objects that are not copied, and the quick signature. Index columns are sorted
        ' so that key columns come first in key_ordinal order and included columns follow. The
        ' ORDER BY clauses must keep that sort.
        Return _
            "SET NOCOUNT ON; " & _
            "SELECT CAST(SERVERPROPERTY('ProductVersion') AS nvarchar(50)) AS ver, " & _
            "CAST(DATABASEPROPERTYEX(DB_NAME(), 'Collation') AS nvarchar(128)) AS coll, " & _
            "@@SERVERNAME AS srv, DB_NAME() AS db; " & _
            "SELECT name FROM sys.schemas WHERE (schema_id > 4 AND schema_id < 16384) OR name = N'dbo'; " & _
            "SELECT s.name AS sch, t.name AS nm, bt.name AS base, t.max_length AS ml, t.precision AS pr, " & _
            "t.scale AS sc, t.is_nullable AS nl " & _
            " FROM sys.types t JOIN sys.schemas s ON s.schema_id = t.schema_id JOIN sys.types bt ON " & _
            "bt.user_type_id = t.system_type_id  WHERE t.is_user_defined = 1 AND t.is_assembly_type = 0 AND " & _
            "t.is_table_type = 0; " & _
            "SELECT t.object_id AS oid, s.name AS sch, t.name AS nm FROM sys.tables t JOIN sys.schemas s ON " & _
            "s.schema_id = t.schema_id WHERE t.is_ms_shipped = 0 ORDER BY s.name, t.name; " & _
            "SELECT c.object_id AS oid, c.column_id AS cid, c.name AS nm, ty.name AS tname, ts.name AS tschema, " & _
            "ty.is_user_defined AS udt, bt.name AS base, c.max_length AS ml, c.precision AS pr, c.scale AS sc, " & _
            " c.is_nullable AS nl, c.collation_name AS coll, c.is_identity AS idn, " & _
            "CAST(ic.seed_value AS bigint) AS seed, CAST(ic.increment_value AS bigint) AS incr, c.is_computed " & _
            "AS cmp,  cc.definition AS cdef, cc.is_persisted AS cper " & _
            " FROM sys.columns c JOIN sys.tables t ON t.object_id = c.object_id AND t.is_ms_shipped = 0 " & _
            " JOIN sys.types ty ON ty.user_type_id = c.user_type_id JOIN sys.schemas ts ON ts.schema_id = " & _
            "ty.schema_id LEFT JOIN sys.types bt ON bt.user_type_id = ty.system_type_id  LEFT JOIN " & _
            "sys.identity_columns ic ON ic.object_id = c.object_id AND ic.column_id = c.column_id LEFT JOIN " & _
            "sys.computed_columns cc ON cc.object_id = c.object_id AND cc.column_id = c.column_id  ORDER BY " & _
            "c.object_id, c.column_id; " & _
            "SELECT i.object_id AS oid, i.index_id AS iid, i.name AS nm, i.type AS typ, i.is_unique AS uq, " & _
            "i.is_primary_key AS pk, i.is_unique_constraint AS uc, i.has_filter AS hf, i.filter_definition AS " & _
            "fd, i.is_disabled AS dis  FROM sys.indexes i JOIN sys.tables t ON t.object_id = i.object_id AND " & _
            "t.is_ms_shipped = 0 WHERE i.index_id > 0 AND i.is_hypothetical = 0 ORDER BY i.object_id, i.index_id; " & _
            "SELECT ic.object_id AS oid, ic.index_id AS iid, ic.key_ordinal AS ko, ic.is_descending_key AS dsc, " & _
            "ic.is_included_column AS inc, c.name AS cn  FROM sys.index_columns ic JOIN sys.tables t ON " & _
            "t.object_id = ic.object_id AND t.is_ms_shipped = 0 JOIN sys.columns c ON c.object_id = ic.object_id " & _
            "AND c.column_id = ic.column_id  WHERE ic.index_id > 0 ORDER BY ic.object_id, ic.index_id, " & _
            "ic.is_included_column, ic.key_ordinal, ic.index_column_id; " & _
            "SELECT d.parent_object_id AS oid, d.parent_column_id AS cid, d.name AS nm, d.definition AS def FROM " & _
            "sys.default_constraints d JOIN sys.tables t ON t.object_id = d.parent_object_id AND t.is_ms_shipped " & _
            "= 0; " & _
            "SELECT k.parent_object_id AS oid, k.name AS nm, k.definition AS def, k.is_disabled AS dis FROM " & _
            "sys.check_constraints k JOIN sys.tables t ON t.object_id = k.parent_object_id AND t.is_ms_shipped = " & _
            "0; " & _
            "SELECT o.object_id AS oid, s.name AS sch, o.name AS nm, o.type AS typ, m.definition AS def, " & _
            "m.uses_ansi_nulls AS an, m.uses_quoted_identifier AS qi  FROM sys.objects o JOIN sys.schemas s ON " & _
            "s.schema_id = o.schema_id JOIN sys.sql_modules m ON m.object_id = o.object_id WHERE " & _
            "o.is_ms_shipped = 0 AND o.type IN ('V','FN','IF','TF','P'); " & _
            "SELECT ro.object_id AS rid, rs.name AS rsch, ro.name AS rnm, ro.type AS rtyp, " & _
            "d.referenced_schema_name AS xsch, d.referenced_entity_name AS xnm  FROM " & _
            "sys.sql_expression_dependencies d JOIN sys.objects ro ON ro.object_id = d.referencing_id JOIN " & _
            "sys.schemas rs ON rs.schema_id = ro.schema_id  WHERE d.referencing_class = 1 AND " & _
            "d.referenced_database_name IS NULL AND d.referenced_schema_name IS NOT NULL AND ro.is_ms_shipped = " & _
            "0 AND ro.type IN ('V','FN','IF','TF','P','U','D','C'); " & _
            "SELECT N'triggers (not copied by design)' AS k, COUNT_BIG(*) AS n FROM sys.triggers WHERE " & _
            "parent_class = 1 AND is_ms_shipped = 0  UNION ALL SELECT N'synonyms', COUNT_BIG(*) FROM " & _
            "sys.synonyms  UNION ALL SELECT N'sequences', COUNT_BIG(*) FROM sys.sequences  UNION ALL SELECT " & _
            "N'CLR objects', COUNT_BIG(*) FROM sys.objects WHERE type IN ('FS','FT','PC','AF') AND " & _
            "is_ms_shipped = 0  UNION ALL SELECT N'indexes of an unsupported type (columnstore / xml / spatial / " & _
            "hash)', COUNT_BIG(*) FROM sys.indexes i JOIN sys.tables t ON t.object_id = i.object_id AND " & _
            "t.is_ms_shipped = 0 WHERE i.index_id > 0 AND i.type NOT IN (1, 2)  UNION ALL SELECT N'partitioned " & _
            "index columns', COUNT_BIG(*) FROM sys.index_columns WHERE partition_ordinal > 0 AND object_id IN (" & _
            "SELECT object_id FROM sys.tables WHERE is_ms_shipped = 0)  UNION ALL SELECT N'table types', " & _
            "COUNT_BIG(*) FROM sys.table_types WHERE is_user_defined = 1  UNION ALL SELECT N'CLR types', " & _
            "COUNT_BIG(*) FROM sys.types WHERE is_assembly_type = 1 AND is_user_defined = 1  UNION ALL SELECT " & _
            "N'encrypted modules', COUNT_BIG(*) FROM sys.sql_modules m JOIN sys.objects o ON o.object_id = " & _
            "m.object_id WHERE o.is_ms_shipped = 0 AND m.definition IS NULL AND o.type IN " & _
            "('V','FN','IF','TF','P');" & QuickSignatureSql & ";"
    End Function

    ''' <summary>
    ''' A single FillSet call fetches the whole catalog. Lookups keyed by object id, and by
    ''' "objectId/columnId" or "objectId/indexId", then attach columns, indexes, index columns,
    ''' defaults and checks to their tables. Tables in the velrato_ref schemas never enter byId, so
    ''' every row belonging to them is skipped when the lookup misses.
    ''' </summary>
    Friend Shared Function ReadModel(db As VelratoReferenceDb, opt As SilaReferenceOptions) As VelratoReferenceModel
        Dim ds As DataSet = db.FillSet(CatalogSql(), opt.CommandTimeoutSeconds, Nothing)
        Dim m As New VelratoReferenceModel()

        ' The metadata query selects only scalar expressions, so it yields exactly one row.
        Dim meta As DataRow = ds.Tables(0).Rows(0)
        m.ServerVersion = Convert.ToString(meta("ver"), System.Globalization.CultureInfo.InvariantCulture)
        m.Collation = Convert.ToString(meta("coll"), System.Globalization.CultureInfo.InvariantCulture)
        m.ServerName = Convert.ToString(meta("srv"), System.Globalization.CultureInfo.InvariantCulture)
        m.DatabaseName = Convert.ToString(meta("db"), System.Globalization.CultureInfo.InvariantCulture)

        ' The velrato_ref and velrato_ref_stg schemas, along with their tables and modules,
        ' are kept out of the model.
        For Each r As DataRow In ds.Tables(1).Rows
            Dim s As String = Convert.ToString(r("name"), System.Globalization.CultureInfo.InvariantCulture)
            If Not s.Equals("velrato_ref", StringComparison.OrdinalIgnoreCase) AndAlso _
               Not s.Equals("velrato_ref_stg", StringComparison.OrdinalIgnoreCase) Then m.Schemas.Add(s)
        Next

        For Each r As DataRow In ds.Tables(2).Rows
            Dim ty As New RefAliasType()
            ty.Schema = Convert.ToString(r("sch"), System.Globalization.CultureInfo.InvariantCulture)
            ty.Name = Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture)
            ty.IsNullable = Convert.ToBoolean(r("nl"), System.Globalization.CultureInfo.InvariantCulture)
            ' Alias types keep their rendered base type; for example, base nvarchar with
            ' max_length 100 becomes nvarchar(50).
            ty.BaseSql = RenderType(Convert.ToString(r("base"), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt32(r("ml"), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt32(r("pr"), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt32(r("sc"), System.Globalization.CultureInfo.InvariantCulture))
            m.Types.Add(ty)
        Next

        Dim byId As New Dictionary(Of Integer, RefTable)()
        For Each r As DataRow In ds.Tables(3).Rows
            Dim t As New RefTable()
            t.ObjectId = Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture)
            t.Schema = Convert.ToString(r("sch"), System.Globalization.CultureInfo.InvariantCulture)
            t.Name = Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture)
            If t.Schema.Equals("velrato_ref", StringComparison.OrdinalIgnoreCase) OrElse t.Schema.Equals("velrato_ref_stg", StringComparison.OrdinalIgnoreCase) Then Continue For
            m.Tables.Add(t)
            m.TableMap(t.Key) = t
            byId(t.ObjectId) = t
        Next

        Dim colById As New Dictionary(Of String, RefColumn)()
        For Each r As DataRow In ds.Tables(4).Rows
            Dim t As RefTable = Nothing
            ' This lookup works as a filter: only rows of tables kept above get a column.
            If Not byId.TryGetValue(Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture), t) Then Continue For
            Dim c As New RefColumn()
            c.ColumnId = Convert.ToInt32(r("cid"), System.Globalization.CultureInfo.InvariantCulture)
            c.Name = Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture)
            Dim typeName As String = Convert.ToString(r("tname"), System.Globalization.CultureInfo.InvariantCulture)
            Dim udt As Boolean = Convert.ToBoolean(r("udt"), System.Globalization.CultureInfo.InvariantCulture)
            ' The base type comes from a LEFT JOIN on system_type_id and falls back to the type
            ' name when it is null. It is lowercased so that later comparisons such as "timestamp"
            ' are exact.
            c.BaseType = (If(r.IsNull("base"), typeName, Convert.ToString(r("base"), System.Globalization.CultureInfo.InvariantCulture))).ToLowerInvariant()
            c.MaxLength = Convert.ToInt32(r("ml"), System.Globalization.CultureInfo.InvariantCulture)
            c.Precision = Convert.ToInt32(r("pr"), System.Globalization.CultureInfo.InvariantCulture)
            c.Scale = Convert.ToInt32(r("sc"), System.Globalization.CultureInfo.InvariantCulture)
            c.IsNullable = Convert.ToBoolean(r("nl"), System.Globalization.CultureInfo.InvariantCulture)
            c.Collation = If(r.IsNull("coll"), String.Empty, Convert.ToString(r("coll"), System.Globalization.CultureInfo.InvariantCulture))
            c.IsIdentity = Convert.ToBoolean(r("idn"), System.Globalization.CultureInfo.InvariantCulture)
            If c.IsIdentity Then
                ' A null seed or increment is treated as 1.
                c.Seed = If(r.IsNull("seed"), 1L, Convert.ToInt64(r("seed"), System.Globalization.CultureInfo.InvariantCulture))
                c.Increment = If(r.IsNull("incr"), 1L, Convert.ToInt64(r("incr"), System.Globalization.CultureInfo.InvariantCulture))
            End If
            c.IsComputed = Convert.ToBoolean(r("cmp"), System.Globalization.CultureInfo.InvariantCulture)
            If c.IsComputed Then
                c.ComputedDef = If(r.IsNull("cdef"), String.Empty, Convert.ToString(r("cdef"), System.Globalization.CultureInfo.InvariantCulture))
                c.ComputedPersisted = Not r.IsNull("cper") AndAlso Convert.ToBoolean(r("cper"), System.Globalization.CultureInfo.InvariantCulture)
            End If
            ' The system name of rowversion is timestamp. The add-column step uses this flag to
            ' skip the temporary default, because the server fills rowversion values itself.
            c.IsRowVersion = (c.BaseType = "timestamp")
            If udt Then
                ' Alias-typed columns refer to the type by its quoted two-part name, so
                ' ApplyDifference creates the types before any table.
                c.TypeSql = VelratoReferenceSql.Q(Convert.ToString(r("tschema"), System.Globalization.CultureInfo.InvariantCulture), typeName)
            Else
                c.TypeSql = RenderType(typeName, c.MaxLength, c.Precision, c.Scale)
            End If
            t.Columns.Add(c)
            ' The key joins two integers, e.g. object 101 and column 3 give "101/3". The defaults
            ' loop uses this key to find the column.
            colById(t.ObjectId.ToString(System.Globalization.CultureInfo.InvariantCulture) & "/" & c.ColumnId.ToString(System.Globalization.CultureInfo.InvariantCulture)) = c
        Next

        Dim ixById As New Dictionary(Of String, RefIndex)()
        For Each r As DataRow In ds.Tables(5).Rows
            Dim t As RefTable = Nothing
            If Not byId.TryGetValue(Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture), t) Then Continue For
            Dim ix As New RefIndex()
            ix.IndexId = Convert.ToInt32(r("iid"), System.Globalization.CultureInfo.InvariantCulture)
            ix.Name = Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture)
            ix.IndexType = Convert.ToInt32(r("typ"), System.Globalization.CultureInfo.InvariantCulture)
            ix.IsUnique = Convert.ToBoolean(r("uq"), System.Globalization.CultureInfo.InvariantCulture)
            ix.IsPrimaryKey = Convert.ToBoolean(r("pk"), System.Globalization.CultureInfo.InvariantCulture)
            ix.IsUniqueConstraint = Convert.ToBoolean(r("uc"), System.Globalization.CultureInfo.InvariantCulture)
            ix.Filter = If(Convert.ToBoolean(r("hf"), System.Globalization.CultureInfo.InvariantCulture) AndAlso Not r.IsNull("fd"), Convert.ToString(r("fd"), System.Globalization.CultureInfo.InvariantCulture), String.Empty)
            ix.IsDisabled = Convert.ToBoolean(r("dis"), System.Globalization.CultureInfo.InvariantCulture)
            t.Indexes.Add(ix)
            ixById(t.ObjectId.ToString(System.Globalization.CultureInfo.InvariantCulture) & "/" & ix.IndexId.ToString(System.Globalization.CultureInfo.InvariantCulture)) = ix
        Next

        For Each r As DataRow In ds.Tables(6).Rows
            Dim ix As RefIndex = Nothing
            ' Rows arrive sorted, so Keys holds the key columns in key order and Included holds
            ' the included columns in catalog order.
            If Not ixById.TryGetValue(Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & "/" & Convert.ToInt32(r("iid"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture), ix) Then Continue For
            If Convert.ToBoolean(r("inc"), System.Globalization.CultureInfo.InvariantCulture) Then
                ix.Included.Add(Convert.ToString(r("cn"), System.Globalization.CultureInfo.InvariantCulture))
            Else
                Dim kc As New RefIndexColumn()
                kc.Name = Convert.ToString(r("cn"), System.Globalization.CultureInfo.InvariantCulture)
                kc.Descending = Convert.ToBoolean(r("dsc"), System.Globalization.CultureInfo.InvariantCulture)
                ix.Keys.Add(kc)
            End If
        Next

        For Each r As DataRow In ds.Tables(7).Rows
            Dim c As RefColumn = Nothing
            ' A column carries at most one default constraint. Its name and definition are stored
            ' on the column itself.
            If Not colById.TryGetValue(Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & "/" & Convert.ToInt32(r("cid"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture), c) Then Continue For
            c.DefaultName = Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture)
            c.DefaultDef = Convert.ToString(r("def"), System.Globalization.CultureInfo.InvariantCulture)
        Next

        For Each r As DataRow In ds.Tables(8).Rows
            Dim t As RefTable = Nothing
            If byId.TryGetValue(Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture), t) Then
                ' Each check is stored as an array of name, definition, and "1" or "0" for
                ' disabled.
                t.Checks.Add(New String() {Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(r("def"), System.Globalization.CultureInfo.InvariantCulture), If(Convert.ToBoolean(r("dis"), System.Globalization.CultureInfo.InvariantCulture), "1", "0")})
            End If
        Next

        For Each r As DataRow In ds.Tables(9).Rows
            ' A null definition means the module is encrypted. It is left out of the model and
            ' counted as an encrypted module in the unsupported list.
            If r.IsNull("def") Then Continue For
            Dim md As New RefModule()
            md.ObjectId = Convert.ToInt32(r("oid"), System.Globalization.CultureInfo.InvariantCulture)
            md.Schema = Convert.ToString(r("sch"), System.Globalization.CultureInfo.InvariantCulture)
            md.Name = Convert.ToString(r("nm"), System.Globalization.CultureInfo.InvariantCulture)
            If md.Schema.Equals("velrato_ref", StringComparison.OrdinalIgnoreCase) OrElse md.Schema.Equals("velrato_ref_stg", StringComparison.OrdinalIgnoreCase) Then Continue For
            ' sys.objects.type is char(2), so Trim turns "P " into "P".
            md.ObjType = Convert.ToString(r("typ"), System.Globalization.CultureInfo.InvariantCulture).Trim()
            md.Definition = Convert.ToString(r("def"), System.Globalization.CultureInfo.InvariantCulture)
            md.AnsiNulls = Convert.ToBoolean(r("an"), System.Globalization.CultureInfo.InvariantCulture)
            md.QuotedIdentifier = Convert.ToBoolean(r("qi"), System.Globalization.CultureInfo.InvariantCulture)
            m.Modules.Add(md)
            m.ModuleMap(md.Key) = md
        Next

        For Each r As DataRow In ds.Tables(10).Rows
            Dim rsch As String = Convert.ToString(r("rsch"), System.Globalization.CultureInfo.InvariantCulture)
            Dim rnm As String = Convert.ToString(r("rnm"), System.Globalization.CultureInfo.InvariantCulture)
            Dim xsch As String = Convert.ToString(r("xsch"), System.Globalization.CultureInfo.InvariantCulture)
            Dim xnm As String = Convert.ToString(r("xnm"), System.Globalization.CultureInfo.InvariantCulture)
            ' Every dependency row is kept for ComputeScope, including references from tables,
            ' defaults and checks. The array holds referencing schema, name and type, then
            ' referenced schema and name.
            m.SchemaDependencies.Add(New String() {rsch, rnm, Convert.ToString(r("rtyp"), System.Globalization.CultureInfo.InvariantCulture).Trim(), xsch, xnm})
            Dim md As RefModule = Nothing
            ' Only edges between two modules in this model become Dependencies, each added once.
            ' Visit uses them to order module creation.
            If m.ModuleMap.TryGetValue(rsch & "." & rnm, md) AndAlso m.ModuleMap.ContainsKey(xsch & "." & xnm) AndAlso Not md.Dependencies.Contains(xsch & "." & xnm) Then md.Dependencies.Add(xsch & "." & xnm)
        Next

        For Each r As DataRow In ds.Tables(11).Rows
            ' Only categories with a nonzero count are listed, e.g. "synonyms: 3".
            If Convert.ToInt64(r("n"), System.Globalization.CultureInfo.InvariantCulture) > 0 Then m.Unsupported.Add(Convert.ToString(r("k"), System.Globalization.CultureInfo.InvariantCulture) & ": " & Convert.ToInt64(r("n"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next

        ' The last result set is the QuickSignatureSql row.
        m.QuickSignature = QuickSignatureText(ds.Tables(12).Rows(0))
        Return m
    End Function

    ''' <summary>
    ''' Builds the SQL type text from catalog sizes. max_length is in bytes and -1 means max, so
    ''' nvarchar with 200 gives nvarchar(100) and varbinary with -1 gives varbinary(max). Decimal
    ''' gives decimal(18,2) from precision 18 and scale 2. Date-time types take the scale as
    ''' fractional precision, e.g. datetime2(7). A float with precision 53 or 0 prints as plain
    ''' float, while precision 24 gives float(24). Any other type name is returned bare and
    ''' lowercased.
    ''' </summary>
    Friend Shared Function RenderType(typeName As String, maxLength As Integer, precision As Integer, scale As Integer) As String
        Select Case typeName.ToLowerInvariant()
            Case "char", "varchar", "binary", "varbinary"
                Return typeName.ToLowerInvariant() & "(" & If(maxLength = -1, "max", maxLength.ToString(System.Globalization.CultureInfo.InvariantCulture)) & ")"
            Case "nchar", "nvarchar"
                Return typeName.ToLowerInvariant() & "(" & If(maxLength = -1, "max", (maxLength \ 2).ToString(System.Globalization.CultureInfo.InvariantCulture)) & ")"
            Case "decimal", "numeric"
                Return typeName.ToLowerInvariant() & "(" & precision.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & scale.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            Case "datetime2", "datetimeoffset", "time"
                Return typeName.ToLowerInvariant() & "(" & scale.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            Case "float"
                Return If(precision = 53 OrElse precision = 0, "float", "float(" & precision.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
            Case Else
                Return typeName.ToLowerInvariant()
        End Select
    End Function

    ''' <summary>
    ''' Scope starts with the policy schemas that exist in the source. It then grows to a fixed
    ''' point by adding every existing schema that an in-scope object references. For example, with
    ''' policy {sales}, a view in sales that reads ref.t and a function in ref that calls util.f,
    ''' the loop adds ref and util, possibly over two passes. The loop ends because scope only grows
    ''' and is bounded by existing, which also keeps the velrato_ref schemas out.
    ''' </summary>
    Private Shared Function ComputeScope(sm As VelratoReferenceModel, policy As VelratoReferencePolicy, res As SilaReferenceSchemaResult) As HashSet(Of String)
        Dim scope As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim existing As New HashSet(Of String)(sm.Schemas, StringComparer.OrdinalIgnoreCase)
        For Each s As String In policy.CloneSchemas
            If existing.Contains(s) Then scope.Add(s)
        Next
        Dim grew As Boolean = True
        Do While grew
            grew = False
            For Each d As String() In sm.SchemaDependencies
                If scope.Contains(d(0)) AndAlso Not scope.Contains(d(3)) AndAlso existing.Contains(d(3)) Then
                    scope.Add(d(3))
                    ' Each added schema records the first referencing object that pulled it in.
                    res.DependencySchemas.Add(d(3) & " (needed by " & d(0) & "." & d(1) & ")")
                    grew = True
                End If
            Next
        Loop
        For Each s As String In sm.Schemas
            If Not scope.Contains(s) Then res.NotClonedSchemas.Add(s)
        Next
        For Each u As String In sm.Unsupported
            res.NotPortable.Add(u)
        Next
        Return scope
    End Function

    ''' <summary>
    ''' Every in-scope table, column, index, module and alias type becomes one line with a type
    ''' prefix. Sorting with an ordinal comparison makes the hash independent of catalog order.
    ''' Column lines include column_id, so reordering columns changes the fingerprint. Module
    ''' definitions are hashed after Norm, so line endings and surrounding whitespace do not change
    ''' the result.
    ''' </summary>
    Private Shared Function Fingerprint(sm As VelratoReferenceModel, scope As HashSet(Of String)) As String
        Dim parts As New List(Of String)()
        For Each t As RefTable In sm.Tables
            If Not scope.Contains(t.Schema) Then Continue For
            parts.Add("T|" & t.Key)
            For Each c As RefColumn In t.Columns
                parts.Add("C|" & t.Key & "|" & c.Name & "|" & c.ColumnId.ToString(System.Globalization.CultureInfo.InvariantCulture) & "|" & c.Signature() & "|" & c.DefaultName & "|" & c.DefaultDef)
            Next
            For Each i As RefIndex In t.Indexes
                parts.Add("I|" & t.Key & "|" & i.Name & "|" & i.Signature())
            Next
        Next
        For Each m As RefModule In sm.Modules
            If scope.Contains(m.Schema) Then parts.Add("M|" & m.Key & "|" & m.ObjType & "|" & VelratoReferenceSql.Sha256Hex(Norm(m.Definition)))
        Next
        For Each a As RefAliasType In sm.Types
            If scope.Contains(a.Schema) Then parts.Add("Y|" & a.Schema & "." & a.Name & "|" & a.BaseSql & "|" & a.IsNullable.ToString())
        Next
        parts.Sort(StringComparer.Ordinal)
        Return VelratoReferenceSql.Sha256Hex(String.Join(vbLf, parts))
    End Function

    ''' <summary>
    ''' Every definition comparison in this class goes through Norm. Nothing becomes empty, CRLF
    ''' becomes LF, and outer whitespace is trimmed, so "x\r\n" and "x" compare equal.
    ''' </summary>
    Private Shared Function Norm(text As String) As String
        If text Is Nothing Then Return String.Empty
        Return text.Replace(vbCrLf, vbLf).Trim()
    End Function

    ''' <summary>
    ''' The fingerprint is written only when velrato_ref.Catalog exists and the run finished Ok,
    ''' and only to the row with Id 1.
    ''' </summary>
    Private Shared Sub StoreFingerprint(tgt As VelratoReferenceDb, res As SilaReferenceSchemaResult)
        If tgt.Scalar("SELECT OBJECT_ID(N'velrato_ref.Catalog')") Is Nothing Then Return
        If res.Status <> VelratoReferenceStatus.Ok Then Return
        ' If no row has Id 1, the UPDATE changes nothing and raises no error.
        tgt.NonQuery("UPDATE velrato_ref.Catalog SET SchemaFingerprint = @f, QuickSignature = @q WHERE Id = 1", 0, New SqlParameter() { _
            New SqlParameter("@f", SqlDbType.NVarChar, 64) With {.Value = res.SchemaFingerprint}, _
            New SqlParameter("@q", SqlDbType.NVarChar, 1000) With {.Value = res.QuickSignature}})
    End Sub

    ''' <summary>
    ''' Holds the state of one ApplyDifference call. Critical is set by any failed critical Exec.
    ''' BatchFailed holds the zero-based indices of the failed statements from the most recent
    ''' ExecBatch and is cleared at the start of each batch, so callers read it before the next
    ''' batch.
    ''' </summary>
    Private NotInheritable Class Ctx
        Public Tgt As VelratoReferenceDb
        Public Res As SilaReferenceSchemaResult
        Public Opt As SilaReferenceOptions
        Public TargetCollation As String
        Public Critical As Boolean
        Public BatchFailed As New List(Of Integer)()
    End Class

    ''' <summary>
    ''' The order is required by the dependencies. Schemas and types come before tables that use
    ''' them. Tables and columns come before modules. Computed columns and defaults come after the
    ''' first module pass, because their expressions can call functions. Modules that failed are
    ''' retried once those columns exist, and indexes come last because they can cover computed
    ''' columns. The critical result is copied back through the ByRef parameter at the end.
    ''' </summary>
    Private Shared Sub ApplyDifference(sm As VelratoReferenceModel, tm As VelratoReferenceModel, scope As HashSet(Of String), tgt As VelratoReferenceDb, opt As SilaReferenceOptions, res As SilaReferenceSchemaResult, ByRef critical As Boolean)
        Dim cx As New Ctx() With {.Tgt = tgt, .Res = res, .Opt = opt, .TargetCollation = tm.Collation}
        Dim tschemas As New HashSet(Of String)(tm.Schemas, StringComparer.OrdinalIgnoreCase)
        Dim ttypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each ty As RefAliasType In tm.Types
            ttypes.Add(ty.Schema & "." & ty.Name)
        Next

        For Each s As String In sm.Schemas
            If scope.Contains(s) AndAlso Not tschemas.Contains(s) Then
                ' Schema and type creation are critical: a failure marks the run as SchemaFailed.
                If Exec(cx, "CREATE SCHEMA " & VelratoReferenceSql.Q(s), "schema " & s, True) Then res.SchemasCreated.Add(s)
            End If
        Next
        For Each ty As RefAliasType In sm.Types
            If scope.Contains(ty.Schema) AndAlso Not ttypes.Contains(ty.Schema & "." & ty.Name) Then
                ' For example, an alias with BaseSql varchar(20) that is not nullable gives
                ' "CREATE TYPE <quoted name> FROM varchar(20) NOT NULL".
                Dim decl As String = "CREATE TYPE " & VelratoReferenceSql.Q(ty.Schema, ty.Name) & " FROM " & ty.BaseSql & (If(ty.IsNullable, " NULL", " NOT NULL"))
                If Exec(cx, decl, "type " & ty.Schema & "." & ty.Name, True) Then res.TypesCreated.Add(ty.Schema & "." & ty.Name)
            End If
        Next

        Dim toCreate As New List(Of RefTable)()
        Dim toRebuild As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim addColumns As New List(Of KeyValuePair(Of RefTable, RefColumn))()
        For Each t As RefTable In sm.Tables
            If Not scope.Contains(t.Schema) Then Continue For
            Dim tt As RefTable = Nothing
            If Not tm.TableMap.TryGetValue(t.Key, tt) Then
                toCreate.Add(t)
                Continue For
            End If
            Dim mismatch As Boolean = False
            For Each c As RefColumn In t.Columns
                Dim tc As RefColumn = tt.FindColumn(c.Name)
                If tc Is Nothing Then
                    ' Missing computed columns are skipped here; the computed-column step adds
                    ' them after the modules.
                    If c.IsComputed Then Continue For
                    ' A missing identity column marks the table for a rebuild instead of being
                    ' added with ALTER TABLE.
                    If c.IsIdentity Then
                        mismatch = True
                    Else
                        addColumns.Add(New KeyValuePair(Of RefTable, RefColumn)(t, c))
                    End If
                ElseIf c.IsComputed Then
                    ' A computed column differs when the target column is not computed, when its
                    ' normalized definition differs, or when its persisted flag differs. Any of
                    ' these rebuilds the table.
                    If Not tc.IsComputed OrElse Not String.Equals(Norm(tc.ComputedDef), Norm(c.ComputedDef), StringComparison.Ordinal) OrElse tc.ComputedPersisted <> c.ComputedPersisted Then mismatch = True
                ElseIf tc.IsComputed Then
                    mismatch = True
                ElseIf Not String.Equals(tc.Signature(), c.Signature(), StringComparison.Ordinal) Then
                    mismatch = True
                End If
            Next
            ' Extra target columns of tables that are not rebuilt, and extra tables, are never
            ' dropped; they are only reported as kept.
            For Each tc As RefColumn In tt.Columns
                If Not mismatch AndAlso t.FindColumn(tc.Name) Is Nothing Then res.KeptColumns.Add(t.Key & "." & tc.Name)
            Next
            If mismatch Then toRebuild.Add(t.Key)
        Next
        For Each tt As RefTable In tm.Tables
            ' Target tables that are in scope but absent from the source are listed as kept.
            If scope.Contains(tt.Schema) AndAlso Not sm.TableMap.ContainsKey(tt.Key) Then res.KeptTables.Add(tt.Key)
        Next
        ' A rebuilt table is recreated only if its drop succeeded. It is counted under
        ' TablesRebuilt, not TablesCreated, and its row in velrato_ref.TableState is deleted.
        For Each k As String In toRebuild.ToList()
            Dim tt As RefTable = tm.TableMap(k)
            If Exec(cx, "DROP TABLE " & VelratoReferenceSql.Q(tt.Schema, tt.Name), "drop table " & k, True) Then
                res.TablesRebuilt.Add(k)
                toCreate.Add(sm.TableMap(k))
                ' The recreated table gets all of its columns from CREATE TABLE, so queued ADD
                ' COLUMN entries for it are removed. The match is by reference to the source table
                ' object.
                addColumns.RemoveAll(Function(p) p.Key Is sm.TableMap(k))
                ' The tracking row of the dropped table is removed so that it no longer describes
                ' the old table.
                ForgetTableState(tgt, tt.Schema, tt.Name)
            Else
                ' The loop runs over a ToList copy, so this Remove does not break the enumeration.
                ' Removing the key makes the later steps treat the table as existing and unchanged
                ' in shape.
                toRebuild.Remove(k)
                For Each tc As RefColumn In tt.Columns
                    If sm.TableMap(k).FindColumn(tc.Name) Is Nothing Then res.KeptColumns.Add(k & "." & tc.Name)
                Next
            End If
        Next

        ' Collects the in-scope tables that exist in the target and were not rebuilt. The loop
        ' that follows drops their obsolete indexes and default constraints.
        Dim droppedDefaults As New List(Of RefTable)()
        For Each t As RefTable In sm.Tables
            Dim tt As RefTable = Nothing
            If Not scope.Contains(t.Schema) OrElse Not tm.TableMap.TryGetValue(t.Key, tt) OrElse toRebuild.Contains(t.Key) Then Continue For
            droppedDefaults.Add(t)
        Next
        For Each t As RefTable In droppedDefaults
            Dim tt As RefTable = tm.TableMap(t.Key)
            Dim dropStatements As New List(Of String)()

            Dim wantedIx As New Dictionary(Of String, RefIndex)(StringComparer.OrdinalIgnoreCase)
            For Each ix As RefIndex In t.Indexes
                wantedIx(ix.Name) = ix
            Next
            For Each ix As RefIndex In tt.Indexes
                Dim wantedIndex As RefIndex = Nothing
                ' A target index is dropped when the source has no index of that name, when the
                ' signatures differ, or when the source index type is unsupported. An unsupported
                ' source index is therefore dropped here and later reported as not portable, not
                ' recreated.
                If Not wantedIx.TryGetValue(ix.Name, wantedIndex) OrElse Not String.Equals(wantedIndex.Signature(), ix.Signature(), StringComparison.Ordinal) OrElse Not SupportedIndex(wantedIndex) Then
                    dropStatements.Add(DropIndexSql(tt, ix))
                    ' IndexesDropped and ConstraintsDropped are recorded when the statement is
                    ' queued, before the batch runs.
                    res.IndexesDropped.Add(t.Key & "." & ix.Name)
                End If
            Next

            For Each c As RefColumn In tt.Columns
                If c.DefaultName.Length = 0 Then Continue For
                Dim wc As RefColumn = t.FindColumn(c.Name)
                ' A default is dropped when its column is gone or now computed, or when its name
                ' or normalized definition differs. The defaults step adds the source version back
                ' later.
                If wc Is Nothing OrElse wc.IsComputed OrElse Not String.Equals(wc.DefaultName, c.DefaultName, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(Norm(wc.DefaultDef), Norm(c.DefaultDef), StringComparison.Ordinal) Then
                    dropStatements.Add("ALTER TABLE " & VelratoReferenceSql.Q(tt.Schema, tt.Name) & " DROP CONSTRAINT " & VelratoReferenceSql.Q(c.DefaultName))
                    res.ConstraintsDropped.Add(t.Key & "." & c.DefaultName)
                End If
            Next
            If dropStatements.Count > 0 Then
                ' All drops for a table run in one round trip. Each drop has its own TRY block, so
                ' one failure does not stop the rest.
                ExecBatch(cx, dropStatements, "drop obsolete of " & t.Key)
            End If
        Next

        For Each t As RefTable In toCreate
            ' Rebuilt tables are counted only under TablesRebuilt. Creation is critical.
            If Exec(cx, CreateTableSql(t, cx.TargetCollation), "table " & t.Key, True) AndAlso Not toRebuild.Contains(t.Key) Then
                res.TablesCreated.Add(t.Key)
            End If
        Next

        For Each kv As KeyValuePair(Of RefTable, RefColumn) In addColumns
            Dim t As RefTable = kv.Key
            Dim c As RefColumn = kv.Value
            Dim fqn As String = VelratoReferenceSql.Q(t.Schema, t.Name)
            Dim added As Boolean
            ' A NOT NULL column cannot be added to a table that has rows without a default. A
            ' temporary default fills existing rows with a typed empty value and is then dropped.
            ' Rowversion columns are skipped because the server fills them.
            If Not c.IsNullable AndAlso Not c.IsRowVersion Then
                ' The name is derived from a hash of the table key and column name, so each column
                ' always gets the same 16-character suffix.
                Dim tempDef As String = "DF_VelratoRefTmp_" & VelratoReferenceSql.Sha256Hex(t.Key & "." & c.Name).Substring(0, 16)
                Dim typedEmpty As String = c.TypedEmptyCast()
                ' The NOT NULL that ColumnSql produces is removed and written again in front of
                ' the CONSTRAINT clause, so it is not repeated.
                added = Exec(cx, "ALTER TABLE " & fqn & " ADD " & c.ColumnSql(cx.TargetCollation).Replace(" NOT NULL", "") & " NOT NULL CONSTRAINT " & VelratoReferenceSql.Q(tempDef) & " DEFAULT " & typedEmpty, "add column " & t.Key & "." & c.Name, True)
                ' Dropping the temporary default is not critical. If it fails, the column still
                ' counts as added and the failure appears in NotApplied.
                If added Then Exec(cx, "ALTER TABLE " & fqn & " DROP CONSTRAINT " & VelratoReferenceSql.Q(tempDef), "drop temporary default " & t.Key & "." & c.Name, False)
            Else
                added = Exec(cx, "ALTER TABLE " & fqn & " ADD " & c.ColumnSql(cx.TargetCollation), "add column " & t.Key & "." & c.Name, True)
            End If
            If added Then res.ColumnsAdded.Add(t.Key & "." & c.Name)
        Next

        ' moduleErrors maps a module key to the last error from creating it. A key is removed once
        ' that module compiles.
        Dim moduleErrors As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' PlanModules drops target modules that differ or are obsolete. It returns the source
        ' modules to create, ordered so that dependencies come first.
        Dim ordered As List(Of RefModule) = PlanModules(sm, tm, scope, cx)
        ' After the first pass, moduleErrors holds every module that did not compile yet.
        RunModules(cx, ordered, moduleErrors)

        For Each t As RefTable In sm.Tables
            If Not scope.Contains(t.Schema) Then Continue For
            Dim tt As RefTable = Nothing
            tm.TableMap.TryGetValue(t.Key, tt)
            ' A rebuilt table is treated as absent, so all of its computed columns and defaults
            ' are added. CreateTableSql leaves the computed columns out.
            If tt IsNot Nothing AndAlso toRebuild.Contains(t.Key) Then tt = Nothing
            Dim ddl As New List(Of String)()
            Dim names As New List(Of String)()
            Dim fqn As String = VelratoReferenceSql.Q(t.Schema, t.Name)
            For Each c As RefColumn In t.Columns
                If c.IsComputed Then
                    ' Only missing computed columns are added. A differing computed column has
                    ' already caused a rebuild.
                    If tt Is Nothing OrElse tt.FindColumn(c.Name) Is Nothing Then
                        ddl.Add("ALTER TABLE " & fqn & " ADD " & VelratoReferenceSql.Q(c.Name) & " AS " & c.ComputedDef & (If(c.ComputedPersisted, " PERSISTED", String.Empty)))
                        names.Add(t.Key & "." & c.Name)
                    End If
                End If
            Next
            If ddl.Count > 0 Then
                ExecBatch(cx, ddl, "computed columns of " & t.Key)
                For i As Integer = 0 To names.Count - 1
                    ' names and ddl are filled together, so batch index i matches names(i).
                    If Not cx.BatchFailed.Contains(i) Then res.ComputedColumnsAdded.Add(names(i))
                Next
            End If

            ddl.Clear()
            names.Clear()
            For Each c As RefColumn In t.Columns
                If c.IsComputed OrElse c.DefaultName.Length = 0 Then Continue For
                Dim tc As RefColumn = If(tt Is Nothing, Nothing, tt.FindColumn(c.Name))
                ' A default is added when the target column is missing, has no default, or had a
                ' different one, which the drop step has already removed.
                If tc Is Nothing OrElse tc.DefaultName.Length = 0 OrElse Not String.Equals(tc.DefaultName, c.DefaultName, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(Norm(tc.DefaultDef), Norm(c.DefaultDef), StringComparison.Ordinal) Then
                    ddl.Add("ALTER TABLE " & fqn & " ADD CONSTRAINT " & VelratoReferenceSql.Q(c.DefaultName) & " DEFAULT " & c.DefaultDef & " FOR " & VelratoReferenceSql.Q(c.Name))
                    names.Add(t.Key & "." & c.DefaultName)
                End If
            Next
            If ddl.Count > 0 Then
                ExecBatch(cx, ddl, "defaults of " & t.Key)
                For i As Integer = 0 To names.Count - 1
                    If Not cx.BatchFailed.Contains(i) Then res.ConstraintsCreated.Add(names(i))
                Next
            End If
        Next

        ' The retry lets modules that failed because of missing computed columns or defaults
        ' compile now.
        Dim deferredModules As New List(Of RefModule)()
        For Each m As RefModule In ordered
            If moduleErrors.ContainsKey(m.Key) Then deferredModules.Add(m)
        Next
        If deferredModules.Count > 0 Then RunModules(cx, deferredModules, moduleErrors)
        For Each m As RefModule In ordered
            Dim msg As String = Nothing
            ' Modules that still fail are reported with their last error message.
            If moduleErrors.TryGetValue(m.Key, msg) Then res.UncompiledObjects.Add(VelratoReferenceSql.Q(m.Schema, m.Name) & ": " & msg)
        Next

        For Each t As RefTable In sm.Tables
            If Not scope.Contains(t.Schema) Then Continue For
            Dim tt As RefTable = Nothing
            tm.TableMap.TryGetValue(t.Key, tt)
            If tt IsNot Nothing AndAlso toRebuild.Contains(t.Key) Then tt = Nothing
            Dim existing As New Dictionary(Of String, RefIndex)(StringComparer.OrdinalIgnoreCase)
            If tt IsNot Nothing Then
                For Each ix As RefIndex In tt.Indexes
                    existing(ix.Name) = ix
                Next
            End If
            Dim ddl As New List(Of String)()
            Dim names As New List(Of String)()
            ' Clustered indexes (type 1) come first, and the rest follow in source index id order.
            For Each ix As RefIndex In t.Indexes.OrderBy(Function(x) If(x.IndexType = 1, 0, 1)).ThenBy(Function(x) x.IndexId)
                ' Unsupported index types are reported as not portable and never created.
                If Not SupportedIndex(ix) Then
                    res.NotPortable.Add("index " & t.Key & "." & ix.Name & " (type " & ix.IndexType.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
                    Continue For
                End If
                Dim tix As RefIndex = Nothing
                ' An index is skipped only when the target has one with the same name and
                ' signature. Stale indexes were already dropped.
                If existing.TryGetValue(ix.Name, tix) AndAlso String.Equals(tix.Signature(), ix.Signature(), StringComparison.Ordinal) Then Continue For
                ddl.Add(IndexSql(t, ix))
                names.Add(t.Key & "." & ix.Name)
            Next
            If ddl.Count > 0 Then
                ExecBatch(cx, ddl, "indexes of " & t.Key)
                For i As Integer = 0 To names.Count - 1
                    If Not cx.BatchFailed.Contains(i) Then res.IndexesCreated.Add(names(i))
                Next
            End If
        Next

        critical = cx.Critical
    End Sub

    ''' <summary>
    ''' Deletes the tracking row of a dropped table if velrato_ref.TableState exists. A SqlException
    ''' is ignored so that the rebuild carries on, while other exception types propagate.
    ''' </summary>
    Private Shared Sub ForgetTableState(tgt As VelratoReferenceDb, schemaName As String, tableName As String)
        Try
            If tgt.Scalar("SELECT OBJECT_ID(N'velrato_ref.TableState')") Is Nothing Then Return
            tgt.NonQuery("DELETE FROM velrato_ref.TableState WHERE SchemaName = @s AND TableName = @t", 0, New SqlParameter() { _
                New SqlParameter("@s", SqlDbType.NVarChar, 128) With {.Value = schemaName}, _
                New SqlParameter("@t", SqlDbType.NVarChar, 128) With {.Value = tableName}})
        Catch ex As SqlException
        End Try
    End Sub

    ''' <summary>
    ''' In sys.indexes, type 1 is clustered and type 2 is nonclustered rowstore. All other types are
    ''' out of scope.
    ''' </summary>
    Private Shared Function SupportedIndex(ix As RefIndex) As Boolean
        Return ix.IndexType = 1 OrElse ix.IndexType = 2
    End Function

    ''' <summary>
    ''' Computed columns are left out and added later with ALTER TABLE, after the modules they may
    ''' call. The output looks like "CREATE TABLE &lt;name&gt; (", then one column per line
    ''' separated by commas, then ")".
    ''' </summary>
    Private Shared Function CreateTableSql(t As RefTable, targetCollation As String) As String
        Dim sb As New StringBuilder()
        sb.Append("CREATE TABLE ").Append(VelratoReferenceSql.Q(t.Schema, t.Name)).Append(" (").Append(vbLf)
        Dim first As Boolean = True
        For Each c As RefColumn In t.Columns
            If c.IsComputed Then Continue For
            If Not first Then sb.Append(",").Append(vbLf)
            sb.Append("  ").Append(c.ColumnSql(targetCollation))
            first = False
        Next
        sb.Append(vbLf).Append(")")
        Return sb.ToString()
    End Function

    Private Shared Function DropIndexSql(t As RefTable, ix As RefIndex) As String
        ' Primary keys and unique constraints are removed with DROP CONSTRAINT, because DROP INDEX
        ' does not accept them.
        If ix.IsPrimaryKey OrElse ix.IsUniqueConstraint Then
            Return "ALTER TABLE " & VelratoReferenceSql.Q(t.Schema, t.Name) & " DROP CONSTRAINT " & VelratoReferenceSql.Q(ix.Name)
        End If
        Return "DROP INDEX " & VelratoReferenceSql.Q(ix.Name) & " ON " & VelratoReferenceSql.Q(t.Schema, t.Name)
    End Function

    ''' <summary>
    ''' Keys are listed in the Keys order with an explicit ASC or DESC. Primary keys and unique
    ''' constraints become ALTER TABLE ADD CONSTRAINT. Only plain indexes take INCLUDE and WHERE.
    ''' For example, a unique nonclustered index on a DESC, b ASC that includes c gives "CREATE
    ''' UNIQUE NONCLUSTERED INDEX ix ON t (a DESC, b ASC) INCLUDE (c)".
    ''' </summary>
    Private Shared Function IndexSql(t As RefTable, ix As RefIndex) As String
        Dim keys As String = String.Join(", ", ix.Keys.Select(Function(k) VelratoReferenceSql.Q(k.Name) & If(k.Descending, " DESC", " ASC")))
        Dim target As String = VelratoReferenceSql.Q(t.Schema, t.Name)
        Dim kind As String = If(ix.IndexType = 1, "CLUSTERED", "NONCLUSTERED")
        If ix.IsPrimaryKey Then Return "ALTER TABLE " & target & " ADD CONSTRAINT " & VelratoReferenceSql.Q(ix.Name) & " PRIMARY KEY " & kind & " (" & keys & ")"
        If ix.IsUniqueConstraint Then Return "ALTER TABLE " & target & " ADD CONSTRAINT " & VelratoReferenceSql.Q(ix.Name) & " UNIQUE " & kind & " (" & keys & ")"
        Dim sb As New StringBuilder()
        sb.Append("CREATE ").Append(If(ix.IsUnique, "UNIQUE ", String.Empty)).Append(kind).Append(" INDEX ").Append(VelratoReferenceSql.Q(ix.Name)).Append(" ON ").Append(target).Append(" (").Append(keys).Append(")")
        If ix.Included.Count > 0 Then sb.Append(" INCLUDE (").Append(String.Join(", ", ix.Included.Select(Function(i) VelratoReferenceSql.Q(i)))).Append(")")
        If ix.Filter.Length > 0 Then sb.Append(" WHERE ").Append(ix.Filter)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' In-scope target modules that are missing from the source, or whose type or normalized
    ''' definition differs, are dropped without marking the run critical. They are counted as
    ''' dropped or replaced depending on whether the source has the key. Source modules that are
    ''' missing or different are collected, and only new ones count as created. Visit then orders
    ''' that set.
    ''' </summary>
    Private Shared Function PlanModules(sm As VelratoReferenceModel, tm As VelratoReferenceModel, scope As HashSet(Of String), cx As Ctx) As List(Of RefModule)
        Dim changed As New List(Of RefModule)()
        For Each ty As RefModule In tm.Modules
            If Not scope.Contains(ty.Schema) Then Continue For
            Dim sSame As RefModule = Nothing
            If sm.ModuleMap.TryGetValue(ty.Key, sSame) AndAlso sSame.ObjType = ty.ObjType AndAlso String.Equals(Norm(sSame.Definition), Norm(ty.Definition), StringComparison.Ordinal) Then Continue For
            If Exec(cx, "DROP " & ty.KindWord & " " & VelratoReferenceSql.Q(ty.Schema, ty.Name), "drop " & ty.Key, False) Then
                If sSame Is Nothing Then cx.Res.ModulesDropped.Add(ty.Key) Else cx.Res.ModulesReplaced.Add(ty.Key)
            End If
        Next
        For Each m As RefModule In sm.Modules
            If Not scope.Contains(m.Schema) Then Continue For
            Dim tm2 As RefModule = Nothing
            If tm.ModuleMap.TryGetValue(m.Key, tm2) AndAlso tm2.ObjType = m.ObjType AndAlso String.Equals(Norm(tm2.Definition), Norm(m.Definition), StringComparison.Ordinal) Then Continue For
            changed.Add(m)
            If tm2 Is Nothing Then cx.Res.ModulesCreated.Add(m.Key)
        Next
        Dim ordered As New List(Of RefModule)()
        ' State 1 means in progress and 2 means done. Any entry makes Visit return at once, so a
        ' cycle ends quietly and each module is listed once.
        Dim state As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim byKey As New Dictionary(Of String, RefModule)(StringComparer.OrdinalIgnoreCase)
        For Each m As RefModule In changed
            byKey(m.Key) = m
        Next
        For Each m As RefModule In changed
            Visit(m, byKey, state, ordered)
        Next
        Return ordered
    End Function

    ''' <summary>
    ''' A depth-first post-order walk: a module's dependencies are listed before the module itself.
    ''' For example, view a using function b gives the order [b, a]. Dependencies outside byKey are
    ''' left out of the order.
    ''' </summary>
    Private Shared Sub Visit(md As RefModule, byKey As Dictionary(Of String, RefModule), state As Dictionary(Of String, Integer), ordered As List(Of RefModule))
        Dim v As Integer = 0
        If state.TryGetValue(md.Key, v) Then Return
        state(md.Key) = 1
        For Each d As String In md.Dependencies
            Dim dm As RefModule = Nothing
            If byKey.TryGetValue(d, dm) Then Visit(dm, byKey, state, ordered)
        Next
        state(md.Key) = 2
        ordered.Add(md)
    End Sub

    ''' <summary>
    ''' Passes repeat over the modules that still fail, for as long as at least one compiles in a
    ''' pass, with at most 30 passes. This covers dependencies the catalog did not record. For
    ''' example, with the order c, b, a where c needs b and b needs a, a compiles in pass 1, b in
    ''' pass 2 and c in pass 3. errors keeps the last message for each module and loses the entry
    ''' once the module compiles.
    ''' </summary>
    Private Shared Sub RunModules(cx As Ctx, modules As List(Of RefModule), errors As Dictionary(Of String, String))
        Dim pending As New List(Of RefModule)(modules)
        Dim progressed As Boolean = True
        Dim guard As Integer = 0
        Do While pending.Count > 0 AndAlso progressed AndAlso guard < 30
            progressed = False
            guard += 1
            Dim nextWave As New List(Of RefModule)()
            For Each m As RefModule In pending
                ' Cancellation is checked before each module, so a long retry loop stops promptly.
                cx.Opt.Token.ThrowIfCancellationRequested()
                Dim errText As String = TryCreateModule(cx, m)
                If errText Is Nothing Then
                    errors.Remove(m.Key)
                    progressed = True
                Else
                    errors(m.Key) = errText
                    nextWave.Add(m)
                End If
            Next
            pending = nextWave
        Loop
    End Sub

    ''' <summary>
    ''' Returns Nothing on success, or the first line of the error. The stored definition is the
    ''' full CREATE text and runs unchanged. ANSI_NULLS and QUOTED_IDENTIFIER are set to the
    ''' captured values only when one of them was OFF, and both are set back to ON in Finally.
    ''' Errors while setting them back are ignored.
    ''' </summary>
    Private Shared Function TryCreateModule(cx As Ctx, md As RefModule) As String
        Dim setOptions As Boolean = Not md.AnsiNulls OrElse Not md.QuotedIdentifier
        Try
            If setOptions Then cx.Tgt.NonQuery("SET ANSI_NULLS " & (If(md.AnsiNulls, "ON", "OFF")) & "; SET QUOTED_IDENTIFIER " & (If(md.QuotedIdentifier, "ON", "OFF")) & ";")
            cx.Tgt.NonQuery(md.Definition)
            cx.Res.Statements += 1
            Return Nothing
        Catch ex As SqlException When Not cx.Opt.Token.IsCancellationRequested
            ' A lost connection is rethrown so that ApplyCore reports ConnectionLost instead of
            ' listing an error for each module.
            If VelratoReferenceSql.IsConnectionLost(ex, cx.Tgt) Then Throw
            Return VelratoReferenceSql.FirstLine(ex.Message)
        Finally
            If setOptions Then
                Try
                    cx.Tgt.NonQuery("SET ANSI_NULLS ON; SET QUOTED_IDENTIFIER ON;")
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True on success and adds one to Statements. On a SqlException it records "what:
    ''' message" and sets Ctx.Critical only for critical calls. Lost connections and errors during
    ''' cancellation propagate.
    ''' </summary>
    Private Shared Function Exec(cx As Ctx, sql As String, what As String, critical As Boolean) As Boolean
        Try
            cx.Tgt.NonQuery(sql)
            cx.Res.Statements += 1
            Return True
        Catch ex As SqlException When Not cx.Opt.Token.IsCancellationRequested
            If VelratoReferenceSql.IsConnectionLost(ex, cx.Tgt) Then Throw
            cx.Res.NotApplied.Add(what & ": " & VelratoReferenceSql.FirstLine(ex.Message))
            If critical Then cx.Critical = True
            Return False
        End Try
    End Function

    Private Shared Sub ExecBatch(cx As Ctx, statements As List(Of String), what As String)
        ' Clearing comes first, so even an empty call leaves no stale indices for the caller to
        ' read.
        cx.BatchFailed.Clear()
        If statements.Count = 0 Then Return
        Dim sb As New StringBuilder()
        sb.Append(BatchErrorsTable).Append(vbLf)
        For i As Integer = 0 To statements.Count - 1
            sb.Append("BEGIN TRY ").Append(statements(i)).Append(" END TRY BEGIN CATCH INSERT @e VALUES (").Append(i.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append(", ERROR_NUMBER(), ERROR_MESSAGE()); END CATCH;").Append(vbLf)
        Next
        sb.Append("SELECT i, n, m FROM @e;")
        Try
            Dim t As DataTable = cx.Tgt.FillSet(sb.ToString(), 0, Nothing).Tables(0)
            cx.Res.Statements += statements.Count - t.Rows.Count
            For Each e As DataRow In t.Rows
                ' The stored index maps each error row back to its statement, whose first line
                ' labels the NotApplied entry.
                Dim sql As String = statements(Convert.ToInt32(e("i"), System.Globalization.CultureInfo.InvariantCulture))
                cx.BatchFailed.Add(Convert.ToInt32(e("i"), System.Globalization.CultureInfo.InvariantCulture))
                cx.Res.NotApplied.Add(what & " [" & VelratoReferenceSql.FirstLine(sql) & "]: " & VelratoReferenceSql.FirstLine(Convert.ToString(e("m"), System.Globalization.CultureInfo.InvariantCulture)))
            Next
        Catch ex As SqlException When Not cx.Opt.Token.IsCancellationRequested
            If VelratoReferenceSql.IsConnectionLost(ex, cx.Tgt) Then Throw
            cx.Res.NotApplied.Add(what & ": " & VelratoReferenceSql.FirstLine(ex.Message))
            For i As Integer = 0 To statements.Count - 1
                cx.BatchFailed.Add(i)
            Next
        End Try
    End Sub

End Class
