using System;
using System.Collections.Generic;
using System.Net;
using IPCollector;

/// <summary>
/// One flow as its exporter sent it: the fields by v9 field number, each value in network byte
/// order. SRC_BYTES and its packets run from source to destination (out), DST_BYTES back (in).
/// </summary>
public sealed class FlowRecord
{
    public Dictionary<TemplateType, byte[]> Fields = new Dictionary<TemplateType, byte[]>();
    public IPAddress FlowExporter;
    /// <summary>When the flow ended, from the exporter's clock.</summary>
    public DateTime RecordDate;

    public string ExporterAddress => FlowExporter.ToString();
    public uint ipv4SrcAddr => (uint)GetNumber(TemplateType.source_ipv4_address);
    public uint ipv4DstAddr => (uint)GetNumber(TemplateType.destination_ipv4_address);
    public IPAddress srcIP => GetAddress(TemplateType.source_ipv4_address, TemplateType.source_ipv6_address);
    public IPAddress dstIP => GetAddress(TemplateType.destination_ipv4_address, TemplateType.destination_ipv6_address);
    public string NextHopIP => GetAddress(TemplateType.ip_next_hop_ipv4_address, TemplateType.ip_next_hop_ipv6_address)?.ToString();
    public ushort SrcPort => (ushort)GetNumber(TemplateType.source_transport_port);
    public ushort DstPort => (ushort)GetNumber(TemplateType.destination_transport_port);
    public byte ProtocolID => (byte)GetNumber(TemplateType.protocol_identifier);
    public byte TypeOfService => (byte)GetNumber(TemplateType.ip_class_of_service);
    public int InputInterfaceID => (int)GetNumber(TemplateType.ingress_interface);
    public int OutputInterfaceID => (int)GetNumber(TemplateType.egress_interface);
    public ulong outBytes => GetNumber(TemplateType.SRC_BYTES);
    public ulong inBytes => GetNumber(TemplateType.DST_BYTES);
    public ulong OutPKTS => GetNumber(TemplateType.packet_delta_count);
    public ulong InPKTS => GetNumber(TemplateType.post_packet_delta_count);
    /// <summary>True for egress flows (flow_direction 1).</summary>
    public bool Direction => GetNumber(TemplateType.flow_direction) == 1;

    public byte[] TryGetField(TemplateType type)
    {
        byte[] value;
        return Fields.TryGetValue(type, out value) ? value : null;
    }

    /// <summary>A field as an unsigned number; 0 when absent.</summary>
    public ulong GetNumber(TemplateType type) => NetworkConverter.ToUInt64(TryGetField(type));

    /// <summary>The flow's duration in seconds, from its first and last switched times.</summary>
    public uint GetDeltaSeconds()
    {
        ulong first = GetNumber(TemplateType.flow_start_sys_up_time), last = GetNumber(TemplateType.flow_end_sys_up_time);
        return last > first ? (uint)((last - first) / 1000) : 0;
    }

    private IPAddress GetAddress(TemplateType v4, TemplateType v6)
    {
        byte[] value = TryGetField(v4) ?? TryGetField(v6);
        return value != null && (value.Length == 4 || value.Length == 16) ? new IPAddress(value) : null;
    }

    public override string ToString()
    {
        return string.Format("{0} {1}:{2} -> {3}:{4} proto {5} out {6} in {7} at {8:s}", FlowExporter, srcIP, SrcPort, dstIP, DstPort, ProtocolID, outBytes, inBytes, RecordDate);
    }
}

/// <summary>Merges one record's field into another's.</summary>
public static class AggregateProcessor
{
    public static void TryAggregateField(Dictionary<TemplateType, byte[]> target, Dictionary<TemplateType, byte[]> source, TemplateType field, FlowCollector.Aggregator.Standalone.AggregationType type)
    {
        byte[] add;
        if (type != FlowCollector.Aggregator.Standalone.AggregationType.Sum || !source.TryGetValue(field, out add))
            return;
        byte[] current;
        target.TryGetValue(field, out current);
        target[field] = NetworkConverter.GetBytes(NetworkConverter.ToUInt64(current) + NetworkConverter.ToUInt64(add));
    }
}

namespace FlowRecordExtensions
{
    /// <summary>
    /// The config's record filter: empty keeps every record; else comma separated terms
    /// "field=value" (a TemplateType name, a number or an address), all of which must hold.
    /// </summary>
    public static class FilterValidator
    {
        public static bool TestPacket(string filter, FlowRecord record)
        {
            if (string.IsNullOrEmpty(filter))
                return true;
            foreach (string term in filter.Split(','))
            {
                string[] parts = term.Split('=');
                byte[] value = record.TryGetField((TemplateType)Enum.Parse(typeof(TemplateType), parts[0].Trim(), true));
                string want = parts[1].Trim();
                IPAddress address;
                bool match = value != null && (want.IndexOfAny(new[] { '.', ':' }) >= 0 && IPAddress.TryParse(want, out address)
                    ? (value.Length == 4 || value.Length == 16) && new IPAddress(value).Equals(address)
                    : NetworkConverter.ToUInt64(value).ToString() == want);
                if (!match)
                    return false;
            }
            return true;
        }
    }
}
