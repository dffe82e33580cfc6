using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using FlowCollector.Aggregator.Tariscope;
using IPCollector;
using Xunit;

namespace FlowCollector.Tests
{
    /// <summary>Runs the SQL Server stand-in (stubs/SqlServer) on a free port with a seeded data file, and stops it at the end.</summary>
    public sealed class SqlServerFixture : IDisposable
    {
        public readonly string DataFile = Path.GetTempFileName();
        public readonly string ConnectionString;
        private readonly Process process;

        public SqlServerFixture()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            // Climbs from the test binaries to the folder holding FlowCollector.sln. TrimEnd is
            // needed because BaseDirectory ends with a separator, and GetDirectoryName of "/a/b/"
            // gives "/a/b", so without it the first step would not climb at all.
            while (!File.Exists(Path.Combine(root, "FlowCollector.sln")))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
            // Exporters and their templates (a device without an address list first: the ones after it still load), two nested
            // address ranges (the wide one first), a charging window for 10.0.0.1 port 1234.
            File.WriteAllText(DataFile, "<FlowCollector><dbo.Device><TemplateID>9</TemplateID></dbo.Device>"
                + Device(1, "127.0.0.1") + Device(2, "10.0.2.1") + Device(3, "10.0.3.1") + Device(5, "10.0.5.1") + Device(7, "10.0.7.1")
                + Range("10.4.0.0", "10.4.255.255", 1) + Range("10.4.1.0", "10.4.1.255", 2)
                + "<dbo.HashMap><FilterName>default</FilterName><Category>1234</Category><Priority>1</Priority><StartDate>2000-01-01T00:00:00</StartDate>"
                + "<EndDate>2100-01-01T00:00:00</EndDate><IPAddress>10.0.0.1</IPAddress><Version>7</Version><PeriodStart>2000-01-01T00:00:00</PeriodStart>"
                + "<PeriodEnd>2100-01-01T00:00:00</PeriodEnd></dbo.HashMap></FlowCollector>");
            ProcessStartInfo info = new ProcessStartInfo("mono", "\"" + Path.Combine(root, "stubs", "SqlServer", "bin", "Debug", "SqlServer.exe") + "\" 0 \"" + DataFile + "\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            process = Process.Start(info);
            string line;
            // Skips any earlier output until the line starting "ready ". A null read means the
            // output ended before a port was announced.
            while ((line = process.StandardOutput.ReadLine()) != null && !line.StartsWith("ready "))
            {
            }
            if (line == null)
                throw new InvalidOperationException("The SQL Server stand-in did not start.");
            ConnectionString = "Data Source=127.0.0.1," + line.Substring(6) + ";Initial Catalog=FlowCollector;User ID=sa;Password=sa;Connect Timeout=5";
        }

        private static string Device(int template, string address) =>
            "<dbo.Device><TemplateID>" + template + "</TemplateID><TO_IF_ADDRESS>&lt;d&gt;&lt;IP_ADDRESS&gt;" + address + "&lt;/IP_ADDRESS&gt;&lt;/d&gt;</TO_IF_ADDRESS></dbo.Device>";

        private static string Range(string from, string to, int priority) =>
            "<dbo.IfAddressRange><TemplateID>4</TemplateID><FromAddress>" + AggregatorTests.Ip(from) + "</FromAddress><ToAddress>" + AggregatorTests.Ip(to)
            + "</ToAddress><Priority>" + priority + "</Priority><Zone>0</Zone></dbo.IfAddressRange>";

        /// <summary>The rows of a table that pass the filter, as the stand-in last wrote them.</summary>
        public DataRow[] Rows(string table, string filter)
        {
            DataSet data = new DataSet();
            data.ReadXml(DataFile);
            return data.Tables.Contains(table) ? data.Tables[table].Select(filter) : new DataRow[0];
        }

        public void Dispose()
        {
            // Pooled connections from all tests are dropped while the server still runs. The
            // process is then killed and waited for before its data file is deleted.
            SqlConnection.ClearAllPools();
            process.Kill();
            process.WaitForExit();
            File.Delete(DataFile);
            Collector.Clean(AggregatorTests.Log);
        }
    }

