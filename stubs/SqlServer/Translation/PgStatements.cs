// Part of the SQL Server stand-in (see Program.cs): T-SQL data and DDL statements -> PostgreSQL.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn.Translation
{
    sealed partial class Gen
    {
        public string Statement(TSqlStatement s)
        {
            switch (s)
            {
                case SelectStatement sel: return Select(sel);
                case InsertStatement ins: return Insert(ins);
                case UpdateStatement up: return Update(up);
                case DeleteStatement del: return Delete(del);
                case MergeStatement m: return Merge(m);
                case CreateTableStatement ct: return CreateTable(ct);
                case AlterTableAddTableElementStatement at: return AlterAdd(at);
                case AlterTableAlterColumnStatement ac: return AlterColumn(ac);
                case AlterTableDropTableElementStatement ad: return AlterDrop(ad);
                // ALTER TABLE … CHECK or NOCHECK CONSTRAINT gives an empty statement here, so
                // constraints keep whatever state they had. SQL Server enables or disables the
                // named constraints instead.
                case AlterTableConstraintModificationStatement: return "";
                case DropTableStatement dt:
                    return "DROP TABLE " + (dt.IsIfExists ? "IF EXISTS " : "") + string.Join(", ", dt.Objects.Select(Obj));
                case TruncateTableStatement tt: return "TRUNCATE TABLE " + Obj(tt.TableName) + " RESTART IDENTITY";
                case CreateIndexStatement ci: return CreateIndex(ci);
                case DropIndexStatement di: return DropIndex(di);
                case CreateViewStatement cv: return View(cv, false);
                case AlterViewStatement av: return View(av, true);
                case CreateOrAlterViewStatement cav: return View(cav, true);
                case DropViewStatement dv: return "DROP VIEW " + (dv.IsIfExists ? "IF EXISTS " : "") + string.Join(", ", dv.Objects.Select(Obj));
                case CreateSchemaStatement cs: return "CREATE SCHEMA " + Q(cs.Name.Value);
                case DropSchemaStatement ds: return "DROP SCHEMA " + (ds.IsIfExists ? "IF EXISTS " : "") + Q(ds.Schema.BaseIdentifier.Value);
                case SetIdentityInsertStatement si:
                    // In this stub, SET IDENTITY_INSERT … ON produces no statement at all, and OFF
                    // only calls tsql.reseed_identity on the table. SQL Server instead switches
                    // whether explicit values are accepted for that table's identity column.
                    return si.IsOn ? "" : "SELECT tsql.reseed_identity(" + Lit(NameText(si.Table)) + ")";
                case DeclareTableVariableStatement dtv:
                    // A table variable becomes a temp table, and any existing one of the same name
                    // is dropped first. SQL Server scopes a table variable to its batch. The temp
                    // table made here outlives the batch and lasts until the next DECLARE of that
                    // name or the end of the session.
                    var name = Q(dtv.Body.VariableName.Value);
                    return "DROP TABLE IF EXISTS pg_temp." + name + "; CREATE TEMP TABLE " + name + " (" + TableElements(dtv.Body.Definition, name, out _) + ")";
                case DbccStatement dbcc when dbcc.Command == DbccCommand.CheckIdent:
                    var lits = dbcc.Literals.Select(l => l.Value switch { Literal lt => lt.Value, ColumnReferenceExpression cr => NameText(cr.MultiPartIdentifier), _ => l.Name }).ToList();
                    return "SELECT tsql.checkident(" + Lit(lits.Count > 0 ? lits[0] : null) + ", " + (lits.Count > 2 && long.TryParse(lits[2], out var seed) ? seed.ToString() : "NULL") + ")";
                // CHECKDB after a restore: pg_restore has already loaded and checked every row; nothing to report.
                case DbccStatement dbcc when dbcc.Command == DbccCommand.CheckDB: return "SELECT 1 WHERE false";
                case CreateFunctionStatement cf: return Function(cf, false);
                case AlterFunctionStatement af: return Function(af, true);
                case CreateOrAlterFunctionStatement caf: return Function(caf, true);
                case DropFunctionStatement df: return "DROP FUNCTION " + (df.IsIfExists ? "IF EXISTS " : "") + string.Join(", ", df.Objects.Select(Obj));
                // Roles, users and grants are recorded for the catalog (sys.database_principals, sys.database_permissions);
                // the login is a superuser of its own cluster, so none of them limits it.
                case CreateRoleStatement cr: return Principal(cr.Name.Value, "R");
                case CreateUserStatement cu: return Principal(cu.Name.Value, "S");
                case DropRoleStatement dr: return "DELETE FROM tsql.principals WHERE name = " + Lit(dr.Name.Value);
                case DropUserStatement du: return "DELETE FROM tsql.principals WHERE name = " + Lit(du.Name.Value);
                // Only ADD MEMBER is matched here. Other ALTER ROLE actions, such as DROP MEMBER,
                // fall through to the RoleStatement case below and do nothing, so an existing
                // tsql.role_members row stays. In SQL Server, those actions change membership.
                case AlterRoleStatement ar when ar.Action is AddMemberAlterRoleAction am:
                    return "INSERT INTO tsql.role_members (role_name, member_name) VALUES (" + Lit(ar.Name.Value) + ", " + Lit(am.Member.Value) + ") ON CONFLICT DO NOTHING";
                case GrantStatement g: return Permissions(g, g.WithGrantOption ? "W" : "G");
                case DenyStatement d: return Permissions(d, "D");
                case RevokeStatement r: return Permissions(r, null);
                case CreateSecurityPolicyStatement sp: return SecurityPolicy(sp);
                case DropSecurityPolicyStatement dsp:
                    return string.Join("; ", dsp.Objects.Select(o => "SELECT tsql.drop_security_policy(" + Lit(o.BaseIdentifier.Value) + ")"));
                // The remaining security, role, user and ALTER AUTHORIZATION statements, SET
                // options such as NOCOUNT or XACT_ABORT, and CHECKPOINT all give an empty
                // statement. Unlike in SQL Server, none of them changes anything. GRANT, DENY and
                // REVOKE never reach this case because they are matched above.
                case SecurityStatement: case RoleStatement: case UserStatement: case AlterAuthorizationStatement:
                case SetCommandStatement: case CheckpointStatement:
                    return "";
                // Only the sequence's name is used. START WITH, INCREMENT BY, MINVALUE, MAXVALUE,
                // CYCLE and an AS data type are dropped, so the sequence takes PostgreSQL's
                // defaults: bigint, starting at 1. SQL Server honours those options, and by
                // default it starts a sequence at the minimum value of its type.
                case CreateSequenceStatement seq: return "CREATE SEQUENCE " + Obj(seq.Name);
            }
            throw Unsupported(s);
        }

        static string NameText(MultiPartIdentifier n) => string.Join(".", n.Identifiers.Select(i => i.Value));

        static string Principal(string name, string type) =>
            "INSERT INTO tsql.principals (name, type) VALUES (" + Lit(name) + ", " + Lit(type) + ") ON CONFLICT DO NOTHING";

        /// <summary>GRANT/DENY (state G, W or D) or REVOKE (state null) on the database, a schema or an object.</summary>
        static string Permissions(SecurityStatement s, string state)
        {
            var target = s.SecurityTargetObject;
            string cls = "0", major = "0";
            if (target?.ObjectName != null)
            {
                var name = Lit(NameText(target.ObjectName.MultiPartIdentifier));
                if (target.ObjectKind == SecurityObjectKind.Schema) { cls = "3"; major = "tsql.schema_id(" + name + ")"; }
                else { cls = "1"; major = "tsql.object_id(" + name + ")"; }
            }
            var names = s.Permissions.Select(p => Lit(string.Join(" ", p.Identifiers.Select(i => i.Value.ToUpperInvariant()))));
            var grantees = s.Principals.Select(p => Lit(p.Identifier?.Value ?? "public"));
            // one row per grantee and permission, on a target that exists
            var rows = "(SELECT " + cls + ", " + major + ", x.g, y.n FROM unnest(ARRAY[" + string.Join(", ", grantees) + "]::citext[]) AS x (g), unnest(ARRAY["
                + string.Join(", ", names) + "]::citext[]) AS y (n)) AS r (c, m, g, n)";
            if (state == null)
                return "DELETE FROM tsql.permissions t USING " + rows + " WHERE t.class = r.c AND t.major_id = r.m AND t.grantee = r.g AND t.permission_name = r.n";
            return "INSERT INTO tsql.permissions (class, major_id, grantee, permission_name, state) SELECT r.*, " + Lit(state) + " FROM " + rows
                + " WHERE r.m IS NOT NULL ON CONFLICT (class, major_id, grantee, permission_name) DO UPDATE SET state = EXCLUDED.state";
        }

        /// <summary>A security policy's filter predicates as row-level security policies of the same name: the rows
        /// for which the predicate function returns no row are filtered out of reads, updates and deletes.</summary>
        string SecurityPolicy(CreateSecurityPolicyStatement sp)
        {
            var name = Q(sp.Name.BaseIdentifier.Value);
            var on = !sp.SecurityPolicyOptions.Any(o => o.OptionKind == SecurityPolicyOptionKind.State && o.OptionState == OptionState.Off);
            var sql = new List<string>();
            foreach (var a in sp.SecurityPredicateActions)
            {
                // BLOCK predicates throw in this stub, while SQL Server accepts them and rejects
                // writes that fail them.
                if (a.SecurityPredicateType != SecurityPredicateType.Filter) throw Unsupported(sp, "security policy " + a.SecurityPredicateType + " predicate");
                var f = a.FunctionCall;
                var schema = (f.CallTarget as MultiPartIdentifierCallTarget)?.MultiPartIdentifier.Identifiers.Last().Value ?? "dbo";
                var call = SchemaName(schema) + "." + Q(f.FunctionName.Value) + "(" + string.Join(", ", f.Parameters.Select(x => Expr(x))) + ")";
                var table = Obj(a.TargetObjectName);
                sql.Add("CREATE POLICY " + name + " ON " + table + " FOR ALL USING (EXISTS (SELECT 1 FROM " + call + ")) WITH CHECK (true)");
                sql.Add("ALTER TABLE " + table + (on ? " ENABLE" : " DISABLE") + " ROW LEVEL SECURITY");
            }
            return string.Join("; ", sql);
        }

        // ---------------------------------------------------------------- SELECT

        string Select(SelectStatement s)
        {
            var q = s.QueryExpression;
            var sql = Ctes(s.WithCtesAndXmlNamespaces) + Query(q);
            if (s.Into != null)
            {
                var temp = s.Into.BaseIdentifier.Value.StartsWith("#");
                // CREATE TABLE AS copies only the selected values and their types. SQL Server's
                // SELECT INTO also carries an IDENTITY property over to the new table, and the
                // table created here has none.
                return "CREATE " + (temp ? "TEMP " : "") + "TABLE " + Obj(s.Into) + " AS " + sql;
            }
            if (Cmd.AssignVariables.Count == 0)
            {
                Cmd.ReturnsRows = true;
                var first = First(q);
                if (first != null) Cmd.ColumnNames = NamesOf(first.SelectElements);
                if (first?.FromClause?.TableReferences is { Count: 1 } from && from[0] is NamedTableReference table)
                    Cmd.IsNullColumns = first.SelectElements.Select(e => e is SelectScalarExpression { Expression: FunctionCall { Parameters: [ColumnReferenceExpression c, _] } f } && f.FunctionName.Value.Equals("ISNULL", StringComparison.OrdinalIgnoreCase)
                        ? (Obj(table.SchemaObject), c.MultiPartIdentifier.Identifiers.Last().Value) : default).ToList();
                if (first != null && Cmd.ColumnNames == null)
                    Cmd.StarAliases = first.SelectElements.OfType<SelectScalarExpression>().Where(e => e.ColumnName != null).Select(e => e.ColumnName.Value).Concat(pivotNames).ToList();
            }
            return sql;
        }

        // ---------------------------------------------------------------- INSERT / UPDATE / DELETE / MERGE

        string Returning(OutputClause o, OutputIntoClause into, out string intoPrefix, out string intoSuffix)
        {
            intoPrefix = intoSuffix = "";
            var cols = o?.SelectColumns ?? into?.SelectColumns;
            if (cols == null) return "";
            inOutput = true;
            var list = string.Join(", ", cols.Select(SelectElement));
            inOutput = false;
            if (into != null)
            {
                intoPrefix = "WITH \"__output\" AS (";
                intoSuffix = ") INSERT INTO " + TableName(into.IntoTable)
                    + (into.IntoTableColumns.Count > 0 ? " (" + string.Join(", ", into.IntoTableColumns.Select(c => Q(c.MultiPartIdentifier.Identifiers.Last().Value))) + ")" : "")
                    + " SELECT * FROM \"__output\"";
            }
            else
            {
                Cmd.ReturnsRows = true;
                Cmd.ColumnNames = NamesOf(cols.Select(c => c is SelectScalarExpression sc && sc.ColumnName == null && sc.Expression is ColumnReferenceExpression ? sc : c));
            }
            return " RETURNING " + list;
        }

        static bool ReadsDeleted(TSqlFragment output) => output != null && output.ScriptTokenStream != null
            && Enumerable.Range(output.FirstTokenIndex, output.LastTokenIndex - output.FirstTokenIndex + 1).Any(i => output.ScriptTokenStream[i].Text.Equals("deleted", StringComparison.OrdinalIgnoreCase));

        // The statement's own CTEs and the OUTPUT INTO's "__output" make one WITH list.
        static string WithOutput(string ctes, string intoPrefix) =>
            ctes != "" && intoPrefix != "" ? ctes.TrimEnd() + ", " + intoPrefix.Substring("WITH ".Length) : ctes + intoPrefix;

        string Insert(InsertStatement st)
        {
            var i = st.InsertSpecification;
            // INSERT TOP throws here, although SQL Server accepts it and inserts at most that many
            // rows.
            if (i.TopRowFilter != null) throw Unsupported(i.TopRowFilter, "INSERT TOP");
            var sql = "INSERT INTO " + TableName(i.Target);
            if (i.Columns.Count > 0) sql += " (" + string.Join(", ", i.Columns.Select(c => Q(c.MultiPartIdentifier.Identifiers.Last().Value))) + ")";
            switch (i.InsertSource)
            {
                case ValuesInsertSource v:
                    sql += v.IsDefaultValues ? " DEFAULT VALUES"
                        : " VALUES " + string.Join(", ", v.RowValues.Select(r => "(" + string.Join(", ", r.ColumnValues.Select(x => Expr(x, true))) + ")"));
                    break;
                case SelectInsertSource ss:
                    bareSelectList = ss.Select is QuerySpecification;
                    sql += " " + Query(ss.Select);
                    break;
                // INSERT … EXEC throws here, whereas SQL Server inserts the rows that the
                // procedure or batch returns.
                default: throw Unsupported(i.InsertSource, "INSERT … EXEC");
            }
            outputQualifier = TableName(i.Target);
            var ret = Returning(i.OutputClause, i.OutputIntoClause, out var pre, out var post);
            return WithOutput(Ctes(st.WithCtesAndXmlNamespaces), pre) + sql + ret + post;
        }

        /// <summary>When the target names a table of the FROM clause (by alias or name): that reference.</summary>
        // A table variable named by its alias as the target (UPDATE b … FROM @t b): FindTarget names it, DetachFrom finds it.
        VariableTableReference varTarget;

        NamedTableReference FindTarget(TableReference target, FromClause from)
        {
            varTarget = null;
            if (from == null || target is not NamedTableReference nt) return null;
            var name = nt.SchemaObject.BaseIdentifier.Value;
            NamedTableReference found = null;
            void Walk(TableReference t)
            {
                switch (t)
                {
                    case NamedTableReference n:
                        if (found != null) return;
                        if (n.Alias != null ? n.Alias.Value.Equals(name, StringComparison.OrdinalIgnoreCase) && nt.SchemaObject.SchemaIdentifier == null
                                            : n.SchemaObject.BaseIdentifier.Value.Equals(name, StringComparison.OrdinalIgnoreCase)) found = n;
                        break;
                    case VariableTableReference v when found == null && v.Alias != null && v.Alias.Value.Equals(name, StringComparison.OrdinalIgnoreCase):
                        varTarget = v;
                        found = new NamedTableReference { SchemaObject = new SchemaObjectName(), Alias = v.Alias };
                        found.SchemaObject.Identifiers.Add(new Identifier { Value = v.Variable.Name });
                        break;
                    case JoinTableReference j: Walk(j.FirstTableReference); Walk(j.SecondTableReference); break;
                    case JoinParenthesisTableReference p: Walk(p.Join); break;
                }
            }
            foreach (var t in from.TableReferences) Walk(t);
            return found;
        }

        /// <summary>The statement's CTE that the target names, where it selects (no DISTINCT, no column list) from one table: that table.</summary>
        static CommonTableExpression CteOverOneTable(WithCtesAndXmlNamespaces w, TableReference target, FromClause from, out NamedTableReference table)
        {
            table = null;
            if (w == null || from != null || target is not NamedTableReference nt || nt.SchemaObject.SchemaIdentifier != null) return null;
            var cte = w.CommonTableExpressions.FirstOrDefault(c => c.ExpressionName.Value.Equals(nt.SchemaObject.BaseIdentifier.Value, StringComparison.OrdinalIgnoreCase));
            if (cte == null || cte.Columns.Count > 0 || cte.QueryExpression is not QuerySpecification q || q.UniqueRowFilter == UniqueRowFilter.Distinct
                || q.FromClause?.TableReferences.Count != 1 || q.FromClause.TableReferences[0] is not NamedTableReference one) return null;
            table = one;
            return cte;
        }

        /// <summary>SET @v = col = expr / SET @v = expr in an UPDATE: the variables take the updated row's values (RETURNING).</summary>
        readonly List<string> varReturns = new List<string>();

        string Assignments(IList<SetClause> sets, out List<string> cols, out List<string> values)
        {
            cols = new List<string>();
            values = new List<string>();
            foreach (var sc in sets)
            {
                if (sc is not AssignmentSetClause a) throw Unsupported(sc, "SET in UPDATE");
                if (a.Column == null)
                {
                    Cmd.AssignVariables.Add(a.Variable.Name);
                    varReturns.Add(Expr(a.NewValue));
                    continue;
                }
                var col = Q(a.Column.MultiPartIdentifier.Identifiers.Last().Value);
                var v = Expr(a.NewValue, true);
                var op = a.AssignmentKind switch
                {
                    AssignmentKind.Equals => null,
                    AssignmentKind.AddEquals => "+",
                    AssignmentKind.SubtractEquals => "-",
                    AssignmentKind.MultiplyEquals => "*",
                    AssignmentKind.DivideEquals => "/",
                    AssignmentKind.ModEquals => "%",
                    AssignmentKind.BitwiseAndEquals => "&",
                    AssignmentKind.BitwiseOrEquals => "|",
                    _ => "#"
                };
                if (op != null) v = Column(a.Column) + " " + op + " (" + v + ")";
                if (a.Variable != null)
                {
                    Cmd.AssignVariables.Add(a.Variable.Name);
                    varReturns.Add(col);
                }
                cols.Add(col);
                values.Add(v);
            }
            return string.Join(", ", cols.Zip(values, (c, v) => c + " = " + v));
        }

        /// <summary>The FROM clause without the target table, when the target is reached through inner and cross joins only;
        /// the join conditions that led to it go to <paramref name="conds"/>.</summary>
        bool DetachFrom(FromClause from, NamedTableReference target, out string rest, out List<string> conds)
        {
            var cs = new List<string>();
            conds = cs;
            rest = null;
            bool Contains(TableReference t) => t switch
            {
                NamedTableReference n => ReferenceEquals(n, target),
                VariableTableReference v => ReferenceEquals(v, varTarget),
                JoinParenthesisTableReference p => Contains(p.Join),
                JoinTableReference j => Contains(j.FirstTableReference) || Contains(j.SecondTableReference),
                _ => false
            };
            // null: nothing is left of t; throws when the target is on the outer side of a join
            string Detach(TableReference t)
            {
                switch (t)
                {
                    case NamedTableReference n when ReferenceEquals(n, target): return null;
                    case VariableTableReference v when ReferenceEquals(v, varTarget): return null;
                    case JoinParenthesisTableReference p:
                        var inner = Detach(p.Join);
                        return inner == null ? null : "(" + inner + ")";
                    case QualifiedJoin j when j.QualifiedJoinType == QualifiedJoinType.Inner:
                    case UnqualifiedJoin u when u.UnqualifiedJoinType == UnqualifiedJoinType.CrossJoin:
                        var jt = (JoinTableReference)t;
                        var leftHas = Contains(jt.FirstTableReference);
                        var kept = Detach(leftHas ? jt.FirstTableReference : jt.SecondTableReference);
                        var other = TableRef(leftHas ? jt.SecondTableReference : jt.FirstTableReference);
                        if (t is QualifiedJoin qj) cs.Add("(" + Bool(qj.SearchCondition) + ")");
                        if (kept == null) return other;
                        return leftHas ? kept + " CROSS JOIN " + other : other + " CROSS JOIN " + kept;
                }
                throw new InvalidOperationException("outer");
            }
            var home = from.TableReferences.FirstOrDefault(Contains);
            if (home == null) return false;
            var saved = Cmd.Parameters.Count;
            var parts = new List<string>();
            try
            {
                foreach (var t in from.TableReferences)
                {
                    if (!ReferenceEquals(t, home)) parts.Add(TableRef(t));
                    else { var d = Detach(t); if (d != null) parts.Add(d); }
                }
            }
            catch (InvalidOperationException)
            {
                // Parameters named while trying are dropped with the text.
                DropParams(saved);
                cs.Clear();
                return false;
            }
            rest = string.Join(", ", parts);
            return true;
        }

        static bool ReadsColumns(TSqlFragment f)
        {
            var v = new ColumnFinder();
            f.Accept(v);
            return v.Found;
        }

        sealed class ColumnFinder : TSqlFragmentVisitor
        {
            public bool Found;
            public override void Visit(ColumnReferenceExpression node) => Found = true;
        }

        string Update(UpdateStatement st)
        {
            var u = st.UpdateSpecification;
            var ctes = Ctes(st.WithCtesAndXmlNamespaces);
            var found = FindTarget(u.Target, u.FromClause);
            string sql;
            List<string> conds = null;
            string rest = null;
            var cte = CteOverOneTable(st.WithCtesAndXmlNamespaces, u.Target, u.FromClause, out var cteTable);
            if (cte != null)
            {
                // UPDATE through a CTE over one table (WITH ranked AS (SELECT … FROM t) UPDATE ranked SET … WHERE rn > 1): the
                // table's rows that the CTE's chosen rows stand for (their ctid), each set from its CTE row.
                var name = Q(cte.ExpressionName.Value);
                ctes = ctes.Replace(name + " AS (SELECT ", name + " AS (SELECT ctid AS \"__ctid\", ");
                outputQualifier = "\"__target\"";
                Assignments(u.SetClauses, out var cols, out var values);
                sql = "UPDATE " + Obj(cteTable.SchemaObject) + " AS \"__target\" SET " + (cols.Count == 1 ? cols[0] : "(" + string.Join(", ", cols) + ")")
                    + " = (SELECT " + string.Join(", ", values) + " FROM " + name + " WHERE " + name + ".\"__ctid\" = \"__target\".ctid)"
                    + " WHERE \"__target\".ctid IN (SELECT \"__ctid\" FROM " + name + FromWhere(null, u.WhereClause) + (u.TopRowFilter != null ? Top(u.TopRowFilter, false) : "") + ")";
            }
            else if (found != null && DetachFrom(u.FromClause, found, out rest, out conds))
            {
                // The target stands in the FROM clause on the inner side of its joins: PostgreSQL's UPDATE … FROM the other tables.
                var alias = found.Alias != null ? " AS " + Q(found.Alias.Value) : "";
                outputQualifier = found.Alias != null ? Q(found.Alias.Value) : Obj(found.SchemaObject);
                sql = "UPDATE " + Obj(found.SchemaObject) + alias + " SET " + Assignments(u.SetClauses, out _, out _);
                var where = conds.ToList();
                if (u.WhereClause != null) where.Add("(" + Bool(u.WhereClause.SearchCondition) + ")");
                // UPDATE TOP combined with a FROM clause throws in this case, although SQL Server
                // accepts it.
                if (u.TopRowFilter != null) throw Unsupported(u.TopRowFilter, "UPDATE TOP with FROM");
                if (rest != "") sql += " FROM " + rest;
                if (where.Count > 0) sql += " WHERE " + string.Join(" AND ", where);
            }
            else if (found != null)
            {
                // The target is on the outer side of a join: each of its rows takes the values of its first joined row
                // (values that read no column are set directly, so that their parameters take the column's type).
                var table = Obj(found.SchemaObject);
                var alias = found.Alias != null ? Q(found.Alias.Value) : Q(found.SchemaObject.BaseIdentifier.Value);
                outputQualifier = "\"__target\"";
                var direct = u.SetClauses.Where(c => c is AssignmentSetClause a && a.Variable == null && a.AssignmentKind == AssignmentKind.Equals && !ReadsColumns(a.NewValue)).ToList();
                var joined = u.SetClauses.Except(direct).ToList();
                var sets = new List<string>();
                if (direct.Count > 0) sets.Add(Assignments(direct, out _, out _));
                if (joined.Count > 0)
                {
                    Assignments(joined, out var cols, out var values);
                    var sub = "(SELECT " + string.Join(", ", values) + FromWhere(u.FromClause, null) + " WHERE " + alias + ".ctid = \"__target\".ctid"
                        + (u.WhereClause != null ? " AND (" + Bool(u.WhereClause.SearchCondition) + ")" : "") + " LIMIT 1)";
                    sets.Add(cols.Count == 1 ? cols[0] + " = " + sub : "(" + string.Join(", ", cols) + ") = " + sub);
                }
                var limit = u.TopRowFilter != null ? Top(u.TopRowFilter, false) : "";
                sql = "UPDATE " + table + " AS \"__target\" SET " + string.Join(", ", sets)
                    + " WHERE \"__target\".ctid IN (SELECT " + alias + ".ctid" + FromWhere(u.FromClause, u.WhereClause) + limit + ")";
            }
            else
            {
                var target = TableName(u.Target) + (u.Target is NamedTableReference n && n.Alias != null ? " AS " + Q(n.Alias.Value) : "");
                outputQualifier = u.Target is NamedTableReference n2 && n2.Alias != null ? Q(n2.Alias.Value) : TableName(u.Target);
                var sets = Assignments(u.SetClauses, out var setCols, out _);
                if (setCols.Count == 0)
                {
                    // only SET @v = expr: the variables read the rows the UPDATE would touch
                    if (u.OutputClause != null || u.OutputIntoClause != null) throw Unsupported(u, "UPDATE without columns");
                    return ctes + "SELECT " + string.Join(", ", varReturns) + " FROM " + target + FromWhere(null, u.WhereClause);
                }
                sql = "UPDATE " + target + " SET " + sets;
                if (u.FromClause == null && u.TopRowFilter == null && ReadsDeleted((TSqlFragment)u.OutputClause ?? u.OutputIntoClause))
                {
                    // OUTPUT deleted.…: each row joined to itself as it stood before (whole, so that its names don't clash).
                    deletedRow = "\"__deleted\".\"__row\"";
                    sql += " FROM (SELECT \"__old\".ctid AS \"__ctid\", \"__old\" AS \"__row\" FROM " + TableName(u.Target) + " AS \"__old\") AS \"__deleted\""
                        + " WHERE " + outputQualifier + ".ctid = \"__deleted\".\"__ctid\"" + (u.WhereClause != null ? " AND (" + Bool(u.WhereClause.SearchCondition) + ")" : "");
                }
                else if (u.TopRowFilter != null)
                    sql += " WHERE ctid IN (SELECT ctid FROM " + TableName(u.Target) + FromWhere(null, u.WhereClause) + Top(u.TopRowFilter, false) + ")";
                else
                {
                    if (u.FromClause != null) sql += " FROM " + string.Join(", ", u.FromClause.TableReferences.Select(TableRef));
                    if (u.WhereClause != null) sql += FromWhere(null, u.WhereClause);
                }
            }
            var ret = Returning(u.OutputClause, u.OutputIntoClause, out var pre, out var post);
            if (varReturns.Count > 0)
            {
                // An UPDATE that both assigns variables and has an OUTPUT clause throws here,
                // whereas SQL Server runs both.
                if (ret != "") throw Unsupported(u.OutputClause, "OUTPUT with SET @variable");
                ret = " RETURNING " + string.Join(", ", varReturns);
            }
            return WithOutput(ctes, pre) + sql + ret + post;
        }

        string Delete(DeleteStatement st)
        {
            var d = st.DeleteSpecification;
            var ctes = Ctes(st.WithCtesAndXmlNamespaces);
            var found = FindTarget(d.Target, d.FromClause);
            string sql;
            var limit = d.TopRowFilter != null ? Top(d.TopRowFilter, false) : "";
            if (found != null)
            {
                var alias = found.Alias != null ? Q(found.Alias.Value) : Q(found.SchemaObject.BaseIdentifier.Value);
                outputQualifier = "\"__target\"";
                sql = "DELETE FROM " + Obj(found.SchemaObject) + " AS \"__target\" WHERE \"__target\".ctid IN (SELECT " + alias + ".ctid" + FromWhere(d.FromClause, d.WhereClause) + limit + ")";
            }
            else
            {
                sql = "DELETE FROM " + TableName(d.Target);
                outputQualifier = TableName(d.Target);
                if (d.TopRowFilter != null)
                    sql += " WHERE ctid IN (SELECT ctid FROM " + TableName(d.Target) + FromWhere(null, d.WhereClause) + limit + ")";
                else
                {
                    if (d.FromClause != null) sql += " USING " + string.Join(", ", d.FromClause.TableReferences.Select(TableRef));
                    if (d.WhereClause != null) sql += FromWhere(null, d.WhereClause);
                }
            }
            var ret = Returning(d.OutputClause, d.OutputIntoClause, out var pre, out var post);
            return WithOutput(ctes, pre) + sql + ret + post;
        }

        string Merge(MergeStatement st)
        {
            var m = st.MergeSpecification;
            // MERGE with OUTPUT throws here, although SQL Server returns the affected rows,
            // including $action.
            if (m.OutputClause != null || m.OutputIntoClause != null) throw Unsupported(m.OutputClause, "MERGE OUTPUT");
            var sql = Ctes(st.WithCtesAndXmlNamespaces) + "MERGE INTO " + TableName(m.Target)
                + (m.TableAlias != null ? " AS " + Q(m.TableAlias.Value) : m.Target is NamedTableReference nt && nt.Alias != null ? " AS " + Q(nt.Alias.Value) : "")
                + " USING " + TableRef(m.TableReference) + " ON " + Bool(m.SearchCondition);
            foreach (var a in m.ActionClauses)
            {
                // WHEN NOT MATCHED BY SOURCE throws in this stub. In SQL Server, it acts on target
                // rows that no source row matches.
                if (a.Condition == MergeCondition.NotMatchedBySource) throw Unsupported(a, "WHEN NOT MATCHED BY SOURCE");
                sql += a.Condition == MergeCondition.Matched ? " WHEN MATCHED" : " WHEN NOT MATCHED";
                if (a.SearchCondition != null) sql += " AND " + Bool(a.SearchCondition);
                sql += " THEN ";
                switch (a.Action)
                {
                    case UpdateMergeAction um: sql += "UPDATE SET " + Assignments(um.SetClauses, out _, out _); break;
                    case DeleteMergeAction: sql += "DELETE"; break;
                    case InsertMergeAction im:
                        sql += "INSERT" + (im.Columns.Count > 0 ? " (" + string.Join(", ", im.Columns.Select(c => Q(c.MultiPartIdentifier.Identifiers.Last().Value))) + ")" : "")
                            + (im.Source.IsDefaultValues ? " DEFAULT VALUES" : " VALUES (" + string.Join(", ", im.Source.RowValues[0].ColumnValues.Select(x => Expr(x, true))) + ")");
                        break;
                }
            }
            return sql;
        }
    }
}
