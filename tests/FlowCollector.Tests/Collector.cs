/*
 * Shared helpers for the collector tests. They build NetFlow v5 and v9 packets in network byte
 * order and send them over loopback UDP, write and read an instance's XML config, read back the
 * bin log's frames and count the records the log says were processed. Every per-instance path
 * comes from the instance name, so Clean removes what WriteConfig and a run leave behind. Checks
 * that read files the collector may still be writing go through WaitFor, which polls and treats
 * I/O and sequence errors as not yet true.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;
using IPCollector;

namespace FlowCollector.Tests
{
    /// <summary>What the tests share: NetFlow packets, an instance's files, its config, its bin log.</summary>
    internal static class Collector
    {
        /// <summary>CommonApplicationData plus the folder that AppInfo names.</summary>
        public static readonly string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "FlowCollector");

        /// <summary>The config file's suffix is a hidden string, so it holds the placeholder.</summary>
        public static string ConfigPath(string name) => Path.Combine(Folder, name + "X0X");

        public static string LogPath(string name) => Path.Combine(Folder, name + ".log");

        public static string BinFolder(string name) => Path.Combine(Path.GetTempPath(), "fctest_" + name);

        /// <summary>
        /// Binds a UDP socket to loopback port 0 so the system picks a free port, reads that port,
        /// and releases it on dispose so the collector under test can bind it.
        /// </summary>
        public static int FreePort()
        {
            using (UdpClient probe = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
                return ((IPEndPoint)probe.Client.LocalEndPoint).Port;
        }

        /// <summary>A config that fails fast on the database (nothing listens on port 1) and logs everything.</summary>
        public static FlowCollectorConfig WriteConfig(string name, int port, FlowCollectorConfig.CompressionModeEnum mode)
        {
            // Leftovers of an earlier run are removed first, so no WaitFor check can pass on old
            // log lines or old bin files.
            Clean(name);
            Directory.CreateDirectory(Folder);
            // LogLevel All makes the collector write the debug lines that ProcessedRecords counts,
            // and each instance gets a bin log folder of its own under the temp path.
            FlowCollectorConfig config = new FlowCollectorConfig
            {
                Ports = port.ToString(),
                BinLogPath = BinFolder(name),
                CompressionMode = mode,
                LogLevel = LogLevels.All,
                ConnectionString = "Data Source=tcp:127.0.0.1,1;Connect Timeout=1"
            };
            Assert(SerializeExtensions.Serializer.ToXMLFile(config, ConfigPath(name)));
            return config;
        }

        public static FlowCollectorConfig ReadConfig(string name) => SerializeExtensions.Serializer.FromXMLFile(new FlowCollectorConfig(), ConfigPath(name));

        public static void Clean(string name)
        {
            // A killed collector leaves its pipe's socket behind.
            foreach (string file in new[] { ConfigPath(name), LogPath(name), Path.Combine(Path.GetTempPath(), "CoreFxPipe_" + name) })
                if (File.Exists(file))
                    File.Delete(file);
            if (Directory.Exists(BinFolder(name)))
                Directory.Delete(BinFolder(name), true);
        }

        /// <summary>
        /// Single throws InvalidOperationException when the folder holds no file or several, and a
        /// missing folder throws an IOException; WaitFor reads both as not yet true.
        /// </summary>
        public static string BinFile(string name) => Directory.GetFiles(BinFolder(name)).Single();

        /// <summary>The bin log's frames: address length, address, payload length, payload.</summary>
        public static List<Tuple<IPAddress, byte[]>> ReadFrames(Stream stream)
        {
            List<Tuple<IPAddress, byte[]>> frames = new List<Tuple<IPAddress, byte[]>>();
            BinaryReader reader = new BinaryReader(stream);
            try
            {
                // Only ReadInt32 throws at the end of the stream (ReadBytes returns fewer bytes
                // instead), so reading stops at a frame boundary; the reader is not disposed, so
                // closing the stream stays with the caller.
                while (true)
                {
                    IPAddress address = new IPAddress(reader.ReadBytes(reader.ReadInt32()));
                    frames.Add(Tuple.Create(address, reader.ReadBytes(reader.ReadInt32())));
                }
            }
            catch (EndOfStreamException)
            {
            }
            return frames;
        }

        /// <summary>The records that FlowAggregator took from storage, as its debug lines count them.</summary>
        public static int ProcessedRecords(string name)
        {
            if (!File.Exists(LogPath(name)))
                return 0;
            string text;
            // FileShare.ReadWrite lets the test read the log while the collector still holds it
            // open for writing.
            using (FileStream stream = new FileStream(LogPath(name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                text = new StreamReader(stream).ReadToEnd();
            // Sums every match in the whole log. For example, lines with 2 and 1 give 3: one
            // two-record v5 packet plus one v9 data record.
            return Regex.Matches(text, @"Process records:\s+(\d+)").Cast<Match>().Sum(m => int.Parse(m.Groups[1].Value));
        }

        public static void Send(byte[] packet, int port, string from = "127.0.0.1")
        {
            using (UdpClient client = new UdpClient(new IPEndPoint(IPAddress.Parse(from), 0)))
                client.Send(packet, packet.Length, new IPEndPoint(IPAddress.Loopback, port));
        }

        /// <summary>
        /// Polls every 50 ms and returns false only once more than the given seconds have passed.
        /// </summary>
        public static bool WaitFor(Func<bool> condition, int seconds = 10)
        {
            Stopwatch watch = Stopwatch.StartNew();
            // A file that the collector is writing at that moment may not read yet: try again.
            while (!Try(condition))
            {
                if (watch.Elapsed.TotalSeconds > seconds)
                    return false;
                Thread.Sleep(50);
            }
            return true;
        }

        private static bool Try(Func<bool> condition)
        {
            // InvalidOperationException covers Single on an empty bin folder; IOException covers
            // missing files, sharing conflicts and EndOfStreamException.
            try { return condition(); }
            catch (InvalidOperationException) { return false; }
            catch (IOException) { return false; }
        }

        /// <summary>Runs FlowCollector.exe with the arguments; the caller waits for it or kills it.</summary>
        public static Process Run(string arguments)
        {
            // Runs the assembly under mono as a separate process; UseShellExecute must be false
            // for the environment variable below to take effect.
            ProcessStartInfo info = new ProcessStartInfo("mono", "\"" + typeof(FlowCollectorService).Assembly.Location + "\" " + arguments) { UseShellExecute = false };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(info);
        }

        /// <summary>A v5 packet with one record per destination port.</summary>
        public static byte[] V5(params ushort[] dstPorts)
        {
            // Header in order: version 5, record count, uptime, Unix seconds, nanoseconds,
            // sequence 1, and two zero shorts for engine and sampling, 24 bytes in all. Each
            // record is 48 bytes and only its destination port varies; the short after the TCP
            // flags carries protocol 6 in its high byte.
            Writer w = new Writer().U16(5).U16(dstPorts.Length).U32(100000).U32(UnixNow()).U32(0).U32(1).U16(0).U16(0);
            foreach (ushort port in dstPorts)
                w.U32(0x0A000001).U32(0x0A000002).U32(0).U16(1).U16(2).U32(10).U32(1500).U32(90000).U32(99000)
                 .U16(1234).U16(port).U16(0x0018).U16(0x0600).U16(0).U16(0).U16(0x1818).U16(0);
            return w.ToArray();
        }

        /// <summary>A v9 packet from source id with template 256 (addresses, ports, protocol, bytes) and/or one data record.</summary>
        public static byte[] V9(uint sourceId, bool template, bool data)
        {
            // The count is the number of flowsets, so it is 2 when both template and data are
            // sent; the source id ends the 20-byte header.
            Writer w = new Writer().U16(9).U16((template ? 1 : 0) + (data ? 1 : 0)).U32(100000).U32(UnixNow()).U32(1).U32(sourceId);
            // Template flowset: id 0, length 32 (a 4-byte flowset header, 4 bytes for template id
            // and field count, and 6 type/length pairs). By type the fields are 8 and 12 for IPv4
            // addresses, 7 and 11 for ports, 4 for protocol and 1 for the byte count.
            if (template)
                w.U16(0).U16(4 + 4 + 6 * 4).U16(256).U16(6).U16(8).U16(4).U16(12).U16(4).U16(7).U16(2).U16(11).U16(2).U16(4).U16(1).U16(1).U16(4);
            // Data flowset for template 256: 17 bytes of fields, then three zero bytes pad it to
            // 20, so its length is 4 + 20.
            if (data)
                w.U16(256).U16(4 + 20).U32(0xC0A80001).U32(0xC0A80002).U16(5353).U16(53).U8(17).U32(800).U8(0).U8(0).U8(0);
            return w.ToArray();
        }

        private static uint UnixNow() => (uint)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds;

        private static void Assert(bool condition)
        {
            if (!condition)
                throw new IOException("cannot write the test config");
        }

        /// <summary>
        /// Writes big-endian, as NetFlow needs: U16 writes the high byte first and U32 the high
        /// half first, while U8 keeps only the low byte.
        /// </summary>
        private sealed class Writer
        {
            private readonly MemoryStream stream = new MemoryStream();
            public Writer U8(int v) { stream.WriteByte((byte)v); return this; }
            public Writer U16(int v) => U8(v >> 8).U8(v);
            public Writer U32(uint v) => U16((int)(v >> 16)).U16((int)(v & 0xFFFF));
            public byte[] ToArray() => stream.ToArray();
        }
    }
}
