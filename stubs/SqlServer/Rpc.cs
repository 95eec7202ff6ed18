// Part of the SQL Server stand-in (see Program.cs): RPC requests (sp_executesql, sp_prepexec / sp_execute, the
// scripts' procedures; OUTPUT parameters and return status), bulk load, and pg_dump / pg_restore for BACKUP / RESTORE.
using System.Diagnostics;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    sealed partial class Session
    {
        readonly Dictionary<int, (string Declarations, string Text)> _prepared = new();
        int _lastHandle;

        void Rpc(byte[] data, TokenWriter w)
        {
            var r = new TdsReader(data);
            r.SkipHeaders();
            while (!r.AtEnd)
            {
                int nameLength = r.ReadUInt16();
                // Of the numbered TDS system procedures, only 10 to 13 and 15 are named here. The
                // cursor procedures (1 to 9) and sp_prepexecrpc (14) become sp_procid_N and reach
                // the runner as an ordinary procedure name, where SQL Server would run them.
                string proc = nameLength != 0xFFFF ? r.Unicode(nameLength) : r.ReadUInt16() switch
                {
                    10 => "sp_executesql", 11 => "sp_prepare", 12 => "sp_execute", 13 => "sp_prepexec", 15 => "sp_unprepare", var id => "sp_procid_" + id
                };
                r.ReadUInt16(); // option flags
                var args = new List<Arg>();
                bool more = false;
                while (!r.AtEnd)
                {
                    byte b = r.ReadByte();
                    if (b is 0xFF or 0x80) { more = true; break; }
                    r.Position--;
                    string name = r.BVarChar();
                    bool output = (r.ReadByte() & 1) != 0;
                    var (type, value) = r.TypedValue();
                    args.Add(new Arg { Name = name == "" ? null : name, Type = type, Value = value, Output = output });
                }
                var runner = new Runner(this, w);
                int status = 0;
                var returned = new List<(int Ordinal, Arg Arg)>();
                switch (proc.ToLowerInvariant())
                {
                    case "sp_prepexec" or "sp_prepare":
                        int handle = ++_lastHandle;
                        _prepared[handle] = (Runner.Text(args[1].Value), Runner.Text(args[2].Value));
                        args[0].Value = handle; args[0].Type = "int";
                        returned.Add((0, args[0]));
                        if (proc == "sp_prepexec") status = runner.RunRpc("sp_executesql", Prepared(handle, args.Skip(3)));
                        break;
                    case "sp_execute":
                        int h = Convert.ToInt32(args[0].Value);
                        // SQL Server answers an unknown handle with error 8179; here a text naming
                        // the handle goes to the runner as a procedure name instead.
                        status = _prepared.ContainsKey(h) ? runner.RunRpc("sp_executesql", Prepared(h, args.Skip(1))) : runner.RunRpc("sp_execute: unknown handle " + h, new List<Arg>());
                        break;
                    case "sp_unprepare": _prepared.Remove(Convert.ToInt32(args[0].Value)); break;
                    default: status = runner.RunRpc(proc, args); break;
                }
                for (int i = 0; i < args.Count; i++)
                    if (args[i].Output && !returned.Any(x => x.Arg == args[i])) returned.Add((i, args[i]));
                w.Write((byte)0x79); w.Write(status);
                foreach (var (ordinal, arg) in returned)
                {
                    w.Write((byte)0xAC); w.Write((ushort)ordinal); w.BVarChar(arg.Name ?? ""); w.Write((byte)1); w.Write(0u); w.Write((ushort)0);
                    var col = ColumnFor(arg.Type, arg.Value);
                    w.TypeInfo(col);
                    w.Value(col, arg.Value);
                }
                w.Done(0xFE, (ushort)((more ? Tds.DoneMore : Tds.DoneFinal) | (runner.Failed ? Tds.DoneError : 0)), 0, 0);
                if (!more) break;
            }
        }

        List<Arg> Prepared(int handle, IEnumerable<Arg> values)
        {
            var (declarations, text) = _prepared[handle];
            return new[] { new Arg { Value = text }, new Arg { Value = declarations } }.Concat(values).ToList();
        }

        /// <summary>The TDS column type for a value of a declared SQL Server type (OUTPUT parameters).</summary>
        internal static Column ColumnFor(string sqlType, object value)
        {
            var m = Regex.Match(sqlType ?? "", @"^(\w+)(?:\((\d+),\s*(\d+)\))?");
            // Unlike SQL Server, which returns each declared type as itself, money and smallmoney
            // come back as decimal, smalldatetime and datetime2 as 8-byte datetime, and any type
            // not listed as nvarchar.
            var c = new Column();
            (c.Type, c.Size) = m.Groups[1].Value switch
            {
                "int" => ((byte)0x26, 4), "bigint" => ((byte)0x26, 8), "smallint" => ((byte)0x26, 2), "tinyint" => ((byte)0x26, 1),
                "bit" => ((byte)0x68, 1), "float" => ((byte)0x6D, 8), "real" => ((byte)0x6D, 4),
                "decimal" or "numeric" or "money" or "smallmoney" => ((byte)0x6A, 17),
                "datetime" or "smalldatetime" or "datetime2" => ((byte)0x6F, 8), "date" => ((byte)0x28, 3), "time" => ((byte)0x29, 5),
                "datetimeoffset" => ((byte)0x2B, 10), "uniqueidentifier" => ((byte)0x24, 16),
                "varbinary" or "binary" or "image" or "timestamp" or "rowversion" => ((byte)0xA5, 0xFFFF),
                _ => ((byte)0xE7, 0xFFFF)
            };
            if (c.Type == 0x6A)
            {
                // With no precision given, every decimal-family type gets 19 here, where SQL
                // Server's default for decimal and numeric is 18.
                c.Precision = m.Groups[2].Success ? byte.Parse(m.Groups[2].Value) : (byte)19;
                c.Scale = m.Groups[3].Success ? byte.Parse(m.Groups[3].Value) : m.Groups[1].Value.EndsWith("money") ? (byte)4 : (byte)0;
            }
            return c;
        }

        /// <summary>The bulk load message after INSERT BULK: COLMETADATA, then ROW / NBCROW tokens, then DONE.</summary>
        void BulkLoad(byte[] data, TokenWriter w)
        {
            var r = new TdsReader(data);
            var pending = PendingBulk;
            PendingBulk = null;
            if (pending == null || r.ReadByte() != 0x81)
            {
                Error(w, new SqlError(4022, "Bulk load data was expected but not sent. The batch will be terminated."));
                w.Done(0xFD, Tds.DoneError, 0, 0);
                return;
            }
            int count = r.ReadUInt16();
            var types = new List<(byte Type, int Max, byte Precision, byte Scale, string SqlType)>();
            var names = new List<string>();
            for (int i = 0; i < count; i++)
            {
                r.ReadUInt32(); r.ReadUInt16();
                var t = r.TypeInfo();
                if (t.Type is 0x63 or 0x23 or 0x22) for (int parts = r.ReadByte(); parts > 0; parts--) r.UsVarChar();
                types.Add(t);
                names.Add(r.BVarChar());
            }
            var rows = new List<object[]>();
            for (byte token; !r.AtEnd && (token = r.ReadByte()) is 0xD1 or 0xD2;)
            {
                var nulls = token == 0xD2 ? r.ReadBytes((count + 7) / 8) : null;
                rows.Add(types.Select((t, i) => nulls != null && (nulls[i / 8] & (1 << (i % 8))) != 0 ? null : r.Value(t, inRow: true)).ToArray());
            }
            var columns = pending.Value.Columns.Count == count ? pending.Value.Columns : names;
            new Runner(this, w).BulkInsert(pending.Value.Table, columns, types.Select(t => t.SqlType).ToList(), rows);
        }

        /// <summary>Runs pg_dump / pg_restore as the session's login; its output, or null when it fails and quiet.</summary>
        public string Tool(string tool, bool quiet, params string[] args)
        {
            string exe = (Directory.Exists("/usr/lib/postgresql") ? Directory.GetDirectories("/usr/lib/postgresql").OrderByDescending(d => d) : Enumerable.Empty<string>())
                .Select(d => Path.Combine(d, "bin", tool)).FirstOrDefault(File.Exists) ?? tool;
            var psi = new ProcessStartInfo(exe) { RedirectStandardOutput = true, RedirectStandardError = true };
            foreach (var a in args) psi.ArgumentList.Add(a);
            psi.Environment["PGHOST"] = _cfg.PgHost; psi.Environment["PGPORT"] = _cfg.PgPort.ToString();
            psi.Environment["PGUSER"] = _login; psi.Environment["PGPASSWORD"] = _password;
            using var p = Process.Start(psi);
            var error = p.StandardError.ReadToEndAsync();
            string output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            if (p.ExitCode == 0) return output;
            Program.Log($"{tool} {string.Join(" ", args)}: {error.Result.Trim()}");
            if (quiet) return null;
            throw new SqlError(3013, $"{(tool == "pg_dump" ? "BACKUP" : "RESTORE")} DATABASE is terminating abnormally. {error.Result.Trim()}");
        }
    }
}
