// Part of the SQL Server stand-in (see Program.cs): turns the T-SQL syntax tree of one query, data or DDL statement
// into PostgreSQL text. Identifiers are case-insensitive as under Arabic_CI_AS: every name is written quoted and
// lower-cased; text is stored as citext so that comparison, LIKE, ORDER BY and keys on text ignore case. The helper
// functions and catalog views that the generated text calls are created by DatabaseSetupSql (PgSetup.cs).
//
// SQL Server type -> PostgreSQL type (what the runner reads back):
//   bit -> boolean; tinyint, smallint -> smallint; int -> integer; bigint -> bigint;
//   decimal/numeric(p,s) -> numeric(p,s); money -> numeric(19,4); smallmoney -> numeric(10,4); float -> double precision; real -> real;
//   datetime -> timestamp(3); smalldatetime -> timestamp(0); datetime2(n) -> timestamp(n); date -> date; time(n) -> time(n);
//   datetimeoffset -> timestamptz; char/varchar/nchar/nvarchar/text/ntext/sysname/xml -> citext;
//   binary/varbinary/image/rowversion -> bytea; uniqueidentifier -> uuid; sql_variant -> text.
// Each column's declared name and T-SQL type are kept in its comment ("Name<TAB>nvarchar(50)") for sys.columns,
// COL_LENGTH and INFORMATION_SCHEMA.
using System.Globalization;
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn.Translation
{
    public static class PgGenerator
    {
        /// <summary>PostgreSQL text of one query, data or DDL statement.</summary>
        public static PgCommand Statement(TSqlStatement s, TranslationContext c)
        {
            var g = new Gen(c);
            g.Cmd.Sql = g.Statement(s);
            return g.Cmd;
        }

        /// <summary>SELECT &lt;expr&gt;: one row, one column.</summary>
        public static PgCommand Scalar(ScalarExpression e, TranslationContext c)
        {
            var g = new Gen(c);
            g.Cmd.Sql = "SELECT " + g.Expr(e);
            g.Cmd.ReturnsRows = true;
            return g.Cmd;
        }

        /// <summary>SELECT CASE WHEN &lt;cond&gt; THEN 1 ELSE 0 END (IF / WHILE).</summary>
        public static PgCommand Condition(BooleanExpression e, TranslationContext c)
        {
            var g = new Gen(c);
            g.Cmd.Sql = "SELECT CASE WHEN " + g.Bool(e) + " THEN 1 ELSE 0 END";
            g.Cmd.ReturnsRows = true;
            return g.Cmd;
        }

        /// <summary>Run once in each new PostgreSQL database (idempotent: may run again, e.g. after a restore).</summary>
        public static string DatabaseSetupSql => PgSetup.Sql;

        /// <summary>The PostgreSQL type for a T-SQL type name as written (e.g. "nvarchar(50)"), for casts of parameters.</summary>
        public static string PgTypeName(string sqlType) => TypeMap.FromText(sqlType).Pg;
    }

    /// <summary>A T-SQL type and the PostgreSQL type that stores it.</summary>
    sealed class TypeMap
    {
        public string Name;      // T-SQL base name, lower case
        public string Declared;  // as declared, normalised: nvarchar(50), decimal(18,2)
        public string Pg;        // PostgreSQL type for columns
        public string PgCast;    // PostgreSQL type for casts of values (no length)
        public bool IsString;
        public bool IsRowVersion;   // filled on insert and on every update (trigger)

        public static TypeMap FromText(string t)
        {
            t = (t ?? "sql_variant").Trim().ToLowerInvariant().Replace("[", "").Replace("]", "");
            var name = t;
            var args = new List<string>();
            var p = t.IndexOf('(');
            if (p >= 0)
            {
                name = t.Substring(0, p).Trim();
                args = t.Substring(p + 1).TrimEnd(')', ' ').Split(',').Select(a => a.Trim()).ToList();
            }
            if (name.StartsWith("sys.")) name = name.Substring(4);
            if (name.StartsWith("dbo.")) name = name.Substring(4);
            return Make(name, args);
        }

        public static TypeMap Make(string name, List<string> args)
        {
            var m = new TypeMap { Name = name };
            string a0 = args.Count > 0 ? args[0] : null, a1 = args.Count > 1 ? args[1] : null;
            m.Declared = args.Count > 0 ? name + "(" + string.Join(",", args) + ")" : name;
            switch (name)
            {
                case "bit": m.Pg = "boolean"; break;
                case "tinyint": case "smallint": m.Pg = "smallint"; break;
                case "int": case "integer": m.Pg = "integer"; break;
                case "bigint": m.Pg = "bigint"; break;
                case "decimal": case "numeric": case "dec":
                    m.Pg = "numeric(" + (a0 ?? "18") + "," + (a1 ?? "0") + ")";
                    m.Declared = name + "(" + (a0 ?? "18") + "," + (a1 ?? "0") + ")";
                    m.PgCast = "numeric"; break;
                case "money": m.Pg = "numeric(19,4)"; break;
                case "smallmoney": m.Pg = "numeric(10,4)"; break;
                case "float": m.Pg = a0 != null && int.TryParse(a0, out var fp) && fp <= 24 ? "real" : "double precision"; break;
                case "real": m.Pg = "real"; break;
                case "datetime": m.Pg = "timestamp(3)"; m.PgCast = "timestamp"; break;
                case "smalldatetime": m.Pg = "timestamp(0)"; m.PgCast = "timestamp"; break;
                case "datetime2": m.Pg = "timestamp(" + Math.Min(6, int.Parse(a0 ?? "7")) + ")"; m.PgCast = "timestamp"; break;
                case "date": m.Pg = "date"; break;
                case "time": m.Pg = "time(" + Math.Min(6, int.Parse(a0 ?? "7")) + ")"; m.PgCast = "time"; break;
                case "datetimeoffset": m.Pg = "timestamptz"; break;
                case "char": case "varchar": case "nchar": case "nvarchar": case "text": case "ntext": case "sysname":
                case "xml": case "character": case "national":
                    m.Pg = "citext"; m.IsString = true; break;
                case "binary": case "varbinary": case "image": m.Pg = "bytea"; break;
                case "rowversion": case "timestamp": m.Pg = "bytea"; m.IsRowVersion = true; break;
                case "uniqueidentifier": m.Pg = "uuid"; break;
                case "sql_variant": case "hierarchyid": case "geography": case "geometry": m.Pg = "text"; m.IsString = true; break;
                default: throw new UnsupportedSqlException(2715, "type " + name, "Column, parameter, or variable: cannot find data type " + name + ".");
            }
            m.PgCast ??= m.Pg;
            return m;
        }

        public static TypeMap From(DataTypeReference d)
        {
            switch (d)
            {
                case SqlDataTypeReference s:
                    var args = s.Parameters.Select(p => p is MaxLiteral ? "max" : p.Value).ToList();
                    var name = s.SqlDataTypeOption.ToString().ToLowerInvariant();
                    if (s.SqlDataTypeOption == SqlDataTypeOption.None) name = s.Name.BaseIdentifier.Value.ToLowerInvariant();
                    return Make(name, args);
                case UserDataTypeReference u:
                    return Make(u.Name.BaseIdentifier.Value.ToLowerInvariant(), u.Parameters.Select(p => p is MaxLiteral ? "max" : p.Value).ToList());
                case XmlDataTypeReference:
                    return Make("xml", new List<string>());
            }
            throw new UnsupportedSqlException(2715, d.GetType().Name, "Cannot find data type.");
        }
    }

    sealed partial class Gen
    {
        readonly TranslationContext ctx;
        public readonly PgCommand Cmd = new PgCommand();
        /// <summary>Inside OUTPUT: INSERTED./DELETED. qualifiers are dropped (RETURNING sees the row).</summary>
        bool inOutput;
        /// <summary>The name RETURNING gives the target row by (its alias or table name).</summary>
        string outputQualifier;
        // The row as it stood before an UPDATE, for OUTPUT deleted.… (RETURNING sees only the new row).
        string deletedRow;

        public Gen(TranslationContext c) { ctx = c ?? new TranslationContext(); }

        static Exception Unsupported(TSqlFragment f, string what = null)
        {
            var name = what ?? f?.GetType().Name ?? "?";
            return new UnsupportedSqlException(102, name, "Incorrect syntax near '" + name + "' (not translated).");
        }

        // ---------------------------------------------------------------- names

        public static string Q(string id) => "\"" + id.ToLowerInvariant().Replace("\"", "\"\"") + "\"";
        static string Lit(string s) => s == null ? "NULL" : "'" + s.Replace("'", "''") + "'";

        static readonly HashSet<string> OldSysViews = new(StringComparer.OrdinalIgnoreCase) { "sysobjects", "syscolumns", "sysdatabases", "sysindexes", "systypes" };

        string SchemaName(string schema)
        {
            var l = schema.ToLowerInvariant();
            if (l == "information_schema") return "tsql_information_schema";
            return Q(l);
        }

        /// <summary>A table, view or function name; three-part names into another database set TargetDatabase.</summary>
        public string Obj(SchemaObjectName n)
        {
            var db = n.DatabaseIdentifier?.Value;
            var schema = n.SchemaIdentifier?.Value;
            var name = n.BaseIdentifier.Value;
            if (!string.IsNullOrEmpty(db) && !db.Equals(ctx.CurrentDatabase ?? "", StringComparison.OrdinalIgnoreCase)
                && !db.Equals("tempdb", StringComparison.OrdinalIgnoreCase))
                Cmd.TargetDatabase = db;
            if (name.StartsWith("#")) return Q(name);
            if (string.IsNullOrEmpty(schema))
                return OldSysViews.Contains(name) ? "sys." + Q(name) : Q(name);
            return SchemaName(schema) + "." + Q(name);
        }

        string TableName(TableReference t)
        {
            switch (t)
            {
                case NamedTableReference n: return Obj(n.SchemaObject);
                case VariableTableReference v: return Q(v.Variable.Name);
            }
            throw Unsupported(t);
        }

        // ---------------------------------------------------------------- parameters

        static bool IsParam(ScalarExpression e) => e is VariableReference || e is ParenthesisExpression p && IsParam(p.Expression);
        static bool IsLiteralOrParam(ScalarExpression e) => e is Literal || IsParam(e) || e is ParenthesisExpression p && IsLiteralOrParam(p.Expression);

        /// <summary>$n for a variable. String-typed variables may stand bare where PostgreSQL infers the type from the
        /// other side (so a string compares with an int or date column as SQL Server converts it): bind them untyped.</summary>
        string Param(string name, bool bare)
        {
            if (locals != null && locals.TryGetValue(name, out var local)) return local;
            if (!ctx.Variables.TryGetValue(name, out var type))
                throw new UnsupportedSqlException(137, name, "Must declare the scalar variable \"" + name + "\".");
            var m = TypeMap.FromText(type);
            var cast = m.IsString ? (bare ? "" : "::citext") : null;
            // The same variable in the same form is one $n (so that GROUP BY f(@v) matches SELECT f(@v)); a bare
            // one gets its own, typed by its own context.
            var key = name.ToLowerInvariant() + "|" + (cast ?? m.PgCast);
            if (!(m.IsString && bare) && paramSlots.TryGetValue(key, out var slot)) return slot;
            Cmd.Parameters.Add(name);
            var n = "$" + Cmd.Parameters.Count;
            var text = cast != null ? n + cast : "CAST(" + n + " AS " + m.PgCast + ")";
            if (!(m.IsString && bare)) paramSlots[key] = text;
            return text;
        }

        readonly Dictionary<string, string> paramSlots = new Dictionary<string, string>();

        /// <summary>Forgets the parameters from the (saved+1)-th on (text written while trying and dropped).</summary>
        void DropParams(int saved)
        {
            Cmd.Parameters.RemoveRange(saved, Cmd.Parameters.Count - saved);
            foreach (var k in paramSlots.Where(kv => int.Parse(System.Text.RegularExpressions.Regex.Match(kv.Value, @"\$(\d+)").Groups[1].Value) > saved).Select(kv => kv.Key).ToList())
                paramSlots.Remove(k);
        }

        string GlobalParam(string name, string pgType)
        {
            Cmd.Parameters.Add(name);
            return "CAST($" + Cmd.Parameters.Count + " AS " + pgType + ")";
        }
    }
}
