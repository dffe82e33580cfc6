/*
 * Looks up per-prefix monthly traffic through spGetMonthlyTraffic and caches each result as a
 * TrafficTotals, keyed by severity, prefix and start date. GetOrLoadByteCount and GetOrLoadAmount
 * share that cache, so an entry loaded by either one answers later calls from both without a
 * database trip. ConnectionString must be set before either method is called. ClearCache empties
 * the cache so that values are read again.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data.SqlTypes;

/// <summary>
/// Calculate monthly traffic for a specific prefix.
/// Performs smart caching!
/// </summary>
public sealed class MonthlyBuilder
{
    private SortedList<string, TrafficTotals> dictCache = new SortedList<string, TrafficTotals>();

    public string ConnectionString;

    public MonthlyBuilder()
    {
    }

    public void ClearCache()
    {
        lock (dictCache)
        {
            dictCache.Clear();
        }
    }

    /// <summary>
    /// Returns calculated traffic value
    /// </summary>
    public ulong GetOrLoadByteCount(int severityID, int prefixID, DateTime prefixStart, DateTime prefixEnd)
    {
        // Key parts are joined with colons: severity 3 and prefix 17 give "3:17:" followed by the
        // start date as yyyy-MM-dd, a colon, and that date again.
        string key = severityID + ":" + prefixID + ":" + prefixStart.ToString("yyyy-MM-dd") + ":" + prefixStart.ToString("yyyy-MM-dd");

        if (dictCache.ContainsKey(key))
        { return dictCache[key].GetByteCount(); }

        using (SqlConnection cboard = new SqlConnection(ConnectionString))
        {
            cboard.Open();
            SqlCommand cmd = StoredProcedureFactory.CreateCommand(cboard, "[FlowCollector].[spGetMonthlyTraffic]", true);
            cmd.Parameters["@SeverityID"].Value = severityID;
            cmd.Parameters["@PrefixID"].Value = prefixID;
            // Sends the start day at 00:00:01, dropping prefixStart's own time of day.
            cmd.Parameters["@Date"].Value = new SqlDateTime(prefixStart.Year, prefixStart.Month, prefixStart.Day, 0, 0, 1);
            cmd.ExecuteNonQuery();

            // A missing first output returns 0 without caching, so the next call queries again.
            // Unlike GetOrLoadAmount, database exceptions here reach the caller.
            if (cmd.Parameters[0].Value == DBNull.Value || cmd.Parameters[0].Value == null)
            {
                return 0L;
            }

            int totalsID = (int)cmd.Parameters[0].Value;
            ulong traffic = 0;
            if (cmd.Parameters["@TrafficBytes"].Value != DBNull.Value && cmd.Parameters["@TrafficBytes"].Value != null)
            {
                // The bigint output comes back as a long.
                traffic = (ulong)(long)cmd.Parameters["@TrafficBytes"].Value;
            }
            // Null byte or amount outputs are cached as 0.
            decimal monthly = 0;
            if (cmd.Parameters["@MonthlyTraffic"].Value != DBNull.Value && cmd.Parameters["@MonthlyTraffic"].Value != null)
            {
                monthly = (decimal)cmd.Parameters["@MonthlyTraffic"].Value;
            }
            dictCache.Add(key, new TrafficTotals(totalsID, severityID, prefixID, monthly, prefixStart, prefixEnd, traffic));
            return traffic;
        }
    }

    /// <summary>
    /// Returns the monthly traffic amount, or zero on failure
    /// </summary>
    public decimal GetOrLoadAmount(int severityID, int prefixID, DateTime prefixStart, DateTime prefixEnd)
    {
        // Any failure, including a database error or a null output that cannot be cast, returns 0
        // and leaves the cache unchanged.
        try
        {
            string key = severityID + ":" + prefixID + ":" + prefixStart.ToString("yyyy-MM-dd") + ":" + prefixStart.ToString("yyyy-MM-dd");

            TrafficTotals cached = null;
            if (dictCache.TryGetValue(key, out cached))
            { return cached.GetAmount(); }

            using (SqlConnection cboard = new SqlConnection(ConnectionString))
            {
                cboard.Open();
                SqlCommand cmd = StoredProcedureFactory.CreateCommand(cboard, "[FlowCollector].[spGetMonthlyTraffic]", true);
                cmd.Parameters["@SeverityID"].Value = severityID;
                cmd.Parameters["@PrefixID"].Value = prefixID;
                // Unlike GetOrLoadByteCount, prefixStart is passed with its time of day.
                cmd.Parameters["@Date"].Value = prefixStart;
                cmd.ExecuteNonQuery();
                int totalsID = (int)cmd.Parameters[0].Value;
                decimal monthly = (decimal)cmd.Parameters["@MonthlyTraffic"].Value;
                ulong traffic = (ulong)(long)cmd.Parameters["@TrafficBytes"].Value;
                dictCache.Add(key, new TrafficTotals(totalsID, severityID, prefixID, monthly, prefixStart, prefixEnd, traffic));
                return monthly;
            }
        }
        catch
        {
            return 0;
        }
    }

}
