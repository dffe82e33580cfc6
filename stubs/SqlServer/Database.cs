// Stand-in for SQL Server: the tables and procedure signatures read from the schema script, the rows kept in a
// DataSet that is loaded from and written back to the data file after each change.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    sealed class Param
    {
        public string Name; // with its @
        public SqlType Type;
        public bool Output, HasDefault;
    }

    sealed class Procedure
    {
        public string Schema, Name;
        public List<Param> Params = new List<Param>();
    }

    sealed class Database
    {
        public readonly DataSet Data = new DataSet("FlowCollector");
        public readonly Dictionary<DataColumn, SqlType> Types = new Dictionary<DataColumn, SqlType>();
        public readonly List<Procedure> Procedures = new List<Procedure>();
        /// <summary>
        /// Only master and the databases that the schema script creates are listed here, while SQL
        /// Server also has tempdb, model and msdb.
        /// </summary>
        public readonly List<string> DatabaseNames = new List<string> { "master" };
        public readonly DateTime Created;
        readonly string dataFile;

        public Database(string schemaFile, string dataFile)
        {
            this.dataFile = dataFile;
            Created = File.GetLastWriteTime(schemaFile);
            string sql = Regex.Replace(File.ReadAllText(schemaFile), @"--[^\n]*|/\*.*?\*/", "", RegexOptions.Singleline);
            foreach (Match m in Regex.Matches(sql, @"\bCREATE\s+DATABASE\s+\[?(\w+)", RegexOptions.IgnoreCase))
                DatabaseNames.Add(m.Groups[1].Value);
            foreach (Match m in Regex.Matches(sql, @"\bCREATE\s+TABLE\s+([\w\[\].]+)\s*\(", RegexOptions.IgnoreCase))
                AddTable(m.Groups[1].Value, Inner(sql, m.Index + m.Length));
            foreach (Match m in Regex.Matches(sql, @"\bCREATE\s+PROC(?:EDURE)?\s+([\w\[\].]+)(.*?)\bAS\b", RegexOptions.IgnoreCase | RegexOptions.Singleline))
                AddProcedure(m.Groups[1].Value, m.Groups[2].Value.Trim().TrimStart('(').TrimEnd(')'));
            var logins = Data.Tables.Add("Logins");
            logins.Columns.Add("Name"); logins.Columns.Add("Password");
            if (File.Exists(dataFile)) Data.ReadXml(dataFile, XmlReadMode.IgnoreSchema);
        }

        /// <summary>"[FlowCollector].[spAddInterface]" gives { "FlowCollector", "spAddInterface" }; no schema gives "dbo".</summary>
        public static string[] SplitName(string name)
        {
            string[] p = name.Split('.').Select(s => s.Trim().Trim('[', ']', '"')).ToArray();
            return new[] { p.Length > 1 && p[p.Length - 2] != "" ? p[p.Length - 2] : "dbo", p[p.Length - 1] };
        }

        /// <summary>The text up to the parenthesis that closes the one before start.</summary>
        static string Inner(string s, int start)
        {
            int depth = 1, i = start;
            for (; depth > 0; i++) depth += s[i] == '(' ? 1 : s[i] == ')' ? -1 : 0;
            return s.Substring(start, i - 1 - start);
        }

        /// <summary>Splits at the commas outside parentheses.</summary>
        static IEnumerable<string> TopLevel(string s)
        {
            int depth = 0, from = 0;
            for (int i = 0; i <= s.Length; i++)
            {
                if (i == s.Length || (s[i] == ',' && depth == 0)) { if (s.Substring(from, i - from).Trim() != "") yield return s.Substring(from, i - from).Trim(); from = i + 1; }
                else depth += s[i] == '(' ? 1 : s[i] == ')' ? -1 : 0;
            }
        }

        static readonly Regex TypeRx = new Regex(@"^(\w+(?:\s*\([^)]*\))?)", RegexOptions.Compiled);

        void AddTable(string name, string body)
        {
            string[] n = SplitName(name);
            var t = Data.Tables.Add(n[0] + "." + n[1]);
            foreach (string def in TopLevel(body))
            {
                var m = Regex.Match(def, @"^\[?(\w+)\]?\s+(.*)$", RegexOptions.Singleline);
                // Table-level primary key, unique, foreign key and check constraints are skipped,
                // so duplicate keys and dangling references are stored without error, where SQL
                // Server rejects them.
                if (Regex.IsMatch(def, @"^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|INDEX|CHECK)\b", RegexOptions.IgnoreCase) || !m.Success) continue;
                SqlType type = SqlType.Parse(TypeRx.Match(m.Groups[2].Value).Value);
                // NOT NULL, DEFAULT and inline key words after the type are not read, so every
                // column accepts null and gets no default value, unlike SQL Server.
                var c = t.Columns.Add(m.Groups[1].Value, type.ClrType);
                if (type.ClrType == typeof(DateTime)) c.DateTimeMode = DataSetDateTime.Unspecified;
                // Every identity column counts from 1 in steps of 1 whatever seed and increment
                // the script declares, where SQL Server uses the declared ones.
                if (Regex.IsMatch(def, @"\bIDENTITY\b", RegexOptions.IgnoreCase)) { c.AutoIncrement = true; c.AutoIncrementSeed = 1; c.AutoIncrementStep = 1; }
                Types[c] = type;
            }
        }

        void AddProcedure(string name, string header)
        {
            string[] n = SplitName(name);
            var p = new Procedure { Schema = n[0], Name = n[1] };
            foreach (string def in TopLevel(header))
            {
                var m = Regex.Match(def, @"^(@\w+)\s+(?:AS\s+)?(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                string rest = m.Groups[2].Value;
                p.Params.Add(new Param
                {
                    Name = m.Groups[1].Value, Type = SqlType.Parse(TypeRx.Match(rest).Value),
                    Output = Regex.IsMatch(rest, @"\bOUT(PUT)?\b", RegexOptions.IgnoreCase), HasDefault = rest.Contains("=")
                });
            }
            Procedures.Add(p);
        }

        public Procedure FindProcedure(string name)
        {
            string[] n = SplitName(name);
            return Procedures.FirstOrDefault(p => string.Equals(p.Name, n[1], StringComparison.OrdinalIgnoreCase) && string.Equals(p.Schema, n[0], StringComparison.OrdinalIgnoreCase))
                ?? Procedures.FirstOrDefault(p => string.Equals(p.Name, n[1], StringComparison.OrdinalIgnoreCase) && !name.Contains("."));
        }

        public DataTable Table(string name)
        {
            string[] n = SplitName(name);
            return Data.Tables.Cast<DataTable>().FirstOrDefault(t => string.Equals(t.TableName, n[0] + "." + n[1], StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The named columns of the rows that pass the filter, typed as the table declares them.</summary>
        public ResultSet Select(string table, Func<DataRow, bool> where, params string[] columns)
        {
            DataTable t = Table(table);
            var rs = new ResultSet();
            foreach (string c in columns) rs.Col(c, Types[t.Columns[c]]);
            foreach (DataRow r in t.Rows)
                if (where == null || where(r)) rs.Rows.Add(columns.Select(c => r[c]).ToArray());
            return rs;
        }

        /// <summary>Writes every table to the data file (through a temporary file, so a reader never sees half of it).</summary>
        public void Save()
        {
            string tmp = dataFile + ".tmp";
            Data.WriteXml(tmp, XmlWriteMode.WriteSchema);
            if (File.Exists(dataFile)) File.Replace(tmp, dataFile, null);
            else File.Move(tmp, dataFile);
        }
    }
}
