// Part of the SQL Server stand-in (see Program.cs): T-SQL user functions -> PostgreSQL functions.
// An inline table-valued function (RETURNS TABLE AS RETURN SELECT …) becomes a LANGUAGE sql function whose result
// columns are read from a probe view of its query; a scalar function becomes a PL/pgSQL function whose variables keep
// their T-SQL names ("@level").
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn.Translation
{
    sealed partial class Gen
    {
        /// <summary>Variables of a function body: rendered by name instead of as parameters of the statement.</summary>
        Dictionary<string, string> locals;

        string Function(FunctionStatementBody f, bool replace)
        {
            // A function declared with EXTERNAL NAME (a CLR function) is refused here, though SQL
            // Server can create one from a registered assembly.
            if (f.MethodSpecifier != null) throw Unsupported(f, "CLR function");
            var name = Obj(f.Name);
            var args = f.Parameters.Select(p => (p.VariableName.Value, TypeMap.From(p.DataType))).ToList();
            var argList = string.Join(", ", args.Select(a => Q(a.Item1) + " " + a.Item2.PgCast));
            var argTypes = string.Join(", ", args.Select(a => a.Item2.PgCast));
            switch (f.ReturnType)
            {
                case SelectFunctionReturnType sel:
                {
                    // the query with each parameter as a typed NULL (to read its columns), then with $n
                    locals = args.ToDictionary(a => a.Item1, a => "CAST(NULL AS " + a.Item2.PgCast + ")", StringComparer.OrdinalIgnoreCase);
                    var probe = Ctes(sel.SelectStatement.WithCtesAndXmlNamespaces) + Query(sel.SelectStatement.QueryExpression);
                    int i = 0;
                    locals = args.ToDictionary(a => a.Item1, a => "CAST($" + (++i) + " AS " + a.Item2.PgCast + ")", StringComparer.OrdinalIgnoreCase);
                    var body = Ctes(sel.SelectStatement.WithCtesAndXmlNamespaces) + Query(sel.SelectStatement.QueryExpression);
                    locals = null;
                    var create = "format('CREATE OR REPLACE FUNCTION " + name.Replace("'", "''") + "(" + argList.Replace("'", "''") + ") RETURNS TABLE (%s) LANGUAGE sql STABLE AS %L', cols, " + Lit(body) + ")";
                    return "DO $tvf$ DECLARE cols text; BEGIN"
                        + " DROP VIEW IF EXISTS pg_temp.\"__tvf_probe\"; CREATE TEMP VIEW \"__tvf_probe\" AS " + probe + ";"
                        + " SELECT string_agg(format('%I %s', attname, format_type(atttypid, atttypmod)), ', ' ORDER BY attnum) INTO cols FROM pg_attribute WHERE attrelid = 'pg_temp.__tvf_probe'::regclass AND attnum > 0;"
                        + " DROP VIEW pg_temp.\"__tvf_probe\";"
                        + (replace
                            ? " BEGIN EXECUTE " + create + "; EXCEPTION WHEN invalid_function_definition THEN EXECUTE 'DROP FUNCTION " + name.Replace("'", "''") + "(" + argTypes + ")'; EXECUTE " + create + "; END;"
                            : " EXECUTE " + create + ";")
                        + " END $tvf$";
                }
                case ScalarFunctionReturnType sc:
                {
                    var ret = TypeMap.From(sc.DataType);
                    locals = args.ToDictionary(a => a.Item1, a => Q(a.Item1), StringComparer.OrdinalIgnoreCase);
                    var decls = new List<string> { "\"__r\" record;" };
                    var body = new System.Text.StringBuilder();
                    foreach (var st in f.StatementList.Statements) Procedural(st, decls, body);
                    locals = null;
                    var text = "DECLARE " + string.Join(" ", decls) + " BEGIN " + body + " RETURN NULL; END";
                    var create = "CREATE OR REPLACE FUNCTION " + name + "(" + argList + ") RETURNS " + ret.Pg + " LANGUAGE plpgsql AS " + Lit(text);
                    if (!replace) return create.Replace("CREATE OR REPLACE FUNCTION", "CREATE FUNCTION");
                    return "DO $fn$ BEGIN EXECUTE " + Lit(create) + "; EXCEPTION WHEN invalid_function_definition THEN EXECUTE "
                        + Lit("DROP FUNCTION " + name + "(" + argTypes + ")") + "; EXECUTE " + Lit(create) + "; END $fn$";
                }
            }
            // A multi-statement table-valued function (RETURNS @t TABLE … BEGIN … END) is refused
            // here, whereas SQL Server accepts it.
            throw Unsupported(f.ReturnType, "multi-statement table-valued function");
        }

        /// <summary>One statement of a scalar function's body as PL/pgSQL.</summary>
        void Procedural(TSqlStatement s, List<string> decls, System.Text.StringBuilder b)
        {
            switch (s)
            {
                case DeclareVariableStatement d:
                    foreach (var v in d.Declarations)
                    {
                        var t = TypeMap.From(v.DataType);
                        // Declaring a name that is already declared, or that is a parameter's
                        // name, only reassigns it here; SQL Server rejects such a duplicate
                        // declaration with an error.
                        if (!locals.ContainsKey(v.VariableName.Value)) decls.Add(Q(v.VariableName.Value) + " " + t.Pg + ";");
                        locals[v.VariableName.Value] = Q(v.VariableName.Value);
                        if (v.Value != null) b.Append(Q(v.VariableName.Value) + " := " + Expr(v.Value) + "; ");
                    }
                    return;
                case SetVariableStatement sv:
                {
                    var target = LocalName(sv.Variable.Name);
                    var value = Expr(sv.Expression);
                    if (sv.AssignmentKind != AssignmentKind.Equals)
                        value = target + " " + (sv.AssignmentKind switch { AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-", AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => "%" }) + " (" + value + ")";
                    b.Append(target + " := " + value + "; ");
                    return;
                }
                case SelectStatement sel when First(sel.QueryExpression)?.SelectElements.All(e => e is SelectSetVariable) == true:
                {
                    // SQL Server keeps the last row's values and leaves the variables as they were when there is none.
                    var q = sel.QueryExpression;
                    var spec = First(q);
                    var targets = spec.SelectElements.Cast<SelectSetVariable>().Select(v => LocalName(v.Variable.Name)).ToList();
                    var sql = Ctes(sel.WithCtesAndXmlNamespaces) + Query(q);
                    Cmd.AssignVariables.Clear();
                    b.Append("FOR \"__r\" IN " + sql + " LOOP ");
                    for (int i = 0; i < targets.Count; i++) b.Append(targets[i] + " := \"__r\"." + ColumnOfRecord(spec, i) + "; ");
                    b.Append("END LOOP; ");
                    return;
                }
                case IfStatement i:
                    b.Append("IF " + Bool(i.Predicate) + " THEN ");
                    Procedural(i.ThenStatement, decls, b);
                    if (i.ElseStatement != null) { b.Append("ELSE "); Procedural(i.ElseStatement, decls, b); }
                    b.Append("END IF; ");
                    return;
                case WhileStatement w:
                    b.Append("WHILE " + Bool(w.Predicate) + " LOOP ");
                    Procedural(w.Statement, decls, b);
                    b.Append("END LOOP; ");
                    return;
                case BeginEndBlockStatement be:
                    foreach (var st in be.StatementList.Statements) Procedural(st, decls, b);
                    return;
                case ReturnStatement r:
                    b.Append(r.Expression != null ? "RETURN " + Expr(r.Expression) + "; " : "RETURN NULL; ");
                    return;
                case BreakStatement: b.Append("EXIT; "); return;
                case ContinueStatement: b.Append("CONTINUE; "); return;
                case PredicateSetStatement: return;
            }
            // Any other statement, such as the declaration of a table variable or of a cursor, is
            // refused here, though SQL Server allows these in a function body.
            throw Unsupported(s, "in a function: " + s.GetType().Name);
        }

        /// <summary>The PL/pgSQL record field of the i-th select element (generated without an alias: "?column?" names).</summary>
        string ColumnOfRecord(QuerySpecification spec, int i) => "c" + (i + 1);

        string LocalName(string variable)
        {
            if (locals != null && locals.TryGetValue(variable, out var n)) return n;
            throw new UnsupportedSqlException(137, variable, "Must declare the scalar variable \"" + variable + "\".");
        }
    }
}
