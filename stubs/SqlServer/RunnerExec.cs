// Part of the SQL Server stand-in (see Program.cs): EXEC — sp_executesql, EXEC(@sql), the scripts' own stored
// procedures (kept as their T-SQL in the generator's tsql.modules of each database, so that OBJECT_ID sees them),
// sp_getapplock (PostgreSQL advisory locks), BACKUP / RESTORE (pg_dump / pg_restore).
using System.Diagnostics;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SqlServerStandIn.Translation;

namespace SqlServerStandIn
{
    /// <summary>An argument of a procedure call; an OUTPUT one gets the value back.</summary>
    sealed class Arg
    {
        /// <summary>
        /// RunScope gives each procedure or dynamic batch a fresh variable set, DONEINPROC and
        /// procedure name. It binds Arg values by name or position. On exit it copies OUTPUT values
        /// back into the same Arg objects, which Execute then assigns to the caller's variables.
        /// </summary>
        public string Name, Type;
        public object Value;
        public bool Output;
    }

    sealed partial class Runner
    {
        /// <summary>An RPC from the client: the procedure's tokens (DONEINPROC); returns its return status.</summary>
        public int RunRpc(string proc, List<Arg> args)
        {
            _done = 0xFF;
            try { return Call(proc, args); }
            catch (UnsupportedSqlException u)
            {
                Program.Log($"not translated: {u.Construct} ({u.Number}): {u.Message}");
                Report(new SqlError(u.Number, u.Message, 15));
            }
            catch (SqlError e) { Report(e); }
            catch (Abort) { }
            finally { DropTableVariables(); }
            return 0;
        }

        void Execute(ExecuteSpecification spec)
        {
            switch (spec.ExecutableEntity)
            {
                case ExecutableStringList list:
                    string text = string.Concat(list.Strings.Select(x => Text(Eval(x))));
                    RunScope("", () => RunText(text), null, new List<Arg>());
                    break;
                case ExecutableProcedureReference pr:
                    // EXEC @variable fails here; SQL Server runs the procedure whose name the
                    // variable holds.
                    if (pr.ProcedureReference.ProcedureVariable != null) throw new UnsupportedSqlException(2812, "EXEC @procedure", "Could not find stored procedure.");
                    var name = pr.ProcedureReference.ProcedureReference.Name;
                    var args = pr.Parameters.Select(p => new Arg
                    {
                        Name = p.Variable?.Name,
                        Value = p.ParameterValue is DefaultLiteral ? null : Eval(p.ParameterValue),
                        Output = p.IsOutput
                    }).ToList();
                    int status = Call((name.SchemaIdentifier != null ? name.SchemaIdentifier.Value + "." : "") + name.BaseIdentifier.Value, args);
                    for (int i = 0; i < args.Count; i++)
                        if (args[i].Output && pr.Parameters[i].ParameterValue is VariableReference target) Assign(target.Name, args[i].Value);
                    if (spec.Variable != null) Assign(spec.Variable.Name, status);
                    break;
                default: throw new UnsupportedSqlException(2812, spec.ExecutableEntity.GetType().Name, "Could not find stored procedure.");
            }
        }

