/*
 * Caches the rows of one stored procedure as FlowRecord2 lists keyed by the address column, plus a
 * map from direction id to direction name. Load rebuilds both maps under their locks;
 * GetLatestValue, GetDescription, HasPassed and GetEntries then read them without locking.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Data.SqlClient;


public sealed class RecordStore
{
    SortedList<int, List<FlowRecord2>> dailyRecords = new SortedList<int, List<FlowRecord2>>();
    SortedList<int, string> directionNames = new SortedList<int, string>();
    public RecordStore()
    {

    }

    public int Load(SqlConnection connection)
    {
        String cmdString = StringCache.GetString(888326034);

        int ip = 0;
        int d_id = 0;
        string directionName = string.Empty;
        bool chargedDevice = true;

        List<FlowRecord2> dailyDirectionList = null;
        FlowRecord2 record = null;

        int ret = 0;
        // Both maps are cleared and refilled while both locks are held, taken in this order:
        // dailyRecords, then directionNames.
        lock (dailyRecords)
        {
            lock (directionNames)
            {
                try
                {
                    dailyRecords.Clear();
                    directionNames.Clear();
                    SqlCommand cmd = new SqlCommand(cmdString, connection);
                    cmd.CommandType = CommandType.StoredProcedure;

                    using (SqlDataReader sqlReader = cmd.ExecuteReader())
                    {
                        while (sqlReader.Read())
                        {
                            // Columns are read by ordinal: 0 is the direction id, 1 the address, 6
                            // the direction name and 7 the charged flag, while 2 to 5 go straight
                            // into the FlowRecord2 constructor. A reordered result set breaks this
                            // mapping or throws on the typed getters.
                            ip = sqlReader.GetInt32(1);
                            d_id = sqlReader.GetInt32(0);
                            directionName = sqlReader.GetString(6);
                            chargedDevice = sqlReader.GetBoolean(7);

                            // A direction id may come once per address; its name is kept once.
                            directionNames[d_id] = directionName;

                            record = new FlowRecord2(d_id, ip, sqlReader.GetInt32(2),
                                sqlReader.GetDateTime(3), sqlReader.GetInt32(4),
                                sqlReader.GetDecimal(5), directionName, chargedDevice);
                            if (dailyRecords.TryGetValue(ip, out dailyDirectionList))
                            {
                                dailyDirectionList.Add(record);
                            }
                            else
                            {
                                dailyDirectionList = new List<FlowRecord2>();
                                dailyDirectionList.Add(record);
                                dailyRecords.Add(ip, dailyDirectionList);
                            }

                        } //while input data;
                        sqlReader.Close();
                    }
                }
                catch
                {
                    // Any failure returns 1 and leaves the maps holding whatever rows were read
                    // before it; success returns 0.
                    ret = 1;
                }
            }
        }
        return ret;

    }
    public int GetLatestValue(int ip, int directionID)
    {
        int tr = 0;

        List<FlowRecord2> ipRecords = null;
        SortedList<DateTime, int> sourceList = new SortedList<DateTime, int>();

        // Returns 0 when the address is unknown or no record's ProtocolNumber matches; otherwise
        // it returns the SourcePort of the matching record with the latest StartTime.
        if (dailyRecords.TryGetValue(ip, out ipRecords))
        {
            foreach (FlowRecord2 record in ipRecords)
            {
                if (record.ProtocolNumber() == directionID)
                {
                    // Of two matching records with the same start time, the later one counts.
                    sourceList[record.StartTime()] = record.SourcePort();
                }
            }

            if (sourceList.Count > 0)
            {
                tr = sourceList.Values[sourceList.Count - 1];
            }
        }
        return tr;
    }

    public string GetDescription(int directionID)
    {
        if (directionNames.ContainsKey(directionID))
        {
            return directionNames[directionID];
        }
        else
        {
            // Unknown direction ids give an empty string, not null.
            return string.Empty;
        }
     }

    /// <summary>
    /// Returns the IsActive of the first record, in load order, whose SourcePort equals
    /// directionID. An unknown address or no match yields true.
    /// </summary>
    public bool HasPassed(int ip, int directionID)
    {
        FlowRecord2 record;
        if (dailyRecords.ContainsKey(ip))
        {
            foreach (FlowRecord2 x in dailyRecords[ip])
            {
                record = x;
                if (record.SourcePort() == directionID)
                {
                    return record.IsActive();
                }
            }
        }

        return true;
    }

    public List<FlowRecord2> GetEntries(int ip)
    {
        List<FlowRecord2> ipRecords = null;
        dailyRecords.TryGetValue(ip, out ipRecords);
        // Returns null when the address has no records. The list returned is the cached one, so
        // changes to it show up in later lookups.
        return ipRecords;
    }
}
