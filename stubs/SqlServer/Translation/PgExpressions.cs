// Part of the SQL Server stand-in (see Program.cs): T-SQL scalar and boolean expressions -> PostgreSQL.
using System.Globalization;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn.Translation
{
    sealed partial class Gen
    {
        public string Expr(ScalarExpression e, bool bare = false)
        {
            switch (e)
            {
                case null: return "NULL";
                case VariableReference v: return Param(v.Name, bare);
                case GlobalVariableExpression g: return Global(g.Name);
                case ColumnReferenceExpression c: return Column(c);
                case IntegerLiteral i: return i.Value;
                case NumericLiteral n: return n.Value;
                case RealLiteral r: return "CAST(" + r.Value + " AS double precision)";
                case MoneyLiteral m: return m.Value.TrimStart('$');
                case StringLiteral s: return Lit(s.Value);
                case NullLiteral: return "NULL";
                case DefaultLiteral: return "DEFAULT";
                case BinaryLiteral b:
                    var hex = b.Value.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? b.Value.Substring(2) : b.Value;
                    // An odd count of digits has a leading zero, as on SQL Server (0x0 is one byte, 0x00).
                    return "'\\x" + (hex.Length % 2 == 1 ? "0" : "") + hex + "'::bytea";
                case MaxLiteral: return "NULL";
                case ParenthesisExpression p: return "(" + Expr(p.Expression, bare) + ")";
                case UnaryExpression u:
                    var op = u.UnaryExpressionType switch { UnaryExpressionType.Negative => "-", UnaryExpressionType.Positive => "+", _ => "~" };
                    return op + "(" + Expr(u.Expression) + ")";
                case BinaryExpression b2: return Binary(b2);
                case ScalarSubquery q: return "(" + Query(q.QueryExpression) + ")";
                case CastCall cc: return Cast(cc.Parameter, TypeMap.From(cc.DataType), null, false);
                case ConvertCall cv: return Cast(cv.Parameter, TypeMap.From(cv.DataType), cv.Style, false);
                case TryCastCall tc: return Cast(tc.Parameter, TypeMap.From(tc.DataType), null, true);
                case TryConvertCall tv: return Cast(tv.Parameter, TypeMap.From(tv.DataType), tv.Style, true);
                case IIfCall ii: return Case(new[] { Bool(ii.Predicate) }, new[] { ii.ThenExpression }, ii.ElseExpression);
                case CoalesceExpression co: return "COALESCE(" + string.Join(", ", Results(co.Expressions)) + ")";
                case NullIfExpression ni: return "NULLIF(" + Expr(ni.FirstExpression) + ", " + Expr(ni.SecondExpression, IsParam(ni.SecondExpression) && !IsLiteralOrParam(ni.FirstExpression)) + ")";
                case SearchedCaseExpression sc:
                    return Case(sc.WhenClauses.Select(w => Bool(w.WhenExpression)).ToList(), sc.WhenClauses.Select(w => w.ThenExpression).ToList(), sc.ElseExpression);
                case SimpleCaseExpression si:
                    var input = Expr(si.InputExpression);
                    return Case(si.WhenClauses.Select(w => input + " = " + Expr(w.WhenExpression, !IsLiteralOrParam(si.InputExpression))).ToList(), si.WhenClauses.Select(w => w.ThenExpression).ToList(), si.ElseExpression);
                case ParameterlessCall pc: return Parameterless(pc.ParameterlessCallType);
                case LeftFunctionCall l: return "tsql.left(" + Expr(l.Parameters[0]) + ", " + Expr(l.Parameters[1]) + ")";
                case RightFunctionCall r2: return "tsql.right(" + Expr(r2.Parameters[0]) + ", " + Expr(r2.Parameters[1]) + ")";
                case FunctionCall f: return Function(f);
                case NextValueForExpression nv: return "nextval('" + Obj(nv.SequenceName).Replace("'", "''") + "')";
                case AtTimeZoneCall tz: return "(" + Expr(tz.DateValue) + " AT TIME ZONE " + Expr(tz.TimeZone) + ")";
            }
            throw Unsupported(e);
        }

        static bool IsNumberLiteral(ScalarExpression e) => e switch
        {
            IntegerLiteral or NumericLiteral => true,
            UnaryExpression { UnaryExpressionType: UnaryExpressionType.Negative } u => IsNumberLiteral(u.Expression),
            ParenthesisExpression p => IsNumberLiteral(p.Expression),
            _ => false
        };

        /// <summary>The results of CASE / IIF / ISNULL / COALESCE: where one of them isn't a literal, number literals are
        /// written as untyped literals so that they take that one's type (0 beside a bit column is false, beside text '0').</summary>
        List<string> Results(IList<ScalarExpression> results)
        {
            var typed = results.Any(r => r != null && !(r is Literal) && !IsNumberLiteral(r) && !IsParam(r));
            var quote = typed || results.Any(IsParam);
            return results.Select(r => quote && IsNumberLiteral(r) ? Lit(NumberText(r)) : Expr(r, typed && IsParam(r))).ToList();
        }

        static bool IsDateType(DataTypeReference t) => t?.Name?.BaseIdentifier?.Value?.ToLowerInvariant() is "datetime" or "smalldatetime" or "datetime2" or "date";

        static string NumberText(ScalarExpression e) => e switch
        {
            UnaryExpression u => "-" + NumberText(u.Expression),
            ParenthesisExpression p => NumberText(p.Expression),
            Literal l => l.Value,
            _ => ""
        };

        string Case(IList<string> whens, IList<ScalarExpression> thens, ScalarExpression els)
        {
            var all = thens.ToList();
            if (els != null) all.Add(els);
            var r = Results(all);
            var sb = new System.Text.StringBuilder("CASE");
            for (int i = 0; i < whens.Count; i++) sb.Append(" WHEN ").Append(whens[i]).Append(" THEN ").Append(r[i]);
            if (els != null) sb.Append(" ELSE ").Append(r[r.Count - 1]);
            return sb.Append(" END").ToString();
        }

        string Global(string name)
        {
            switch (name.ToUpperInvariant())
            {
                case "@@ROWCOUNT": case "@@TRANCOUNT": case "@@ERROR": case "@@FETCH_STATUS": case "@@NESTLEVEL": return GlobalParam(name.ToUpperInvariant(), "integer");
                case "@@IDENTITY": return "tsql.scope_identity()";
                case "@@SPID": return "CAST(pg_backend_pid() AS smallint)";
                case "@@VERSION": return "tsql.serverproperty('@@VERSION')";
                case "@@SERVERNAME": return "tsql.serverproperty('ServerName')";
                // @@SERVICENAME is always 'MSSQLSERVER' here, whereas SQL Server gives the running
                // instance's service name, which differs for a named instance.
                case "@@SERVICENAME": return "'MSSQLSERVER'";
                // @@LANGUAGE is always 'us_english' here, whereas SQL Server reports the session
                // language and follows SET LANGUAGE.
                case "@@LANGUAGE": return "'us_english'";
                // @@DATEFIRST is always 7 here, whereas SQL Server reports the session's first day
                // of the week and follows SET DATEFIRST and SET LANGUAGE.
                case "@@DATEFIRST": return "CAST(7 AS smallint)";
                case "@@MAX_CONNECTIONS": return "32767";
                // @@DBTS is a fixed value here, whereas SQL Server gives the database's last-used
                // rowversion, which grows as rowversion columns change.
                case "@@DBTS": return "'\\x0000000000000001'::bytea";
            }
            throw new UnsupportedSqlException(137, name, "Must declare the scalar variable \"" + name + "\".");
        }

        string Column(ColumnReferenceExpression c)
        {
            var ids = c.MultiPartIdentifier?.Identifiers ?? (IList<Identifier>)new List<Identifier>();
            if (inOutput && (ids.Count == 2 || ids.Count == 1 && c.ColumnType == ColumnType.Wildcard)
                && (ids[0].Value.Equals("inserted", StringComparison.OrdinalIgnoreCase) || ids[0].Value.Equals("deleted", StringComparison.OrdinalIgnoreCase)))
            {
                if (deletedRow != null && ids[0].Value.Equals("deleted", StringComparison.OrdinalIgnoreCase))
                    return c.ColumnType == ColumnType.Wildcard ? "(" + deletedRow + ").*" : "(" + deletedRow + ")." + Q(ids[1].Value);
                // RETURNING sees the target row: named by the target, where FROM tables may have columns of the same name.
                if (outputQualifier != null)
                    return c.ColumnType == ColumnType.Wildcard ? outputQualifier + ".*" : outputQualifier + "." + Q(ids[1].Value);
                if (c.ColumnType == ColumnType.Wildcard) return "*";
                ids = ids.Skip(1).ToList();
            }
            switch (c.ColumnType)
            {
                case ColumnType.Wildcard:
                    return ids.Count == 0 ? "*" : string.Join(".", ids.Select(i => Q(i.Value))) + ".*";
                case ColumnType.Regular:
                    if (ids.Count == 1 && ids[0].QuoteType == QuoteType.NotQuoted)
                    {
                        // Niladic names that ScriptDom leaves as columns.
                        switch (ids[0].Value.ToUpperInvariant())
                        {
                            case "SYSTEM_USER": case "SESSION_USER": case "CURRENT_USER": case "USER": return "CAST(session_user AS citext)";
                        }
                    }
                    var parts = ids.Select(i => Q(i.Value)).ToList();
                    if (parts.Count > 3) parts = parts.Skip(parts.Count - 3).ToList();   // server/database prefixes
                    if (ids.Count >= 3 && ids[ids.Count - 3].Value.Equals("information_schema", StringComparison.OrdinalIgnoreCase))
                        parts[parts.Count - 3] = "tsql_information_schema";
                    return string.Join(".", parts);
            }
            throw Unsupported(c, "column " + c.ColumnType);
        }

        string Binary(BinaryExpression b)
        {
            var op = b.BinaryExpressionType switch
            {
                BinaryExpressionType.Add => "+",
                BinaryExpressionType.Subtract => "-",
                BinaryExpressionType.Multiply => "*",
                BinaryExpressionType.Divide => "/",
                BinaryExpressionType.Modulo => "%",
                BinaryExpressionType.BitwiseAnd => "&",
                BinaryExpressionType.BitwiseOr => "|",
                BinaryExpressionType.BitwiseXor => "#",
                _ => throw Unsupported(b, b.BinaryExpressionType.ToString())
            };
            var l = Expr(b.FirstExpression);
            var r = Expr(b.SecondExpression);
            // A string literal beside a string: concatenation keeps citext (so that the result still compares ignoring case).
            return l + " " + op + " " + r;
        }

        string Parameterless(ParameterlessCallType t)
        {
            switch (t)
            {
                case ParameterlessCallType.CurrentTimestamp: return "tsql.getdate()";
                case ParameterlessCallType.CurrentUser:
                case ParameterlessCallType.SessionUser:
                case ParameterlessCallType.SystemUser:
                case ParameterlessCallType.User: return "CAST(session_user AS citext)";
            }
            throw Unsupported(null, t.ToString());
        }

        // ---------------------------------------------------------------- casts

        static bool IsStringLiteral(ScalarExpression e) => e is StringLiteral || e is ParenthesisExpression p && IsStringLiteral(p.Expression);

        string Cast(ScalarExpression value, TypeMap to, ScalarExpression style, bool tryCast)
        {
            var v = Expr(value);
            int? st = null;
            if (style != null)
            {
                if (style is IntegerLiteral il) st = int.Parse(il.Value, CultureInfo.InvariantCulture);
                else if (style is ParenthesisExpression pe && pe.Expression is IntegerLiteral il2) st = int.Parse(il2.Value, CultureInfo.InvariantCulture);
            }
            if (to.IsString)
            {
                var len = LengthOf(to.Declared);
                var s = st != null ? "tsql.to_text(" + v + ", " + st + ")" : "tsql.to_text(" + v + ")";
                return len > 0 ? "CAST(left(" + s + ", " + len + ") AS citext)" : s;
            }
            if (tryCast) return "tsql.try_cast(CAST(" + v + " AS text), NULL::" + to.Pg + ")";
            switch (to.Name)
            {
                case "datetime": case "smalldatetime": case "datetime2": case "date":
                    if (st != null || IsStringLiteral(value) || IsParam(value))
                        return "CAST(tsql.to_datetime(CAST(" + v + " AS text), " + (st ?? 0) + ") AS " + to.Pg + ")";
                    break;
                case "bit":
                    return "tsql.to_bit(" + v + ")";
                case "int": case "bigint": case "smallint": case "tinyint":
                    // SQL Server truncates decimals towards zero where PostgreSQL rounds.
                    return "CAST(tsql.trunc_num(" + v + ") AS " + to.Pg + ")";
            }
            return "CAST(" + v + " AS " + to.Pg + ")";
        }

        static int LengthOf(string declared)
        {
            var p = declared.IndexOf('(');
            if (p < 0) return declared.StartsWith("n") || declared.StartsWith("var") || declared.StartsWith("char") ? 30 : 0;
            var a = declared.Substring(p + 1).TrimEnd(')');
            return int.TryParse(a, out var n) ? n : 0;
        }

        // ---------------------------------------------------------------- functions

        static readonly Dictionary<string, string> DateParts = new(StringComparer.OrdinalIgnoreCase)
        {
            ["year"] = "year", ["yy"] = "year", ["yyyy"] = "year",
            ["quarter"] = "quarter", ["qq"] = "quarter", ["q"] = "quarter",
            ["month"] = "month", ["mm"] = "month", ["m"] = "month",
            ["dayofyear"] = "dayofyear", ["dy"] = "dayofyear", ["y"] = "dayofyear",
            ["day"] = "day", ["dd"] = "day", ["d"] = "day",
            ["week"] = "week", ["wk"] = "week", ["ww"] = "week", ["iso_week"] = "iso_week", ["isowk"] = "iso_week", ["isoww"] = "iso_week",
            ["weekday"] = "weekday", ["dw"] = "weekday", ["w"] = "weekday",
            ["hour"] = "hour", ["hh"] = "hour",
            ["minute"] = "minute", ["mi"] = "minute", ["n"] = "minute",
            ["second"] = "second", ["ss"] = "second", ["s"] = "second",
            ["millisecond"] = "millisecond", ["ms"] = "millisecond",
            ["microsecond"] = "microsecond", ["mcs"] = "microsecond",
            ["nanosecond"] = "nanosecond", ["ns"] = "nanosecond",
        };

        string DatePart(ScalarExpression e)
        {
            string id = e switch
            {
                ColumnReferenceExpression c when c.MultiPartIdentifier?.Identifiers.Count == 1 => c.MultiPartIdentifier.Identifiers[0].Value,
                StringLiteral s => s.Value,
                IdentifierLiteral il => il.Value,
                _ => null
            };
            if (id == null || !DateParts.TryGetValue(id, out var part))
                throw new UnsupportedSqlException(155, id ?? e.GetType().Name, "'" + id + "' is not a recognized datepart option.");
            return "'" + part + "'";
        }

        /// <summary>A date argument: literals and string parameters are read as SQL Server reads them.</summary>
        string DateArg(ScalarExpression e)
        {
            if (IsStringLiteral(e) || (IsParam(e) && IsStringVar(e))) return "tsql.to_datetime(CAST(" + Expr(e) + " AS text), 0)";
            // A whole number as a date is that many days after 1900-01-01 (DATEDIFF(SECOND, 0, t)).
            if (e is IntegerLiteral) return "('1900-01-01'::timestamp + " + Expr(e) + " * interval '1 day')";
            return Expr(e);
        }

        bool IsStringVar(ScalarExpression e)
        {
            while (e is ParenthesisExpression p) e = p.Expression;
            return e is VariableReference v && ctx.Variables.TryGetValue(v.Name, out var t) && TypeMap.FromText(t).IsString;
        }

        string Function(FunctionCall f)
        {
            var name = f.FunctionName.Value;
            var args = f.Parameters;
            string A(int i) => Expr(args[i]);
            string All() => string.Join(", ", args.Select(x => Expr(x)));
            if (f.CallTarget != null)
            {
                // node.value('path', 'type') on a column of an xml .nodes() row (t.node where qualified by its alias): the text the path selects, as the type
                if (f.CallTarget is MultiPartIdentifierCallTarget { MultiPartIdentifier.Identifiers.Count: 1 or 2 } xn && name.Equals("value", StringComparison.OrdinalIgnoreCase)
                    && args.Count == 2 && args[1] is StringLiteral xt)
                {
                    // PostgreSQL's xpath starts at the document, SQL Server's value() at the row's node: a relative path is taken from the root element
                    string path = args[0] is StringLiteral xp ? "'string(" + (xp.Value == "." ? "/*" : xp.Value.StartsWith("/") || xp.Value.StartsWith("(/") ? xp.Value
                        : xp.Value.StartsWith("(") ? "(/*/" + xp.Value.Substring(1) : "/*/" + xp.Value).Replace("'", "''") + ")'" : "'string(' || " + A(0) + " || ')'";
                    return "CAST(CAST((xpath(" + path + ", " + string.Join(".", xn.MultiPartIdentifier.Identifiers.Select(i => Q(i.Value))) + "))[1] AS text) AS " + TypeMap.FromText(xt.Value).PgCast + ")";
                }
                if (f.CallTarget is MultiPartIdentifierCallTarget mp)
                {
                    var ids = mp.MultiPartIdentifier.Identifiers;
                    if (ids.Count == 1 && ids[0].Value.Equals("sys", StringComparison.OrdinalIgnoreCase))
                        return "sys." + Q(name) + "(" + All() + ")";
                    if (ids.Count >= 2 && !ids[ids.Count - 2].Value.Equals(ctx.CurrentDatabase ?? "", StringComparison.OrdinalIgnoreCase))
                        Cmd.TargetDatabase = ids[ids.Count - 2].Value;
                    return Q(ids[ids.Count - 1].Value) + "." + Q(name) + "(" + All() + ")";
                }
                // (SELECT … FOR XML PATH(''), TYPE).value('.', 'nvarchar(max)'): the subquery already gives the joined text
                if (f.CallTarget is ExpressionCallTarget et && name.Equals("value", StringComparison.OrdinalIgnoreCase) && args.Count == 2
                    && args[0] is StringLiteral { Value: "." } && et.Expression is ScalarSubquery { QueryExpression: QuerySpecification { ForClause: XmlForClause } })
                    return Expr(et.Expression);
                throw Unsupported(f, "method call ." + name);
            }
            var upper = name.ToUpperInvariant();
            string over = f.OverClause != null ? " " + Over(f.OverClause) : "";
            string distinct = f.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
            switch (upper)
            {
                // aggregates and windows
                case "COUNT":
                    return "CAST(count(" + distinct + (args.Count == 0 || args[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard } && distinct == "" ? "*" : A(0)) + ")" + over + " AS integer)";
                case "COUNT_BIG":
                    return "count(" + distinct + (args.Count == 0 || args[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard } && distinct == "" ? "*" : A(0)) + ")" + over;
                case "SUM": case "MIN": case "MAX": case "AVG": case "STDEV": case "STDEVP": case "VAR": case "VARP":
                    var agg = upper switch { "STDEV" => "stddev_samp", "STDEVP" => "stddev_pop", "VAR" => "var_samp", "VARP" => "var_pop", _ => upper.ToLowerInvariant() };
                    // SUM(CASE … THEN 1 ELSE 0 END) is an int in SQL Server (PostgreSQL's sum of integers is bigint)
                    if (upper == "SUM" && args[0] is SearchedCaseExpression sc && sc.ElseExpression is IntegerLiteral && sc.WhenClauses.All(w => w.ThenExpression is IntegerLiteral))
                        return "CAST(sum(" + distinct + A(0) + ")" + over + " AS integer)";
                    return agg + "(" + distinct + A(0) + ")" + over;
                case "ROW_NUMBER": case "RANK": case "DENSE_RANK": case "NTILE": case "PERCENT_RANK": case "CUME_DIST":
                case "LAG": case "LEAD": case "FIRST_VALUE": case "LAST_VALUE":
                    return upper.ToLowerInvariant() + "(" + All() + ")" + over;
                case "STRING_AGG":
                    var order = f.WithinGroupClause?.OrderByClause != null ? " " + OrderBy(f.WithinGroupClause.OrderByClause) : "";
                    return "CAST(string_agg(CAST(" + A(0) + " AS text), CAST(" + A(1) + " AS text)" + order + ")" + over + " AS citext)";
                case "CHECKSUM_AGG": return "bit_xor(" + A(0) + ")" + over;
                case "BINARY_CHECKSUM": case "CHECKSUM":
                    // hashtext gives different numbers from SQL Server's CHECKSUM and
                    // BINARY_CHECKSUM for the same values, so stored or compared checksums from
                    // SQL Server will not match.
                    return "hashtext(concat_ws('|', " + (args.Count == 1 && args[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard } ? "*" : All()) + "))";

                // null handling
                // a text literal first is never NULL: ISNULL(N'', '') is that text (PostgreSQL can't type two untyped literals)
                case "ISNULL" when args[0] is StringLiteral: return "CAST(" + A(0) + " AS citext)";
                // an empty text second of a column or a one-value query converts as SQL Server converts '': 0 for a number
                // (ISNULL(bigint, N''), ISNULL((SELECT TOP 1 ItemType …), N''))
                case "ISNULL" when args[1] is StringLiteral { Value: "" } && args[0] is ColumnReferenceExpression or ScalarSubquery: return "tsql.isnull_blank(" + A(0) + ")";
                // a text literal second takes the first's type, as SQL Server converts it (ISNULL(datetime, '19000101'))
                case "ISNULL" when args[1] is StringLiteral: return "COALESCE(" + A(0) + ", " + A(1) + ")";
                // a whole number beside a conversion to a date/time is that many days after 1900-01-01 (ISNULL(TRY_CONVERT(datetime, t), 0))
                case "ISNULL" when IsNumberLiteral(args[1]) && (args[0] as ScalarExpression) switch
                    {
                        ConvertCall c => IsDateType(c.DataType), CastCall c => IsDateType(c.DataType),
                        TryConvertCall c => IsDateType(c.DataType), TryCastCall c => IsDateType(c.DataType), _ => false
                    }:
                    return "COALESCE(" + A(0) + ", TIMESTAMP '1900-01-01' + (" + NumberText(args[1]) + ") * INTERVAL '1 day')";
                case "ISNULL": return "tsql.isnull(" + string.Join(", ", Results(args)) + ")";

                // strings
                case "LEN": return "tsql.len(" + A(0) + ")";
                case "DATALENGTH": return "tsql.datalength(" + A(0) + ")";
                case "SUBSTRING": return "tsql.substring(" + A(0) + ", " + A(1) + ", " + A(2) + ")";
                case "LTRIM": return "CAST(ltrim(CAST(" + A(0) + " AS text)" + (args.Count > 1 ? ", " + A(1) : "") + ") AS citext)";
                case "RTRIM": return "CAST(rtrim(CAST(" + A(0) + " AS text)" + (args.Count > 1 ? ", " + A(1) : "") + ") AS citext)";
                case "TRIM": return "CAST(btrim(CAST(" + A(0) + " AS text)" + (args.Count > 1 ? ", " + A(1) : "") + ") AS citext)";
                case "UPPER": return "CAST(upper(CAST(" + A(0) + " AS text)) AS citext)";
                case "LOWER": return "CAST(lower(CAST(" + A(0) + " AS text)) AS citext)";
                case "REPLACE": return "tsql.replace(" + A(0) + ", " + A(1) + ", " + A(2) + ")";
                case "CHARINDEX": return "tsql.charindex(" + A(0) + ", " + A(1) + (args.Count > 2 ? ", " + A(2) : "") + ")";
                case "PATINDEX": return "tsql.patindex(" + A(0) + ", " + A(1) + ")";
                case "STUFF": return "tsql.stuff(" + A(0) + ", " + A(1) + ", " + A(2) + ", " + A(3) + ")";
                case "REPLICATE": return "CAST(repeat(CAST(" + A(0) + " AS text), " + A(1) + ") AS citext)";
                case "SPACE": return "CAST(repeat(' ', " + A(0) + ") AS citext)";
                case "TRANSLATE": return "CAST(translate(CAST(" + A(0) + " AS text), CAST(" + A(1) + " AS text), CAST(" + A(2) + " AS text)) AS citext)";
                case "REVERSE": return "CAST(reverse(CAST(" + A(0) + " AS text)) AS citext)";
                case "CONCAT": return "CAST(concat(" + All() + ") AS citext)";
                case "CONCAT_WS": return "CAST(concat_ws(" + All() + ") AS citext)";
                case "QUOTENAME": return "tsql.quotename(" + A(0) + (args.Count > 1 ? ", " + A(1) : "") + ")";
                case "CHAR": case "NCHAR": return "CAST(chr(" + A(0) + ") AS citext)";
                case "ASCII": case "UNICODE": return "ascii(CAST(" + A(0) + " AS text))";
                case "STR": return "tsql.str(" + All() + ")";
                case "FORMAT": return "tsql.format(" + A(0) + ", " + A(1) + (args.Count > 2 ? ", " + A(2) : "") + ")";
                // STRING_ESCAPE returns its text unchanged and ignores the type argument, whereas
                // SQL Server escapes special characters (for 'json', quotes, backslashes and
                // control characters).
                case "STRING_ESCAPE": return "CAST(" + A(0) + " AS citext)";
                // SOUNDEX returns its argument unchanged here, whereas SQL Server returns a
                // four-character phonetic code (letter plus three digits).
                case "SOUNDEX": return "CAST(" + A(0) + " AS citext)";

                // numbers
                case "ABS": case "CEILING": case "FLOOR": case "SIGN": case "SQRT": case "EXP": case "SQUARE":
                    return (upper == "SQUARE" ? "power(" + A(0) + ", 2" : upper.ToLowerInvariant() + "(" + A(0)) + ")";
                case "POWER": return "power(" + A(0) + ", " + A(1) + ")";
                case "LOG": return args.Count > 1 ? "log(" + A(1) + ", " + A(0) + ")" : "ln(" + A(0) + ")";
                case "LOG10": return "log(" + A(0) + ")";
                case "PI": return "pi()";
                // A seed argument is dropped here, whereas SQL Server's RAND(seed) gives a
                // repeatable value for the same seed.
                case "RAND": return "random()";
                case "ROUND":
                    if (args.Count > 2) return "tsql.round(" + A(0) + ", " + A(1) + ", " + A(2) + ")";
                    return "tsql.round(" + A(0) + ", " + A(1) + ")";

                // dates
                case "GETDATE": case "CURRENT_TIMESTAMP": return "tsql.getdate()";
                case "SYSDATETIME": return "CAST(statement_timestamp() AS timestamp(6))";
                case "GETUTCDATE": return "CAST(statement_timestamp() AT TIME ZONE 'UTC' AS timestamp(3))";
                case "SYSUTCDATETIME": return "CAST(statement_timestamp() AT TIME ZONE 'UTC' AS timestamp(6))";
                case "SYSDATETIMEOFFSET": return "statement_timestamp()";
                case "DATEADD": return "tsql.dateadd(" + DatePart(args[0]) + ", " + A(1) + ", " + DateArg(args[2]) + ")";
                case "DATEDIFF": case "DATEDIFF_BIG": return "tsql.datediff(" + DatePart(args[0]) + ", " + DateArg(args[1]) + ", " + DateArg(args[2]) + ")";
                case "DATEPART": return "tsql.datepart(" + DatePart(args[0]) + ", " + DateArg(args[1]) + ")";
                case "DATENAME": return "tsql.datename(" + DatePart(args[0]) + ", " + DateArg(args[1]) + ")";
                case "DATETRUNC": return "CAST(date_trunc(" + DatePart(args[0]) + ", " + DateArg(args[1]) + ") AS timestamp(3))";
                case "YEAR": return "tsql.datepart('year', " + DateArg(args[0]) + ")";
                case "MONTH": return "tsql.datepart('month', " + DateArg(args[0]) + ")";
                case "DAY": return "tsql.datepart('day', " + DateArg(args[0]) + ")";
                case "EOMONTH": return "tsql.eomonth(" + DateArg(args[0]) + (args.Count > 1 ? ", " + A(1) : "") + ")";
                case "DATEFROMPARTS": return "make_date(" + All() + ")";
                case "DATETIMEFROMPARTS": return "CAST(make_timestamp(" + A(0) + ", " + A(1) + ", " + A(2) + ", " + A(3) + ", " + A(4) + ", " + A(5) + " + " + A(6) + " / 1000.0) AS timestamp(3))";
                case "ISDATE": return "tsql.isdate(CAST(" + A(0) + " AS text))";
                case "ISNUMERIC": return "tsql.isnumeric(CAST(" + A(0) + " AS text))";

                // identity, ids
                case "SCOPE_IDENTITY": return "tsql.scope_identity()";
                case "IDENT_CURRENT": return "tsql.ident_current(" + A(0) + ")";
                // NEWSEQUENTIALID gives a random uuid here, whereas SQL Server gives values that
                // increase on the machine.
                case "NEWID": case "NEWSEQUENTIALID": return "gen_random_uuid()";

                // catalog and session
                // a sub-select, so that PostgreSQL looks the name up once and not for every catalog row it filters
                case "OBJECT_ID": return "(SELECT tsql.object_id(" + A(0) + (args.Count > 1 ? ", " + A(1) : "") + "))";
                case "OBJECT_NAME": return "tsql.object_name(" + A(0) + ")";
                case "OBJECT_SCHEMA_NAME": return "tsql.object_schema_name(" + A(0) + ")";
                case "OBJECTPROPERTY": return "tsql.objectproperty(" + A(0) + ", " + A(1) + ")";
                case "COL_LENGTH": return "tsql.col_length(" + A(0) + ", " + A(1) + ")";
                case "COL_NAME": return "tsql.col_name(" + A(0) + ", " + A(1) + ")";
                case "COLUMNPROPERTY": return "tsql.columnproperty(" + A(0) + ", " + A(1) + ", " + A(2) + ")";
                case "TYPE_NAME": return "tsql.type_name(" + A(0) + ")";
                case "SCHEMA_ID": return "(SELECT tsql.schema_id(" + (args.Count > 0 ? A(0) : "NULL") + "))";
                case "SCHEMA_NAME": return "tsql.schema_name(" + (args.Count > 0 ? A(0) : "NULL") + ")";
                case "DB_ID": return "tsql.db_id(" + (args.Count > 0 ? A(0) : "NULL") + ")";
                case "DB_NAME": return "tsql.db_name(" + (args.Count > 0 ? A(0) : "NULL") + ")";
                // The instance's default backup folder (where BACKUP DATABASE … TO DISK writes through pg_dump) is this machine's temporary folder.
                case "SERVERPROPERTY": return "coalesce(tsql.serverproperty(" + A(0) + "), CASE WHEN lower(" + A(0) + "::text) = 'instancedefaultbackuppath' THEN '" + System.IO.Path.GetTempPath().Replace("'", "''") + "' END)";
                case "DATABASEPROPERTYEX": return "tsql.databasepropertyex(" + A(0) + ", " + A(1) + ")";
                case "IS_SRVROLEMEMBER": return "tsql.is_srvrolemember(" + All() + ")";
                case "IS_MEMBER": return "tsql.is_member(" + A(0) + ")";
                case "IS_ROLEMEMBER": return args.Count > 1 ? "tsql.is_rolemember(" + A(0) + ", " + A(1) + ")" : "tsql.is_member(" + A(0) + ")";
                case "HAS_PERMS_BY_NAME": return "tsql.has_perms_by_name(" + All() + ")";
                // HAS_DBACCESS is 1 for any name here, whereas SQL Server gives 0 when the user
                // has no access and NULL for a database name that does not exist.
                case "HAS_DBACCESS": return "1";
                case "SUSER_SNAME": case "SUSER_NAME": case "ORIGINAL_LOGIN": case "USER_NAME": case "CURRENT_USER":
                    return args.Count > 0 ? "tsql.user_name(" + A(0) + ")" : "tsql.user_name()";
                // Any argument is dropped here, whereas SQL Server's USER_ID and SUSER_ID look up
                // the named principal, and SUSER_SID returns a varbinary security identifier, not
                // an id.
                case "SUSER_ID": case "USER_ID": case "SUSER_SID": return "tsql.suser_id()";
                case "HOST_NAME": return "tsql.host_name()";
                case "APP_NAME": return "CAST(current_setting('application_name') AS citext)";
                case "SESSION_CONTEXT": return "tsql.session_context(" + A(0) + ")";
                // CONTEXT_INFO is always NULL here, whereas SQL Server returns the bytes last set
                // with SET CONTEXT_INFO.
                case "CONTEXT_INFO": return "NULL::bytea";
                case "ERROR_MESSAGE": return GlobalParam("ERROR_MESSAGE()", "citext");
                case "ERROR_NUMBER": return GlobalParam("ERROR_NUMBER()", "integer");
                case "ERROR_SEVERITY": return GlobalParam("ERROR_SEVERITY()", "integer");
                case "ERROR_STATE": return GlobalParam("ERROR_STATE()", "integer");
                case "ERROR_LINE": return GlobalParam("ERROR_LINE()", "integer");
                case "ERROR_PROCEDURE": return GlobalParam("ERROR_PROCEDURE()", "citext");
                case "XACT_STATE": return GlobalParam("XACT_STATE()", "smallint");
                case "CHOOSE": return "(ARRAY[" + string.Join(", ", args.Skip(1).Select(x => Expr(x))) + "])[" + A(0) + "]";
                case "GREATEST": return "GREATEST(" + All() + ")";
                case "LEAST": return "LEAST(" + All() + ")";
                // COMPRESS returns its argument unchanged here, whereas SQL Server returns
                // GZIP-compressed varbinary(max), which DECOMPRESS reverses.
                case "COMPRESS": return A(0);
                case "OBJECT_DEFINITION": return "(SELECT \"definition\" FROM sys.sql_modules WHERE \"object_id\" = " + A(0) + ")";
                // SESSIONPROPERTY answers 1 for the six listed options and 0 for any other name,
                // whatever SET options the session has run. SQL Server reflects the session's
                // current settings.
                case "SESSIONPROPERTY": return "CASE WHEN upper(CAST(" + A(0) + " AS text)) IN ('ANSI_NULLS', 'ANSI_PADDING', 'ANSI_WARNINGS', 'ARITHABORT', 'CONCAT_NULL_YIELDS_NULL', 'QUOTED_IDENTIFIER') THEN 1 ELSE 0 END";
                // FULLTEXTSERVICEPROPERTY is 0 for any property here, whereas SQL Server answers
                // per property (for example whether full-text is installed).
                case "FULLTEXTSERVICEPROPERTY": return "0";
                case "FILEPROPERTY": return "(SELECT \"size\" FROM sys.database_files WHERE \"name\" = " + A(0) + ")";
                case "INDEXPROPERTY": return "(SELECT index_id FROM sys.indexes WHERE object_id = " + A(0) + " AND name = " + A(1) + " AND upper(" + A(2) + ") = 'INDEXID')";
                case "CRYPT_GEN_RANDOM": return "tsql.crypt_gen_random(" + A(0) + ")";
                case "DATABASE_PRINCIPAL_ID": return "tsql.database_principal_id(" + (args.Count > 0 ? A(0) : "NULL") + ")";
                case "HASHBYTES": return "tsql.hashbytes(" + A(0) + ", " + A(1) + ")";
                // JSON_VALUE: the scalar at the path ('lax'/'strict' prefix dropped), NULL for an object or array.
                case "JSON_VALUE":
                    return "CAST((SELECT CASE WHEN jsonb_typeof(j.v) IN ('object', 'array') THEN NULL ELSE j.v #>> '{}' END FROM (SELECT jsonb_path_query_first(CAST(" + A(0) +
                           " AS jsonb), CAST(regexp_replace(CAST(" + A(1) + " AS text), '^\\s*(lax|strict)\\s+', '') AS jsonpath)) AS v) j) AS citext)";
                // JSON_QUERY: the object or array at the path (the whole text without one) as JSON text, NULL for a scalar.
                case "JSON_QUERY":
                    return "CAST((SELECT CASE WHEN jsonb_typeof(j.v) IN ('object', 'array') THEN CAST(j.v AS text) END FROM (SELECT jsonb_path_query_first(CAST(" + A(0) +
                           " AS jsonb), CAST(" + (args.Count > 1 ? "regexp_replace(CAST(" + A(1) + " AS text), '^\\s*(lax|strict)\\s+', '')" : "'$'") + " AS jsonpath)) AS v) j) AS citext)";
            }
            throw new UnsupportedSqlException(195, name, "'" + name + "' is not a recognized built-in function name.");
        }

        string Over(OverClause o)
        {
            var parts = new List<string>();
            if (o.Partitions.Count > 0) parts.Add("PARTITION BY " + string.Join(", ", o.Partitions.Select(p => Expr(p))));
            if (o.OrderByClause != null) parts.Add(OrderBy(o.OrderByClause));
            if (o.WindowFrameClause != null)
            {
                var w = o.WindowFrameClause;
                string D(WindowDelimiter d) => d.WindowDelimiterType switch
                {
                    WindowDelimiterType.CurrentRow => "CURRENT ROW",
                    WindowDelimiterType.UnboundedPreceding => "UNBOUNDED PRECEDING",
                    WindowDelimiterType.UnboundedFollowing => "UNBOUNDED FOLLOWING",
                    WindowDelimiterType.ValuePreceding => Expr(d.OffsetValue) + " PRECEDING",
                    _ => Expr(d.OffsetValue) + " FOLLOWING",
                };
                var kind = w.WindowFrameType == WindowFrameType.Rows ? "ROWS" : "RANGE";
                parts.Add(w.Bottom != null ? kind + " BETWEEN " + D(w.Top) + " AND " + D(w.Bottom) : kind + " " + D(w.Top));
            }
            return "OVER (" + string.Join(" ", parts) + ")";
        }

        // ---------------------------------------------------------------- booleans

        public string Bool(BooleanExpression b)
        {
            switch (b)
            {
                case BooleanComparisonExpression c:
                    var op = c.ComparisonType switch
                    {
                        BooleanComparisonType.Equals => "=",
                        BooleanComparisonType.GreaterThan => ">",
                        BooleanComparisonType.LessThan => "<",
                        BooleanComparisonType.GreaterThanOrEqualTo => ">=",
                        BooleanComparisonType.LessThanOrEqualTo => "<=",
                        BooleanComparisonType.NotEqualToBrackets => "<>",
                        BooleanComparisonType.NotEqualToExclamation => "<>",
                        BooleanComparisonType.NotLessThan => ">=",
                        BooleanComparisonType.NotGreaterThan => "<=",
                        _ => throw Unsupported(c, c.ComparisonType.ToString())
                    };
                    return Expr(c.FirstExpression, !IsLiteralOrParam(c.SecondExpression)) + " " + op + " " + Expr(c.SecondExpression, !IsLiteralOrParam(c.FirstExpression));
                case BooleanBinaryExpression bb:
                    return Bool(bb.FirstExpression) + (bb.BinaryExpressionType == BooleanBinaryExpressionType.And ? " AND " : " OR ") + Bool(bb.SecondExpression);
                case BooleanNotExpression n: return "NOT " + Bool(n.Expression);
                case BooleanParenthesisExpression p: return "(" + Bool(p.Expression) + ")";
                case BooleanIsNullExpression isn: return Expr(isn.Expression) + (isn.IsNot ? " IS NOT NULL" : " IS NULL");
                case InPredicate ip:
                    var left = Expr(ip.Expression, ip.Subquery != null || ip.Values.Any(v => !IsLiteralOrParam(v)));
                    var bareValues = !IsLiteralOrParam(ip.Expression);
                    var list = ip.Subquery != null ? Query(ip.Subquery.QueryExpression) : string.Join(", ", ip.Values.Select(v => Expr(v, bareValues)));
                    return left + (ip.NotDefined ? " NOT IN (" : " IN (") + list + ")";
                case LikePredicate lp:
                    var pattern = lp.SecondExpression;
                    var lhs = "CAST(" + Expr(lp.FirstExpression) + " AS citext)";
                    if (pattern is StringLiteral sl && sl.Value.Contains('['))
                        return lhs + (lp.NotDefined ? " !~* " : " ~* ") + Lit(LikeToRegex(sl.Value));
                    var esc = lp.EscapeExpression != null ? " ESCAPE " + Expr(lp.EscapeExpression) : " ESCAPE ''";
                    return lhs + (lp.NotDefined ? " NOT LIKE " : " LIKE ") + Expr(pattern, true) + esc;
                case ExistsPredicate ex: return "EXISTS (" + Query(ex.Subquery.QueryExpression) + ")";
                case BooleanTernaryExpression t:
                    var bare = !IsLiteralOrParam(t.FirstExpression);
                    return Expr(t.FirstExpression) + (t.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? " NOT BETWEEN " : " BETWEEN ")
                        + Expr(t.SecondExpression, bare) + " AND " + Expr(t.ThirdExpression, bare);
                case SubqueryComparisonPredicate sq:
                    var sop = sq.ComparisonType switch
                    {
                        BooleanComparisonType.Equals => "=",
                        BooleanComparisonType.GreaterThan => ">",
                        BooleanComparisonType.LessThan => "<",
                        BooleanComparisonType.GreaterThanOrEqualTo => ">=",
                        BooleanComparisonType.LessThanOrEqualTo => "<=",
                        _ => "<>"
                    };
                    var kind = sq.SubqueryComparisonPredicateType == SubqueryComparisonPredicateType.All ? " ALL " : " ANY ";
                    return Expr(sq.Expression, true) + " " + sop + kind + "(" + Query(sq.Subquery.QueryExpression) + ")";
            }
            throw Unsupported(b);
        }

        /// <summary>A LIKE pattern with [..] classes as a case-insensitive regular expression.</summary>
        static string LikeToRegex(string p)
        {
            var sb = new System.Text.StringBuilder("^");
            for (int i = 0; i < p.Length; i++)
            {
                var ch = p[i];
                if (ch == '%') sb.Append(".*");
                else if (ch == '_') sb.Append('.');
                else if (ch == '[')
                {
                    var end = p.IndexOf(']', i + 1);
                    if (end < 0) { sb.Append("\\["); continue; }
                    var cls = p.Substring(i + 1, end - i - 1);
                    if (cls.StartsWith("^")) sb.Append("[^").Append(cls.Substring(1).Replace("\\", "\\\\")).Append(']');
                    else sb.Append('[').Append(cls.Replace("\\", "\\\\")).Append(']');
                    i = end;
                }
                else if ("\\.^$|?*+(){}".IndexOf(ch) >= 0) sb.Append('\\').Append(ch);
                else sb.Append(ch);
            }
            return sb.Append('$').ToString();
        }
    }
}
