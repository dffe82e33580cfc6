// Stand-in for SQL Server: a TDS server on 127.0.0.1 for System.Data.SqlClient (pre-login, login, SQL batches,
// RPC calls of the schema's procedures, parameter derivation, bulk copy, the Databases schema query).
// Usage: SqlServer.exe <port, 0 = any free one> <data file> [<schema .sql>]; prints "ready <port>" when listening.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        public static readonly string ServerName = Environment.MachineName;
        static Database db;

        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: SqlServer.exe <port> <data file> [<schema .sql file>]");
                return 2;
            }
            string schema = args.Length > 2 ? args[2]
                : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "FlowCollector", "sql", "FlowCollector.sql");
            db = new Database(Path.GetFullPath(schema), Path.GetFullPath(args[1]));
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
            listener.Start();
            Console.WriteLine("ready " + ((IPEndPoint)listener.LocalEndpoint).Port);
            Console.Out.Flush();
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Session(client, db).Run()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>An error that SQL Server reports under its own number.</summary>
    sealed class ServerError : Exception
    {
        public readonly int Number;
        public ServerError(int number, string message) : base(message) { Number = number; }
    }

    /// <summary>One client connection.</summary>
    sealed class Session
    {
        readonly TcpClient client;
        readonly TdsStream tds;
        readonly Database db;
        string database = "master";
        DataTable bulkTable;

        public Session(TcpClient client, Database db)
        {
            this.client = client;
            this.db = db;
            tds = new TdsStream(client.GetStream());
        }

        public void Run()
        {
            try
            {
                for (byte[] data; (data = tds.Read(out byte type)) != null;)
                {
                    var w = new TdsWriter();
                    if (type == 0x12) { tds.Write(0x04, PreLogin()); continue; }
                    if (type == 0x10) { if (!Login(data, w)) { tds.Write(0x04, w.ToArray()); break; } }
                    else if (type == 0x06) w.Done(0xFD, 0x20, 0);
                    else
                    {
                        try
                        {
                            lock (db)
                            {
                                if (type == 0x01) { var r = new TdsReader(data); r.SkipHeaders(); Text(r.Chars((data.Length - r.Pos) / 2), new Call(), w, false); }
                                else if (type == 0x03) Rpc(data, w);
                                else if (type == 0x07) BulkLoad(data, w);
                                else w.Done(0xFD, 0, 0);
                            }
                        }
                        catch (Exception e)
                        {
                            w = new TdsWriter();
                            w.Error(e is ServerError se ? se.Number : 50000, 16, e.Message);
                            w.Done(0xFD, 0x02, 0);
                        }
                    }
                    tds.Write(0x04, w.ToArray());
                }
            }
            catch (Exception) { } // a client that breaks off or sends garbage ends its own session only
            finally { client.Close(); }
        }

        /// <summary>The pre-login answer: version, no encryption, the instance matches, no MARS.</summary>
        static byte[] PreLogin()
        {
            // The encryption option is answered with 2, encryption not supported, so no TLS is set
            // up and a client that requires encryption gets no connection.
            byte[][] values = { new byte[] { 11, 0, 0x08, 0x34, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            var ms = new MemoryStream();
            int offset = values.Length * 5 + 1;
            for (int i = 0; i < values.Length; i++)
            {
                ms.Write(new byte[] { (byte)i, (byte)(offset >> 8), (byte)offset, 0, (byte)values[i].Length }, 0, 5);
                offset += values[i].Length;
            }
            ms.WriteByte(0xFF);
            foreach (byte[] v in values) ms.Write(v, 0, v.Length);
            return ms.ToArray();
        }

        /// <summary>LOGIN7: the user and password are checked against the Logins table when it has rows.</summary>
        bool Login(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data, 8);
            int packetSize = (int)r.U32();
            string Field(int at, bool password = false)
            {
                r.Pos = at;
                int off = r.U16(), len = r.U16();
                byte[] b = new TdsReader(data, off).Bytes(len * 2);
                if (password) for (int i = 0; i < b.Length; i++) { int x = b[i] ^ 0xA5; b[i] = (byte)((x << 4 | x >> 4) & 0xFF); }
                return Encoding.Unicode.GetString(b);
            }
            string user = Field(40), password = Field(44, true), catalog = Field(68);
            lock (db)
            {
                DataTable logins = db.Data.Tables["Logins"];
                // An empty Logins table lets any user and password log in, where SQL Server checks
                // every login.
                if (logins.Rows.Count > 0 && !logins.Rows.Cast<DataRow>().Any(l => string.Equals(l["Name"] as string, user, StringComparison.OrdinalIgnoreCase) && Equals(l["Password"], password)))
                {
                    w.Error(18456, 14, $"Login failed for user '{user}'.");
                    w.Done(0xFD, 0x02, 0);
                    return false;
                }
            }
            if (catalog != "")
            {
                database = db.DatabaseNames.FirstOrDefault(n => string.Equals(n, catalog, StringComparison.OrdinalIgnoreCase));
                if (database == null)
                {
                    w.Error(4060, 11, $"Cannot open database \"{catalog}\" requested by the login. The login failed.");
                    w.Done(0xFD, 0x02, 0);
                    return false;
                }
            }
            w.EnvChange(1, database, "master");
            w.Sized(0xE3, t => { t.W.Write((byte)7); t.W.Write((byte)5); t.W.Write(SqlType.Collation); t.W.Write((byte)0); });
            w.Sized(0xAD, t => { t.W.Write((byte)1); t.W.Write(new byte[] { 0x74, 0, 0, 4 }); t.BVarChar("Microsoft SQL Server"); t.W.Write(new byte[] { 11, 0, 0x08, 0x34 }); });
            w.EnvChange(4, packetSize.ToString(), tds.PacketSize.ToString());
            w.Done(0xFD, 0, 0);
            tds.PacketSize = packetSize;
            return true;
        }

        /// <summary>An RPC request: sp_executesql (id 10), the parameter derivation, or a procedure of the schema.</summary>
        void Rpc(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            r.SkipHeaders();
            int len = r.U16();
            // Only procedure id 10, sp_executesql, is handled by id; any other id ends in error
            // 2812 as an unknown procedure.
            string name = len == 0xFFFF ? "#" + r.U16() : r.Chars(len);
            r.U16();
            var args = new List<(string Name, bool Output, SqlType Type, object Value)>();
            while (!r.End && r.U8() is byte n)
            {
                string pname = r.Chars(n);
                bool output = (r.U8() & 1) != 0;
                SqlType t = SqlType.ReadInfo(r);
                args.Add((pname, output, t, t.ReadValue(r)));
            }
            var call = new Call();
            string proc = Database.SplitName(name)[1];
            if (name == "#10")
            {
                // The second argument, the parameter declaration, is neither parsed nor checked.
                // The statement text goes to Text, which runs only the few statements SqlClient
                // itself sends.
                foreach (var a in args.Skip(2)) call.Args[a.Name] = a.Value;
                Text((string)args[0].Value, call, w, true);
            }
            else if (proc.StartsWith("sp_procedure_params_", StringComparison.OrdinalIgnoreCase))
            {
                string procName = (string)args.First(a => a.Name == "@procedure_name").Value;
                Procedure p = db.FindProcedure(args.FirstOrDefault(a => a.Name == "@procedure_schema").Value is string schema ? schema + "." + procName : procName);
                w.Results(Procedures.ParamsRowset(p, database), 0xFF, true);
            }
            else
            {
                Procedure p = db.FindProcedure(name);
                if (p == null || !Procedures.All.TryGetValue(p.Name, out var run))
                    throw new ServerError(2812, $"Could not find stored procedure '{name}'.");
                for (int i = 0; i < args.Count; i++)
                {
                    Param sig = args[i].Name == "" ? (i < p.Params.Count ? p.Params[i] : null)
                        : p.Params.FirstOrDefault(x => string.Equals(x.Name, args[i].Name, StringComparison.OrdinalIgnoreCase));
                    if (sig == null) throw new ServerError(8145, $"{args[i].Name} is not a parameter for procedure {p.Name}.");
                    call.Args[sig.Name] = args[i].Value;
                }
                Param missing = p.Params.FirstOrDefault(x => !x.HasDefault && !call.Args.ContainsKey(x.Name));
                if (missing != null) throw new ServerError(201, $"Procedure or function '{p.Name}' expects parameter '{missing.Name}', which was not supplied.");
                run(db, call);
                if (call.Changed) db.Save();
                foreach (ResultSet rs in call.Results) w.Results(rs, 0xFF, true);
            }
            w.W.Write((byte)0x79); w.W.Write(call.Return);
            for (int i = 0; i < args.Count; i++)
                if (args[i].Output)
                {
                    string key = call.Args.Keys.FirstOrDefault(k => string.Equals(k, args[i].Name, StringComparison.OrdinalIgnoreCase)) ?? args[i].Name;
                    Param sig = db.FindProcedure(name)?.Params.FirstOrDefault(x => x.Name == key);
                    w.ReturnValue(i, key, sig?.Type ?? args[i].Type, call.Out.TryGetValue(key, out object v) ? v : args[i].Value);
                }
            w.Done(0xFE, 0, 0);
        }

        /// <summary>The statements that SqlClient itself sends: the Databases schema query, bulk copy's, SET options.</summary>
        void Text(string sql, Call call, TdsWriter w, bool inProc)
        {
            byte done = inProc ? (byte)0xFF : (byte)0xFD;
            Match m;
            if (sql.IndexOf("sysdatabases", StringComparison.OrdinalIgnoreCase) >= 0)
            {
                var rs = new ResultSet().Col("database_name", new SqlType("nvarchar", 128)).Col("dbid", new SqlType("smallint")).Col("create_date", new SqlType("datetime"));
                object filter = call["@Name"];
                for (int i = 0; i < db.DatabaseNames.Count; i++)
                    if (filter is DBNull || string.Equals(db.DatabaseNames[i], (string)filter, StringComparison.OrdinalIgnoreCase))
                        rs.Rows.Add(new object[] { db.DatabaseNames[i], (short)(i + 1), db.Created });
                w.Results(rs, done, true);
            }
            else if ((m = Regex.Match(sql, @"^\s*select @@trancount;\s*SET FMTONLY ON select \* from (\S+)", RegexOptions.IgnoreCase)).Success)
            {
                DataTable t = db.Table(m.Groups[1].Value) ?? throw new ServerError(208, $"Invalid object name '{m.Groups[1].Value}'.");
                var cols = t.Columns.Cast<DataColumn>().ToList();
                w.Results(new ResultSet { Rows = { new object[] { 0 } } }.Col("", new SqlType("int")), done, true);
                var meta = new ResultSet();
                foreach (DataColumn c in cols) meta.Col(c.ColumnName, db.Types[c]);
                w.Results(meta, done, true);
                var nv = new SqlType("nvarchar", 128);
                var coll = new ResultSet().Col("colid", new SqlType("int")).Col("name", nv).Col("tds_collation", new SqlType("binary", 5)).Col("collation_name", nv);
                foreach (DataColumn c in cols)
                {
                    bool chars = db.Types[c].HasCollation;
                    coll.Rows.Add(new object[] { c.Ordinal + 1, c.ColumnName, chars ? SqlType.Collation : null, chars ? "SQL_Latin1_General_CP1_CI_AS" : null });
                }
                w.Results(coll, done, true);
            }
            else if ((m = Regex.Match(sql, @"^\s*insert bulk (\S+)", RegexOptions.IgnoreCase)).Success)
                bulkTable = db.Table(m.Groups[1].Value) ?? throw new ServerError(208, $"Invalid object name '{m.Groups[1].Value}'.");
            else if (!Regex.IsMatch(sql, @"^\s*(SET\s|IF @@TRANCOUNT > 0 ROLLBACK|$)", RegexOptions.IgnoreCase))
                throw new Exception("The SQL Server stand-in runs only the schema's procedures, not: " + sql);
            if (!inProc) w.Done(0xFD, 0, 0);
        }

        /// <summary>BULKLOAD: COLMETADATA, the rows, DONE; each row goes into the table named by the INSERT BULK before.</summary>
        void BulkLoad(byte[] data, TdsWriter w)
        {
            var r = new TdsReader(data);
            DataTable t = bulkTable ?? throw new Exception("INSERT BULK was not sent before the bulk load.");
            bulkTable = null;
            var cols = new List<(string Name, SqlType Type)>();
            int rows = 0;
            for (byte token; !r.End && (token = r.U8()) != 0xFD;)
            {
                if (token == 0x81)
                    for (int i = 0, n = r.U16(); i < n; i++)
                    {
                        r.U32(); r.U16();
                        SqlType type = SqlType.ReadInfo(r);
                        cols.Add((r.BVarChar(), type));
                    }
                else if (token == 0xD1)
                {
                    DataRow row = t.NewRow();
                    foreach (var c in cols)
                    {
                        object v = c.Type.ReadValue(r);
                        // No constraint or NOT NULL rule is checked on bulk rows. A column the
                        // table has but the load does not send stays null, or for an identity
                        // takes the next counter value.
                        row[c.Name] = v is DBNull ? v : Convert.ChangeType(v, t.Columns[c.Name].DataType);
                    }
                    t.Rows.Add(row);
                    rows++;
                }
                else throw new Exception("Unexpected token 0x" + token.ToString("X2") + " in the bulk load.");
            }
            db.Save();
            w.Done(0xFD, 0x10, rows);
        }
    }
}
