using System;

/// <summary>
/// Immutable per-record counters. Protocol, TCP flags and type of service are single bytes (0–255);
/// total bytes is decimal so it is not limited by int range.
/// </summary>
public sealed class FlowCounters
{

    private int m_recordId;
    private byte m_protocol;
    private byte m_tcpFlags;
    private byte m_typeOfService;
    private decimal m_totalBytes;

    public FlowCounters(int RecordId, byte Protocol, byte TcpFlags, byte TypeOfService, decimal TotalBytes)
    {
        m_recordId = RecordId;
        m_protocol = Protocol;
        m_tcpFlags = TcpFlags;
        m_typeOfService = TypeOfService;
        m_totalBytes = TotalBytes;
    }

    public int RecordId()
    {
        return this.m_recordId;
    }

    public byte Protocol()
    {
        return this.m_protocol;
    }

    public byte TcpFlags()
    {
        return this.m_tcpFlags;
    }

    public byte TypeOfService()
    {
        return this.m_typeOfService;
    }

    public decimal TotalBytes()
    {
        return this.m_totalBytes;
    }
}

/// <summary>
/// Immutable flow record. Ports and protocol are stored as int, and the source address as an
/// unparsed string. Byte count is decimal while packet count is int.
/// </summary>
public sealed class FlowRecord2
{

    private int m_sourcePort;
    private int m_destinationPort;
    private int m_protocolNumber;
    private DateTime m_startTime;
    private int m_packetCount;
    private decimal m_byteCount;
    /// <summary>
    /// Kept as text; any parsing into an address happens wherever the record is used.
    /// </summary>
    private string m_sourceAddress;
    private bool m_isActive;

    public FlowRecord2(int SourcePort, int DestinationPort, int ProtocolNumber, DateTime StartTime, int PacketCount, decimal ByteCount, string SourceAddress, bool IsActive)
    {
        m_sourcePort = SourcePort;
        m_destinationPort = DestinationPort;
        m_protocolNumber = ProtocolNumber;
        m_startTime = StartTime;
        m_packetCount = PacketCount;
        m_byteCount = ByteCount;
        m_sourceAddress = SourceAddress;
        m_isActive = IsActive;
    }

    public int SourcePort()
    {
        return this.m_sourcePort;
    }

    public int DestinationPort()
    {
        return this.m_destinationPort;
    }

    public int ProtocolNumber()
    {
        return this.m_protocolNumber;
    }

    public DateTime StartTime()
    {
        return this.m_startTime;
    }

    public int PacketCount()
    {
        return this.m_packetCount;
    }

    public decimal ByteCount()
    {
        return this.m_byteCount;
    }

    public string SourceAddress()
    {
        return this.m_sourceAddress;
    }

    public bool IsActive()
    {
        return this.m_isActive;
    }
}
