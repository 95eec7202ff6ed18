// Part of the SQL Server stand-in (see Program.cs): T-SQL queries (SELECT, FROM, joins, APPLY, CTEs) -> PostgreSQL.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn.Translation
{
    sealed partial class Gen
    {
        string Ctes(WithCtesAndXmlNamespaces w)
        {
            if (w == null || w.CommonTableExpressions.Count == 0) return "";
            foreach (var c in w.CommonTableExpressions)
                cteColumns[c.ExpressionName.Value] = ColumnsOf(c.Columns, c.QueryExpression);
            return "WITH RECURSIVE " + string.Join(", ", w.CommonTableExpressions.Select(c =>
                Q(c.ExpressionName.Value) + (c.Columns.Count > 0 ? " (" + string.Join(", ", c.Columns.Select(i => Q(i.Value))) + ")" : "")
                + " AS (" + Query(c.QueryExpression) + ")")) + " ";
        }

        /// <summary>The leftmost query specification: its select list names the result columns.</summary>
        static QuerySpecification First(QueryExpression q) => q switch
        {
            QuerySpecification s => s,
            BinaryQueryExpression b => First(b.FirstQueryExpression),
            QueryParenthesisExpression p => First(p.QueryExpression),
            _ => null
        };

        /// <summary>The result column names as the statement gives them; null where a * leaves them to the table.</summary>
        static List<string> NamesOf(IEnumerable<SelectElement> elements)
        {
            var names = new List<string>();
            foreach (var e in elements)
            {
                switch (e)
                {
                    case SelectScalarExpression s:
                        if (s.ColumnName != null) names.Add(s.ColumnName.Value);
                        else if (s.Expression is ColumnReferenceExpression c && c.ColumnType == ColumnType.Regular)
                            names.Add(c.MultiPartIdentifier.Identifiers.Last().Value);
                        else names.Add("");
                        break;
                    default: return null;
                }
            }
            return names;
        }

        public string Query(QueryExpression q)
        {
            string body;
            switch (q)
            {
                case QuerySpecification s: body = Spec(s); break;
                case BinaryQueryExpression b:
                    NumberColumns(b);
                    var op = b.BinaryQueryExpressionType switch
                    {
                        BinaryQueryExpressionType.Union => " UNION ",
                        BinaryQueryExpressionType.Except => " EXCEPT ",
                        _ => " INTERSECT "
                    };
                    body = Branch(b.FirstQueryExpression) + op + (b.All ? "ALL " : "") + Branch(b.SecondQueryExpression);
                    break;
                case QueryParenthesisExpression p: body = "(" + Query(p.QueryExpression) + ")"; break;
                default: throw Unsupported(q);
            }
            if (q is QuerySpecification spec && spec.ForClause is XmlForClause) return body;
            return body + OrderAndLimit(q);
        }

        /// <summary>Columns (and named ISNULLs) of UNION branches that SQL Server converts to a number because another branch gives a number
        /// there (data type precedence); PostgreSQL won't match text or a bit with a number, so they go through tsql.num.</summary>
        readonly HashSet<SelectScalarExpression> toNumber = new();

        void NumberColumns(BinaryQueryExpression b)
        {
            var specs = new List<QuerySpecification>();
            void Walk(QueryExpression q)
            {
                if (q is BinaryQueryExpression x) { Walk(x.FirstQueryExpression); Walk(x.SecondQueryExpression); }
                else if (q is QueryParenthesisExpression p) Walk(p.QueryExpression);
                else if (q is QuerySpecification s) specs.Add(s);
            }
            Walk(b);
            static bool IsNumber(DataTypeReference d)
            {
                try { var m = TypeMap.From(d); return m.Pg is "smallint" or "integer" or "bigint" or "real" or "double precision" || m.Pg.StartsWith("numeric"); }
                catch (UnsupportedSqlException) { return false; }
            }
            static bool Numeric(SelectElement e) => e is SelectScalarExpression { Expression: var x }
                && (x is IntegerLiteral || x is NumericLiteral || x is CastCall c && IsNumber(c.DataType) || x is ConvertCall v && IsNumber(v.DataType));
            if (specs.Count == 0) return;
            for (int i = 0; i < specs.Min(s => s.SelectElements.Count); i++)
                if (specs.Any(s => Numeric(s.SelectElements[i])))
                    foreach (var s in specs)
                        if (s.SelectElements[i] is SelectScalarExpression { Expression: ColumnReferenceExpression } c) toNumber.Add(c);
                        else if (s.SelectElements[i] is SelectScalarExpression { ColumnName: not null, Expression: FunctionCall { FunctionName.Value: var f } } n
                                 && f.Equals("ISNULL", StringComparison.OrdinalIgnoreCase)) toNumber.Add(n);
        }

        /// <summary>A branch of UNION / EXCEPT / INTERSECT: in parentheses where it has its own TOP or ORDER BY.</summary>
        string Branch(QueryExpression q)
        {
            var sql = Query(q);
            return q is QuerySpecification s && (s.TopRowFilter != null || s.OrderByClause != null || s.OffsetClause != null) ? "(" + sql + ")" : sql;
        }

        string OrderAndLimit(QueryExpression q)
        {
            var sb = "";
            var top = (q as QuerySpecification)?.TopRowFilter;
            if (q.OrderByClause != null) sb += " " + OrderBy(q.OrderByClause);
            if (q.OffsetClause != null)
            {
                sb += " OFFSET " + Expr(q.OffsetClause.OffsetExpression, true);
                if (q.OffsetClause.FetchExpression != null) sb += " LIMIT " + Expr(q.OffsetClause.FetchExpression, true);
            }
            if (top != null) sb += Top(top, q.OrderByClause != null);
            return sb;
        }

        string Top(TopRowFilter top, bool ordered)
        {
            var n = Expr(top.Expression, true);
            if (top.Percent)
            {
                if (top.Expression is IntegerLiteral { Value: "100" } || top.Expression is ParenthesisExpression { Expression: IntegerLiteral { Value: "100" } }) return "";
                // SQL Server returns that share of the rows for any TOP n PERCENT. Here only 100
                // percent is taken, giving no limit at all, and any other percent is refused.
                throw Unsupported(top, "TOP PERCENT");
            }
            if (top.WithTies && ordered) return " FETCH FIRST (" + n + ") ROWS WITH TIES";
            return " LIMIT " + n;
        }

        public string OrderBy(OrderByClause o) =>
            "ORDER BY " + string.Join(", ", o.OrderByElements.Select(e =>
                Expr(e.Expression) + (e.SortOrder == SortOrder.Descending ? " DESC NULLS LAST" : " NULLS FIRST")));

        string Spec(QuerySpecification s, bool forAssignment = false)
        {
            if (s.ForClause is XmlForClause xml) return XmlPath(s, xml);
            // SQL Server also runs FOR JSON and FOR BROWSE, but here any FOR clause other than FOR
            // XML is refused.
            if (s.ForClause != null) throw Unsupported(s.ForClause, "FOR " + s.ForClause.GetType().Name);
            var sb = new System.Text.StringBuilder("SELECT ");
            if (s.UniqueRowFilter == UniqueRowFilter.Distinct) sb.Append("DISTINCT ");
            var bare = bareSelectList;
            bareSelectList = false;
            sb.Append(string.Join(", ", s.SelectElements.Select(e => SelectElement(e, bare))));
            sb.Append(FromWhere(s.FromClause, s.WhereClause));
            if (s.GroupByClause != null)
            {
                var g = s.GroupByClause;
                var items = g.GroupingSpecifications.Select(Grouping).ToList();
                if (g.GroupByOption == GroupByOption.Rollup) sb.Append(" GROUP BY ROLLUP (" + string.Join(", ", items) + ")");
                else if (g.GroupByOption == GroupByOption.Cube) sb.Append(" GROUP BY CUBE (" + string.Join(", ", items) + ")");
                else sb.Append(" GROUP BY " + string.Join(", ", items));
            }
            if (s.HavingClause != null) sb.Append(" HAVING " + Bool(s.HavingClause.SearchCondition));
            return sb.ToString();
        }

        string Grouping(GroupingSpecification g) => g switch
        {
            ExpressionGroupingSpecification e => Expr(e.Expression),
            RollupGroupingSpecification r => "ROLLUP (" + string.Join(", ", r.Arguments.Select(Grouping)) + ")",
            CubeGroupingSpecification c => "CUBE (" + string.Join(", ", c.Arguments.Select(Grouping)) + ")",
            CompositeGroupingSpecification c => "(" + string.Join(", ", c.Items.Select(Grouping)) + ")",
            GrandTotalGroupingSpecification => "()",
            _ => throw Unsupported(g)
        };

        string FromWhere(FromClause from, WhereClause where)
        {
            var sb = "";
            if (from != null && from.TableReferences.Count > 0) sb += " FROM " + string.Join(", ", from.TableReferences.Select(TableRef));
            if (where != null)
            {
                // SQL Server updates or deletes the row a cursor is on with WHERE CURRENT OF, but
                // here that form is refused.
                if (where.Cursor != null) throw Unsupported(where, "WHERE CURRENT OF");
                sb += " WHERE " + Bool(where.SearchCondition);
            }
            return sb;
        }

        /// <summary>Set for the select list of INSERT … SELECT: PostgreSQL gives its bare parameters the target columns' types.</summary>
        bool bareSelectList;

        string SelectElement(SelectElement e) => SelectElement(e, false);

        string SelectElement(SelectElement e, bool bare)
        {
            switch (e)
            {
                case SelectScalarExpression s:
                    var x = Expr(s.Expression, bare);
                    if (toNumber.Contains(s))
                        x = "tsql.num(" + x + ")" + (s.ColumnName == null ? " AS " + Q(((ColumnReferenceExpression)s.Expression).MultiPartIdentifier.Identifiers.Last().Value) : "");
                    return s.ColumnName != null ? x + " AS " + Q(s.ColumnName.Value) : x;
                case SelectStarExpression star when inOutput && star.Qualifier?.Identifiers.Count == 1
                        && (star.Qualifier.Identifiers[0].Value.Equals("inserted", StringComparison.OrdinalIgnoreCase) || star.Qualifier.Identifiers[0].Value.Equals("deleted", StringComparison.OrdinalIgnoreCase)):
                    return outputQualifier != null ? outputQualifier + ".*" : "*";
                case SelectStarExpression star:
                    return star.Qualifier == null ? "*" : string.Join(".", star.Qualifier.Identifiers.Select(i => Q(i.Value))) + ".*";
                case SelectSetVariable v when v.AssignmentKind == AssignmentKind.AddEquals && locals == null:
                {
                    // SELECT @s += x FROM …: adds every row's x (text is joined in row order); an x that is itself an
                    // aggregate (SELECT @n += COUNT(*) FROM …) gives one row, added as it is
                    Cmd.AssignVariables.Add(v.Variable.Name);
                    var isText = ctx.Variables.TryGetValue(v.Variable.Name, out var vt) && TypeMap.FromText(vt).IsString;
                    var aggregate = new AggregateFinder();
                    v.Expression.Accept(aggregate);
                    if (aggregate.Found) return Param(v.Variable.Name, false) + " + " + Expr(v.Expression);
                    return Param(v.Variable.Name, false) + " + " + (isText ? "CAST(coalesce(string_agg(CAST(" + Expr(v.Expression) + " AS text), ''), '') AS citext)" : "coalesce(sum(" + Expr(v.Expression) + "), 0)");
                }
                case SelectSetVariable v:
                    // SQL Server accepts every compound assignment in SELECT, such as @v -= x or
                    // @v *= x. Here only = and the += case above are translated, and the rest are
                    // refused.
                    if (v.AssignmentKind != AssignmentKind.Equals) throw Unsupported(v, "SELECT @v " + v.AssignmentKind);
                    Cmd.AssignVariables.Add(v.Variable.Name);
                    return Expr(v.Expression) + (locals != null ? " AS \"c" + Cmd.AssignVariables.Count + "\"" : "");
            }
            throw Unsupported(e);
        }

        /// <summary>Finds an aggregate call (not windowed) outside subqueries.</summary>
        sealed class AggregateFinder : TSqlFragmentVisitor
        {
            static readonly HashSet<string> Names = new(StringComparer.OrdinalIgnoreCase) { "COUNT", "COUNT_BIG", "SUM", "MIN", "MAX", "AVG", "STRING_AGG" };
            public bool Found;
            public override void Visit(FunctionCall node) { if (node.OverClause == null && Names.Contains(node.FunctionName.Value)) Found = true; }
            public override void ExplicitVisit(ScalarSubquery node) { }
        }

        /// <summary>(SELECT x FROM … FOR XML PATH('')) as string concatenation.</summary>
        string XmlPath(QuerySpecification s, XmlForClause xml)
        {
            if (xml.Options.FirstOrDefault(o => o.OptionKind == XmlForClauseOptions.Raw) is { } raw) return XmlRaw(s, xml, raw.Value?.Value ?? "row");
            var path = xml.Options.FirstOrDefault(o => o.OptionKind == XmlForClauseOptions.Path);
            // SQL Server also answers FOR XML AUTO and EXPLICIT, a named PATH element and several
            // columns. Here only PATH('') over one unnamed column is taken (RAW goes to XmlRaw),
            // and the rest are refused.
            if (path == null || path.Value != null && path.Value.Value != "" || s.SelectElements.Count != 1 || s.SelectElements[0] is not SelectScalarExpression el || el.ColumnName != null)
                throw Unsupported(xml, "FOR XML");
            var order = s.OrderByClause != null ? " " + OrderBy(s.OrderByClause) : "";
            var distinct = s.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
            var sql = "SELECT CAST(string_agg(" + distinct + "CAST(" + Expr(el.Expression) + " AS text), ''" + order + ") AS citext)" + FromWhere(s.FromClause, s.WhereClause);
            if (s.GroupByClause != null) throw Unsupported(s.GroupByClause, "FOR XML with GROUP BY");
            return sql;
        }

        /// <summary>(SELECT … FOR XML RAW('row'), ELEMENTS [XSINIL]): the rows in their order, each one element of its columns
        /// (child elements, or attributes without ELEMENTS; a NULL left out, or xsi:nil under XSINIL), as one text.</summary>
        string XmlRaw(QuerySpecification s, XmlForClause xml, string name)
        {
            var kinds = xml.Options.Select(o => o.OptionKind).ToList();
            // TYPE and BINARY BASE64 pass this check, but nothing below reads them. Under TYPE,
            // SQL Server returns the xml type, while here the result stays citext.
            if (kinds.Any(k => k is not (XmlForClauseOptions.Raw or XmlForClauseOptions.Elements or XmlForClauseOptions.ElementsXsiNil
                or XmlForClauseOptions.ElementsAbsent or XmlForClauseOptions.BinaryBase64 or XmlForClauseOptions.Type)))
                throw Unsupported(xml, "FOR XML RAW option");
            var nil = kinds.Contains(XmlForClauseOptions.ElementsXsiNil);
            var elements = nil || kinds.Contains(XmlForClauseOptions.Elements) || kinds.Contains(XmlForClauseOptions.ElementsAbsent);
            var value = "replace(replace(replace(replace(\"__j\".value, '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '\"', '&quot;')";
            var field = elements
                ? "CASE WHEN \"__j\".value IS NULL THEN " + (nil ? "'<' || \"__j\".key || ' xsi:nil=\"true\" />'" : "''")
                  + " ELSE '<' || \"__j\".key || '>' || " + value + " || '</' || \"__j\".key || '>' END"
                : "CASE WHEN \"__j\".value IS NULL THEN '' ELSE ' ' || \"__j\".key || '=\"' || " + value + " || '\"' END";
            var open = "<" + name + (nil ? " xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\"" : "");
            var row = Lit(open + (elements ? ">" : "")) + " || (SELECT coalesce(string_agg(" + field + ", ''), '') FROM json_each_text(row_to_json(\"__x\")) AS \"__j\") || "
                + Lit(elements ? "</" + name + ">" : "/>");
            var forClause = s.ForClause;
            s.ForClause = null;
            try { return "SELECT CAST(string_agg(" + row + ", '') AS citext) FROM (" + Spec(s) + OrderAndLimit(s) + ") AS \"__x\""; }
            finally { s.ForClause = forClause; }
        }

        /// <summary>A CTE's or derived table's column names: its column list, else its first SELECT's (null where a * leaves them to a table).</summary>
        List<string> ColumnsOf(IList<Identifier> columns, QueryExpression q) =>
            columns.Count > 0 ? columns.Select(i => i.Value).ToList() : First(q) is { } f ? NamesOf(f.SelectElements) : null;

        /// <summary>Column lists of the statement's CTEs (null where a * leaves them to a table), for PIVOT.</summary>
        readonly Dictionary<string, List<string>> cteColumns = new(StringComparer.OrdinalIgnoreCase);
        /// <summary>Result columns a PIVOT gives, as written (a * over it answers with them).</summary>
        readonly List<string> pivotNames = new();

        string Alias(TableReferenceWithAlias t) => t.Alias != null ? " AS " + Q(t.Alias.Value) : "";
        string AliasCols(TableReferenceWithAliasAndColumns t) =>
            Alias(t) + (t.Columns.Count > 0 ? " (" + string.Join(", ", t.Columns.Select(i => Q(i.Value))) + ")" : "");

        public string TableRef(TableReference t)
        {
            switch (t)
            {
                case NamedTableReference n:
                    // SQL Server samples rows with TABLESAMPLE, but here it is refused.
                    if (n.TableSampleClause != null) throw Unsupported(n, "TABLESAMPLE");
                    return Obj(n.SchemaObject) + Alias(n);
                case VariableTableReference v: return Q(v.Variable.Name) + Alias(v);
                // @x.nodes('path') AS t(c): one row per node the path selects from the xml text
                case VariableMethodCallTableReference vm when vm.MethodName.Value.Equals("nodes", StringComparison.OrdinalIgnoreCase) && vm.Parameters.Count == 1:
                    return "(SELECT unnest(xpath(CAST(" + Expr(vm.Parameters[0]) + " AS text), CAST(CAST(" + Param(vm.Variable.Name, false) + " AS text) AS xml))) AS "
                        + Q(vm.Columns.Count > 0 ? vm.Columns[0].Value : "node") + ") AS " + Q(vm.Alias?.Value ?? "nodes");
                case QueryDerivedTable d: return "(" + Query(d.QueryExpression) + ")" + AliasCols(d);
                case InlineDerivedTable i:
                    return "(VALUES " + string.Join(", ", i.RowValues.Select(r => "(" + string.Join(", ", r.ColumnValues.Select(x => Expr(x))) + ")")) + ")" + AliasCols(i);
                case QualifiedJoin j:
                    var kind = j.QualifiedJoinType switch
                    {
                        QualifiedJoinType.Inner => " JOIN ",
                        QualifiedJoinType.LeftOuter => " LEFT JOIN ",
                        QualifiedJoinType.RightOuter => " RIGHT JOIN ",
                        _ => " FULL JOIN "
                    };
                    return TableRef(j.FirstTableReference) + kind + TableRef(j.SecondTableReference) + " ON " + Bool(j.SearchCondition);
                case UnqualifiedJoin u:
                    return u.UnqualifiedJoinType switch
                    {
                        UnqualifiedJoinType.CrossJoin => TableRef(u.FirstTableReference) + " CROSS JOIN " + TableRef(u.SecondTableReference),
                        UnqualifiedJoinType.CrossApply => TableRef(u.FirstTableReference) + " CROSS JOIN LATERAL " + TableRef(u.SecondTableReference),
                        _ => TableRef(u.FirstTableReference) + " LEFT JOIN LATERAL " + TableRef(u.SecondTableReference) + " ON true",
                    };
                case JoinParenthesisTableReference p: return "(" + TableRef(p.Join) + ")";
                case UnpivotedTableReference up:
                {
                    // UNPIVOT (v FOR a IN (c1, c2)): a lateral VALUES list of (name, value) per row, NULL values left out
                    var rows = string.Join(", ", up.InColumns.Select(c => "(" + Lit(c.MultiPartIdentifier.Identifiers.Last().Value) + ", " + Column(c) + ")"));
                    var a = Q(up.PivotColumn.Value);
                    var v = Q(up.ValueColumn.Value);
                    return TableRef(up.TableReference) + " CROSS JOIN LATERAL (SELECT * FROM (VALUES " + rows + ") AS \"__u\" (" + a + ", " + v + ") WHERE " + v + " IS NOT NULL) AS "
                        + (up.Alias != null ? Q(up.Alias.Value) : "\"__unpivot\"");
                }
                case PivotedTableReference pv:
                {
                    // PIVOT (agg(v) FOR a IN ([x], [y])): grouped by the source's other columns, one agg(CASE WHEN a = 'x' THEN v END) a value
                    var cols = pv.TableReference switch
                    {
                        QueryDerivedTable d => ColumnsOf(d.Columns, d.QueryExpression),
                        NamedTableReference n when n.SchemaObject.SchemaIdentifier == null && cteColumns.TryGetValue(n.SchemaObject.BaseIdentifier.Value, out var c) => c,
                        _ => null
                    };
                    // SQL Server can also pivot a base table or view. Here the source must be a
                    // derived table, or a CTE named without a schema, and every one of its result
                    // columns must have a name.
                    if (cols == null || cols.Contains("") || pv.ValueColumns.Count != 1) throw Unsupported(pv, "PIVOT over a source without named columns");
                    var a = pv.PivotColumn.MultiPartIdentifier.Identifiers.Last().Value;
                    var v = pv.ValueColumns[0].MultiPartIdentifier.Identifiers.Last().Value;
                    var keys = cols.Where(c => !c.Equals(a, StringComparison.OrdinalIgnoreCase) && !c.Equals(v, StringComparison.OrdinalIgnoreCase)).ToList();
                    var values = pv.InColumns.Select(i => Expr(new FunctionCall
                    {
                        FunctionName = pv.AggregateFunctionIdentifier.Identifiers.Last(),
                        Parameters = { new SearchedCaseExpression { WhenClauses = { new SearchedWhenClause {
                            WhenExpression = new BooleanComparisonExpression { ComparisonType = BooleanComparisonType.Equals, FirstExpression = pv.PivotColumn, SecondExpression = new StringLiteral { Value = i.Value } },
                            ThenExpression = pv.ValueColumns[0] } } } }
                    }) + " AS " + Q(i.Value)).ToList();
                    pivotNames.AddRange(keys.Concat(pv.InColumns.Select(i => i.Value)));
                    return "(SELECT " + string.Join(", ", keys.Select(Q).Concat(values)) + " FROM " + TableRef(pv.TableReference)
                        + (keys.Count > 0 ? " GROUP BY " + string.Join(", ", keys.Select(Q)) : "") + ")" + Alias(pv);
                }
                case SchemaObjectFunctionTableReference f:
                    return Obj(f.SchemaObject) + "(" + string.Join(", ", f.Parameters.Select(x => Expr(x))) + ")" + AliasCols(f);
                // OPENJSON(@json) WITH (col type ['path'], …): one row of the columns read at their paths (default '$.col').
                case OpenJsonTableReference oj when oj.SchemaDeclarationItems.Count > 0:
                    // Over a JSON array, SQL Server's OPENJSON … WITH gives one row for each
                    // element. Here each column is read once from the whole value, so there is
                    // always exactly one row.
                    return "(SELECT " + string.Join(", ", oj.SchemaDeclarationItems.Select(i =>
                    {
                        var t = TypeMap.From(i.ColumnDefinition.DataType);
                        var path = i.Mapping != null ? Expr(i.Mapping) : "'$.\"" + i.ColumnDefinition.ColumnIdentifier.Value + "\"'";
                        return "CAST(jsonb_path_query_first(j.v, CAST(" + path + " AS jsonpath)) #>> '{}' AS " + (t.IsString ? "citext" : t.PgCast) + ") AS " + Q(i.ColumnDefinition.ColumnIdentifier.Value);
                    })) + " FROM (SELECT CAST(" + Expr(oj.Variable) + " AS jsonb) AS v) j)" + (oj.Alias != null ? Alias(oj) : " AS \"openjson\"");
                case GlobalFunctionTableReference gf:
                    var fn = gf.Name.Value.ToUpperInvariant();
                    if (fn == "STRING_SPLIT") return "tsql.string_split(" + string.Join(", ", gf.Parameters.Select(x => Expr(x))) + ")" + Alias(gf);
                    if (fn == "GENERATE_SERIES") return "generate_series(" + string.Join(", ", gf.Parameters.Select(x => Expr(x))) + ") AS " + (gf.Alias != null ? Q(gf.Alias.Value) : "\"generate_series\"") + " (\"value\")";
                    throw new UnsupportedSqlException(208, gf.Name.Value, "Invalid object name '" + gf.Name.Value + "'.");
            }
            throw Unsupported(t);
        }
    }
}