        /// <summary>Calls a system or stored procedure; returns its return status.</summary>
        int Call(string name, List<Arg> args)
        {
            name = name.Replace("[", "").Replace("]", "").Replace("\"", ""); // an RPC names it as the client wrote it: [dbo].[Proc]
            string bare = name.Contains('.') ? name[(name.LastIndexOf('.') + 1)..] : name;
            switch (bare.ToLowerInvariant())
            {
                case "sp_executesql":
                    {
                        string text = Text(args.ElementAtOrDefault(0)?.Value) ?? "";
                        var decls = Declarations(Text(args.ElementAtOrDefault(1)?.Value));
                        // SET options made inside the call end with it, as under SQL Server: Mono's SqlClient reads a
                        // parameterized query's schema as "SET FMTONLY ON; SELECT …" in one call and sends no OFF after it.
                        bool fmtOnly = _s.FmtOnly, browseInfo = _s.BrowseInfo;
                        try { return RunScope("", () => RunText(text), decls, args.Skip(2).ToList()); }
                        finally { _s.FmtOnly = fmtOnly; _s.BrowseInfo = browseInfo; }
                    }
                case "sp_getapplock": return GetAppLock(args);
                case "sp_set_session_context": // SESSION_CONTEXT() reads tsql.session_context (the generator's setup) by backend
                    _s.Run(null, "INSERT INTO tsql.session_context VALUES (pg_backend_pid(), $1, $2) ON CONFLICT (pid, key) DO UPDATE SET value = excluded.value",
                        new object[] { Text(Named(args, "@key", 0)), Text(Named(args, "@value", 1)) });
                    return 0;
                case "sp_refreshview": return 0; // PostgreSQL's views follow their tables
                case "sp_addextendedproperty" or "sp_updateextendedproperty" or "sp_dropextendedproperty": return ExtendedProperty(bare.ToLowerInvariant(), args);
                case "sp_tablecollations_100": // SqlBulkCopy: the target's columns, no collation to name
                    {
                        var r = Run(PgGenerator.Statement(Parse("SELECT TOP (0) * FROM " + Text(args[0].Value)), Context()));
                        SendRows(new[] { "colid", "name", "tds_collation", "collation" },
                            r.Columns.Select((c, i) => new object[] { i + 1, c.Name, null, null }).ToArray());
                        return 0;
                    }
                case "sp_releaseapplock":
                    // A transaction-owned lock stays held and 0 is returned; SQL Server releases
                    // it at once.
                    if (!string.Equals(Text(Named(args, "@LockOwner", 2)), "Session", StringComparison.OrdinalIgnoreCase)) return 0;
                    _s.Run(null, "SELECT pg_advisory_unlock(hashtext(lower($1)))", new object[] { Text(Named(args, "@Resource", 0)) });
                    return 0;
            }
            var parts = name.Split('.');
            // The database part of a three-part name is dropped. The procedure is looked up in the
            // session's current database, where SQL Server would run it in the named one.
            string schema = parts.Length > 1 && parts[^2] != "" ? parts[^2] : "dbo";
            PgResult found;
            try { found = _s.Run(null, "SELECT definition FROM tsql.modules WHERE lower(schema_name) = lower($1) AND lower(name) = lower($2) AND type = 'P'", new object[] { schema, bare }); }
            catch (SqlError) { found = new PgResult(); }
            if (found.Rows.Count == 0)
            {
                Program.Log($"not translated: procedure {name} (2812)");
                throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
            }
            var body = (ProcedureStatementBody)Parse((string)found.Rows[0][0]);
            return RunScope(bare, () => RunList(body.StatementList.Statements), body.Parameters, args);
        }

        static object Named(List<Arg> args, string name, int position) =>
            (args.FirstOrDefault(a => string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase)) ?? (position < args.Count && args[position].Name == null ? args[position] : null))?.Value;

