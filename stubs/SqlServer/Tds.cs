// Part of the SQL Server stand-in (see Program.cs): TDS 7.4 messages and tokens as SqlClient reads and writes them.
using System.Numerics;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>TDS packet types and tokens used here.</summary>
    static class Tds
    {
        public const byte SqlBatch = 1, Rpc = 3, Reply = 4, Attention = 6, BulkLoad = 7, TransactionManager = 14, Login7 = 16, PreLogin = 18;
        public const ushort DoneFinal = 0, DoneMore = 1, DoneError = 2, DoneCount = 0x10, DoneAttn = 0x20;
        // Arabic_CI_AS: LCID 0x0401, ignore case, kana and width.
        public static readonly byte[] Collation = { 0x01, 0x04, 0xD0, 0x00, 0x00 };
        /// <summary>The collation's code page (1256), in which SqlClient sends varchar and text values.</summary>
        public static readonly Encoding CodePage = ArabicCodePage();
        static Encoding ArabicCodePage() { Encoding.RegisterProvider(CodePagesEncodingProvider.Instance); return Encoding.GetEncoding(1256); }
    }

    /// <summary>Reads and writes whole TDS messages on one connection.</summary>
    sealed class TdsStream
    {
        readonly Stream _s;
        public int PacketSize = 4096;
        public TdsStream(Stream s) { _s = s; }

        /// <summary>The next message (type, first packet's status and payload), or null when the client went away.</summary>
        public (byte Type, byte Status, byte[] Data)? Read()
        {
            var data = new MemoryStream();
            var head = new byte[8];
            byte status = 0;
            for (bool first = true; ; first = false)
            {
                if (!Fill(head)) return null;
                if (first) status = head[1];
                int len = head[2] << 8 | head[3];
                var body = new byte[len - 8];
                if (!Fill(body)) return null;
                data.Write(body);
                if ((head[1] & 1) != 0) return (head[0], status, data.ToArray());
            }
        }

        bool Fill(byte[] b)
        {
            for (int n = 0; n < b.Length;)
            {
                int r = _s.Read(b, n, b.Length - n);
                if (r <= 0) return false;
                n += r;
            }
            return true;
        }

        public void Write(byte type, byte[] payload)
        {
            int max = PacketSize - 8, off = 0;
            byte id = 1;
            do
            {
                int n = Math.Min(max, payload.Length - off);
                // Header bytes 4 and 5 are always zero here, whereas SQL Server puts the session's
                // SPID there. The packet id counts up from 1 in each message and wraps after 255.
                var head = new byte[] { type, (byte)(off + n >= payload.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 };
                _s.Write(head);
                _s.Write(payload, off, n);
                off += n;
            } while (off < payload.Length);
            _s.Flush();
        }
    }

    /// <summary>A column of a result set: its name and SQL Server type.</summary>
    sealed class Column
    {
        public string Name;
        public byte Type;       // TDS type: 0x26 INTN, 0x68 BITN, 0x6D FLTN, 0x6A DECIMALN, 0x6F DATETIMEN, 0x28 DATEN, 0x29 TIMEN, 0x2B DATETIMEOFFSETN, 0x24 GUID, 0xE7 NVARCHAR, 0xA5 VARBINARY
        public int Size;        // INTN/FLTN bytes; NVARCHAR/VARBINARY max bytes (0xFFFF = max)
        public byte Precision = 38, Scale;
        // Browse information (SET NO_BROWSETABLE ON, asked by SqlCommandBuilder): the base table and column, key, identity.
        public string BaseSchema, BaseTable, BaseColumn;
        public bool Key, Identity, Nullable = true;
    }

    /// <summary>Builds a reply: tokens written into one buffer, sent as one message.</summary>
    sealed class TokenWriter : BinaryWriter
    {
        public TokenWriter() : base(new MemoryStream(), Encoding.Unicode) { }
        public byte[] ToArray() => ((MemoryStream)BaseStream).ToArray();
        public long Length => BaseStream.Length;

        public void BVarChar(string s) { s ??= ""; Write((byte)s.Length); Write(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { s ??= ""; Write((ushort)s.Length); Write(Encoding.Unicode.GetBytes(s)); }

        /// <summary>A token with a ushort length before its body.</summary>
        public void Token(byte token, Action<TokenWriter> body)
        {
            var w = new TokenWriter();
            body(w);
            var b = w.ToArray();
            Write(token); Write((ushort)b.Length); Write(b);
        }

        public void Done(byte token, ushort status, ushort curCmd, long rows)
        {
            Write(token); Write(status); Write(curCmd); Write(rows);
        }

        public void Message(bool error, int number, byte state, byte severity, string text, string server, string proc, int line) =>
            Token(error ? (byte)0xAA : (byte)0xAB, w =>
            {
                w.Write(number); w.Write(state); w.Write(severity); w.UsVarChar(text.Length > 4000 ? text[..4000] : text); w.BVarChar(server); w.BVarChar(proc); w.Write(line);
            });

        public void EnvChange(byte type, string now, string before) => Token(0xE3, w => { w.Write(type); w.BVarChar(now); w.BVarChar(before); });
        public void EnvChange(byte type, byte[] now, byte[] before) => Token(0xE3, w =>
        {
            w.Write(type); w.Write((byte)now.Length); w.Write(now); w.Write((byte)before.Length); w.Write(before);
        });

        public void ColMetadata(IList<Column> cols)
        {
            Write((byte)0x81); Write((ushort)cols.Count);
            foreach (var c in cols)
            {
                // user type; flags: nullable, updateable (0x08, unknown; an identity is read-only), identity
                Write(0u); Write((ushort)((c.Nullable ? 1 : 0) | (c.Identity ? 0x10 : 0x08)));
                TypeInfo(c);
                BVarChar(c.Name);
            }
            if (cols.Any(c => c.BaseTable != null)) BrowseInfo(cols);
        }

        /// <summary>TABNAME and COLINFO: each column's base table (schema.table) and column, and which are keys.</summary>
        void BrowseInfo(IList<Column> cols)
        {
            var tables = cols.Where(c => c.BaseTable != null).Select(c => (c.BaseSchema, c.BaseTable)).Distinct().ToList();
            Token(0xA4, w =>
            {
                foreach (var (schema, table) in tables) { w.Write((byte)2); w.UsVarChar(schema ?? "dbo"); w.UsVarChar(table); }
            });
            Token(0xA5, w =>
            {
                for (int i = 0; i < cols.Count; i++)
                {
                    var c = cols[i];
                    bool renamed = c.BaseColumn != null && !c.BaseColumn.Equals(c.Name, StringComparison.OrdinalIgnoreCase);
                    w.Write((byte)(i + 1));
                    w.Write((byte)(c.BaseTable == null ? 0 : tables.IndexOf((c.BaseSchema, c.BaseTable)) + 1));
                    w.Write((byte)((c.BaseTable == null ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (renamed ? 0x20 : 0)));
                    if (renamed) w.BVarChar(c.BaseColumn);
                }
            });
        }

        public void TypeInfo(Column c)
        {
            Write(c.Type);
            switch (c.Type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x24: case 0x6E: Write((byte)c.Size); break;
                // The decimal length is always 17 here, whereas SQL Server sends 5, 9, 13 or 17
                // depending on the column's precision. Value writes 17 to match, so the 16-byte
                // magnitude always follows the sign byte.
                case 0x6A: Write((byte)17); Write(c.Precision); Write(c.Scale); break;
                // The scale is always 7 here, and Time writes five bytes of 100 ns ticks to match.
                // SQL Server sends the column's declared scale and a time of 3 to 5 bytes that
                // depends on it.
                case 0x29: case 0x2A: case 0x2B: Write((byte)7); break;
                case 0xE7: Write((ushort)c.Size); Write(Tds.Collation); break;
                case 0xA5: Write((ushort)c.Size); break;
            }
        }

        public void Row(IList<Column> cols, object[] values)
        {
            Write((byte)0xD1);
            for (int i = 0; i < cols.Count; i++) Value(cols[i], values[i]);
        }

        public void Value(Column c, object v)
        {
            bool nul = v == null || v is DBNull;
            bool plp = (c.Type == 0xE7 || c.Type == 0xA5) && c.Size == 0xFFFF;
            if (nul)
            {
                if (plp) Write(ulong.MaxValue);
                else if (c.Type == 0xE7 || c.Type == 0xA5) Write((ushort)0xFFFF);
                else Write((byte)0);
                return;
            }
            switch (c.Type)
            {
                case 0x26:
                    Write((byte)c.Size);
                    long l = Convert.ToInt64(v);
                    if (c.Size == 1) Write((byte)l); else if (c.Size == 2) Write((short)l); else if (c.Size == 4) Write((int)l); else Write(l);
                    break;
                case 0x68: Write((byte)1); Write(Convert.ToBoolean(v) ? (byte)1 : (byte)0); break;
                case 0x6D:
                    Write((byte)c.Size);
                    if (c.Size == 4) Write(Convert.ToSingle(v)); else Write(Convert.ToDouble(v));
                    break;
                case 0x6A:
                    {
                        decimal d = Convert.ToDecimal(v);
                        var bits = decimal.GetBits(d);
                        int scale = (bits[3] >> 16) & 0xFF;
                        var m = new BigInteger((uint)bits[0]) | new BigInteger((uint)bits[1]) << 32 | new BigInteger((uint)bits[2]) << 64;
                        m = scale <= c.Scale ? m * BigInteger.Pow(10, c.Scale - scale) : m / BigInteger.Pow(10, scale - c.Scale);
                        var mb = new byte[16];
                        m.TryWriteBytes(mb, out _, isUnsigned: true);
                        Write((byte)17); Write(d < 0 ? (byte)0 : (byte)1); Write(mb);
                        break;
                    }
                case 0x6F:
                    {
                        var t = ToDateTime(v);
                        Write((byte)8);
                        Write((int)(t.Date - new DateTime(1900, 1, 1)).TotalDays);
                        Write((uint)Math.Round(t.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)));
                        break;
                    }
                case 0x28: Write((byte)3); Days(ToDateTime(v)); break;
                case 0x29: Write((byte)5); Time(v is TimeSpan ts ? ts : v is TimeOnly to ? to.ToTimeSpan() : ToDateTime(v).TimeOfDay); break;
                case 0x2B:
                    {
                        var o = v is DateTimeOffset dto ? dto : new DateTimeOffset(DateTime.SpecifyKind(ToDateTime(v), DateTimeKind.Utc));
                        var u = o.UtcDateTime;
                        Write((byte)10); Time(u.TimeOfDay); Days(u); Write((short)o.Offset.TotalMinutes);
                        break;
                    }
                case 0x24: Write((byte)16); Write((v is Guid g ? g : Guid.Parse(v.ToString())).ToByteArray()); break;
                case 0xE7:
                    {
                        var b = Encoding.Unicode.GetBytes(Text(v));
                        if (plp) Plp(b); else { Write((ushort)b.Length); Write(b); }
                        break;
                    }
                case 0xA5:
                    {
                        var b = (byte[])v;
                        if (plp) Plp(b); else { Write((ushort)b.Length); Write(b); }
                        break;
                    }
            }
        }

        void Plp(byte[] b)
        {
            Write((ulong)b.Length);
            if (b.Length > 0) { Write(b.Length); Write(b); }
            Write(0);
        }

        void Days(DateTime t) { int d = (int)(t.Date - DateTime.MinValue).TotalDays; Write((byte)d); Write((byte)(d >> 8)); Write((byte)(d >> 16)); }
        void Time(TimeSpan t) { long x = t.Ticks; for (int i = 0; i < 5; i++) Write((byte)(x >> (8 * i))); }

        static DateTime ToDateTime(object v) => v switch
        {
            DateTime d => d,
            DateOnly d => d.ToDateTime(TimeOnly.MinValue),
            DateTimeOffset o => o.DateTime,
            _ => Convert.ToDateTime(v)
        };

        static string Text(object v) => v switch
        {
            string s => s,
            bool b => b ? "1" : "0",
            DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
            IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
            _ => v.ToString()
        };
    }

    /// <summary>Reads the pieces of a client message (little-endian).</summary>
    sealed class TdsReader : BinaryReader
    {
        public TdsReader(byte[] data) : base(new MemoryStream(data), Encoding.Unicode) { }
        public long Position { get => BaseStream.Position; set => BaseStream.Position = value; }
        public bool AtEnd => BaseStream.Position >= BaseStream.Length;
        public string Unicode(int chars) => Encoding.Unicode.GetString(ReadBytes(chars * 2));
        public string BVarChar() => Unicode(ReadByte());
        public string UsVarChar() => Unicode(ReadUInt16());

        /// <summary>Skips ALL_HEADERS at the start of a batch, RPC or transaction request.</summary>
        public void SkipHeaders() { long start = Position; uint len = ReadUInt32(); Position = start + len; }

        /// <summary>A TYPE_INFO then its value, as sent for RPC parameters: the SQL type text and the value.</summary>
        public (string SqlType, object Value) TypedValue()
        {
            var t = TypeInfo();
            return (t.SqlType, Value(t));
        }

        /// <summary>A TYPE_INFO: the TDS type, its length, precision and scale, and the SQL type it declares.</summary>
        public (byte Type, int Max, byte Precision, byte Scale, string SqlType) TypeInfo()
        {
            byte t = ReadByte();
            int max = 0; byte p = 0, s = 0;
            switch (t)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24: max = ReadByte(); break;
                case 0x6A: case 0x6C: max = ReadByte(); p = ReadByte(); s = ReadByte(); break;
                case 0x29: case 0x2A: case 0x2B: s = ReadByte(); break;
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: max = ReadUInt16(); ReadBytes(5); break;
                case 0xA5: case 0xAD: max = ReadUInt16(); break;
                case 0x63: case 0x23: case 0x22: max = ReadInt32(); if (t != 0x22) ReadBytes(5); break;
                case 0xF1: if (ReadByte() != 0) { BVarChar(); BVarChar(); UsVarChar(); } break;
            }
            // Type codes not listed here, such as sql_variant, CLR user types and table-valued
            // parameters, throw NotSupportedException, whereas SQL Server accepts them as RPC
            // parameters.
            string type = t switch
            {
                0x26 => max switch { 1 => "tinyint", 2 => "smallint", 8 => "bigint", _ => "int" },
                0x30 => "tinyint", 0x34 => "smallint", 0x38 => "int", 0x7F => "bigint", 0x32 or 0x68 => "bit",
                0x6D => max == 4 ? "real" : "float", 0x3B => "real", 0x3E => "float",
                0x6E or 0x3C or 0x7A => "money", 0x6A or 0x6C => $"decimal({p},{s})",
                0x6F or 0x3D or 0x3A => "datetime", 0x28 => "date", 0x29 => "time", 0x2A => "datetime2", 0x2B => "datetimeoffset",
                0x24 => "uniqueidentifier",
                0xE7 or 0xEF or 0xA7 or 0xAF => (t == 0xE7 ? "nvarchar" : t == 0xEF ? "nchar" : t == 0xA7 ? "varchar" : "char") +
                    (max == 0xFFFF ? "(max)" : $"({(t is 0xE7 or 0xEF ? max / 2 : max)})"),
                0xA5 or 0xAD => "varbinary(" + (max == 0xFFFF ? "max" : max.ToString()) + ")",
                0x63 => "ntext", 0x23 => "text", 0x22 => "image", 0xF1 => "xml",
                _ => throw new NotSupportedException($"TDS type 0x{t:X2}")
            };
            return (t, max, p, s, type);
        }

        /// <summary>A value of a TYPE_INFO (RPC parameter or bulk load row).</summary>
        public object Value((byte Type, int Max, byte Precision, byte Scale, string SqlType) ti, bool inRow = false)
        {
            byte t = ti.Type;
            switch (t)
            {
                case 0x30: return ReadByte();
                case 0x34: return ReadInt16();
                case 0x38: return ReadInt32();
                case 0x7F: return ReadInt64();
                case 0x32: return ReadByte() != 0;
                case 0x3B: return ReadSingle();
                case 0x3E: return ReadDouble();
                case 0x26: { int n = ReadByte(); return n switch { 0 => null, 1 => ReadByte(), 2 => ReadInt16(), 4 => ReadInt32(), _ => (object)ReadInt64() }; }
                case 0x68: { int n = ReadByte(); return n == 0 ? null : ReadByte() != 0; }
                case 0x6D: { int n = ReadByte(); return n switch { 0 => null, 4 => ReadSingle(), _ => (object)ReadDouble() }; }
                case 0x6E: case 0x3C: case 0x7A:
                    {
                        int n = t == 0x6E ? ReadByte() : t == 0x3C ? 8 : 4;
                        if (n == 0) return null;
                        long raw = n == 4 ? ReadInt32() : ((long)ReadInt32() << 32) | ReadUInt32();
                        return raw / 10000m;
                    }
                case 0x6A: case 0x6C:
                    {
                        int n = ReadByte();
                        if (n == 0) return null;
                        bool pos = ReadByte() == 1;
                        var m = new BigInteger(ReadBytes(n - 1), isUnsigned: true);
                        var d = (decimal)m / (decimal)BigInteger.Pow(10, ti.Scale);
                        return pos ? d : -d;
                    }
                case 0x6F: case 0x3D: case 0x3A:
                    {
                        int n = t == 0x3D ? 8 : t == 0x3A ? 4 : ReadByte();
                        if (n == 0) return null;
                        if (n == 4) { int dd = ReadUInt16(), mm = ReadUInt16(); return new DateTime(1900, 1, 1).AddDays(dd).AddMinutes(mm); }
                        int days = ReadInt32(); uint ticks = ReadUInt32();
                        // 1/300 s ticks to the millisecond, as SQL Server shows a datetime and as the column keeps it
                        // (a value read back and sent again, e.g. a data adapter's original value, then compares equal).
                        return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3));
                    }
                case 0x28: return ReadByte() == 0 ? null : DateTime.MinValue.AddDays(ReadDays());
                case 0x29: case 0x2A: case 0x2B:
                    {
                        if (ReadByte() == 0) return null;
                        int tl = ti.Scale <= 2 ? 3 : ti.Scale <= 4 ? 4 : 5;
                        var tb = new byte[8]; Read(tb, 0, tl);
                        var time = new TimeSpan(BitConverter.ToInt64(tb) * (long)Math.Pow(10, 7 - ti.Scale));
                        if (t == 0x29) return time;
                        var dt = DateTime.MinValue.AddDays(ReadDays()) + time;
                        if (t == 0x2A) return dt;
                        short off = ReadInt16();
                        return new DateTimeOffset(dt.AddMinutes(off), TimeSpan.FromMinutes(off));
                    }
                case 0x24: return ReadByte() == 0 ? null : new Guid(ReadBytes(16));
                case 0xE7: case 0xEF: case 0xA7: case 0xAF:
                    {
                        var b = ti.Max == 0xFFFF ? Plp() : Short();
                        return b == null ? null : (t is 0xE7 or 0xEF ? Encoding.Unicode : Tds.CodePage).GetString(b);
                    }
                case 0xA5: case 0xAD: return ti.Max == 0xFFFF ? Plp() : Short();
                case 0x63: case 0x23: case 0x22:
                    {
                        if (inRow) { int ptr = ReadByte(); if (ptr == 0) return null; ReadBytes(ptr + 8); } // text pointer, timestamp
                        int n = ReadInt32();
                        if (n == -1) return null;
                        var b = ReadBytes(n);
                        return t == 0x22 ? b : t == 0x63 ? Encoding.Unicode.GetString(b) : Tds.CodePage.GetString(b);
                    }
                case 0xF1: { var b = Plp(); return b == null ? null : Encoding.Unicode.GetString(b); }
                default: throw new NotSupportedException($"TDS type 0x{t:X2}");
            }
        }

        int ReadDays() { var b = ReadBytes(3); return b[0] | b[1] << 8 | b[2] << 16; }
        byte[] Short() { int n = ReadUInt16(); return n == 0xFFFF ? null : ReadBytes(n); }
        byte[] Plp()
        {
            ulong total = ReadUInt64();
            if (total == ulong.MaxValue) return null;
            var m = new MemoryStream();
            for (int n; (n = ReadInt32()) != 0;) m.Write(ReadBytes(n));
            return m.ToArray();
        }
    }
}
