using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using IPCollector;
using Xunit;

namespace FlowCollector.Tests
{
    /// <summary>Service mode as the sc stand-in runs it (mono-service FlowCollector.exe name), with its own service table.</summary>
    public class ServiceTests : IDisposable
    {
        private const string Name = "fctest_service";
        /// <summary>The name that the program takes when it is started without arguments.</summary>
        private const string DefaultName = "fc2";
        private readonly string home = Path.Combine(Path.GetTempPath(), "fctest_sc_" + Guid.NewGuid().ToString("N"));

        public ServiceTests()
        {
            // From tests/FlowCollector.Tests/bin/Debug up to the repository root: stubs/sc goes first on PATH.
            string root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(ServiceTests).Assembly.Location), "..", "..", "..", ".."));
            string sc = Path.Combine(root, "stubs", "sc"), path = Environment.GetEnvironmentVariable("PATH");
            if (!path.StartsWith(sc + ":"))
                Environment.SetEnvironmentVariable("PATH", sc + ":" + path);
        }

        public void Dispose()
        {
            Sc("delete", Name);
            Collector.Clean(Name);
            Sc("delete", DefaultName);
            Collector.Clean(DefaultName);
            if (Directory.Exists(home))
                Directory.Delete(home, true);
        }

        [Fact]
        public void MonoService_RunsTheCollector_ReloadsOnAPipeMessage_AndStops()
        {
            int port = Collector.FreePort(), newPort = Collector.FreePort();
            FlowCollectorConfig config = Collector.WriteConfig(Name, port, FlowCollectorConfig.CompressionModeEnum.none);
            Assert.Contains("SUCCESS", Sc("create", Name, "binPath=", "\"" + typeof(FlowCollectorService).Assembly.Location + "\" " + Name));
            string started = Sc("start", Name);
            Assert.Contains("4  RUNNING", started);

            config.Ports = newPort.ToString();
            SerializeExtensions.Serializer.ToXMLFile(config, Collector.ConfigPath(Name));
            using (NamedPipeClientStream pipe = new NamedPipeClientStream(".", Name, PipeDirection.Out))
            {
                pipe.Connect(5000);
                byte[] line = Encoding.UTF8.GetBytes("reload\n");
                pipe.Write(line, 0, line.Length);
            }
            // After the reload the service listens on the new port and adds the unknown exporter.
            Assert.True(Collector.WaitFor(() =>
            {
                Collector.Send(Collector.V5(80), newPort, "127.0.0.2");
                return Collector.ReadConfig(Name).FlowSources.Any(s => s.Address == "127.0.0.2");
            }, 30));

            Assert.Contains("1  STOPPED", Sc("stop", Name));
            // OnStop let every thread end, so the service's process ends; Mono's own shutdown after that may take a while.
            string proc = "/proc/" + Regex.Match(started, @"PID\s+:\s+(\d+)").Groups[1].Value;
            Assert.True(Collector.WaitFor(() => !Directory.Exists(proc), 60));
        }

        [Fact]
        public void WithoutArguments_TheServiceRunsUnderTheDefaultName()
        {
            int port = Collector.FreePort();
            Collector.WriteConfig(DefaultName, port, FlowCollectorConfig.CompressionModeEnum.none);
            Assert.Contains("SUCCESS", Sc("create", DefaultName, "binPath=", "\"" + typeof(FlowCollectorService).Assembly.Location + "\""));
            Assert.Contains("4  RUNNING", Sc("start", DefaultName));
            // It reads the default name's config: it listens on that port and adds the unknown exporter there.
            Assert.True(Collector.WaitFor(() =>
            {
                Collector.Send(Collector.V5(80), port, "127.0.0.2");
                return Collector.ReadConfig(DefaultName).FlowSources.Any(s => s.Address == "127.0.0.2");
            }, 30));
            Assert.Contains("1  STOPPED", Sc("stop", DefaultName));
        }

        private string Sc(params string[] words)
        {
            ProcessStartInfo info = new ProcessStartInfo("sc", string.Join(" ", words.Select(w => "\"" + w.Replace("\"", "\\\"") + "\""))) { UseShellExecute = false, RedirectStandardOutput = true };
            info.EnvironmentVariables["SC_STUB_HOME"] = home;
            using (Process sc = Process.Start(info))
            {
                string output = sc.StandardOutput.ReadToEnd();
                sc.WaitForExit();
                return output;
            }
        }
    }
}