        static TSqlStatement Parse(string text)
        {
            var f = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(text), out IList<ParseError> errors);
            if (errors.Count > 0) throw new SqlError(102, "Incorrect syntax: " + errors[0].Message, 15);
            return f.Batches[0].Statements[0];
        }

        /// <summary>sp_executesql's parameter list ("@a int, @b nvarchar(50) OUTPUT") as a procedure's parameters.</summary>
        static IList<ProcedureParameter> Declarations(string text) =>
            string.IsNullOrWhiteSpace(text) ? new List<ProcedureParameter>() : ((ProcedureStatementBody)Parse("CREATE PROCEDURE standin_p " + text + " AS RETURN")).Parameters;

        /// <summary>Runs a body in a scope of its own (variables, DONEINPROC), binding arguments by name or position.</summary>
        int RunScope(string procName, Action body, IList<ProcedureParameter> decls, List<Arg> args)
        {
            // SET NOCOUNT inside a procedure or a dynamic batch (sp_executesql, EXEC) ends with it, as SQL Server restores it.
            var saved = (_vars, _done, _procName, _s.NoCount);
            var vars = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
            for (int i = 0; decls != null && i < decls.Count; i++)
            {
                var d = decls[i];
                var arg = args.FirstOrDefault(a => string.Equals(a.Name, d.VariableName.Value, StringComparison.OrdinalIgnoreCase))
                          ?? (i < args.Count && args[i].Name == null ? args[i] : null);
                string type = TypeText(d.DataType);
                object value = arg != null ? arg.Value : d.Value != null ? Eval(d.Value) : null;
                // For sp_executesql (procName ""), a declared parameter with no argument and no
                // default just starts as null; SQL Server fails that call with error 8178.
                if (arg == null && d.Value == null && procName != "")
                    throw new SqlError(201, $"Procedure or function '{procName}' expects parameter '{d.VariableName.Value}', which was not supplied.", 16, 4);
                vars[d.VariableName.Value] = new Var { Type = type, Value = Coerce(type, value) };
            }
            if (_nest >= 32) throw new SqlError(217, "Maximum stored procedure, function, trigger, or view nesting level exceeded (limit 32).");
            _vars = vars; _done = 0xFF; _procName = procName; _nest++;
            int status = 0;
            try { body(); }
            catch (Return r) { status = r.Value == null ? 0 : Convert.ToInt32(r.Value); }
            finally
            {
                for (int i = 0; decls != null && i < decls.Count; i++)
                {
                    var arg = args.FirstOrDefault(a => string.Equals(a.Name, decls[i].VariableName.Value, StringComparison.OrdinalIgnoreCase))
                              ?? (i < args.Count && args[i].Name == null ? args[i] : null);
                    if (arg != null && arg.Output && decls[i].Modifier == ParameterModifier.Output)
                    {
                        arg.Value = vars[decls[i].VariableName.Value].Value;
                        arg.Type = vars[decls[i].VariableName.Value].Type;
                    }
                }
                (_vars, _done, _procName, _s.NoCount) = saved;
                _nest--;
            }
            return status;
        }

        void SaveProcedure(ProcedureStatementBody pb)
        {
            var n = pb.ProcedureReference.Name;
            // Lower-cased as PostgreSQL keeps the tables' names, so that tsql.object_id finds it.
            var key = new object[] { (n.SchemaIdentifier?.Value ?? "dbo").ToLowerInvariant(), n.BaseIdentifier.Value.ToLowerInvariant() };
            string text = string.Concat(pb.ScriptTokenStream.Skip(pb.FirstTokenIndex).Take(pb.LastTokenIndex - pb.FirstTokenIndex + 1).Select(t => t.Text));
            if (pb is CreateProcedureStatement && _s.Run(null, "SELECT 1 FROM tsql.modules WHERE lower(schema_name) = lower($1) AND lower(name) = lower($2)", key).Rows.Count > 0)
                throw new SqlError(2714, $"There is already an object named '{n.BaseIdentifier.Value}' in the database.");
            // ALTER PROCEDURE on a name that has no procedure creates one here; SQL Server fails
            // with an invalid-object error.
            _s.Run(null, "INSERT INTO tsql.modules (schema_name, name, type, definition) VALUES ($1, $2, 'P', $3) " +
                "ON CONFLICT (schema_name, name) DO UPDATE SET definition = excluded.definition, modify_date = statement_timestamp()", key.Append(text).ToArray());
        }

        void DropProcedure(SchemaObjectName n, bool ifExists)
        {
            if (_s.Run(null, "DELETE FROM tsql.modules WHERE lower(schema_name) = lower($1) AND lower(name) = lower($2) AND type = 'P'", new object[] { n.SchemaIdentifier?.Value ?? "dbo", n.BaseIdentifier.Value }).Affected == 0 && !ifExists)
                throw new SqlError(3701, $"Cannot drop the procedure '{n.BaseIdentifier.Value}', because it does not exist or you do not have permission.", 11, 5);
        }

        /// <summary>sp_add/update/dropextendedproperty on the generator's tsql.extended_properties: the database (class 0),
        /// a schema (3) or an object and its column (1).</summary>
        int ExtendedProperty(string proc, List<Arg> args)
        {
            object A(string n, int i) => Named(args, n, i);
            var where = _s.Run(null, "SELECT CASE WHEN $1::text IS NULL THEN 0 WHEN $3::text IS NULL THEN 3 ELSE 1 END, " +
                "CASE WHEN $1::text IS NULL THEN 0 WHEN $3::text IS NULL THEN tsql.schema_id($2) ELSE tsql.object_id($2 || '.' || $4) END, " +
                "CASE WHEN $5::text IS NULL THEN 0 ELSE (SELECT attnum FROM pg_attribute WHERE attrelid = tsql.object_id($2 || '.' || $4) AND attname = lower($6)) END",
                new[] { A("@level0type", 2), A("@level0name", 3), A("@level1type", 4), A("@level1name", 5), A("@level2type", 6), A("@level2name", 7) }.Select(Text).ToArray<object>()).Rows[0];
            if (where[1] == null || where[2] == null) throw new SqlError(15135, "Object is invalid. Extended properties are not permitted on the object named.");
            var key = new object[] { where[0], where[1], where[2], Text(A("@name", 0)) };
            int changed = (int)(proc switch
            {
                "sp_addextendedproperty" => _s.Run(null, "INSERT INTO tsql.extended_properties VALUES ($1, $2, $3, $4, $5) ON CONFLICT DO NOTHING", key.Append(Text(A("@value", 1))).ToArray()),
                "sp_updateextendedproperty" => _s.Run(null, "UPDATE tsql.extended_properties SET value = $5 WHERE class = $1 AND major_id = $2 AND minor_id = $3 AND name = $4", key.Append(Text(A("@value", 1))).ToArray()),
                _ => _s.Run(null, "DELETE FROM tsql.extended_properties WHERE class = $1 AND major_id = $2 AND minor_id = $3 AND name = $4", key)
            }).Affected;
            if (changed == 0 && proc == "sp_addextendedproperty") throw new SqlError(15233, $"Property cannot be added. Property '{key[3]}' already exists.");
            if (changed == 0) throw new SqlError(15217, $"Property cannot be updated or deleted. Property '{key[3]}' does not exist.");
            return 0;
        }

        /// <summary>sp_getapplock on a PostgreSQL advisory lock: 0 granted, 1 granted after waiting, -1 timed out, -999 no transaction.</summary>
        int GetAppLock(List<Arg> args)
        {
            string resource = Text(Named(args, "@Resource", 0)), mode = Text(Named(args, "@LockMode", 1)) ?? "Exclusive";
            bool session = string.Equals(Text(Named(args, "@LockOwner", 2)), "Session", StringComparison.OrdinalIgnoreCase);
            // A missing @LockTimeout waits without end here; SQL Server's default is the session's
            // LOCK_TIMEOUT.
            int timeout = Named(args, "@LockTimeout", 3) is { } t ? Convert.ToInt32(t) : -1;
            if (!session && _s.TranCount == 0)
            {
                _s.Error(_w, new SqlError(1223, "Cannot release the application lock because it is not currently held."));
                return -999;
            }
            // Update, IntentExclusive and Exclusive all take an exclusive advisory lock, so an
            // Update request waits on Shared holders; SQL Server grants Update and Shared
            // together.
            string fn = "pg_try_advisory" + (session ? "" : "_xact") + "_lock" + (mode.StartsWith("Shared", StringComparison.OrdinalIgnoreCase) || mode == "IntentShared" ? "_shared" : "");
            var deadline = DateTime.UtcNow.AddMilliseconds(timeout < 0 ? int.MaxValue : timeout);
            for (int tries = 0; ; tries++)
            {
                if ((bool)_s.Run(null, $"SELECT {fn}(hashtext(lower($1)))", new object[] { resource }).Rows[0][0]) return tries == 0 ? 0 : 1;
                if (DateTime.UtcNow >= deadline) return -1;
                Thread.Sleep(50);
            }
        }

        /// <summary>The rows of a bulk load (SqlBulkCopy) inserted into the table its INSERT BULK named.</summary>
        public void BulkInsert(string table, List<string> columns, List<string> types, List<object[]> rows)
        {
            _done = 0xFD;
            try
            {
                var names = Enumerable.Range(0, columns.Count).Select(i => "@bulk" + i).ToList();
                for (int i = 0; i < names.Count; i++) _vars[names[i]] = new Var { Type = types[i] };
                var cmd = PgGenerator.Statement(Parse($"INSERT INTO {table} ({string.Join(", ", columns.Select(c => "[" + c.Replace("]", "]]") + "]"))}) VALUES ({string.Join(", ", names)})"), Context());
                foreach (var row in rows)
                {
                    for (int i = 0; i < names.Count; i++) _vars[names[i]].Value = Coerce(types[i], row[i]);
                    Run(cmd);
                }
                _w.Done(0xFD, Tds.DoneCount, 0xC3, rows.Count);
            }
            catch (UnsupportedSqlException u)
            {
                Program.Log($"not translated: {u.Construct} ({u.Number}): {u.Message}");
                Report(new SqlError(u.Number, u.Message, 15));
                _w.Done(0xFD, Tds.DoneError, 0, 0);
            }
            catch (SqlError e)
            {
                Report(e);
                _w.Done(0xFD, Tds.DoneError, 0, 0);
            }
        }

        static string Name(SchemaObjectName n) => string.Join(".", n.Identifiers.Select(i => "[" + i.Value.Replace("]", "]]") + "]"));

        // ---- BACKUP / RESTORE ----

        string DevicePath(IList<DeviceInfo> devices) =>
            (devices.Count == 0 ? null : Text(Eval(devices[0].PhysicalDevice))) ?? throw new SqlError(3206, "No entry in sysdevices for backup device.");

        void Backup(BackupDatabaseStatement bk)
        {
            string name = bk.DatabaseName.Identifier?.Value ?? Text(Eval(bk.DatabaseName.ValueExpression));
            string db = _s.Resolve(name) ?? throw new SqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
            string path = DevicePath(bk.Devices);
            _s.Tool("pg_dump", false, "-Fc", "-f", path, "-d", db);
            _s.Info(_w, $"BACKUP DATABASE successfully processed (database '{db}', file '{path}').", 3014);
        }

        void Restore(RestoreStatement rs)
        {
            string path = DevicePath(rs.Devices);
            string name = rs.DatabaseName == null ? null : rs.DatabaseName.Identifier?.Value ?? Text(Eval(rs.DatabaseName.ValueExpression));
            if (!File.Exists(path)) throw new SqlError(3201, $"Cannot open backup device '{path}'. Operating system error 2(The system cannot find the file specified.).");
            string list = _s.Tool("pg_restore", true, "-l", path);
            string source = System.Text.RegularExpressions.Regex.Match(list ?? "", @"dbname: (\S+)").Groups[1].Value;
            if (list == null) throw new SqlError(3241, $"The media family on device '{path}' is incorrectly formed. SQL Server cannot process this media family.");
            switch (rs.Kind)
            {
                case RestoreStatementKind.VerifyOnly:
                    // VERIFYONLY only proves that pg_restore can list the file; SQL Server also
                    // checks that the backup set is complete and readable.
                    _s.Info(_w, $"The backup set on file 1 is valid.", 3262);
                    break;
                case RestoreStatementKind.FileListOnly:
                    SendRows(new[] { "LogicalName", "PhysicalName", "Type", "FileGroupName", "Size", "MaxSize", "FileId" },
                        new object[] { source, path, "D", "PRIMARY", new FileInfo(path).Length, 35184372080640L, 1L },
                        new object[] { source + "_log", path, "L", null, 0L, 2199023255552L, 2L });
                    break;
                case RestoreStatementKind.HeaderOnly:
                    {
                        // HEADERONLY gives fourteen columns and takes both times from the file's
                        // last write time; SQL Server returns many more columns, with the times
                        // the backup recorded.
                        var (when, size) = (File.GetLastWriteTime(path), new FileInfo(path).Length);
                        SendRows(new[] { "BackupName", "BackupType", "DatabaseName", "BackupStartDate", "BackupFinishDate", "Position", "HasBackupChecksums",
                                "Compressed", "BackupSize", "CompressedBackupSize", "SoftwareVersionMajor", "IsCopyOnly", "Collation", "RecoveryModel" },
                            new object[] { source, 1, source, when, when, 1, true, false, size, size, 16, true, "Arabic_CI_AS", "FULL" });
                    }
                    break;
                case RestoreStatementKind.Database:
                    NoTransaction("RESTORE DATABASE");
                    name ??= source;
                    string db = _s.Resolve(name);
                    bool replace = rs.Options.Any(o => o.OptionKind == RestoreOptionKind.Replace);
                    if (db != null && !replace) throw new SqlError(3154, $"The backup set holds a backup of a database other than the existing '{name}' database.");
                    if (db != null) _s.DropDatabase(db);
                    _s.CreateDatabase(name, setup: false);
                    _s.Tool("pg_restore", false, "--no-owner", "--no-acl", "-d", name, path);
                    _s.Info(_w, $"RESTORE DATABASE successfully processed (database '{name}').", 3014);
                    break;
                default: throw new UnsupportedSqlException(3013, "RESTORE " + rs.Kind, $"RESTORE {rs.Kind} is not supported here.");
            }
        }

        void SendRows(string[] names, params object[][] rows)
        {
            var r = new PgResult { Columns = names.Select(n => new Column { Name = n }).ToList(), Rows = rows.ToList(), Affected = rows.Length };
            for (int i = 0; i < names.Length; i++)
            {
                object v = rows.Select(x => x[i]).FirstOrDefault(x => x != null);
                (r.Columns[i].Type, r.Columns[i].Size) = v switch { int => ((byte)0x26, 4), long => ((byte)0x26, 8), bool => ((byte)0x68, 1), DateTime => ((byte)0x6F, 8), _ => ((byte)0xE7, 0xFFFF) };
            }
            Send(r);
            _w.Done(_done, Tds.DoneMore | Tds.DoneCount, 0xC1, rows.Length);
        }
    }
}
