/*
 * Loads protocol profile entries from siGetProtocolProfiles and groups them by profile ID into
 * lists of FlowCounters, which GetGroup hands out.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

public sealed class RateRuleStore
{
    private SortedList<int, List<FlowCounters>> _profileList = new SortedList<int, List<FlowCounters>>();

    public RateRuleStore()
    {
    }

    /// <summary>
    /// Needs an open connection. Returns 0 on success and 1 on any failure. The lists are cleared
    /// first, so after a failure they hold only the groups read before the error.
    /// </summary>
    public int LoadGroups(SqlConnection connection)
    {
        SqlDataReader reader = null;
        string sp = "[FlowCollector].[siGetProtocolProfiles]";
        int ProfileID = 0;
        List<FlowCounters> items = null;
        FlowCounters limit = null;

        try
        {
            _profileList.Clear();
            SqlCommand cmd = new SqlCommand(sp, connection);
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            reader = cmd.ExecuteReader();
            // Each row gives the profile ID in column 0, three byte columns and a decimal. Rows
            // with the same ID are appended to one list in read order.
            while (reader.Read())
            {
                // read profile info
                ProfileID = reader.GetInt32(0);
                limit = new FlowCounters(
                    ProfileID,
                    reader.GetByte(1),
                    reader.GetByte(2),
                    reader.GetByte(3),
                    reader.GetDecimal(4));
                // group together all entries that correspond to the same profile
                if (_profileList.TryGetValue(ProfileID, out items))
                {
                    items.Add(limit);
                }
                else
                {
                    items = new List<FlowCounters>();
                    items.Add(limit);
                    _profileList.Add(ProfileID, items);
                }
            }
            reader.Close();
            // done with SELECT
        }
        catch
        {
            if (reader != null)
            {
                reader.Close();
            }
            return 1;
        }
        return 0;
    }
    /// <summary>
    /// Returns a set of profile priorities for a given profile ID
    /// Returns null if the profile does not exist
    /// </summary>
    public List<FlowCounters> GetGroup(int ProfileID)
    {
        // Returns the stored list itself, so changes made by the caller show in later calls;
        // unknown IDs give null.
        List<FlowCounters> items = null;

        _profileList.TryGetValue(ProfileID, out items);
        return items;
    }
}
