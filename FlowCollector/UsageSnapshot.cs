/*
 * Immutable snapshot of usage at one moment: flow count, average rate as decimal and peak rate as
 * int, each set once in the constructor and read back through same-named methods.
 */
using System;

public sealed class UsageSnapshot
{

    private DateTime m_timestamp;
    private int m_flowCount;
    private decimal m_averageRate;
    private int m_peakRate;

    public UsageSnapshot(DateTime Timestamp, int FlowCount, decimal AverageRate, int PeakRate)
    {
        m_timestamp = Timestamp;
        m_flowCount = FlowCount;
        m_averageRate = AverageRate;
        m_peakRate = PeakRate;
    }

    public DateTime Timestamp()
    {
        return this.m_timestamp;
    }

    public int FlowCount()
    {
        return this.m_flowCount;
    }

    public decimal AverageRate()
    {
        return this.m_averageRate;
    }

    public int PeakRate()
    {
        return this.m_peakRate;
    }
}