    /// <summary>
    /// xUnit builds one SqlServerFixture for the class but a new AggregatorTests for each test, so
    /// the database persists across tests while the constructor runs every time.
    /// </summary>
    public class AggregatorTests : IClassFixture<SqlServerFixture>
    {
        private readonly SqlServerFixture sql;

        /// <summary>The log of the tests that drive the aggregators in-process (the service tests log under their own names).</summary>
        public const string Log = "fctest_rules";

        public AggregatorTests(SqlServerFixture fixture)
        {
            sql = fixture;
            // Runs before each test and points logging at the shared Log name in Collector.Folder.
            // RecordsOfAnExporterWithNoTemplate counts text in that log.
            Logger.Configure(Collector.Folder, Log, LogLevels.All);
        }

        /// <summary>An address as the aggregator keys it (and upsert_flows stores it): the number its bytes make in network order.</summary>
        public static long Ip(string address) => (long)NetworkConverter.ToUInt64(IPAddress.Parse(address).GetAddressBytes());

        /// <summary>
        /// Serializes the Tariscope options to the XML string that FlowCollectorConfig carries. By
        /// default, ports are aggregated, protocol is kept, time is rounded to the hour and online
        /// charging is off.
        /// </summary>
        private static string Options(bool port = true, bool protocol = false, AggregateTimeModeEnum time = AggregateTimeModeEnum.Hourly, bool charging = false) =>
            SerializeExtensions.Serializer.ToXML(new TariscopeAggregatorConfiguration { AggregatePort = port, AggregateProtocol = protocol, AggregateTime = time, OnlineCharging = charging });

        /// <summary>
        /// A DatabaseFlushInterval of 600000 ms keeps the timed flush ten minutes away, so rows
        /// reach the database only through Stop or the MaxRecordsInBuffer limit.
        /// </summary>
        private FlowCollectorConfig Config(string options, int maxRecords = 5000) => new FlowCollectorConfig
        {
            ConnectionString = sql.ConnectionString,
            AggregatorSpecialOptions = options,
            MaxRecordsInBuffer = maxRecords,
            DatabaseFlushInterval = 600000,
            LogLevel = LogLevels.All
        };

        /// <summary>
        /// Every record carries the same fixed timestamp, so in hourly mode all of them share one
        /// slot. Numbers are stored as network-order bytes. DST_BYTES is set only for a nonzero
        /// inBytes, and only such a record gives the reverse row that the ports test expects.
        /// </summary>
        private static FlowRecord Record(string exporter, string src, string dst, int srcPort, int dstPort, int protocol, ulong outBytes, ulong inBytes = 0, int input = 1, int output = 2)
        {
            FlowRecord record = new FlowRecord { FlowExporter = IPAddress.Parse(exporter), RecordDate = new DateTime(2024, 5, 6, 10, 37, 42) };
            record.Fields[TemplateType.source_ipv4_address] = IPAddress.Parse(src).GetAddressBytes();
            record.Fields[TemplateType.destination_ipv4_address] = IPAddress.Parse(dst).GetAddressBytes();
            record.Fields[TemplateType.source_transport_port] = NetworkConverter.GetBytes((ulong)srcPort);
            record.Fields[TemplateType.destination_transport_port] = NetworkConverter.GetBytes((ulong)dstPort);
            record.Fields[TemplateType.protocol_identifier] = NetworkConverter.GetBytes((ulong)protocol);
            record.Fields[TemplateType.ingress_interface] = NetworkConverter.GetBytes((ulong)input);
            record.Fields[TemplateType.egress_interface] = NetworkConverter.GetBytes((ulong)output);
            record.Fields[TemplateType.SRC_BYTES] = NetworkConverter.GetBytes(outBytes);
            if (inBytes > 0)
                record.Fields[TemplateType.DST_BYTES] = NetworkConverter.GetBytes(inBytes);
            return record;
        }

        /// <summary>Starts a FlowAggregator on the stand-in and hands it the records.</summary>
        private FlowAggregator Run(FlowCollectorConfig config, params FlowRecord[] records)
        {
            // Builds a fresh storage and aggregator on each call and configures the aggregator
            // before Start.
            FlowsStorage storage = new FlowsStorage();
            FlowAggregator aggregator = new FlowAggregator(storage, new ManualResetEvent(false));
            aggregator.SetConfig(config);
            aggregator.Start();
            foreach (FlowRecord record in records)
                storage.AddRecord(record);
            // Waits until the aggregator has taken every record from the storage, then gives it
            // 200 ms to merge the last one. The aggregator is returned still running, and the
            // caller stops it.
            Assert.True(Collector.WaitFor(() => storage.RecordsCount == 0));
            Thread.Sleep(200);
            return aggregator;
        }

