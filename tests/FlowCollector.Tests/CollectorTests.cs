/*
 * Runs the collector end to end, either in process through FlowCollectorService or
 * NetFlowCollector, or as a mono child process through Collector.Run, and feeds it v5 and v9
 * packets over loopback UDP. Each test writes a config under its own instance name and free port,
 * then checks what lands on disk: the rewritten config with its flow sources, the bin log's
 * frames, and the processed-record counts in the log. Each test deletes its files with Clean at
 * the end. Distinct names keep tests that run at once from sharing files or pipes.
 */
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using IPCollector;
using Xunit;

namespace FlowCollector.Tests
{
    public class CollectorTests
    {
        [Fact]
        public void ConsoleCollection_ParsesV5AndV9_LogsEachPacket_AddsTheUnknownExporterOnce()
        {
            const string name = "fctest_console";
            int port = Collector.FreePort();
            Collector.WriteConfig(name, port, FlowCollectorConfig.CompressionModeEnum.none);
            FlowCollectorService service = new FlowCollectorService(name);
            byte[] v5 = Collector.V5(80, 443), v9 = Collector.V9(7, true, true);
            try
            {
                service.RunConsole();
                Collector.Send(v5, port);
                Collector.Send(v9, port);
                // Three records: two from the v5 packet and one data record from the v9 packet,
                // since the template adds none.
                Assert.True(Collector.WaitFor(() => Collector.ProcessedRecords(name) == 3));
            }
            finally
            {
                service.Stop();
            }
            // Two packets from the same address leave exactly one flow source, and it is added to
            // the config inactive.
            FlowSource source = Collector.ReadConfig(name).FlowSources.Single();
            Assert.Equal("127.0.0.1", source.Address);
            Assert.False(source.IsActive);
            using (FileStream stream = File.OpenRead(Collector.BinFile(name)))
            {
                var frames = Collector.ReadFrames(stream);
                // Each packet is handled on its own thread, so the two may be logged in either order.
                Assert.Equal(new[] { v5, v9 }.OrderBy(p => p[1]), frames.Select(f => f.Item2).OrderBy(p => p[1]));
                Assert.All(frames, f => Assert.Equal(IPAddress.Loopback, f.Item1));
            }
            Collector.Clean(name);
        }

        [Fact]
        public void FileReplay_ReadsBackTheBinLog_InEachCompressionMode()
        {
            var modes = new[] { FlowCollectorConfig.CompressionModeEnum.none, FlowCollectorConfig.CompressionModeEnum.zip, FlowCollectorConfig.CompressionModeEnum.gzip };
            // Each mode's log is written by its own collector; the three run side by side.
            Parallel.ForEach(modes, mode =>
            {
                // A name per mode keeps the three configs, logs, bin folders and pipes apart.
                string name = "fctest_replay_" + mode;
                int port = Collector.FreePort();
                Collector.WriteConfig(name, port, mode);
                FlowCollectorService service = new FlowCollectorService(name);
                try
                {
                    service.RunConsole();
                    Collector.Send(Collector.V5(80, 443), port);
                    Collector.Send(Collector.V9(7, true, true), port);
                    // The result is not asserted; a collector that handled nothing shows up later
                    // as a wrong record count.
                    Collector.WaitFor(() => Collector.ReadConfig(name).FlowSources.Count == 1);
                    Thread.Sleep(1000);
                }
                finally
                {
                    service.Stop();
                }
            });
            // The collectors' own aggregators logged the same records; only the replays' lines count.
            foreach (var mode in modes)
                File.Delete(Collector.LogPath("fctest_replay_" + mode));
            // Each replay is a separate process given the instance name and its bin log's path,
            // and all three start before any is awaited.
            var runs = modes.Select(mode => Collector.Run("-file fctest_replay_" + mode + " \"" + Collector.BinFile("fctest_replay_" + mode) + "\"")).ToList();
            foreach (var run in runs)
                Assert.True(run.WaitForExit(60000));
            foreach (var mode in modes)
            {
                // Two v5 records and one v9 record per mode, counted from the replay's own log
                // lines alone.
                Assert.Equal(3, Collector.ProcessedRecords("fctest_replay_" + mode));
                Collector.Clean("fctest_replay_" + mode);
            }
        }

        [Fact]
        public void PipeMessage_ReloadsTheConfig()
        {
            const string name = "fctest_reload";
            int port = Collector.FreePort(), newPort = Collector.FreePort();
            FlowCollectorConfig config = Collector.WriteConfig(name, port, FlowCollectorConfig.CompressionModeEnum.none);
            // Runs as a child process, which receives the reload message over the named pipe
            // opened under the instance name.
            var run = Collector.Run("-console " + name);
            try
            {
                config.Ports = newPort.ToString();
                // The config on disk changes before the message is sent, so the reload reads the
                // new port.
                SerializeExtensions.Serializer.ToXMLFile(config, Collector.ConfigPath(name));
                using (NamedPipeClientStream pipe = new NamedPipeClientStream(".", name, PipeDirection.Out))
                {
                    pipe.Connect(10000);
                    // The message is one newline-terminated line naming the instance.
                    byte[] line = Encoding.UTF8.GetBytes("sc control " + name + " 129\n");
                    pipe.Write(line, 0, line.Length);
                }
                // After the reload the collector listens on the new port.
                Assert.True(Collector.WaitFor(() =>
                {
                    Collector.Send(Collector.V5(80), newPort, "127.0.0.2");
                    return Collector.ReadConfig(name).FlowSources.Any(s => s.Address == "127.0.0.2");
                }, 30));
            }
            finally
            {
                run.Kill();
                // Waiting for exit lets Clean delete the files the process held.
                run.WaitForExit();
            }
            Collector.Clean(name);
        }

