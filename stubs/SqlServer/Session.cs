// Part of the SQL Server stand-in (see Program.cs): one client connection — login, requests, and its PostgreSQL
// connections (one per database it uses), transactions and errors.
using System.Net.Sockets;
using System.Text;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerStandIn
{
    /// <summary>An error as SQL Server reports it.</summary>
    sealed class SqlError : Exception
    {
        public int Number { get; }
        public byte Severity { get; }
        public byte State { get; }
        public int Line { get; set; } = 1;
        public string Procedure { get; set; } = "";
        public SqlError(int number, string message, byte severity = 16, byte state = 1) : base(message)
        {
            Number = number; Severity = severity; State = state;
        }
    }

    /// <summary>The rows a PostgreSQL statement gave back.</summary>
    sealed class PgResult
    {
        public List<Column> Columns;
        public List<object[]> Rows = new();
        public long Affected = -1;
    }

    sealed partial class Session
    {
        static int _lastSpid = 50;
        readonly Settings _cfg;
        readonly TcpClient _client;
        TdsStream _tds;
        readonly Dictionary<string, NpgsqlConnection> _pg = new(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<NpgsqlConnection> _inTran = new();
        public readonly int Spid = Interlocked.Increment(ref _lastSpid);
        string _login, _password, _loginDatabase, _host, _application;
        /// <summary>The current database as SQL Server names it (PostgreSQL's datname).</summary>
        public string Database { get; private set; }
        public int TranCount { get; private set; }
        public string Isolation = "READ COMMITTED";
        int _lockTimeout = -1;
        string _contextInfo;

        /// <summary>SET CONTEXT_INFO: 128 bytes (zero-padded, as SQL Server keeps them), kept in PostgreSQL as the setting
        /// tsql.context_info (hex) of each connection, for CONTEXT_INFO() in statements and triggers.</summary>
        public byte[] ContextInfo
        {
            set
            {
                _contextInfo = Convert.ToHexString(value.Concat(new byte[Math.Max(0, 128 - value.Length)]).Take(128).ToArray()).ToLowerInvariant();
                foreach (var c in _pg.Values) Execute(c, "SELECT set_config('tsql.context_info', $1, false)", new object[] { _contextInfo });
            }
        }

        /// <summary>SET LOCK_TIMEOUT (ms, -1 waits for ever) as PostgreSQL's lock_timeout on each connection.</summary>
        public int LockTimeout
        {
            get => _lockTimeout;
            set
            {
                _lockTimeout = value;
                // A value of 0 is also sent as lock_timeout 0, which PostgreSQL reads as no
                // timeout, so SET LOCK_TIMEOUT 0 waits for ever here; in SQL Server, 0 makes a
                // blocked statement fail at once.
                foreach (var c in _pg.Values) Execute(c, $"SET lock_timeout = {Math.Max(0, value)}", null);
            }
        }
        public bool XactAbort, NoCount, FmtOnly, BrowseInfo;
        /// <summary>The table and columns of the INSERT BULK whose rows the next bulk load message brings.</summary>
        public (string Table, List<string> Columns)? PendingBulk;
        long _tranId;
        /// <summary>The reply being built for the current request.</summary>
        public TokenWriter Output { get; private set; }

        public Session(Settings cfg, TcpClient client) { _cfg = cfg; _client = client; }

        public void Run()
        {
            using var _ = _client;
            _tds = new TdsStream(_client.GetStream());
            try
            {
                if (!Login()) return;
                while (_tds.Read() is var (type, status, data))
                {
                    var w = Output = new TokenWriter();
                    try
                    {
                        if ((status & 0x18) != 0) Reset(); // RESETCONNECTION (SKIPTRAN): a pooled connection taken again
                        Request(type, data, w);
                    }
                    catch (Exception e) when (e is not (IOException or InvalidDataException or SocketException))
                    {
                        Program.Log($"session {Spid}: {e}");
                        w = new TokenWriter();
                        Error(w, new SqlError(50000, "The SQL Server stand-in failed: " + e.Message));
                        w.Done(0xFD, Tds.DoneError, 0, 0);
                    }
                    _tds.Write(Tds.Reply, w.ToArray());
                }
            }
            catch (Exception e) when (e is IOException or InvalidDataException or SocketException)
            {
                Program.Log($"session {Spid}: {e.Message}");
            }
            finally
            {
                foreach (var c in _pg.Values) c.Dispose();
            }
        }

        void Request(byte type, byte[] data, TokenWriter w)
        {
            switch (type)
            {
                case Tds.SqlBatch:
                    var r = new TdsReader(data);
                    r.SkipHeaders();
                    new Runner(this, w).RunBatch(r.Unicode((int)(data.Length - r.Position) / 2));
                    break;
                case Tds.Rpc: Rpc(data, w); break;
                case Tds.TransactionManager: TransactionRequest(data, w); break;
                // An attention is read only after the request before it has been answered, so here
                // it cancels nothing and only brings the DONE with the attention flag; in SQL
                // Server, an attention stops the batch that is still running.
                case Tds.Attention: w.Done(0xFD, Tds.DoneAttn, 0, 0); break;
                case Tds.BulkLoad: BulkLoad(data, w); break;
                default: throw new InvalidDataException($"TDS message type {type}");
            }
        }

        bool Login()
        {
            if (_tds.Read() is not var (t, _, _) || t != Tds.PreLogin) return false;
            // VERSION 16.0.1000 (as SERVERPROPERTY answers), ENCRYPTION not supported, INSTOPT, THREADID, MARS off.
            byte[] body = { 16, 0, 0x03, 0xE8, 0x00, 0x00, 0x02, 0x00, 0x00 };
            var p = new MemoryStream();
            byte[][] opts = { new byte[] { 0, 0, 26, 0, 6 }, new byte[] { 1, 0, 32, 0, 1 }, new byte[] { 2, 0, 33, 0, 1 }, new byte[] { 3, 0, 34, 0, 0 }, new byte[] { 4, 0, 34, 0, 1 } };
            foreach (var o in opts) p.Write(o);
            p.WriteByte(0xFF);
            p.Write(body);
            _tds.Write(Tds.Reply, p.ToArray());

            if (_tds.Read() is not var (t2, _, login) || t2 != Tds.Login7) return false;
            var r = new TdsReader(login);
            r.Position = 4;
            uint tdsVersion = r.ReadUInt32();
            int packetSize = r.ReadInt32();
            r.Position = 27;
            bool extension = (r.ReadByte() & 0x10) != 0;
            string Field(int at, bool password = false)
            {
                r.Position = at;
                int off = r.ReadUInt16(), len = r.ReadUInt16();
                r.Position = off;
                var b = r.ReadBytes(len * 2);
                if (password) for (int i = 0; i < b.Length; i++) { int x = b[i] ^ 0xA5; b[i] = (byte)((x << 4 | x >> 4) & 0xFF); }
                return Encoding.Unicode.GetString(b);
            }
            _host = Field(36);
            _application = Field(48);
            _login = Field(40);
            _password = Field(44, true);
            string database = Field(68);
            var w = new TokenWriter();
            try
            {
                if (_login == "") throw new SqlError(18456, "Login failed for user ''. Windows authentication is not available here: set a SQL login.", 14);
                string name = string.IsNullOrEmpty(database) ? "master" : database;
                _loginDatabase = Resolve(name) ?? throw new SqlError(4060, $"Cannot open database \"{name}\" requested by the login. The login failed.", 11);
                Connection(_loginDatabase);
            }
            catch (SqlError e)
            {
                w.Message(true, e.Number, e.State, e.Severity, e.Message, _cfg.ServerName, "", 1);
                if (e.Number != 18456) w.Message(true, 18456, 1, 14, $"Login failed for user '{_login}'.", _cfg.ServerName, "", 1);
                w.Done(0xFD, Tds.DoneError, 0, 0);
                _tds.Write(Tds.Reply, w.ToArray());
                Program.Log($"session {Spid}: login '{_login}' to '{database}' refused: {e.Message}");
                return false;
            }
            Database = _loginDatabase;
            w.EnvChange(1, Database, "master");
            w.Message(false, 5701, 2, 0, $"Changed database context to '{Database}'.", _cfg.ServerName, "", 1);
            w.EnvChange(7, Tds.Collation, Array.Empty<byte>());
            w.EnvChange(2, "us_english", "");
            w.Message(false, 5703, 1, 0, "Changed language setting to us_english.", _cfg.ServerName, "", 1);
            w.Token(0xAD, a =>
            {
                a.Write((byte)1); a.Write(new byte[] { 0x74, 0, 0, 4 }); a.BVarChar("Microsoft SQL Server"); a.Write(new byte[] { 16, 0, 0x03, 0xE8 });
            });
            packetSize = Math.Clamp(packetSize, 512, 32767);
            w.EnvChange(4, packetSize.ToString(), "4096");
            if (extension) w.Write(new byte[] { 0xAE, 0xFF }); // FEATUREEXTACK: no feature acknowledged
            w.Done(0xFD, Tds.DoneFinal, 0, 0);
            _tds.Write(Tds.Reply, w.ToArray());
            _tds.PacketSize = packetSize;
            Program.Log($"session {Spid}: '{_login}' logged in to '{Database}' (TDS {tdsVersion:X8}, packet {packetSize})");
            return true;
        }

        /// <summary>sp_reset_connection (a pooled connection taken again): temp tables, options and database as at login.</summary>
        void Reset()
        {
            // Both reset flags end an open transaction here, even RESETCONNECTIONSKIPTRAN (0x10);
            // SQL Server keeps the transaction open when that flag is set.
            if (TranCount > 0) EndTransaction(false);
            foreach (var c in _pg.Values)
            {
                Execute(c, "DISCARD ALL", null);
                Execute(c, "DELETE FROM tsql.session_context WHERE pid = pg_backend_pid()", null);
            }
            XactAbort = NoCount = FmtOnly = BrowseInfo = false;
            _lockTimeout = -1; // DISCARD ALL reset lock_timeout and tsql.context_info
            _contextInfo = null;
            Isolation = "READ COMMITTED";
            Database = _loginDatabase;
        }

        // ---- databases ----

        /// <summary>The PostgreSQL database for a SQL Server database name (any case), or null.</summary>
        public string Resolve(string name)
        {
            if (_resolved.TryGetValue(name, out var known)) return known;
            const string sql = "SELECT datname FROM pg_database WHERE lower(datname) = lower($1::text) AND NOT datistemplate ORDER BY datname = $1::text DESC";
            PgResult rows;
            if (_pg.TryGetValue("master", out var master)) rows = Execute(master, sql, new object[] { name });
            else using (var c = Open("master")) { Setup(c); rows = Execute(c, sql, new object[] { name }); } // a new cluster's master gets citext here
            return rows.Rows.Count > 0 ? _resolved[name] = (string)rows.Rows[0][0] : null;
        }
        /// <summary>Names found before (three-part names look them up often); CREATE, DROP and USE look again.</summary>
        readonly Dictionary<string, string> _resolved = new(StringComparer.OrdinalIgnoreCase);

        NpgsqlConnection Open(string datname)
        {
            var cs = new NpgsqlConnectionStringBuilder
            {
                Host = _cfg.PgHost, Port = _cfg.PgPort, Database = datname, Username = _login, Password = _password,
                Pooling = false, Timeout = 15, CommandTimeout = 0, Enlist = false,
                // APP_NAME() and HOST_NAME() answer what the client said at login (the program marks its connections so).
                ApplicationName = string.IsNullOrEmpty(_application) ? "sqlserver-standin " + Spid : _application,
                Options = "-c tsql.host_name=" + System.Text.RegularExpressions.Regex.Replace(_host ?? "", @"[\s\\]", m => "\\" + m.Value)
            };
            var c = new NpgsqlConnection(cs.ConnectionString);
            try { c.Open(); }
            catch (PostgresException e) when (e.SqlState is "28P01" or "28000")
            {
                throw new SqlError(18456, $"Login failed for user '{_login}'.", 14);
            }
            catch (PostgresException e) when (e.SqlState == "3D000")
            {
                throw new SqlError(4060, $"Cannot open database \"{datname}\" requested by the login. The login failed.", 11);
            }
            catch (NpgsqlException e)
            {
                throw new SqlError(18456, $"Login failed for user '{_login}'. ({e.Message})", 14);
            }
            return c;
        }

        /// <summary>The session's connection to a database (the current one when null), opened and set up on first use.</summary>
        public NpgsqlConnection Connection(string datname = null)
        {
            datname ??= Database;
            if (_pg.TryGetValue(datname, out var c)) return c;
            c = Open(datname);
            Setup(c);
            Execute(c, "DELETE FROM tsql.session_context WHERE pid = pg_backend_pid()", null); // left by an earlier backend of this pid
            if (_lockTimeout >= 0) Execute(c, $"SET lock_timeout = {_lockTimeout}", null);
            if (_contextInfo != null) Execute(c, "SELECT set_config('tsql.context_info', $1, false)", new object[] { _contextInfo });
            _pg[datname] = c;
            return c;
        }

        /// <summary>Runs the generator's setup in a database once per version of its text.</summary>
        static void Setup(NpgsqlConnection c)
        {
            string sql = Runner.SetupSql;
            string mark = "sqlserver-standin " + Convert.ToHexString(System.Security.Cryptography.SHA1.HashData(Encoding.UTF8.GetBytes(sql)))[..12];
            string Current() => Execute(c, "SELECT shobj_description(oid, 'pg_database') FROM pg_database WHERE datname = current_database()", null).Rows[0][0] as string;
            if (Current() == mark) return;
            Execute(c, "SELECT pg_advisory_lock(7140)", null);
            try
            {
                if (Current() == mark) return;
                if (sql != "") { Execute(c, sql, null); c.ReloadTypes(); }
                Execute(c, $"COMMENT ON DATABASE \"{c.Database.Replace("\"", "\"\"")}\" IS '{mark}'", null);
            }
            finally { Execute(c, "SELECT pg_advisory_unlock(7140)", null); }
        }

        public void UseDatabase(string name, TokenWriter w)
        {
            _resolved.Remove(name);
            string db = Resolve(name) ?? throw new SqlError(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
            Connection(db);
            string old = Database;
            Database = db;
            w.EnvChange(1, db, old);
            w.Message(false, 5701, 1, 0, $"Changed database context to '{db}'.", _cfg.ServerName, "", 1);
        }

        /// <summary>A new database, set up for the generator's SQL (unless a restore brings its own).</summary>
        public void CreateDatabase(string name, bool setup = true)
        {
            _resolved.Remove(name);
            if (Resolve(name) != null) throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
            Execute(Connection("master"), $"CREATE DATABASE \"{name.Replace("\"", "\"\"")}\"", null);
            if (setup) Connection(name);
        }

        public void DropDatabase(string name)
        {
            _resolved.Remove(name);
            string db = Resolve(name) ?? throw new SqlError(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.", 11);
            if (string.Equals(db, Database, StringComparison.OrdinalIgnoreCase))
                throw new SqlError(3702, $"Cannot drop database \"{db}\" because it is currently in use.");
            if (_pg.Remove(db, out var c)) c.Dispose();
            _resolved.Clear();
            Execute(Connection("master"), $"DROP DATABASE \"{db.Replace("\"", "\"\"")}\" WITH (FORCE)", null);
        }

        // ---- running statements ----

        /// <summary>Runs one PostgreSQL statement; inside a transaction an error undoes this statement only (unless XACT_ABORT).</summary>
        public PgResult Run(string datname, string sql, IList<object> args, IList<string> names = null)
        {
            var c = Connection(datname);
            if (TranCount > 0 && _inTran.Add(c)) Execute(c, "BEGIN ISOLATION LEVEL " + Isolation, null);
            // With XACT_ABORT off, every error from PostgreSQL undoes only its own statement
            // through this savepoint; in SQL Server, some errors, such as being chosen as a
            // deadlock victim, roll back the whole transaction even with XACT_ABORT off.
            bool guard = TranCount > 0 && !XactAbort;
            if (guard) Execute(c, "SAVEPOINT standin_statement", null);
            try
            {
                var r = Execute(c, sql, args, names, BrowseInfo);
                if (guard) Execute(c, "RELEASE SAVEPOINT standin_statement", null);
                return r;
            }
            catch (SqlError e) when (e.Number == 596)
            {
                _pg.Remove(c.Database);
                _inTran.Remove(c);
                c.Dispose();
                throw;
            }
            catch (SqlError)
            {
                if (guard) Execute(c, "ROLLBACK TO SAVEPOINT standin_statement", null);
                else if (TranCount > 0)
                {
                    EndTransaction(false); // XACT_ABORT: the error ends the whole transaction
                    Output?.EnvChange(10, Array.Empty<byte>(), TransactionDescriptor);
                }
                throw;
            }
        }

        static PgResult Execute(NpgsqlConnection c, string sql, IList<object> args, IList<string> names = null, bool browse = false)
        {
            using var cmd = new NpgsqlCommand(sql, c);
            if (args != null) foreach (var a in args) cmd.Parameters.Add(Parameter(a));
            try
            {
                using var rd = cmd.ExecuteReader(browse ? System.Data.CommandBehavior.KeyInfo : System.Data.CommandBehavior.Default);
                var result = new PgResult();
                List<(long Table, int Attribute)> sources = null;
                do
                {
                    if (rd.FieldCount == 0) continue;
                    result = new PgResult { Columns = new List<Column>() };
                    for (int i = 0; i < rd.FieldCount; i++)
                        result.Columns.Add(new Column { Name = names != null && i < names.Count ? names[i] : rd.GetName(i) == "?column?" ? "" : rd.GetName(i) });
                    // (read only where it is used below: a SELECT * answer, or a smallint column that may be a declared tinyint)
                    sources = names == null || Enumerable.Range(0, rd.FieldCount).Any(i => rd.GetFieldType(i) == typeof(short))
                        ? rd.GetColumnSchema().Select(d => ((long)d.TableOID, (int)(d.ColumnAttributeNumber ?? 0))).ToList() : null;
                    while (rd.Read())
                    {
                        var row = new object[rd.FieldCount];
                        for (int i = 0; i < row.Length; i++) row[i] = rd.IsDBNull(i) ? null : ReadValue(rd, i);
                        result.Rows.Add(row);
                    }
                    for (int i = 0; i < rd.FieldCount; i++) Describe(result.Columns[i], rd.GetDataTypeName(i), rd.GetFieldType(i), result.Rows, i);
                    if (browse)
                        foreach (var (col, info) in result.Columns.Zip(rd.GetColumnSchema()))
                            if (info.BaseTableName != null && info.BaseColumnName != null)
                            {
                                (col.BaseSchema, col.BaseTable, col.BaseColumn) = (info.BaseSchemaName, info.BaseTableName, info.BaseColumnName);
                                (col.Key, col.Identity, col.Nullable) = (info.IsKey == true, info.IsIdentity == true || info.IsAutoIncrement == true, info.AllowDBNull != false);
                            }
                } while (rd.NextResult());
                result.Affected = rd.RecordsAffected >= 0 ? rd.RecordsAffected : result.Rows.Count;
                rd.Close();
                if (sources != null && sources.Any(x => x.Table != 0) && (names == null || result.Columns.Any(x => x is { Type: 0x26, Size: 2 }))) DeclaredNames(c, result, sources, names == null);
                return result;
            }
            catch (PostgresException e) when (!e.SqlState.StartsWith("57P")) { throw Errors.From(e, sql); }
            catch (Exception e) when (e is NpgsqlException || c.State != System.Data.ConnectionState.Open)
            {
                // The backend went away (its database dropped WITH FORCE, the server stopped): severity 21 ends the client's connection too.
                Program.Log($"PostgreSQL connection to {c.Database} lost: {e.Message}");
                throw new SqlError(596, "Cannot continue the execution because the session is in the kill state.", 21);
            }
        }

        /// <summary>A table column's T-SQL type (tsql.column_type: as it was declared, else read from its PostgreSQL type); null
        /// where the table has no such column.</summary>
        public string DeclaredType(string table, string column) =>
            Execute(Connection(), "SELECT tsql.column_type(a.attrelid, a.attnum) FROM pg_attribute a WHERE a.attrelid = to_regclass($1) AND a.attname = lower($2)",
                new object[] { table, column }).Rows.FirstOrDefault()?[0] as string;

        /// <summary>Table columns of a SELECT * answer with the names the table declared them with (kept in their comments), and
        /// a table column declared tinyint answers as tinyint (PostgreSQL keeps it as smallint), plain, aliased or through joins.</summary>
        static void DeclaredNames(NpgsqlConnection c, PgResult result, List<(long Table, int Attribute)> sources, bool rename)
        {
            using var cmd = new NpgsqlCommand("SELECT split_part(col_description(x.t::oid, x.a), E'\\t', 1), x.a > 0 AND tsql.column_type(x.t::oid, x.a::smallint) = 'tinyint' FROM unnest($1::bigint[], $2::int[]) WITH ORDINALITY AS x(t, a, n) ORDER BY x.n", c);
            cmd.Parameters.Add(new NpgsqlParameter { Value = sources.Select(x => x.Table).ToArray() });
            cmd.Parameters.Add(new NpgsqlParameter { Value = sources.Select(x => x.Attribute).ToArray() });
            using var rd = cmd.ExecuteReader();
            for (int i = 0; rd.Read() && i < result.Columns.Count; i++)
            {
                if (rename && !rd.IsDBNull(0) && rd.GetString(0).Equals(result.Columns[i].Name, StringComparison.OrdinalIgnoreCase)) result.Columns[i].Name = rd.GetString(0);
                if (!rd.IsDBNull(1) && rd.GetBoolean(1) && result.Columns[i] is { Type: 0x26, Size: 2 } col) col.Size = 1;
            }
        }

        static object ReadValue(NpgsqlDataReader rd, int i)
        {
            object v;
            try { v = rd.GetValue(i); }
            catch (Exception e) when (e is InvalidCastException or NotSupportedException) { v = rd.GetFieldValue<string>(i); }
            return v is Array and not byte[] ? string.Join(",", ((Array)v).Cast<object>()) : v;
        }

        static void Describe(Column c, string pgType, Type clr, List<object[]> rows, int i)
        {
            (c.Type, c.Size) = clr switch
            {
                _ when clr == typeof(int) => ((byte)0x26, 4),
                _ when clr == typeof(char) => ((byte)0x26, 1), // "char": a tinyint of the catalog
                _ when clr == typeof(short) => ((byte)0x26, 2),
                _ when clr == typeof(long) => ((byte)0x26, 8),
                _ when clr == typeof(byte) => ((byte)0x26, 1),
                _ when clr == typeof(bool) => ((byte)0x68, 1),
                _ when clr == typeof(float) => ((byte)0x6D, 4),
                _ when clr == typeof(double) => ((byte)0x6D, 8),
                _ when clr == typeof(decimal) => ((byte)0x6A, 17),
                _ when clr == typeof(DateTime) && pgType == "date" => ((byte)0x28, 3),
                _ when clr == typeof(DateTime) || clr == typeof(DateTimeOffset) => ((byte)0x6F, 8),
                _ when clr == typeof(DateOnly) => ((byte)0x28, 3),
                _ when clr == typeof(TimeSpan) || clr == typeof(TimeOnly) => ((byte)0x29, 5),
                _ when clr == typeof(Guid) => ((byte)0x24, 16),
                _ when clr == typeof(byte[]) => ((byte)0xA5, 0xFFFF),
                _ => ((byte)0xE7, 0xFFFF)
            };
            if (c.Type == 0xE7)
            {
                var m = System.Text.RegularExpressions.Regex.Match(pgType, @"^(character varying|character|varchar|bpchar)\((\d+)\)");
                if (m.Success && int.Parse(m.Groups[2].Value) <= 4000) c.Size = int.Parse(m.Groups[2].Value) * 2;
            }
            if (c.Type == 0x6A)
            {
                var m = System.Text.RegularExpressions.Regex.Match(pgType, @"numeric\((\d+),(\d+)\)");
                if (m.Success) c.Scale = byte.Parse(m.Groups[2].Value);
                else c.Scale = (byte)Math.Min(12, rows.Where(r => r[i] != null).Select(r => (decimal.GetBits((decimal)r[i])[3] >> 16) & 0xFF).DefaultIfEmpty(0).Max());
            }
        }

        static NpgsqlParameter Parameter(object v) => v switch
        {
            null or DBNull => new NpgsqlParameter { Value = DBNull.Value },
            DateTime d => new NpgsqlParameter { Value = DateTime.SpecifyKind(d, DateTimeKind.Unspecified), NpgsqlDbType = NpgsqlDbType.Timestamp },
            DateTimeOffset o => new NpgsqlParameter { Value = o.ToUniversalTime() },
            TimeSpan t => new NpgsqlParameter { Value = t, NpgsqlDbType = NpgsqlDbType.Time },
            byte b => new NpgsqlParameter { Value = (short)b },
            _ => new NpgsqlParameter { Value = v }
        };

        // ---- transactions ----

        public byte[] TransactionDescriptor => BitConverter.GetBytes(_tranId);

        public void BeginTransaction(TokenWriter w, string isolation = null)
        {
            if (isolation != null) Isolation = isolation;
            if (TranCount++ > 0) return;
            _tranId++;
            var c = Connection();
            Execute(c, "BEGIN ISOLATION LEVEL " + Isolation, null);
            _inTran.Add(c);
            w?.EnvChange(8, TransactionDescriptor, Array.Empty<byte>());
        }

        public void Commit(TokenWriter w)
        {
            if (TranCount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            if (--TranCount > 0) return;
            EndTransaction(true);
            w?.EnvChange(9, Array.Empty<byte>(), TransactionDescriptor);
        }

        public void Rollback(TokenWriter w, string savepoint = null)
        {
            if (TranCount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
            if (savepoint != null) { foreach (var c in _inTran) Execute(c, $"ROLLBACK TO SAVEPOINT \"{savepoint}\"", null); return; }
            EndTransaction(false);
            w?.EnvChange(10, Array.Empty<byte>(), TransactionDescriptor);
        }

        readonly HashSet<string> _savepoints = new(StringComparer.OrdinalIgnoreCase);
        public bool IsSavepoint(string name) => _savepoints.Contains(name);

        public void Save(string name)
        {
            if (TranCount == 0) throw new SqlError(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.");
            _savepoints.Add(name);
            foreach (var c in _inTran) Execute(c, $"SAVEPOINT \"{name}\"", null);
        }

        void EndTransaction(bool commit)
        {
            TranCount = 0;
            _savepoints.Clear();
            SqlError failed = null;
            foreach (var c in _inTran)
            {
                try { Execute(c, commit ? "COMMIT" : "ROLLBACK", null); }
                catch (SqlError e) { failed ??= e; }
            }
            _inTran.Clear();
            if (failed != null) throw failed;
        }

        /// <summary>The transaction manager request of SqlConnection.BeginTransaction / Commit / Rollback / Save.</summary>
        void TransactionRequest(byte[] data, TokenWriter w)
        {
            var r = new TdsReader(data);
            r.SkipHeaders();
            int request = r.ReadUInt16();
            try
            {
                switch (request)
                {
                    case 5:
                        byte level = r.ReadByte();
                        // PostgreSQL runs READ UNCOMMITTED as READ COMMITTED, so dirty reads never
                        // happen here. Its SERIALIZABLE fails conflicting transactions with
                        // serialization errors rather than blocking them on range locks as SQL
                        // Server does. Snapshot (5) becomes REPEATABLE READ, which is PostgreSQL's
                        // snapshot level.
                        BeginTransaction(w, level switch { 1 => "READ UNCOMMITTED", 3 => "REPEATABLE READ", 4 => "SERIALIZABLE", 5 => "REPEATABLE READ", _ => "READ COMMITTED" });
                        break;
                    case 7: TranCount = Math.Min(TranCount, 1); Commit(w); break;
                    // SqlClient sends a savepoint's name with its length in bytes, not characters.
                    case 8:
                        string name = r.ReadByte() is var n && n > 0 ? r.Unicode(n / 2) : null;
                        if (name != null) Rollback(w, name); else { TranCount = Math.Min(TranCount, 1); Rollback(w); }
                        break;
                    case 9: Save(r.Unicode(r.ReadByte() / 2)); break;
                    default: throw new SqlError(40000, $"Transaction manager request {request} is not supported here.");
                }
                w.Done(0xFD, Tds.DoneFinal, 0, 0);
            }
            catch (SqlError e)
            {
                Error(w, e);
                w.Done(0xFD, Tds.DoneError, 0, 0);
            }
        }

        public void Error(TokenWriter w, SqlError e) => w.Message(true, e.Number, e.State, e.Severity, e.Message, _cfg.ServerName, e.Procedure, e.Line);
        public void Info(TokenWriter w, string text, int number = 0, byte state = 1) => w.Message(false, number, state, 0, text, _cfg.ServerName, "", 1);
    }
}
