// Part of the SQL Server stand-in (see Program.cs): runs a T-SQL batch as SQL Server does. ScriptDom parses it;
// variables, control flow, errors, transactions, databases and procedures run here; every other statement goes to
// PostgreSQL as PgGenerator writes it, with the variables bound as its parameters.
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SqlServerStandIn.Translation;

namespace SqlServerStandIn
{
    sealed partial class Runner
    {
        public static string SetupSql => PgGenerator.DatabaseSetupSql ?? "";
        sealed class Var { public string Type; public object Value; }
        sealed class Break : Exception { }
        sealed class Continue : Exception { }
        sealed class Return : Exception { public object Value; }
        /// <summary>An error that ends the whole batch (it was already sent to the client).</summary>
        sealed class Abort : Exception { }

        readonly Session _s;
        readonly TokenWriter _w;
        Dictionary<string, Var> _vars = new(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<string> _tableVars = new(StringComparer.OrdinalIgnoreCase);
        byte _done = 0xFD;          // DONE in a batch, DONEINPROC inside a procedure or sp_executesql
        int _tryDepth, _rowCount, _error, _nest;
        SqlError _caught;           // the error a CATCH block handles (ERROR_MESSAGE() …)
        string _procName = "";

        public Runner(Session s, TokenWriter w) { _s = s; _w = w; }

        // ---- batches ----

        /// <summary>A SQL batch from the client: its tokens and the final DONE.</summary>
        public void RunBatch(string text)
        {
            bool failed = false;
            try { RunText(text); }
            catch (Abort) { failed = true; }
            catch (SqlError e) { Report(e); failed = true; } // the batch does not parse
            finally { DropTableVariables(); }
            _w.Done(0xFD, failed ? Tds.DoneError : Tds.DoneFinal, 0, 0);
        }

        /// <summary>Parses and runs T-SQL text in the current scope.</summary>
        void RunText(string text)
        {
            var fragment = new TSql160Parser(true).Parse(new StringReader(text), out IList<ParseError> errors);
            if (errors.Count > 0)
            {
                var e = errors[0];
                string batch = Regex.Replace(text, @"\s+", " ");
                Program.Log($"syntax: line {e.Line}: {e.Message}: {(batch.Length > 300 ? batch[..300] + " …" : batch)}");
                throw new SqlError(102, e.Message, 15) { Line = e.Line };
            }
            // GO splits the text into batches that run one after another here; SQL Server itself
            // does not know GO, a client tool's separator, and answers it with a syntax error.
            foreach (var batch in ((TSqlScript)fragment).Batches)
            {
                try { RunList(batch.Statements); }
                catch (Return) { }
            }
        }

        void RunList(IEnumerable<TSqlStatement> list)
        {
            foreach (var st in list) RunStatement(st);
        }

        void RunStatement(TSqlStatement st)
        {
            try
            {
                Dispatch(st);
                _error = 0;
            }
            catch (UnsupportedSqlException u)
            {
                Program.Log($"not translated: {u.Construct} ({u.Number}): {u.Message}");
                Fail(new SqlError(u.Number, u.Message, 15) { Line = st.StartLine });
            }
            catch (Exception e) when (e is not (SqlError or Break or Continue or Return or Abort))
            {
                Program.Log($"failed: {st.GetType().Name} at line {st.StartLine}: {e}");
                Fail(new SqlError(50000, $"The SQL Server stand-in failed on {st.GetType().Name}: {e.Message}") { Line = st.StartLine, Procedure = _procName });
            }
            catch (SqlError e)
            {
                if (e.Line <= 1) e.Line = st.StartLine;
                if (e.Procedure == "") e.Procedure = _procName;
                Fail(e);
            }
        }

        /// <summary>An error in a statement: to the enclosing CATCH, else to the client (the batch goes on after
        /// errors that end only their statement, as SQL Server's do).</summary>
        void Fail(SqlError e)
        {
            _error = e.Number;
            if (_tryDepth > 0) throw e;
            Report(e);
            bool statementOnly = e.Number is 102 or 2627 or 2601 or 547 or 515 or 8152 or 8134 or 3902 or 3903 or 1801 or 2714 or 3701 || e.Severity <= 10;
            if (_s.XactAbort || !statementOnly) throw new Abort();
        }

        /// <summary>True once an error went to the client.</summary>
        public bool Failed { get; private set; }

        void Report(SqlError e)
        {
            Failed = true;
            _s.Error(_w, e);
            _w.Done(_done, Tds.DoneError | Tds.DoneMore, 0, 0);
        }

        void DropTableVariables()
        {
            foreach (var t in _tableVars)
                try { _s.Run(null, $"DROP TABLE IF EXISTS pg_temp.\"{t.ToLowerInvariant()}\"", null); } catch (SqlError) { }
            _tableVars.Clear();
        }

        // ---- statements ----

        void Dispatch(TSqlStatement st)
        {
            switch (st)
            {
                case BeginEndBlockStatement b: RunList(b.StatementList.Statements); break;
                case DeclareVariableStatement d:
                    foreach (var v in d.Declarations) // declared once per scope (a loop runs DECLARE again: only its value is set)
                    {
                        if (!_vars.ContainsKey(v.VariableName.Value)) _vars[v.VariableName.Value] = new Var { Type = TypeText(v.DataType) };
                        if (v.Value != null) Assign(v.VariableName.Value, Eval(v.Value));
                    }
                    break;
                case DeclareTableVariableStatement t:
                    _tableVars.Add(t.Body.VariableName.Value);
                    Generic(st);
                    break;
                case SetVariableStatement sv: SetVariable(sv); break;
                case IfStatement i:
                    if (Test(i.Predicate)) RunStatement(i.ThenStatement);
                    else if (i.ElseStatement != null) RunStatement(i.ElseStatement);
                    break;
                case WhileStatement wh:
                    while (Test(wh.Predicate))
                    {
                        try { RunStatement(wh.Statement); }
                        catch (Break) { break; }
                        catch (Continue) { }
                    }
                    break;
                case BreakStatement: throw new Break();
                case ContinueStatement: throw new Continue();
                case ReturnStatement r: throw new Return { Value = r.Expression == null ? 0 : Eval(r.Expression) };
                case TryCatchStatement tc: TryCatch(tc); break;
                case ThrowStatement th:
                    if (th.ErrorNumber == null) throw _caught ?? new SqlError(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.", 15);
                    throw new SqlError(Convert.ToInt32(Eval(th.ErrorNumber)), Convert.ToString(Eval(th.Message)), 16, Convert.ToByte(Eval(th.State)));
                case RaiseErrorStatement re: RaiseError(re); break;
                case PrintStatement p: _s.Info(_w, Text(Eval(p.Expression))); break;
                case ExecuteStatement ex: Execute(ex.ExecuteSpecification); break;
                case InsertStatement ins when ins.InsertSpecification.InsertSource is ExecuteInsertSource eis: InsertExec(ins.InsertSpecification, eis); break;
                case UseStatement u: _s.UseDatabase(u.DatabaseName.Value, _w); break;
                case CreateDatabaseStatement cd: NoTransaction("CREATE DATABASE"); _s.CreateDatabase(cd.DatabaseName.Value); break;
                case DropDatabaseStatement dd:
                    NoTransaction("DROP DATABASE");
                    foreach (var db in dd.Databases)
                        if (!dd.IsIfExists || _s.Resolve(db.Value) != null) _s.DropDatabase(db.Value);
                    break;
                case AlterDatabaseStatement: break; // recovery, files, options: PostgreSQL keeps its own
                // The login is a superuser of its own cluster, so EXECUTE AS changes nothing; its cookie is a token for REVERT.
                case ExecuteAsStatement ea: if (ea.Cookie != null) Assign(ea.Cookie.Name, new byte[] { 1 }); break;
                case RevertStatement: break;
                case BeginTransactionStatement: _s.BeginTransaction(_w); break;
                case CommitTransactionStatement: _s.Commit(_w); break;
                case RollbackTransactionStatement rb:
                    string sp = rb.Name == null ? null : rb.Name.Identifier?.Value ?? Text(Eval(rb.Name.ValueExpression));
                    _s.Rollback(_w, sp != null && _s.IsSavepoint(sp) ? sp : null);
                    break;
                case SaveTransactionStatement sv2: _s.Save(sv2.Name.Identifier?.Value ?? Text(Eval(sv2.Name.ValueExpression))); break;
                case PredicateSetStatement ps:
                    if (ps.Options.HasFlag(SetOptions.NoCount)) _s.NoCount = ps.IsOn;
                    if (ps.Options.HasFlag(SetOptions.XactAbort)) _s.XactAbort = ps.IsOn;
                    if (ps.Options.HasFlag(SetOptions.FmtOnly)) _s.FmtOnly = ps.IsOn;
                    if (ps.Options.HasFlag(SetOptions.NoBrowsetable)) _s.BrowseInfo = ps.IsOn;
                    break;
                case SetTransactionIsolationLevelStatement iso:
                    _s.Isolation = iso.Level switch
                    {
                        IsolationLevel.ReadUncommitted => "READ UNCOMMITTED", IsolationLevel.RepeatableRead => "REPEATABLE READ",
                        IsolationLevel.Serializable => "SERIALIZABLE", IsolationLevel.Snapshot => "REPEATABLE READ", _ => "READ COMMITTED"
                    };
                    break;
                // SET ROWCOUNT and SET STATISTICS change nothing here; SQL Server stops a
                // statement after n rows under SET ROWCOUNT n and sends statistics under SET
                // STATISTICS.
                case SetStatisticsStatement or SetRowCountStatement: break;
                case SetCommandStatement sc:
                    foreach (var g in sc.Commands.OfType<GeneralSetCommand>())
                    {
                        if (g.CommandType == GeneralSetCommandType.LockTimeout) _s.LockTimeout = Convert.ToInt32(Eval(g.Parameter));
                        if (g.CommandType == GeneralSetCommandType.ContextInfo) _s.ContextInfo = Eval(g.Parameter) as byte[] ?? Array.Empty<byte>();
                    }
                    break; // DATEFORMAT, DEADLOCK_PRIORITY … as PostgreSQL has them
                case SetErrorLevelStatement or SetTextSizeStatement: break;
                case ProcedureStatementBody pb when st is CreateProcedureStatement or AlterProcedureStatement or CreateOrAlterProcedureStatement: SaveProcedure(pb); break;
                case DropProcedureStatement dp: foreach (var o in dp.Objects) DropProcedure(o, dp.IsIfExists); break;
                case DeclareCursorStatement dc: _cursors[dc.Name.Value] = (dc.CursorDefinition.Select, null, 0); break;
                case OpenCursorStatement oc:
                    {
                        var (select, _, _) = Cursor(oc.Cursor);
                        // OPEN reads every row at once, so the cursor sees the rows as they stood
                        // at OPEN whatever its DECLARE options, as a STATIC cursor does in SQL
                        // Server.
                        _cursors[oc.Cursor.Name.Identifier.Value] = (select, Run(PgGenerator.Statement(select, Context())).Rows, 0);
                        break;
                    }
                case FetchCursorStatement fc:
                    {
                        var (select, rows, next) = Cursor(fc.Cursor);
                        // Only NEXT is served, even for a cursor declared SCROLL; SQL Server
                        // serves FIRST, LAST, PRIOR, ABSOLUTE and RELATIVE on scrollable cursors.
                        if (fc.FetchType != null && fc.FetchType.Orientation is not (FetchOrientation.Next or FetchOrientation.None))
                            throw new UnsupportedSqlException(16911, "FETCH " + fc.FetchType.Orientation, "fetch: The fetch type can be used only with scrollable cursors.");
                        if (rows == null) throw new SqlError(16917, "Cursor is not open.");
                        _fetchStatus = next < rows.Count ? 0 : -1;
                        if (_fetchStatus == 0)
                            for (int i = 0; i < fc.IntoVariables.Count; i++) Assign(fc.IntoVariables[i].Name, rows[next][i]);
                        _cursors[fc.Cursor.Name.Identifier.Value] = (select, rows, next + 1);
                        break;
                    }
                case CloseCursorStatement cc: _cursors[cc.Cursor.Name.Identifier.Value] = (Cursor(cc.Cursor).Select, null, 0); break;
                case DeallocateCursorStatement dac: Cursor(dac.Cursor); _cursors.Remove(dac.Cursor.Name.Identifier.Value); break;
                case InsertBulkStatement ib:
                    _s.PendingBulk = (Name(ib.To), ib.ColumnDefinitions.Select(c => c.Column.ColumnIdentifier.Value).ToList());
                    break;
                case BackupDatabaseStatement bk: Backup(bk); break;
                case RestoreStatement rs: Restore(rs); break;
                default: Generic(st); break;
            }
        }

        /// <summary>A cursor: its query, the rows OPEN read (null while closed) and the next row FETCH gives.</summary>
        readonly Dictionary<string, (SelectStatement Select, List<object[]> Rows, int Next)> _cursors = new(StringComparer.OrdinalIgnoreCase);
        int _fetchStatus = -1;

        (SelectStatement Select, List<object[]> Rows, int Next) Cursor(CursorId id) =>
            id.Name.Identifier != null && _cursors.TryGetValue(id.Name.Identifier.Value, out var c) ? c
                : throw new SqlError(16916, $"A cursor with the name '{id.Name.Identifier?.Value}' does not exist.");

        void NoTransaction(string what)
        {
            if (_s.TranCount > 0) throw new SqlError(226, $"{what} statement not allowed within multi-statement transaction.");
        }

        /// <summary>A query, data or DDL statement: to PostgreSQL as the generator writes it.</summary>
        void Generic(TSqlStatement st)
        {
            if (_s.FmtOnly && st is not SelectStatement) return; // SET FMTONLY ON: queries describe their columns, nothing runs
            var cmd = PgGenerator.Statement(st, Context());
            if (string.IsNullOrWhiteSpace(cmd.Sql)) return;
            var r = Run(cmd);
            if (_s.FmtOnly) r.Rows.Clear();
            bool rows = st is SelectStatement || cmd.ReturnsRows || cmd.AssignVariables.Count > 0;
            if (cmd.AssignVariables.Count > 0)
            {
                if (r.Rows.Count > 0)
                    for (int i = 0; i < cmd.AssignVariables.Count; i++) Assign(cmd.AssignVariables[i], r.Rows[^1][i]);
                _rowCount = r.Rows.Count;
            }
            else
            {
                if (cmd.ReturnsRows && r.Columns != null) Send(r);
                _rowCount = (int)Math.Max(0, r.Affected);
            }
            bool counted = rows || st is InsertStatement or UpdateStatement or DeleteStatement or MergeStatement;
            if (_capture != null) return; // inside INSERT … EXEC: the rows go to its target, one DONE for the whole
            _w.Done(_done, (ushort)(Tds.DoneMore | (counted && !_s.NoCount ? Tds.DoneCount : 0)), (ushort)(rows && st is SelectStatement ? 0xC1 : 0xC3), counted ? _rowCount : 0);
        }

        /// <summary>While an INSERT … EXEC runs its procedure: the rows the procedure returns (not sent to the client).</summary>
        List<object[]> _capture;

        /// <summary>INSERT target [(columns)] EXEC …: the procedure's rows, each inserted as a row of VALUES.</summary>
        void InsertExec(InsertSpecification spec, ExecuteInsertSource source)
        {
            var rows = new List<object[]>();
            var saved = _capture;
            _capture = rows;
            try
            {
                Execute(source.Execute);
                string target = Tokens(spec.Target) + (spec.Columns.Count > 0 ? " (" + string.Join(", ", spec.Columns.Select(Tokens)) + ")" : "");
                foreach (var row in rows)
                {
                    var names = row.Select((v, i) => "@__insert_exec_" + i).ToArray();
                    for (int i = 0; i < row.Length; i++) _vars[names[i]] = new Var { Type = ValueType(row[i]), Value = row[i] is DBNull ? null : row[i] };
                    try { Generic(Parse("INSERT INTO " + target + " VALUES (" + string.Join(", ", names) + ")")); }
                    finally { foreach (var n in names) _vars.Remove(n); }
                }
            }
            finally { _capture = saved; }
            _rowCount = rows.Count;
            if (_capture == null) _w.Done(_done, (ushort)(Tds.DoneMore | (_s.NoCount ? 0 : Tds.DoneCount)), 0xC3, rows.Count);
        }

        static string Tokens(TSqlFragment f) => string.Concat(Enumerable.Range(f.FirstTokenIndex, f.LastTokenIndex - f.FirstTokenIndex + 1).Select(i => f.ScriptTokenStream[i].Text));

        /// <summary>A T-SQL type for a value read back from PostgreSQL.</summary>
        static string ValueType(object v) => v switch
        {
            int => "int", long => "bigint", short => "smallint", byte => "tinyint", bool => "bit", decimal => "decimal(38,10)",
            double => "float", float => "real", DateTime => "datetime2", DateTimeOffset => "datetimeoffset", TimeSpan => "time",
            Guid => "uniqueidentifier", byte[] => "varbinary(max)", _ => "nvarchar(max)"
        };

        void Send(PgResult r)
        {
            if (_capture != null) { _capture.AddRange(r.Rows); return; }
            _w.ColMetadata(r.Columns);
            foreach (var row in r.Rows) _w.Row(r.Columns, row);
        }

        PgResult Run(PgCommand cmd)
        {
            var r = _s.Run(cmd.TargetDatabase == null ? null : _s.Resolve(cmd.TargetDatabase) ?? throw new SqlError(911, $"Database '{cmd.TargetDatabase}' does not exist. Make sure that the name is entered correctly."),
                cmd.Sql, cmd.Parameters.Select(Param).ToList(), cmd.ColumnNames);
            // PostgreSQL folds an alias beside a * to lower case; it answers as written.
            if (cmd.StarAliases != null && r?.Columns != null)
                foreach (var col in r.Columns)
                    col.Name = cmd.StarAliases.FirstOrDefault(a => a.ToLowerInvariant() == col.Name) ?? col.Name;
            // ISNULL takes its first argument's type: ISNULL(a tinyint column, 0) answers as tinyint (PostgreSQL keeps it as smallint).
            if (cmd.IsNullColumns != null && r?.Columns != null)
                for (int i = 0; i < r.Columns.Count && i < cmd.IsNullColumns.Count; i++)
                    if (cmd.IsNullColumns[i].Table != null && r.Columns[i] is { Type: 0x26, Size: 2 } col
                        && "tinyint".Equals(_s.DeclaredType(cmd.IsNullColumns[i].Table, cmd.IsNullColumns[i].Column), StringComparison.OrdinalIgnoreCase)) col.Size = 1;
            return r;
        }

        TranslationContext Context()
        {
            var c = new TranslationContext { CurrentDatabase = _s.Database };
            foreach (var (name, v) in _vars) c.Variables[name] = v.Type;
            foreach (var t in _tableVars) c.TableVariables.Add(t);
            return c;
        }

        /// <summary>The value bound for a parameter of generated SQL: a variable, or what the session knows (@@ROWCOUNT, ERROR_MESSAGE() …).</summary>
        object Param(string name)
        {
            if (_vars.TryGetValue(name, out var v)) return v.Value;
            // XACT_STATE() below gives only 1 or 0 here; SQL Server also gives -1 when an open
            // transaction can only be rolled back.
            return name.ToUpperInvariant() switch
            {
                "@@ROWCOUNT" => _rowCount,
                "@@TRANCOUNT" => _s.TranCount,
                "@@ERROR" => _error,
                "@@FETCH_STATUS" => _fetchStatus,
                "@@NESTLEVEL" => _nest,
                "ERROR_MESSAGE()" => _caught?.Message,
                "ERROR_NUMBER()" => _caught?.Number,
                "ERROR_SEVERITY()" => (int?)_caught?.Severity,
                "ERROR_STATE()" => (int?)_caught?.State,
                "ERROR_LINE()" => _caught?.Line,
                "ERROR_PROCEDURE()" => _caught == null || _caught.Procedure == "" ? null : _caught.Procedure,
                "XACT_STATE()" => (short)(_s.TranCount > 0 ? 1 : 0),
                _ => throw new SqlError(137, $"Must declare the scalar variable \"{name}\".", 15, 2)
            };
        }

        object Eval(ScalarExpression e)
        {
            switch (e)
            {
                case null: return null;
                case VariableReference v: return Param(v.Name);
                case GlobalVariableExpression g when !g.Name.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase) && !g.Name.Equals("@@VERSION", StringComparison.OrdinalIgnoreCase)
                    && !g.Name.Equals("@@SERVERNAME", StringComparison.OrdinalIgnoreCase) && !g.Name.Equals("@@SPID", StringComparison.OrdinalIgnoreCase): return Param(g.Name);
                case IntegerLiteral i: return int.TryParse(i.Value, out var n) ? n : long.Parse(i.Value);
                case StringLiteral s: return s.Value;
                case NullLiteral: return null;
                case UnaryExpression { UnaryExpressionType: UnaryExpressionType.Negative, Expression: IntegerLiteral i2 }: return -int.Parse(i2.Value);
            }
            var r = Run(PgGenerator.Scalar(e, Context()));
            return r.Rows.Count > 0 ? r.Rows[0][0] : null;
        }

        bool Test(BooleanExpression e)
        {
            var r = Run(PgGenerator.Condition(e, Context()));
            return r.Rows.Count > 0 && Convert.ToInt32(r.Rows[0][0]) == 1;
        }

        void SetVariable(SetVariableStatement sv)
        {
            if (sv.Expression == null) throw new UnsupportedSqlException(102, "SET @variable (cursor)", "Incorrect syntax near 'SET'.");
            string name = sv.Variable.Name;
            object value = Eval(sv.Expression);
            if (sv.AssignmentKind != AssignmentKind.Equals)
            {
                object old = Param(name);
                value = sv.AssignmentKind switch
                {
                    AssignmentKind.AddEquals when old is string || value is string => old == null || value == null ? null : Text(old) + Text(value),
                    AssignmentKind.AddEquals => Arith(old, value, (a, b) => a + b),
                    AssignmentKind.SubtractEquals => Arith(old, value, (a, b) => a - b),
                    AssignmentKind.MultiplyEquals => Arith(old, value, (a, b) => a * b),
                    AssignmentKind.DivideEquals => Arith(old, value, (a, b) => a / b),
                    _ => throw new UnsupportedSqlException(102, "SET " + sv.AssignmentKind, "Incorrect syntax near 'SET'.")
                };
            }
            Assign(name, value);
            _rowCount = 1;
        }

        static object Arith(object a, object b, Func<decimal, decimal, decimal> f) =>
            a == null || b == null ? null : f(Convert.ToDecimal(a, CultureInfo.InvariantCulture), Convert.ToDecimal(b, CultureInfo.InvariantCulture));

        void Assign(string name, object value)
        {
            if (!_vars.TryGetValue(name, out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{name}\".", 15, 2);
            v.Value = Coerce(v.Type, value);
        }

        void TryCatch(TryCatchStatement tc)
        {
            SqlError error = null;
            _tryDepth++;
            try { RunList(tc.TryStatements.Statements); }
            catch (SqlError e) { error = e; }
            finally { _tryDepth--; }
            if (error == null) return;
            var outer = _caught;
            _caught = error;
            _error = error.Number;
            try { RunList(tc.CatchStatements.Statements); }
            finally { _caught = outer; }
        }

        void RaiseError(RaiseErrorStatement re)
        {
            object first = Eval(re.FirstParameter);
            int severity = Convert.ToInt32(Eval(re.SecondParameter)), state = Convert.ToInt32(Eval(re.ThirdParameter));
            var args = re.OptionalParameters.Select(Eval).ToList();
            int number = first is string ? 50000 : Convert.ToInt32(first);
            // A numbered error takes "Error n" as its text here; SQL Server reads the message from
            // sys.messages and raises error 18054 when that number has none.
            string format = first as string ?? $"Error {number}";
            int k = 0;
            // Flags, width and precision are matched but not applied, and d, i, u, o, x and X all
            // print as plain decimal; SQL Server pads or cuts to width and precision and prints o
            // in octal and x in hex.
            string message = Regex.Replace(format, @"%%|%[-+ 0#]*(\d+|\*)?(\.\d+)?(I64|h|l)?[sdiuoxX]", m =>
                m.Value == "%%" ? "%" : k < args.Count ? Text(args[k++]) : "(null)");
            var e = new SqlError(number, message, (byte)Math.Clamp(severity, 0, 25), (byte)Math.Clamp(state, 0, 255)) { Procedure = _procName };
            if (severity <= 10) { _s.Info(_w, message, number, e.State); return; }
            if (_tryDepth > 0) throw e;
            _error = number;
            Report(e); // RAISERROR ends neither its batch nor its transaction
        }

        // ---- values ----

        static string TypeText(DataTypeReference t)
        {
            if (t is SqlDataTypeReference s)
            {
                string name = s.SqlDataTypeOption.ToString().ToLowerInvariant();
                if (s.Parameters.Count == 0) return name;
                return name + "(" + string.Join(",", s.Parameters.Select(p => p is MaxLiteral ? "max" : p.Value)) + ")";
            }
            return t.Name.BaseIdentifier.Value.ToLowerInvariant();
        }

        /// <summary>
        /// A DateTime becomes yyyy-MM-dd HH:mm:ss.fff whatever its declared type; SQL Server turns
        /// a datetime into text in style 0 (month name, day, year, 12-hour time).
        /// </summary>
        internal static string Text(object v) => v switch
        {
            null => null,
            string s => s,
            bool b => b ? "1" : "0",
            DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
            DateOnly d => d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
            IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
            _ => v.ToString()
        };

        /// <summary>Text as SQL Server reads it as a date: '20240131', '20240131 13:45', ISO and the invariant forms.</summary>
        static DateTime Date(object v) =>
            v is string s && DateTime.TryParseExact(s.Trim(), new[] { "yyyyMMdd", "yyyyMMdd HH:mm", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.fff" },
                CultureInfo.InvariantCulture, DateTimeStyles.None, out var d) ? d : Convert.ToDateTime(v, CultureInfo.InvariantCulture);

        /// <summary>A value converted to a variable's declared type, as SQL Server converts on assignment.</summary>
        internal static object Coerce(string type, object v)
        {
            if (v == null || v is DBNull) return null;
            // PostgreSQL's date and time come back as DateOnly and TimeOnly
            if (v is DateOnly od) v = od.ToDateTime(TimeOnly.MinValue);
            else if (v is TimeOnly ot) v = ot.ToTimeSpan();
            var m = Regex.Match(type ?? "", @"^(\w+)(?:\((max|\d+)(?:,\s*(\d+))?\))?");
            string name = m.Groups[1].Value;
            var inv = CultureInfo.InvariantCulture;
            try
            {
                switch (name)
                {
                    // A fraction converted to int, bigint, smallint or tinyint is rounded here
                    // (2.7 gives 3, 2.5 gives 2); SQL Server truncates, so 2.7 gives 2.
                    case "int": return v is string si ? int.Parse(si.Trim(), inv) : Convert.ToInt32(v, inv);
                    case "bigint": return v is string sl ? long.Parse(sl.Trim(), inv) : Convert.ToInt64(v, inv);
                    case "smallint": return Convert.ToInt16(v, inv);
                    case "tinyint": return Convert.ToByte(v, inv);
                    // Any other string is false here, so '2' and 'abc' both give 0; SQL Server
                    // gives 1 for '2' and fails on 'abc' with error 245.
                    case "bit": return v is string sb ? sb.Trim() is "1" or "true" or "TRUE" or "True" : Convert.ToDecimal(v, inv) != 0;
                    case "decimal": case "numeric": case "money": case "smallmoney":
                        {
                            decimal d = Convert.ToDecimal(v, inv);
                            int scale = name.EndsWith("money") ? 4 : m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : 0;
                            return Math.Round(d, scale, MidpointRounding.AwayFromZero);
                        }
                    case "float": return Convert.ToDouble(v, inv);
                    case "real": return Convert.ToSingle(v, inv);
                    case "date": return (v is DateTime dd ? dd : Date(v)).Date;
                    case "datetime": case "datetime2": case "smalldatetime": return v is DateTimeOffset o ? o.DateTime : v is DateTime d2 ? d2 : Date(v);
                    case "datetimeoffset": return v is DateTimeOffset ? v : new DateTimeOffset(Convert.ToDateTime(v, inv));
                    case "time": return v is TimeSpan ? v : v is DateTime t ? t.TimeOfDay : TimeSpan.Parse(Text(v), inv);
                    case "uniqueidentifier": return v is Guid ? v : Guid.Parse(Text(v));
                    // Binary values keep any length here; SQL Server cuts them to the declared
                    // length and pads binary(n) with zeros.
                    case "varbinary": case "binary": case "image": case "rowversion": case "timestamp": return v as byte[] ?? v;
                    case "char": case "varchar": case "nchar": case "nvarchar": case "text": case "ntext": case "sysname":
                        {
                            string s = Text(v);
                            int len = name == "sysname" ? 128 : !m.Groups[2].Success ? (name.Contains("text") ? int.MaxValue : 1) : m.Groups[2].Value == "max" ? int.MaxValue : int.Parse(m.Groups[2].Value);
                            // Text is cut but not padded; SQL Server pads char(n) and nchar(n)
                            // with spaces, so 'ab' in a char(5) ends in three spaces.
                            return s.Length > len ? s[..len] : s;
                        }
                    default: return v;
                }
            }
            catch (Exception e) when (e is FormatException or InvalidCastException or OverflowException)
            {
                throw new SqlError(245, $"Conversion failed when converting the value '{Text(v)}' to data type {name}.");
            }
        }
    }
}
