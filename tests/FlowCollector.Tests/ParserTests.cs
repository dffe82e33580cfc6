/*
 * Checks FlowReader's v9 template handling by handing it packets from Collector.V9 as raw memory.
 * A template is found only by the same exporter address and source id together, and data that
 * finds no template yields no record.
 */
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using Xunit;

namespace FlowCollector.Tests
{
    public class ParserTests
    {
        private static readonly IPAddress RouterA = IPAddress.Parse("127.0.0.1"), RouterB = IPAddress.Parse("127.0.0.2");

        private static List<FlowRecord> Parse(FlowReader reader, byte[] packet, IPAddress exporter)
        {
            // Pinning keeps the garbage collector from moving the array while ParseFlowPacket
            // reads it through the raw pointer.
            GCHandle handle = GCHandle.Alloc(packet, GCHandleType.Pinned);
            try
            {
                return reader.ParseFlowPacket(handle.AddrOfPinnedObject(), packet.Length, exporter);
            }
            finally
            {
                handle.Free();
            }
        }

        [Fact]
        public void V9Templates_AreKeptPerExporterAndSourceId()
        {
            FlowReader reader = new FlowReader();
            Assert.Empty(Parse(reader, Collector.V9(7, true, false), RouterA));
            // Same exporter with another source id: no template matches, so no record comes back.
            Assert.Empty(Parse(reader, Collector.V9(8, false, true), RouterA));
            // Same source id from another exporter: no record either.
            Assert.Empty(Parse(reader, Collector.V9(7, false, true), RouterB));
            FlowRecord record = Assert.Single(Parse(reader, Collector.V9(7, false, true), RouterA));
            Assert.Equal(IPAddress.Parse("192.168.0.1"), record.srcIP);
            Assert.Equal(53, record.DstPort);
            Assert.Equal(17, record.ProtocolID);
            Assert.Equal(800UL, record.outBytes);
            Assert.Equal("127.0.0.1", record.ExporterAddress);
        }

        [Fact]
        public void V9Data_BeforeItsTemplate_IsDropped()
        {
            FlowReader reader = new FlowReader();
            Assert.Empty(Parse(reader, Collector.V9(7, false, true), RouterA));
            // A packet that carries the template ahead of its data yields the record, so a
            // template applies to data later in the same packet.
            Assert.Single(Parse(reader, Collector.V9(7, true, true), RouterA));
        }
    }
}
