/*
 * Holds two immutable value types: FlowCounters, a profile's rate rule, and FlowRecord2, one
 * flow's ports, protocol, start time, packet and byte counts, source address and active flag. Each
 * takes every value in its constructor and returns it through a method of the same name, with no
 * checks and no later change.
 */
using System;

/// <summary>
/// Immutable rate rule of a profile: its rate on a day type from one hour to another. Day type and
/// hours are single bytes (0–255); the rate is decimal so it is not limited by int range.
/// </summary>
public sealed class FlowCounters
{

    private int m_profileId;
    private byte m_dayType;
    private byte m_fromHour;
    private byte m_toHour;
    private decimal m_rate;

    /// <summary>
    /// Nothing here orders or bounds the hours: a FromHour of 22 with a ToHour of 6 is stored as
    /// given.
    /// </summary>
    public FlowCounters(int ProfileId, byte DayType, byte FromHour, byte ToHour, decimal Rate)
    {
        m_profileId = ProfileId;
        m_dayType = DayType;
        m_fromHour = FromHour;
        m_toHour = ToHour;
        m_rate = Rate;
    }

    public int ProfileId()
    {
        return this.m_profileId;
    }

    public byte DayType()
    {
        return this.m_dayType;
    }

    public byte FromHour()
    {
        return this.m_fromHour;
    }

    public byte ToHour()
    {
        return this.m_toHour;
    }

    public decimal Rate()
    {
        return this.m_rate;
    }
}

public sealed class FlowRecord2
{

    private int m_sourcePort;
    private int m_destinationPort;
    private int m_protocolNumber;
    private DateTime m_startTime;
    private int m_packetCount;
    private decimal m_byteCount;
    private string m_sourceAddress;
    private bool m_isActive;

    /// <summary>
    /// Values are stored unchecked; ports and protocol are plain ints, so out-of-range numbers such
    /// as -1 pass through, and byte counts are decimal while packet counts stay int.
    /// </summary>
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