        [Fact]
        public void FirstRun_WritesTheDefaultConfig()
        {
            const string name = "fctest_defaults";
            // No config may exist beforehand, so the run has to create it.
            Collector.Clean(name);
            var run = Collector.Run("-file " + name);
            try
            {
                Assert.True(Collector.WaitFor(() => File.Exists(Collector.ConfigPath(name)) && new FileInfo(Collector.ConfigPath(name)).Length > 0));
                // A file can be non-empty before it is fully written, so the pause lets the write
                // finish before the kill.
                Thread.Sleep(200);
            }
            finally
            {
                run.Kill();
                run.WaitForExit();
            }
            FlowCollectorConfig config = Collector.ReadConfig(name);
            Assert.Equal(name, config.ServiceID);
            Assert.Equal("2055", config.Ports);
            // The aggregator's options are kept as an XML string inside the config and are
            // deserialized on their own.
            var options = SerializeExtensions.Serializer.FromXML(new FlowCollector.Aggregator.Standalone.StandaloneAggregatorConfiguration(), config.AggregatorSpecialOptions);
            Assert.Equal(new[] { "source_ipv4_address", "destination_ipv4_address", "source_ipv6_address", "destination_ipv6_address" }, options.AggregateKeyFields);
            Assert.NotNull(options.Storage);
            Collector.Clean(name);
        }

        [Fact]
        public void BinLog_RotatesOnSize_AndOnPeriodFromThePreviousDeadline()
        {
            const string name = "fctest_rotation";
            int port = Collector.FreePort();
            FlowCollectorConfig config = Collector.WriteConfig(name, port, FlowCollectorConfig.CompressionModeEnum.none);
            config.ServiceID = name;
            // A one-byte limit means every written frame goes past it, so each packet triggers a
            // size rotation.
            config.MaxBinFileSize = 1;
            config.NewLogPeriod = FlowCollectorConfig.NewLogPeriodEnum.Hour;
            Logger.Configure(Collector.Folder, name, LogLevels.All);
            // Drives the collector directly rather than through the service, so the test can hold
            // its config object and reach its private deadline.
            NetFlowCollector collector = new NetFlowCollector(new FlowsStorage(), new ManualResetEvent(false));
            collector.SetConfig(config);
            collector.IgnoredAddresses = new List<IPAddress> { IPAddress.Loopback };
            FieldInfo deadline = typeof(NetFlowCollector).GetField("nextLogTime", BindingFlags.NonPublic | BindingFlags.Instance);
            // Each V5 call makes one packet and thus one frame; the port lists only change how
            // many records each packet holds.
            byte[] first = Collector.V5(1, 2, 3), second = Collector.V5(4), third = Collector.V5(5);
            try
            {
                collector.Start();
                // Past the size limit the log is closed (so complete on disk) and opened anew:
                // the file name's timestamp is a hidden string, so the new file is the same file,
                // which keeps what it holds.
                Collector.Send(first, port);
                Assert.True(Collector.WaitFor(() => Holds(name, first)));
                Collector.Send(second, port);
                Assert.True(Collector.WaitFor(() => Holds(name, first, second)));

                // With the size limit lifted, the period is the only rotation trigger left for the
                // third packet.
                config.MaxBinFileSize = long.MaxValue;
                System.DateTime due = System.DateTime.Now.AddMinutes(-1);
                deadline.SetValue(collector, due);
                Collector.Send(third, port);
                Assert.True(Collector.WaitFor(() => Holds(name, first, second, third)));
                // The next deadline counts one hour from the old deadline, not from the rotation
                // time. With the old deadline at now minus one minute, the new one is now plus 59
                // minutes.
                Assert.Equal(due.AddHours(1), (System.DateTime)deadline.GetValue(collector));
            }
            finally
            {
                collector.Stop();
            }
            Collector.Clean(name);
        }

        /// <summary>Whether the bin log's frames carry these packets, in this order, and no more.</summary>
        private static bool Holds(string name, params byte[][] packets)
        {
            // FileShare.ReadWrite is needed because the collector keeps the file open while the
            // test reads it.
            using (FileStream stream = new FileStream(Collector.BinFile(name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                var frames = Collector.ReadFrames(stream);
                // The counts are compared first because Zip stops at the shorter sequence and
                // would accept a log with extra or missing frames.
                return frames.Count == packets.Length && frames.Zip(packets, (f, p) => f.Item2.SequenceEqual(p)).All(same => same);
            }
        }
    }
}
