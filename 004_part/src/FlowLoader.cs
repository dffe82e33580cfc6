using System;
using System.Collections.Generic;
using System.Data.SqlClient;

/// <summary>
/// Volume tiers of the charging contracts: from which monthly traffic (in MB) on, bytes are
/// charged with which factor.
/// </summary>
public sealed class FlowLoader
{
    private SortedList<int, SortedList<ulong, float>> tiers = new SortedList<int, SortedList<ulong, float>>();

    /// <summary>Loads the tiers (contract id, from MB, factor); 0 on success, 1 on failure.</summary>
    public int gu(SqlConnection connection)
    {
        try
        {
            tiers.Clear();
            SqlCommand cmd = StoredProcedureFactory.CreateCommand(connection, "[FlowCollector].[spGetVolumeTiers]", false);
            using (SqlDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    SortedList<ulong, float> contract;
                    if (!tiers.TryGetValue(reader.GetInt32(0), out contract))
                        tiers.Add(reader.GetInt32(0), contract = new SortedList<ulong, float>());
                    contract[(ulong)reader.GetInt64(1)] = reader.GetFloat(2);
                }
            }
        }
        catch
        {
            return 1;
        }
        return 0;
    }

    /// <summary>
    /// Splits numBytes, counted on from trafficInMB already used, into a share per tier that they
    /// reach; a contract without tiers gives one share with factor 1.
    /// </summary>
    public List<Statistic> gv(int contractID, ulong trafficInMB, ulong numBytes)
    {
        List<Statistic> shares = new List<Statistic>();
        SortedList<ulong, float> contract;
        if (!tiers.TryGetValue(contractID, out contract) || contract.Count == 0)
        {
            shares.Add(new Statistic(contractID, numBytes, 1f));
            return shares;
        }
        ulong position = trafficInMB * 1048576, left = numBytes;
        for (int i = 0; i < contract.Count && left > 0; i++)
        {
            ulong end = i + 1 < contract.Count ? contract.Keys[i + 1] * 1048576 : ulong.MaxValue;
            if (position >= end)
                continue;
            ulong part = Math.Min(left, end - position);
            shares.Add(new Statistic(contractID, part, contract.Values[i]));
            position += part;
            left -= part;
        }
        return shares;
    }
}
