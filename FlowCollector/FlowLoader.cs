using System.Collections.Generic;
using System.Data.SqlClient;

/// <summary>
/// Splits a flow's bytes into the shares that FlowUsageTracker charges. The code names no table or
/// procedure for it, so it loads nothing and gives one share of every byte at factor 1.
/// </summary>
public sealed class FlowLoader
{
    /// <summary>Nothing to load: 0, success.</summary>
    public int Load(SqlConnection connection)
    {
        return 0;
    }

    public List<Statistic> GetShares(int contractID, ulong trafficInMB, ulong numBytes)
    {
        return new List<Statistic> { new Statistic(contractID, numBytes, 1f) };
    }
}