        /// <summary>upsert_flows rows of a template as "from:port>to:port/protocol=bytes", sorted.</summary>
        private string[] Flows(int template) => sql.Rows("dbo.Flows", "TemplateID = " + template)
            .Select(r => string.Format("{0}:{1}>{2}:{3}/{4}={5}", r["From_IP"], r["From_Port"], r["To_IP"], r["To_Port"], r["Protocol_ID"], r["Bytes"])).OrderBy(s => s).ToArray();

        private static string Flow(string from, int fromPort, string to, int toPort, int protocol, long bytes) =>
            string.Format("{0}:{1}>{2}:{3}/{4}={5}", (int)Ip(from), fromPort, (int)Ip(to), toPort, protocol, bytes);

        private static FlowCollectorService Service(string name, FlowCollectorConfig config)
        {
            // The config file is written under the name before the service is built with that same
            // name.
            SerializeExtensions.Serializer.ToXMLFile(config, Collector.ConfigPath(name));
            return new FlowCollectorService(name);
        }

        [Fact]
        public void Standalone_UpsertsMergedFlowsPerSlot_AndOnlineChargingReachesTheDatabase()
        {
            const string name = "fctest_aggregator";
            int port = Collector.FreePort();
            // WriteConfig supplies a config with the listening port and no compression. The lines
            // after it change that config before Service writes it to the name's config path.
            FlowCollectorConfig config = Collector.WriteConfig(name, port, FlowCollectorConfig.CompressionModeEnum.none);
            config.ConnectionString = sql.ConnectionString;
            // A 500 ms flush lets rows reach the database while the service runs, unlike the
            // ten-minute interval that Config uses.
            config.DatabaseFlushInterval = 500;
            config.AggregatorSpecialOptions = Options(charging: true);
            FlowCollectorService service = Service(name, config);
            try
            {
                service.RunConsole();
                // Three records 10.0.0.1:1234 -> 10.0.0.2, 1500 bytes each; ports are aggregated, so one key.
                Collector.Send(Collector.V5(80, 80, 443), port);
                Assert.True(Collector.WaitFor(() => Flows(1).Length == 1));
                Assert.True(Collector.WaitFor(() => sql.Rows("dbo.CollectorAssignment", "ExporterID = 7").Length == 1));
            }
            finally
            {
                // In finally, so the service stops even when a wait above fails.
                service.Stop();
            }
            // The charging caches stop at a hidden procedure name; that failure is logged.
            using (FileStream log = new FileStream(Collector.LogPath(name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                Assert.Contains("InitializeStorage", new StreamReader(log).ReadToEnd());
            // Three 1500-byte records give 4500 in a single row, with ports 0 because they are
            // aggregated and protocol 6 kept.
            Assert.Equal(new[] { Flow("10.0.0.1", 0, "10.0.0.2", 0, 6, 4500) }, Flows(1));
            DateTime slot = (DateTime)sql.Rows("dbo.Flows", "TemplateID = 1")[0]["RecordDate"];
            // Hourly mode: the stored date must equal itself cut to the hour, with no minutes or
            // seconds.
            Assert.Equal(slot.Date.AddHours(slot.Hour), slot);
            // The flow's charging window (HashMap ID 1) got an agent and an assignment; the steps after them stop at hidden names.
            DataRow agent = sql.Rows("dbo.Agent", "Direction = -3").Single();
            DataRow assignment = sql.Rows("dbo.CollectorAssignment", "ExporterID = 7").Single();
            // CollectorID 1 is the HashMap row's ID, and the assignment's group must be the agent
            // just found.
            Assert.Equal(1, assignment["CollectorID"]);
            Assert.Equal(agent["ID"], assignment["CollectorGroupID"]);
            // Cleans up only after every assertion has passed.
            Collector.Clean(name);
        }

        [Fact]
        public void Aggregator2_RegistersExporterAndInterfaces_BulkCopiesRecords_SignalsTheWatchDog()
        {
            const string name = "fctest_aggregator2";
            int port = Collector.FreePort();
            FlowCollectorConfig config = Collector.WriteConfig(name, port, FlowCollectorConfig.CompressionModeEnum.none);
            config.ConnectionString = sql.ConnectionString;
            // Aggregator2's results are checked in the FlowCollector schema tables below.
            config.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.Aggregator2;
            FlowCollectorService service = Service(name, config);
            try
            {
                service.RunConsole();
                // OpenExisting throws if the global event does not exist. WaitOne(0) checks,
                // without waiting, that the event is already signalled.
                using (EventWaitHandle watchDog = EventWaitHandle.OpenExisting(@"Global\FlowCollectorAggregatorWatchDog"))
                    Assert.True(watchDog.WaitOne(0));
                Collector.Send(Collector.V5(80, 443), port, "127.0.0.3");
                // Expects two interfaces, the records' input 1 and output 2, both keyed by the
                // exporter's Ip number.
                Assert.True(Collector.WaitFor(() => sql.Rows("FlowCollector.Interface", "ExportFlowExporterID = " + Ip("127.0.0.3")).Length == 2));
            }
            finally
            {
                // The records still buffered are written on stop.
                service.Stop();
            }
            // The exporter row keeps its address as text, unlike Interface, which uses the number.
            DataRow exporter = sql.Rows("FlowCollector.FlowExporter", "IPAddress = '127.0.0.3'").Single();
            Assert.True(Collector.WaitFor(() => sql.Rows("FlowCollector.StatNonHandled", "dataExporterID = " + exporter["FlowExporterID"]).Length == 2));
            DataRow[] rows = sql.Rows("FlowCollector.StatNonHandled", "dataExporterID = " + exporter["FlowExporterID"]);
            Assert.Equal(new[] { 80, 443 }, rows.Select(r => (int)r["dstPort"]).OrderBy(p => p));
            // The literals' types (int for the interfaces, long for Ip and 1500L) must match the
            // columns' types, because boxed values compare by type as well as value.
            Assert.All(rows, r => Assert.Equal(new object[] { 1, 2, Ip("10.0.0.1"), 1500L }, new[] { r["InputInterfaceID"], r["OutputInterfaceID"], r["srcPrefix"], r["outBytes"] }));
            Assert.Equal(new[] { 1, 2 }, sql.Rows("FlowCollector.Interface", "ExportFlowExporterID = " + Ip("127.0.0.3")).Select(r => (int)r["InterfaceID"]).OrderBy(i => i));
            Collector.Clean(name);
        }

        [Fact]
        public void RecordAggregator_SendsALinePerRecordToEachTcpClient()
        {
            const string name = "fctest_records";
            int port = Collector.FreePort();
            FlowCollectorConfig config = Collector.WriteConfig(name, port, FlowCollectorConfig.CompressionModeEnum.none);
            // Here the results arrive as lines on a TCP connection to port 10888, which
            // ReceiveLine reads.
            config.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.RecordAggregator;
            FlowCollectorService service = Service(name, config);
            try
            {
                service.RunConsole();
                ReceiveLine(port);
                // A reload (custom command 129) restarts the collector, whose new broadcaster takes the port again.
                typeof(FlowCollectorService).GetMethod("OnCustomCommand", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(service, new object[] { 129 });
                // OnCustomCommand is protected, hence the reflection above. This second exchange
                // shows the port is served again after the reload.
                ReceiveLine(port);
            }
            finally
            {
                service.Stop();
            }
            Collector.Clean(name);
        }

        private static void ReceiveLine(int port)
        {
            using (TcpClient client = new TcpClient())
            {
                // 10888 is the broadcaster's TCP port, not the collector's receive port that Send
                // uses.
                client.Connect(IPAddress.Loopback, 10888);
                // Gives the broadcaster time to accept this client before the records are sent.
                Thread.Sleep(500);
                Collector.Send(Collector.V5(80, 443), port);
                // The line's format and its line end are hidden strings: each comes out as the placeholder.
                string expected = "X0XX0XX0XX0X";
                // Sized to the expected text, so exactly that many bytes are read.
                byte[] received = new byte[expected.Length];
                // A read that waits longer than 10 s throws, so the test fails instead of hanging.
                client.ReceiveTimeout = 10000;
                // Loops because Read may return fewer bytes than asked.
                for (int read = 0; read < received.Length; )
                    read += client.GetStream().Read(received, read, received.Length - read);
                Assert.Equal(expected, Encoding.ASCII.GetString(received));
            }
        }

        /// <summary>
        /// With ports and protocol kept, the first two records share a key and give 150 plus a
        /// 30-byte reverse row. The UDP record and the port-1001 record stay apart at 10 and 20.
        /// With both aggregated, all forward bytes merge into 100 + 50 + 10 + 20 = 180 with port
        /// and protocol 0, plus the same 30 back.
        /// </summary>
        private static FlowRecord[] PortsAndProtocols(string exporter) => new[]
        {
            Record(exporter, "10.2.0.1", "10.2.0.2", 1000, 80, 6, 100, 30),
            Record(exporter, "10.2.0.1", "10.2.0.2", 1000, 80, 6, 50),
            Record(exporter, "10.2.0.1", "10.2.0.2", 1000, 80, 17, 10),
            Record(exporter, "10.2.0.1", "10.2.0.2", 1001, 80, 6, 20)
        };

        [Fact]
        public void PortsAndProtocol_AreKeptOrAggregated_WithARowPerDirection()
        {
            // Separate exporters, and so templates 2 and 3, keep the two runs' rows apart in the
            // shared table.
            FlowAggregator kept = Run(Config(Options(port: false, protocol: false)), PortsAndProtocols("10.0.2.1"));
            FlowAggregator merged = Run(Config(Options(port: true, protocol: true)), PortsAndProtocols("10.0.3.1"));
            // Stopping both is what writes their rows, since the timed flush is ten minutes away.
            kept.Stop();
            merged.Stop();
            string[] keptRows =
            {
                Flow("10.2.0.1", 1000, "10.2.0.2", 80, 6, 150), Flow("10.2.0.2", 80, "10.2.0.1", 1000, 6, 30),
                Flow("10.2.0.1", 1000, "10.2.0.2", 80, 17, 10), Flow("10.2.0.1", 1001, "10.2.0.2", 80, 6, 20)
            };
            Assert.True(Collector.WaitFor(() => Flows(2).SequenceEqual(keptRows.OrderBy(s => s))));
            Assert.True(Collector.WaitFor(() => Flows(3).SequenceEqual(new[] { Flow("10.2.0.1", 0, "10.2.0.2", 0, 0, 180), Flow("10.2.0.2", 0, "10.2.0.1", 0, 0, 30) }.OrderBy(s => s))));
        }

        [Fact]
        public void Stop_WritesWhatTheProcessorStillMerged_AndTheAggregatorStartsAgain()
        {
            FlowsStorage storage = new FlowsStorage();
            FlowAggregator aggregator = new FlowAggregator(storage, new ManualResetEvent(false));
            aggregator.SetConfig(Config(Options()));
            // The private dictionary of merged flows, keyed by FlowKey.
            FieldInfo buffer = typeof(FlowAggregator).GetField("buffer", BindingFlags.NonPublic | BindingFlags.Instance);
            for (int run = 1; run <= 2; run++)
            {
                aggregator.Start();
                storage.AddRecord(Record("10.0.7.1", "10.7.0.1", "10.7.0." + (2 * run), 1, 2, 6, 10));
                // One buffered key shows that the first record has been merged before the second
                // is added.
                Assert.True(Collector.WaitFor(() => ((IDictionary)buffer.GetValue(aggregator)).Count == 1));
                // Stopped at once: the processor, asleep, takes this record after the stop began.
                storage.AddRecord(Record("10.0.7.1", "10.7.0.1", "10.7.0." + (2 * run + 1), 1, 2, 6, 10));
                aggregator.Stop();
                Assert.True(Collector.WaitFor(() => Flows(7).Length == 2 * run));
            }
        }

        [Fact]
        public void Charging_DayTypeOfItsOwnWeekday_LaterFactorOfOneTime_ChargesKeptWhenTheDatabaseIsDown()
        {
            // 4 May 2024 has no calendar entry and is a Saturday (4 May 3000 is a Sunday).
            TimeBandResolver calendar = new TimeBandResolver();
            // An empty calendar for ID 1, so the day type comes from the weekday alone.
            calendar.table.Add(1, new SortedList<DateTime, byte>());
            Assert.Equal(2, calendar.GetDayType(new DateTime(2024, 5, 4), 1));

            PriceHistory prices = new PriceHistory();
            prices.AddPrice(new UsageSnapshot(new DateTime(2024, 1, 1), 2, 1.2m, 1));
            prices.AddPrice(new UsageSnapshot(new DateTime(2024, 1, 1), 2, 1.5m, 1));
            // Both prices share a start date and the later one, 1.5, applies: 10 × 1.5 = 15, and a
            // second call gives the same.
            Assert.Equal(new[] { 15m, 15m }, new[] { prices.ApplyRate(new DateTime(2024, 5, 4), 2, 10m), prices.ApplyRate(new DateTime(2024, 5, 4), 2, 10m) });

            // The flush timer takes the charges; a save that fails puts them back for the next one.
            FlowUsageTracker tracker = new FlowUsageTracker();
            tracker.SetConnectionString("Data Source=tcp:127.0.0.1,1;Connect Timeout=1");
            // The private list of charges not yet saved.
            var pending = (SortedList<string, decimal>)typeof(FlowUsageTracker).GetField("pendingCharges", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(tracker);
            pending.Add("1|2|2024-05-01|2024-05-31|0|-", 5m);
            // Called directly with two null arguments instead of waiting for the timer.
            typeof(FlowUsageTracker).GetMethod("CollectPendingCharges", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(tracker, new object[] { null, null });
            // Passes once the entry reads 5 again after the failed save. The read is made under a
            // lock on the list itself.
            Assert.True(Collector.WaitFor(() => { lock (pending) return pending.Values[0] == 5m; }));
        }

        [Fact]
        public void EachTimeMode_RoundsTheRecordDateToItsSlot()
        {
            FlowAggregator aggregator = new FlowAggregator(new FlowsStorage(), new ManualResetEvent(false));
            MethodInfo round = typeof(FlowAggregator).GetMethod("RoundRecordDate", BindingFlags.NonPublic | BindingFlags.Instance);
            // Half a second past 10:37:42 shows that only Exact keeps the sub-second part.
            DateTime date = new DateTime(2024, 5, 6, 10, 37, 42, 500);
            var slots = new Dictionary<AggregateTimeModeEnum, DateTime>
            {
                { AggregateTimeModeEnum.Exact, date },
                { AggregateTimeModeEnum.Minute, new DateTime(2024, 5, 6, 10, 37, 0) },
                { AggregateTimeModeEnum.TenMinutes, new DateTime(2024, 5, 6, 10, 30, 0) },
                { AggregateTimeModeEnum.Hourly, new DateTime(2024, 5, 6, 10, 0, 0) },
                { AggregateTimeModeEnum.Daily, new DateTime(2024, 5, 6) }
            };
            foreach (var slot in slots)
            {
                // A config carrying only the time mode. The aggregator is never started, because
                // RoundRecordDate is called directly.
                aggregator.SetConfig(new FlowCollectorConfig { AggregatorSpecialOptions = Options(time: slot.Key) });
                Assert.Equal(slot.Value, (DateTime)round.Invoke(aggregator, new object[] { date }));
            }
        }

        [Fact]
        public void RecordsOfAnExporterWithNoTemplate_AreDropped_AndWarnedOnce()
        {
            // Starts the shared log afresh, so the counts below see only this test.
            File.Delete(Collector.LogPath(Log));
            FlowAggregator aggregator = Run(Config(Options()), Record("10.0.9.1", "10.9.0.1", "10.9.0.2", 1, 2, 6, 100));
            FieldInfo buffer = typeof(FlowAggregator).GetField("buffer", BindingFlags.NonPublic | BindingFlags.Instance);
            Assert.Empty((IDictionary)buffer.GetValue(aggregator));
            aggregator.Stop();
            // The flush skips such records too, warning once per exporter over both flushes.
            MethodInfo flush = typeof(FlowAggregator).GetMethod("FlushBuffer", BindingFlags.NonPublic | BindingFlags.Instance);
            for (int i = 0; i < 2; i++)
            {
                // Before each direct flush, two keys from the unknown exporter are put straight
                // into the buffer.
                buffer.SetValue(aggregator, new Dictionary<FlowKey, FlowRecord>
                {
                    { new FlowKey { destinationPort = 1 }, Record("10.0.9.1", "10.9.0.1", "10.9.0.2", 1, 2, 6, 100) },
                    { new FlowKey { destinationPort = 2 }, Record("10.0.9.1", "10.9.0.1", "10.9.0.3", 1, 2, 6, 100) }
                });
                flush.Invoke(aggregator, null);
            }
            // Occurrences are the pieces minus one: a log containing the text twice splits into
            // three.
            Func<string, int> count = text => File.ReadAllText(Collector.LogPath(Log)).Split(new[] { text }, StringSplitOptions.None).Length - 1;
            Assert.True(Collector.WaitFor(() => count("Flow flush ended") == 2));
            // Two flushes of two records each still produce only one warning for the exporter.
            Assert.Equal(1, count("'10.0.9.1' not found"));
            // Nothing was written for the dropped source address, whose Flows number is 168361985.
            Assert.Empty(sql.Rows("dbo.Flows", "From_IP = " + (int)Ip("10.9.0.1")));
        }

        [Fact]
        public void AddressRanges_NarrowestFirst()
        {
            FlowAggregator aggregator = new FlowAggregator(new FlowsStorage(), new ManualResetEvent(false));
            aggregator.SetConfig(Config(Options()));
            // Reads the template-4 ranges that the fixture seeded.
            aggregator.LoadSubnetTrees();
            Ipv4Address inner = aggregator.LookupSubnet((uint)Ip("10.4.1.5"), 4);
            Assert.Equal(new object[] { (uint)Ip("10.4.1.0"), 2 }, new object[] { inner.Address, inner.Port });
            Assert.Equal((uint)Ip("10.4.0.0"), aggregator.LookupSubnet((uint)Ip("10.4.2.5"), 4).Address);
        }

        [Fact]
        public void Buffer_IsFlushedPastMaxRecordsInBuffer()
        {
            // A limit of 2 and three records to distinct destinations, which make three keys.
            FlowAggregator aggregator = Run(Config(Options(), 2), Record("10.0.5.1", "10.5.0.1", "10.5.0.2", 1, 2, 6, 10),
                Record("10.0.5.1", "10.5.0.1", "10.5.0.3", 1, 2, 6, 10), Record("10.0.5.1", "10.5.0.1", "10.5.0.4", 1, 2, 6, 10));
            try
            {
                // The flush timer is ten minutes off: the third key sends all three at once.
                Assert.True(Collector.WaitFor(() => Flows(5).Length == 3));
            }
            finally
            {
                aggregator.Stop();
            }
        }

        [Fact]
        public void Aggregator2_RefusesNewInterfacesPastTheLimit()
        {
            // FlowRecordStore is used directly, without a service.
            FlowRecordStore store = new FlowRecordStore(sql.ConnectionString);
            store.SetFlushThreshold(1);
            store.SetMaxInterfaces(1);
            // With a limit of 1 the second interface is still taken and the third refused, with its record.
            store.AddRecord(Record("10.0.6.1", "10.6.0.1", "10.6.0.2", 1, 80, 6, 10, 0, 1, 2));
            // The first record brought interfaces 1 and 2. This one's input 3 would be a new
            // interface, so it is refused along with its port-81 record, while the next record
            // uses only known interfaces.
            store.AddRecord(Record("10.0.6.1", "10.6.0.1", "10.6.0.2", 1, 81, 6, 10, 0, 3, 1));
            store.AddRecord(Record("10.0.6.1", "10.6.0.1", "10.6.0.2", 1, 82, 6, 10, 0, 2, 1));
            store.Stop();
            string exporter = "dataExporterID = " + sql.Rows("FlowCollector.FlowExporter", "IPAddress = '10.0.6.1'").Single()["FlowExporterID"];
            Assert.True(Collector.WaitFor(() => sql.Rows("FlowCollector.StatNonHandled", exporter).Length == 2));
            Assert.Equal(new[] { 80, 82 }, sql.Rows("FlowCollector.StatNonHandled", exporter).Select(r => (int)r["dstPort"]).OrderBy(p => p));
            Assert.Equal(new[] { 1, 2 }, sql.Rows("FlowCollector.Interface", "ExportFlowExporterID = " + Ip("10.0.6.1")).Select(r => (int)r["InterfaceID"]).OrderBy(i => i));
        }
    }
}
