/*
 * Holds one loaded monthly traffic result in fields that only the constructor sets and the getters
 * read; MonthlyBuilder keeps these in its cache.
 */
using System;
using System.Data.SqlClient;

public sealed class TrafficTotals
{

    private int PrefixID=-1;
    private int SeverityID = 0;
    private int DataPlanID = -1;
    private decimal MonthlyTraffic = 0;
    private DateTime PrefixStart;
    private DateTime PrefixEnd;
    private ulong PrefixSummaryTraffic=0;

    /// <summary>
    /// Arguments are kept in order: GetId returns the first, GetExporterId the second,
    /// GetInterfaceId the third, GetAmount the fourth, the two time getters the fifth and sixth,
    /// and GetByteCount the seventh.
    /// </summary>
    public TrafficTotals(int prefixID, int severityID, int dataPlanID, decimal monthlyTraffic, DateTime prefixStart, DateTime prefixEnd, ulong prefixSummaryTraffic)
    {
        this.PrefixID = prefixID;
        this.SeverityID = severityID;
        this.DataPlanID = dataPlanID;
        this.MonthlyTraffic = monthlyTraffic;
        this.PrefixStart = prefixStart;
        this.PrefixEnd = prefixEnd;
        this.PrefixSummaryTraffic = prefixSummaryTraffic;
    }

    public int GetId()
    {
        return PrefixID;
    }

    public int GetExporterId()
    {
        return SeverityID;
    }

    public int GetInterfaceId()
    {
        return DataPlanID;
    }

    public decimal GetAmount()
    {
        return MonthlyTraffic;
    }

    public DateTime GetStartTime()
    {
        return PrefixStart;
    }

    public DateTime GetEndTime()
    {
        return PrefixEnd;
    }

    public ulong GetByteCount()
    {
        return PrefixSummaryTraffic;
    }

}
