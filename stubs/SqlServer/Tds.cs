// Stand-in for SQL Server: the TDS 7.4 wire format that the stand-in speaks (packets, tokens, the SQL types in use).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>A SQL type as the schema writes it, e.g. nvarchar(100) or decimal(18,2), with its TDS encoding.</summary>
    sealed class SqlType
    {
        public string Name;
        public int Len;          // characters or bytes of the (n)(var)char/binary types
        public byte Prec, Scale; // decimal
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        static readonly DateTime Base = new DateTime(1900, 1, 1);
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS

        public SqlType(string name, int len = 0, byte prec = 0, byte scale = 0)
        {
            Name = name.ToLowerInvariant() == "numeric" ? "decimal" : name.ToLowerInvariant();
            Len = len; Prec = prec; Scale = scale;
        }

        /// <summary>Parses "int", "nvarchar(100)", "decimal(18,2)", "varchar(max)".</summary>
        public static SqlType Parse(string text)
        {
            string[] p = text.Replace(" ", "").Split('(', ',', ')');
            int n = p.Length > 1 ? (p[1].ToLowerInvariant() == "max" ? -1 : int.Parse(p[1])) : 0;
            var t = new SqlType(p[0], n);
            if (t.Name == "decimal") { t.Prec = (byte)(p.Length > 1 ? n : 18); t.Scale = (byte)(p.Length > 2 && p[2] != "" ? int.Parse(p[2]) : 0); t.Len = 0; }
            else if (t.IsText && p.Length == 1) t.Len = 1;
            return t;
        }

        bool IsText => Name.EndsWith("char") || Name.EndsWith("binary");
        bool IsUnicode => Name.StartsWith("n");
        public bool HasCollation => Name.EndsWith("char");

        public Type ClrType
        {
            get
            {
                switch (Name)
                {
                    case "int": return typeof(int);
                    case "bigint": return typeof(long);
                    case "smallint": return typeof(short);
                    case "tinyint": return typeof(byte);
                    case "bit": return typeof(bool);
                    case "datetime": case "smalldatetime": return typeof(DateTime);
                    case "decimal": case "money": case "smallmoney": return typeof(decimal);
                    case "float": return typeof(double);
                    case "real": return typeof(float);
                    case "uniqueidentifier": return typeof(Guid);
                    case "varbinary": case "binary": return typeof(byte[]);
                    default: return typeof(string);
                }
            }
        }

        public SqlDbType DbType => (SqlDbType)Enum.Parse(typeof(SqlDbType), Name, true);

        /// <summary>The declaration that INSERT BULK and the parameter lists use.</summary>
        public override string ToString() =>
            Name == "decimal" ? $"decimal({Prec},{Scale})" : IsText ? $"{Name}({(Len < 0 ? "max" : Len.ToString())})" : Name;

        int FixedSize
        {
            get
            {
                switch (Name)
                {
                    case "tinyint": case "bit": return 1;
                    case "smallint": return 2;
                    case "int": case "real": case "smalldatetime": case "smallmoney": return 4;
                    case "uniqueidentifier": return 16;
                    case "decimal": return 17;
                    default: return 8;
                }
            }
        }

        byte Token
        {
            get
            {
                switch (Name)
                {
                    case "tinyint": case "smallint": case "int": case "bigint": return 0x26;
                    case "bit": return 0x68;
                    case "datetime": case "smalldatetime": return 0x6F;
                    case "decimal": return 0x6A;
                    case "float": case "real": return 0x6D;
                    case "money": case "smallmoney": return 0x6E;
                    case "uniqueidentifier": return 0x24;
                    case "varchar": return 0xA7;
                    case "char": return 0xAF;
                    case "nvarchar": return 0xE7;
                    case "nchar": return 0xEF;
                    case "varbinary": return 0xA5;
                    case "binary": return 0xAD;
                    default: throw new NotSupportedException("type " + Name);
                }
            }
        }

        /// <summary>TYPE_INFO as a column or output parameter of this type (always the nullable form).</summary>
        public void WriteInfo(BinaryWriter w)
        {
            w.Write(Token);
            if (!IsText) { w.Write((byte)FixedSize); if (Name == "decimal") { w.Write(Prec); w.Write(Scale); } return; }
            w.Write((ushort)(Len < 0 ? 0xFFFF : IsUnicode ? Len * 2 : Len));
            // Every char column and parameter is described with this one fixed collation in this
            // stub, where SQL Server sends each column's own collation.
            if (HasCollation) w.Write(Collation);
        }

        public void WriteValue(BinaryWriter w, object v)
        {
            bool isNull = v == null || v is DBNull;
            if (IsText)
            {
                byte[] b = isNull ? null : v is byte[] bb ? bb : (IsUnicode ? Encoding.Unicode : Ansi).GetBytes(Convert.ToString(v));
                if (Len < 0) { if (b == null) { w.Write(ulong.MaxValue); return; } w.Write((ulong)b.Length); if (b.Length > 0) { w.Write(b.Length); w.Write(b); } w.Write(0); }
                else if (b == null) w.Write((ushort)0xFFFF);
                else { w.Write((ushort)b.Length); w.Write(b); }
                return;
            }
            if (isNull) { w.Write((byte)0); return; }
            w.Write((byte)FixedSize);
            switch (Name)
            {
                case "tinyint": w.Write(Convert.ToByte(v)); break;
                case "bit": w.Write(Convert.ToBoolean(v) ? (byte)1 : (byte)0); break;
                case "smallint": w.Write(Convert.ToInt16(v)); break;
                case "int": w.Write(Convert.ToInt32(v)); break;
                case "bigint": w.Write(Convert.ToInt64(v)); break;
                case "real": w.Write(Convert.ToSingle(v)); break;
                case "float": w.Write(Convert.ToDouble(v)); break;
                case "uniqueidentifier": w.Write(((Guid)v).ToByteArray()); break;
                case "smallmoney": w.Write((int)(Convert.ToDecimal(v) * 10000)); break;
                case "money": long m = (long)(Convert.ToDecimal(v) * 10000); w.Write((int)(m >> 32)); w.Write((int)m); break;
                case "smalldatetime": var s = Convert.ToDateTime(v); w.Write((ushort)(s.Date - Base).Days); w.Write((ushort)s.TimeOfDay.TotalMinutes); break;
                case "datetime":
                    var d = Convert.ToDateTime(v);
                    w.Write((d.Date - Base).Days); w.Write((uint)Math.Min(25919999, Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond)));
                    break;
                case "decimal":
                    decimal x = Math.Round(Convert.ToDecimal(v), Scale);
                    w.Write(x < 0 ? (byte)0 : (byte)1);
                    int[] bits = decimal.GetBits(decimal.Truncate(Math.Abs(x) * (decimal)Math.Pow(10, Scale)));
                    w.Write(bits[0]); w.Write(bits[1]); w.Write(bits[2]); w.Write(0);
                    break;
            }
        }

        /// <summary>Reads a TYPE_INFO that the client sends (RPC parameters, bulk load metadata).</summary>
        public static SqlType ReadInfo(TdsReader r)
        {
            byte tok = r.U8();
            switch (tok)
            {
                case 0x30: return new SqlType("tinyint");
                case 0x34: return new SqlType("smallint");
                case 0x38: return new SqlType("int");
                case 0x7F: return new SqlType("bigint");
                case 0x32: return new SqlType("bit");
                case 0x3D: return new SqlType("datetime");
                case 0x3A: return new SqlType("smalldatetime");
                case 0x3E: return new SqlType("float");
                case 0x3B: return new SqlType("real");
                case 0x3C: return new SqlType("money");
                case 0x7A: return new SqlType("smallmoney");
                case 0x24: r.U8(); return new SqlType("uniqueidentifier");
                case 0x68: r.U8(); return new SqlType("bit");
                case 0x26: return new SqlType(new[] { "", "tinyint", "smallint", "", "int", "", "", "", "bigint" }[r.U8()]);
                case 0x6F: return new SqlType(r.U8() == 4 ? "smalldatetime" : "datetime");
                case 0x6D: return new SqlType(r.U8() == 4 ? "real" : "float");
                case 0x6E: return new SqlType(r.U8() == 4 ? "smallmoney" : "money");
                case 0x6A: case 0x6C: r.U8(); return new SqlType("decimal", 0, r.U8(), r.U8());
            }
            // A client type outside this list, such as date, datetime2, xml, text or ntext, throws
            // NotSupportedException in this stub, whereas SQL Server accepts those types.
            string name = tok == 0xA7 ? "varchar" : tok == 0xAF ? "char" : tok == 0xE7 ? "nvarchar" : tok == 0xEF ? "nchar"
                : tok == 0xA5 ? "varbinary" : tok == 0xAD ? "binary" : throw new NotSupportedException("TDS type 0x" + tok.ToString("X2"));
            int len = r.U16();
            var t = new SqlType(name, len == 0xFFFF ? -1 : name.StartsWith("n") ? len / 2 : len);
            if (t.HasCollation) r.Bytes(5);
            return t;
        }

        public object ReadValue(TdsReader r)
        {
            if (IsText)
            {
                byte[] b;
                if (Len < 0)
                {
                    ulong total = r.U64();
                    if (total == ulong.MaxValue) return DBNull.Value;
                    var ms = new MemoryStream();
                    for (int n; (n = (int)r.U32()) != 0;) ms.Write(r.Bytes(n), 0, n);
                    b = ms.ToArray();
                }
                else
                {
                    int n = r.U16();
                    if (n == 0xFFFF) return DBNull.Value;
                    b = r.Bytes(n);
                }
                return Name.EndsWith("binary") ? (object)b : (IsUnicode ? Encoding.Unicode : Ansi).GetString(b);
            }
            int len = r.U8();
            if (len == 0) return DBNull.Value;
            switch (Name)
            {
                case "tinyint": case "smallint": case "int": case "bigint":
                    long i = len == 1 ? r.U8() : len == 2 ? (short)r.U16() : len == 4 ? (int)r.U32() : (long)r.U64();
                    return Name == "tinyint" ? (object)(byte)i : Name == "smallint" ? (short)i : Name == "int" ? (object)(int)i : i;
                case "bit": return r.U8() != 0;
                case "float": case "real": return len == 4 ? (object)BitConverter.ToSingle(r.Bytes(4), 0) : BitConverter.ToDouble(r.Bytes(8), 0);
                case "uniqueidentifier": return new Guid(r.Bytes(16));
                case "money": case "smallmoney": return len == 4 ? (int)r.U32() / 10000m : (((long)(int)r.U32() << 32) | r.U32()) / 10000m;
                case "datetime": case "smalldatetime":
                    if (len == 4) return Base.AddDays(r.U16()).AddMinutes(r.U16());
                    return Base.AddDays((int)r.U32()).AddMilliseconds(Math.Round(r.U32() * 10 / 3.0));
                default: // decimal: sign, then the scaled integer little-endian
                    bool neg = r.U8() == 0;
                    byte[] m = new byte[16];
                    Array.Copy(r.Bytes(len - 1), m, len - 1);
                    return new decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), neg, Scale);
            }
        }
    }

    /// <summary>Reads a message that the client sent.</summary>
    sealed class TdsReader
    {
        readonly byte[] buf;
        public int Pos;
        public TdsReader(byte[] data, int pos = 0) { buf = data; Pos = pos; }
        public bool End => Pos >= buf.Length;
        public byte U8() => buf[Pos++];
        public ushort U16() { Pos += 2; return BitConverter.ToUInt16(buf, Pos - 2); }
        public uint U32() { Pos += 4; return BitConverter.ToUInt32(buf, Pos - 4); }
        public ulong U64() { Pos += 8; return BitConverter.ToUInt64(buf, Pos - 8); }
        public byte[] Bytes(int n) { var b = new byte[n]; Array.Copy(buf, Pos, b, 0, n); Pos += n; return b; }
        public string Chars(int n) => Encoding.Unicode.GetString(Bytes(n * 2));
        public string BVarChar() => Chars(U8());
        /// <summary>Skips the ALL_HEADERS that starts SQLBatch and RPC requests.</summary>
        public void SkipHeaders() { int at = Pos; Pos = at + (int)U32(); }
    }

    /// <summary>A result set as it is sent: column names, types, rows.</summary>
    sealed class ResultSet
    {
        public List<string> Names = new List<string>();
        public List<SqlType> Types = new List<SqlType>();
        public List<object[]> Rows = new List<object[]>();
        public ResultSet Col(string name, SqlType type) { Names.Add(name); Types.Add(type); return this; }
    }

    /// <summary>Builds the tokens of one reply message.</summary>
    sealed class TdsWriter
    {
        readonly MemoryStream ms = new MemoryStream();
        public readonly BinaryWriter W;
        public TdsWriter() { W = new BinaryWriter(ms); }
        public byte[] ToArray() => ms.ToArray();

        public void BVarChar(string s) { W.Write((byte)(s ?? "").Length); W.Write(Encoding.Unicode.GetBytes(s ?? "")); }
        public void UsVarChar(string s) { W.Write((ushort)s.Length); W.Write(Encoding.Unicode.GetBytes(s)); }

        /// <summary>A token with a USHORT length before its body.</summary>
        public void Sized(byte token, Action<TdsWriter> body)
        {
            var inner = new TdsWriter();
            body(inner);
            byte[] b = inner.ToArray();
            W.Write(token); W.Write((ushort)b.Length); W.Write(b);
        }

        public void Error(int number, byte cls, string message, bool info = false) => Sized(info ? (byte)0xAB : (byte)0xAA, t =>
        {
            // In this stub the state and line number are always 1 and the procedure name is always
            // empty, where SQL Server reports the real state, procedure and line of the failing
            // statement.
            t.W.Write(number); t.W.Write((byte)1); t.W.Write(cls); t.UsVarChar(message); t.BVarChar(Program.ServerName); t.BVarChar(""); t.W.Write(1);
        });

        public void EnvChange(byte type, string now, string before) => Sized(0xE3, t => { t.W.Write(type); t.BVarChar(now); t.BVarChar(before); });

        /// <summary>
        /// The current-command field holds the same value for every statement in this stub, where
        /// SQL Server sets it from the statement that just ended.
        /// </summary>
        public void Done(byte token, ushort status, long rows) { W.Write(token); W.Write(status); W.Write((ushort)0xC1); W.Write(rows); }

        /// <summary>COLMETADATA, the rows, and DONE/DONEINPROC (status MORE|COUNT when more follows).</summary>
        public void Results(ResultSet rs, byte doneToken, bool more)
        {
            W.Write((byte)0x81); W.Write((ushort)rs.Names.Count);
            for (int i = 0; i < rs.Names.Count; i++) { W.Write(0); W.Write((ushort)0x09); rs.Types[i].WriteInfo(W); BVarChar(rs.Names[i]); }
            foreach (object[] row in rs.Rows)
            {
                W.Write((byte)0xD1);
                for (int i = 0; i < row.Length; i++) rs.Types[i].WriteValue(W, row[i]);
            }
            Done(doneToken, (ushort)(0x10 | (more ? 1 : 0)), rs.Rows.Count);
        }

        public void ReturnValue(int ordinal, string name, SqlType type, object value)
        {
            W.Write((byte)0xAC); W.Write((ushort)ordinal); BVarChar(name); W.Write((byte)1); W.Write(0); W.Write((ushort)0x09);
            type.WriteInfo(W); type.WriteValue(W, value);
        }
    }

    /// <summary>Reads and writes whole messages as TDS packets.</summary>
    sealed class TdsStream
    {
        readonly Stream s;
        public int PacketSize = 4096;
        public TdsStream(Stream stream) { s = stream; }

        void Fill(byte[] b, int n) { for (int o = 0, k; o < n; o += k) if ((k = s.Read(b, o, n - o)) <= 0) throw new EndOfStreamException(); }

        /// <summary>The next message's type and payload, or null when the client is gone.</summary>
        public byte[] Read(out byte type)
        {
            type = 0;
            var ms = new MemoryStream();
            var h = new byte[8];
            try
            {
                while (true)
                {
                    Fill(h, 8);
                    type = h[0];
                    var body = new byte[(h[2] << 8 | h[3]) - 8];
                    Fill(body, body.Length);
                    ms.Write(body, 0, body.Length);
                    // Only the end-of-message bit of the status byte is read, so a client's
                    // reset-connection request is ignored in this stub, while SQL Server resets
                    // the session state when it sees that bit.
                    if ((h[1] & 1) != 0) return ms.ToArray();
                }
            }
            catch (IOException) { return null; }
        }

        public void Write(byte type, byte[] data)
        {
            int chunk = PacketSize - 8, id = 1;
            for (int o = 0; o == 0 || o < data.Length; o += chunk)
            {
                int n = Math.Min(chunk, data.Length - o);
                bool last = o + n >= data.Length;
                // Every packet goes out with SPID 0 in this stub; SQL Server puts the session's
                // process id in those two bytes.
                s.Write(new byte[] { type, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, (byte)id++, 0 }, 0, 8);
                s.Write(data, o, n);
                if (last) break;
            }
            s.Flush();
        }
    }
}
