/*
 * Holds rate factors as UsageSnapshot rows, loaded from a stored procedure or added one by one,
 * and scales values by the factor in effect at a given time for a meter and the current level.
 * LoadPrices replaces the list. ApplyRate reads it and uses the rates field as scratch space,
 * which it empties after each use.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;


public sealed class PriceHistory
{
    List<UsageSnapshot> snapshots = new List<UsageSnapshot>();
    int currentLevel = 1;
    SortedList<DateTime, decimal> rates = new SortedList<DateTime, decimal>();

    public PriceHistory()
    {
    }

    public int GetCurrentLevel()
    {
        return currentLevel;
    }

    public void SetCurrentLevel(int pass)
    {
        currentLevel = pass;
    }

    public void LoadPrices(SqlConnection connection)
    {
        SqlCommand cmd;
        // The list is cleared before the query, and errors are swallowed, so a failed read leaves
        // it empty or holding only the rows read before the failure.
        snapshots.Clear();
        try
        {
            cmd = StoredProcedureFactory.CreateCommand(connection, StringCache.GetString(888338647), true);

            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    snapshots.Add(new UsageSnapshot(reader.GetDateTime(0), reader.GetInt32(1), reader.GetDecimal(2), reader.GetInt32(3)));
                }
            }
        }
        catch
        {
        }
    }

    public void AddPrice(UsageSnapshot pSupplementFactors)
    {
        snapshots.Add(pSupplementFactors);
    }

    public void ClearPrices()
    {
        snapshots.Clear();
    }

    public decimal ApplyRate(DateTime date, int meterId, decimal value)
    {
        decimal ret = value;
        try
        {
            // Values for the meter id equal to the current level, and zero or negative values, are
            // returned unchanged. Example: value 100 with matching factors 1.10 and 1.25, both
            // timestamped at or before date, returns 125, from the later factor.
            if (currentLevel != meterId && value > 0)
            {
                foreach (UsageSnapshot x in snapshots)
                {
                    if (x.Timestamp() <= date)
                    {
                        if (x.FlowCount() == meterId && x.PeakRate() == currentLevel)
                        {
                            // Of two factors with the same timestamp, the later one counts.
                            rates[x.Timestamp()] = x.AverageRate();
                        }
                    }
                }
                if (rates.Count > 0)
                {
                    ret *= rates.Values[rates.Count - 1];
                    rates.Clear();
                }
            }
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
        }
        return ret;
    }
}
