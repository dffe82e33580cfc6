/*
 * Turns raw NetFlow export packets into FlowRecord objects whose fields are keyed by field number.
 * ParseFlowPacket copies the unmanaged buffer, reads the version and hands the bytes to ParseV5 or
 * ParseV9. Each of those slices every field's bytes into a record and stamps its date through
 * Dated. Version 9 data can only be read with a template from an earlier packet or earlier in the
 * same one. So templates persist across calls in a dictionary guarded by its own lock.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using IPCollector;

/// <summary>
/// Parses NetFlow export packets, version 5 and version 9 (RFC 3954). Version 9 templates are kept
/// per exporter address and source id; data whose template has not arrived yet is dropped.
/// </summary>
public sealed class FlowReader
{
    /// <summary>The v5 record (48 bytes): each field's number, offset and length.</summary>
    private static readonly int[,] V5Layout =
    {
        { (int)TemplateType.source_ipv4_address, 0, 4 }, { (int)TemplateType.destination_ipv4_address, 4, 4 },
        { (int)TemplateType.ip_next_hop_ipv4_address, 8, 4 }, { (int)TemplateType.ingress_interface, 12, 2 },
        { (int)TemplateType.egress_interface, 14, 2 }, { (int)TemplateType.packet_delta_count, 16, 4 },
        { (int)TemplateType.SRC_BYTES, 20, 4 }, { (int)TemplateType.flow_start_sys_up_time, 24, 4 },
        { (int)TemplateType.flow_end_sys_up_time, 28, 4 }, { (int)TemplateType.source_transport_port, 32, 2 },
        { (int)TemplateType.destination_transport_port, 34, 2 }, { (int)TemplateType.tcp_control_bits, 37, 1 },
        { (int)TemplateType.protocol_identifier, 38, 1 }, { (int)TemplateType.ip_class_of_service, 39, 1 },
        { (int)TemplateType.bgp_source_as_number, 40, 2 }, { (int)TemplateType.bgp_destination_as_number, 42, 2 },
        { (int)TemplateType.source_ipv4_prefix_length, 44, 1 }, { (int)TemplateType.destination_ipv4_prefix_length, 45, 1 }
    };

    /// <summary>Key: exporter address, source id, template id. Value: the fields' numbers and lengths.</summary>
    private readonly Dictionary<string, int[][]> templates = new Dictionary<string, int[][]>();

    public List<FlowRecord> ParseFlowPacket(IntPtr data, int length, IPAddress exporter)
    {
        // The buffer is copied once so every later read works on a managed array; length bytes are
        // read from data.
        byte[] packet = new byte[length];
        Marshal.Copy(data, packet, 0, length);
        List<FlowRecord> records = new List<FlowRecord>();
        // The version sits in the first two bytes of both header formats; any other value throws,
        // so the caller gets no partial list.
        int version = (int)Read(packet, 0, 2);
        if (version == 5)
            ParseV5(packet, exporter, records);
        else if (version == 9)
            ParseV9(packet, exporter, records);
        else
            throw new NotSupportedException(string.Format("NetFlow version {0} from {1} is not supported", version, exporter));
        return records;
    }

    private static void ParseV5(byte[] packet, IPAddress exporter, List<FlowRecord> records)
    {
        // The v5 header is 24 bytes: record count at 2, uptime in milliseconds at 4, Unix seconds
        // at 8.
        int count = (int)Read(packet, 2, 2);
        uint sysUptime = (uint)Read(packet, 4, 4);
        DateTime exportTime = ToTime(Read(packet, 8, 4));
        // Stops at the header's count or at the first record that would run past the packet; with
        // count 3 and a 150-byte packet, records at 24 and 72 fit (ending at 120), the next would
        // end at 168, so two are read.
        for (int i = 0, offset = 24; i < count && offset + 48 <= packet.Length; i++, offset += 48)
        {
            FlowRecord record = new FlowRecord { FlowExporter = exporter };
            for (int f = 0; f < V5Layout.GetLength(0); f++)
                record.Fields[(TemplateType)V5Layout[f, 0]] = Slice(packet, offset + V5Layout[f, 1], V5Layout[f, 2]);
            records.Add(Dated(record, sysUptime, exportTime));
        }
    }

    private void ParseV9(byte[] packet, IPAddress exporter, List<FlowRecord> records)
    {
        uint sysUptime = (uint)Read(packet, 4, 4);
        DateTime exportTime = ToTime(Read(packet, 8, 4));
        string source = exporter + "/" + Read(packet, 16, 4) + "/";
        for (int offset = 20; offset + 4 <= packet.Length;)
        {
            int setId = (int)Read(packet, offset, 2), setLength = (int)Read(packet, offset + 2, 2);
            // A set claiming more bytes than were received is read only as far as the packet goes.
            int end = Math.Min(offset + setLength, packet.Length);
            // A length below the 4-byte set header is malformed, and 0 would never advance offset,
            // so parsing of the packet stops.
            if (setLength < 4)
                break;
            if (setId == 0)
            {
                // Template flowset: template id, field count, then each field's type and length.
                for (int p = offset + 4; p + 4 <= end;)
                {
                    int templateId = (int)Read(packet, p, 2), fieldCount = (int)Read(packet, p + 2, 2);
                    int[][] fields = new int[fieldCount][];
                    for (int f = 0; f < fieldCount; f++)
                        fields[f] = new[] { (int)Read(packet, p + 4 + f * 4, 2), (int)Read(packet, p + 6 + f * 4, 2) };
                    // A later template with the same key replaces the earlier one.
                    lock (templates)
                        templates[source + templateId] = fields;
                    // Each field takes 4 bytes after the template's 4-byte header; a 3-field
                    // template moves p by 16.
                    p += 4 + fieldCount * 4;
                }
            }
            else if (setId >= 256)
            {
                // Set ids 1 to 255 are skipped; a data set's id is the id of the template that
                // describes it.
                int[][] fields;
                lock (templates)
                    templates.TryGetValue(source + setId, out fields);
                // size is one record's length, the sum of the template's field lengths; with no
                // template or size 0 the set is dropped.
                int size = 0;
                if (fields != null)
                    foreach (int[] field in fields)
                        size += field[1];
                // Records follow one another up to the set's end; what is left shorter than a record is padding.
                for (int p = offset + 4; fields != null && size > 0 && p + size <= end; p += size)
                {
                    FlowRecord record = new FlowRecord { FlowExporter = exporter };
                    int q = p;
                    foreach (int[] field in fields)
                    {
                        record.Fields[(TemplateType)field[0]] = Slice(packet, q, field[1]);
                        q += field[1];
                    }
                    records.Add(Dated(record, sysUptime, exportTime));
                }
            }
            offset += setLength;
        }
    }

    /// <summary>The flow's end: the export time less how long ago (in uptime) it was last switched.</summary>
    private static FlowRecord Dated(FlowRecord record, uint sysUptime, DateTime exportTime)
    {
        byte[] last = record.TryGetField(TemplateType.flow_end_sys_up_time);
        // The end uptime and sysUptime count milliseconds from the same boot, so their difference
        // shifts the export time: sysUptime 100000 and last 95000 put the end 5000 ms before
        // export. Without that field the export time is used.
        record.RecordDate = last == null ? exportTime : exportTime.AddMilliseconds((double)NetworkConverter.ToUInt64(last) - sysUptime);
        return record;
    }

    /// <summary>
    /// Header seconds since 1970 UTC, converted to local time.
    /// </summary>
    private static DateTime ToTime(ulong unixSeconds) => new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(unixSeconds).ToLocalTime();

    private static ulong Read(byte[] packet, int offset, int length) => NetworkConverter.ToUInt64(Slice(packet, offset, length));

    private static byte[] Slice(byte[] packet, int offset, int length)
    {
        byte[] value = new byte[length];
        // BlockCopy throws when the range runs past the packet, so a short field ends parsing with
        // an exception instead of reading beyond it.
        Buffer.BlockCopy(packet, offset, value, 0, length);
        return value;
    }
}
