// Stand-in for SQL Server: what each procedure of the schema script does, on the tables held in memory.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace SqlServerStandIn
{
    /// <summary>One execution of a procedure: its arguments, output values, return status and result sets.</summary>
    sealed class Call
    {
        public readonly Dictionary<string, object> Args = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public readonly Dictionary<string, object> Out = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public readonly List<ResultSet> Results = new List<ResultSet>();
        public int Return;
        public bool Changed;
        /// <summary>
        /// A parameter left out of the call reads as DBNull even when the procedure declares a
        /// default for it, where SQL Server would pass the declared default value.
        /// </summary>
        public object this[string name] => Args.TryGetValue(name, out object v) ? v : DBNull.Value;
    }

    static class Procedures
    {
        static DateTime MonthStart(object date) { var d = Convert.ToDateTime(date); return new DateTime(d.Year, d.Month, 1); }

        static object As(DataColumn c, object v) => v == null || v is DBNull ? DBNull.Value : Convert.ChangeType(v, c.DataType);

        /// <summary>The first row whose columns equal the values (pairs of column name and value).</summary>
        static DataRow Find(DataTable t, params object[] pairs) => t.Rows.Cast<DataRow>().FirstOrDefault(r =>
        {
            for (int i = 0; i < pairs.Length; i += 2)
                if (!Equals(r[(string)pairs[i]], As(t.Columns[(string)pairs[i]], pairs[i + 1]))) return false;
            return true;
        });

        static DataRow Insert(Call c, DataTable t, params object[] pairs)
        {
            DataRow r = t.NewRow();
            for (int i = 0; i < pairs.Length; i += 2) r[(string)pairs[i]] = As(t.Columns[(string)pairs[i]], pairs[i + 1]);
            t.Rows.Add(r);
            c.Changed = true;
            return r;
        }

        /// <summary>Each procedure of the schema by its name, as its T-SQL body reads.</summary>
        public static readonly Dictionary<string, Action<Database, Call>> All = new Dictionary<string, Action<Database, Call>>(StringComparer.OrdinalIgnoreCase)
        {
            ["get_ro_ifs_config"] = (db, c) => c.Results.Add(db.Select("dbo.Device", null, "TO_IF_ADDRESS", "TemplateID")),
            ["get_if_address_ranges"] = (db, c) => c.Results.Add(db.Select("dbo.IfAddressRange", null, "TemplateID", "FromAddress", "ToAddress", "Priority", "Zone")),
            ["tmp_get_if_address_ranges"] = (db, c) => c.Results.Add(db.Select("dbo.TmpIfAddressRange", null, "TemplateID", "FromAddress", "ToAddress")),
            ["upsert_flows"] = (db, c) =>
            {
                DataTable t = db.Table("dbo.Flows");
                object[] key = { "TemplateID", c["@templateID"], "RecordDate", c["@recordDate"], "From_IP", c["@From_IP"], "From_Port", c["@From_Port"],
                    "To_IP", c["@To_IP"], "To_Port", c["@To_Port"], "Protocol_ID", c["@Protocol_ID"] };
                DataRow r = Find(t, key);
                if (r != null) { r["Bytes"] = (long)r["Bytes"] + Convert.ToInt64(c["@Bytes"]); c.Changed = true; }
                else Insert(c, t, key.Concat(new[] { "FullTimePeriod", c["@useFullTimePeriod"], "Bytes", c["@Bytes"] }).ToArray());
            },
            ["spAddFlowExporter"] = (db, c) =>
            {
                DataTable t = db.Table("FlowCollector.FlowExporter");
                DataRow r = Find(t, "ExportFlowExporterID", c["@ExportFlowExporterID"])
                    ?? Insert(c, t, "ExportFlowExporterID", c["@ExportFlowExporterID"], "IPAddress", c["@epIPAddrExp"], "Version", c["@Version"]);
                c.Return = (int)r["FlowExporterID"];
            },
            ["spAddInterface"] = (db, c) =>
            {
                DataTable t = db.Table("FlowCollector.Interface");
                if (Find(t, "ExportFlowExporterID", c["@ExportFlowExporterID"], "InterfaceID", c["@InterfaceID"]) == null)
                    Insert(c, t, "ExportFlowExporterID", c["@ExportFlowExporterID"], "InterfaceID", c["@InterfaceID"], "Name", c["@Name"]);
            },
            ["spCheckAccountingInterval"] = (db, c) =>
            {
                DateTime month = MonthStart(c["@CurrentDate"]);
                bool started = db.Table("FlowCollector.AccountingPeriod").Rows.Cast<DataRow>().Any(r => (DateTime)r["PeriodStart"] >= month);
                c.Results.Add(new ResultSet { Rows = { new object[] { !started } } }.Col("", new SqlType("bit")));
            },
            ["spResetForCurrentPeriod"] = (db, c) =>
            {
                DataTable t = db.Table("FlowCollector.AccountingPeriod");
                t.Rows.Clear();
                Insert(c, t, "PeriodStart", MonthStart(DateTime.Now));
            },
            ["spGetInterfaceMaps"] = (db, c) => c.Results.Add(db.Select("FlowCollector.InterfaceMap", null, "InterfaceID", "InputIndex", "OutputIndex")),
            ["spGetMonthlyTraffic"] = (db, c) =>
            {
                DataRow r = Find(db.Table("FlowCollector.MonthlyTraffic"), "SeverityID", c["@SeverityID"], "PrefixID", c["@PrefixID"], "MonthStart", MonthStart(c["@Date"]));
                if (r == null) return;
                c.Return = (int)r["TotalsID"];
                c.Out["@TrafficBytes"] = r["TrafficBytes"];
                c.Out["@MonthlyTraffic"] = r["MonthlyTraffic"];
            },
            ["siGetProtocolProfiles"] = (db, c) =>
            {
                ResultSet rs = db.Select("FlowCollector.ProtocolProfile", null, "ProfileID", "Protocol", "TcpFlags", "TypeOfService", "TotalBytes");
                rs.Rows = rs.Rows.OrderBy(r => (int)r[0]).ToList();
                c.Results.Add(rs);
            },
            ["Procedure_FS_GetHashMap"] = (db, c) => c.Results.Add(db.Select("dbo.HashMap", r => Equals(r["FilterName"], c["@Name"]),
                "ID", "Category", "Priority", "StartDate", "EndDate", "IPAddress", "Version", "PeriodStart", "PeriodEnd")),
            ["Procedure_FS_GetAgentList"] = (db, c) => c.Results.Add(db.Select("dbo.Agent", null, "ID", "Name", "Rank", "Direction", "Active", "MaxRecords")),
            ["Procedure_FS_AddAgent"] = (db, c) =>
                c.Return = (int)Insert(c, db.Table("dbo.Agent"), "Name", c["@Name"], "Rank", 1, "Direction", c["@Direction"], "Active", false, "MaxRecords", 0)["ID"],
            ["Procedure_FS_GetCalendarList"] = (db, c) => c.Results.Add(db.Select("dbo.Calendar", null, "Day", "DayType", "ServerID")),
            ["pCollectorLoadScheduledTimes"] = (db, c) => c.Results.Add(db.Select("dbo.CollectorAssignment", null,
                "AssignmentID", "CollectorID", "CollectorGroupID", "StartDate", "EndDate", "WeekDays", "ExporterID", "Factor")),
            ["pCollectorGroupsInsCollAssignmentFast"] = (db, c) => c.Return = (int)Insert(c, db.Table("dbo.CollectorAssignment"),
                "CollectorID", c["@iCollectorId"], "CollectorGroupID", c["@iCollectorGroupId"], "StartDate", new DateTime(1900, 1, 1), "EndDate", new DateTime(3000, 1, 1),
                "WeekDays", "1111111", "ExporterID", c["@iExporterId"], "Factor", 1m)["AssignmentID"],
        };

        /// <summary>
        /// sp_procedure_params_100_managed (what SqlCommandBuilder.DeriveParameters calls): a row per parameter of the
        /// procedure, @RETURN_VALUE first, no rows for an unknown procedure.
        /// </summary>
        public static ResultSet ParamsRowset(Procedure p, string catalog)
        {
            var nv = new SqlType("nvarchar", 128);
            var sh = new SqlType("smallint");
            var rs = new ResultSet().Col("PROCEDURE_CATALOG", nv).Col("PROCEDURE_SCHEMA", nv).Col("PROCEDURE_NAME", nv).Col("PARAMETER_NAME", nv)
                .Col("ORDINAL_POSITION", sh).Col("PARAMETER_TYPE", sh).Col("MANAGED_DATA_TYPE", sh).Col("CHARACTER_MAXIMUM_LENGTH", new SqlType("int"))
                .Col("NUMERIC_PRECISION", sh).Col("NUMERIC_SCALE", sh).Col("TYPE_CATALOG_NAME", nv).Col("TYPE_SCHEMA_NAME", nv).Col("TYPE_NAME", nv)
                .Col("XML_CATALOGNAME", nv).Col("XML_SCHEMANAME", nv).Col("XML_SCHEMACOLLECTIONNAME", nv).Col("SS_DATETIME_PRECISION", sh);
            if (p == null) return rs;
            var all = new[] { new Param { Name = "@RETURN_VALUE", Type = new SqlType("int") } }.Concat(p.Params).ToList();
            for (int i = 0; i < all.Count; i++)
            {
                SqlType t = all[i].Type;
                bool chars = t.ClrType == typeof(string) || t.ClrType == typeof(byte[]);
                rs.Rows.Add(new object[] { catalog, p.Schema, p.Name, all[i].Name, (short)i, (short)(i == 0 ? 4 : all[i].Output ? 2 : 1),
                    (short)t.DbType, chars ? (object)t.Len : DBNull.Value, t.Name == "decimal" ? (object)(short)t.Prec : DBNull.Value,
                    t.Name == "decimal" ? (object)(short)t.Scale : DBNull.Value, DBNull.Value, DBNull.Value, t.Name, DBNull.Value, DBNull.Value, DBNull.Value,
                    t.ClrType == typeof(DateTime) ? (object)(short)3 : DBNull.Value });
            }
            return rs;
        }
    }
}
