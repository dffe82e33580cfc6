/*
 * Keeps an in-memory list of agent records loaded by a stored procedure and hands out agent ids by
 * name. When no record matches, it adds the agent through another procedure and caches the new
 * record. Reload replaces the whole list and FindOrInsert searches and extends it. Both hold the
 * lock on the list for their full run, so a slow database call in one makes the other wait.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

public sealed class DeviceChecker
{
    /// <summary>
    /// Guarded by locking on this list object itself, so the field must keep pointing at the same
    /// instance for the locks to exclude each other.
    /// </summary>
    private List<ItemInfo> items = new List<ItemInfo>();

    public int Reload(SqlConnection conn)
    {
        string cmdText = "dbo.Procedure_FS_GetAgentList";
        int result = 0;
        lock (this.items)
        {
            try
            {
                // The list is cleared before reading. If the query fails partway, it keeps only
                // the rows read so far and the method returns 1; 0 means every row loaded.
                this.items.Clear();
                SqlCommand command = new SqlCommand(cmdText, conn);
                command.CommandType = CommandType.StoredProcedure;
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        this.items.Add(new ItemInfo(reader.GetInt32(0), reader.GetString(1), reader.GetInt32(2), reader.GetInt32(3), reader.GetBoolean(4), reader.GetInt32(5)));
                    }
                }
            }
            catch
            {
                result = 1;
            }
            return result;
        }
    }

    public int FindOrInsert(string name, System.Data.SqlClient.SqlConnection cn)
    {
        int agentId = -1;
        // Under the lock that Reload takes, so a reload never clears the list under this search.
        lock (this.items)
        {
            foreach (ItemInfo cache in this.items)
            {
                // A match needs the exact, case-sensitive name and a direction of -3. A record
                // with the same name but any other direction is passed over, and an insert
                // follows.
                if ((cache.GetName() == name) && (cache.GetDirection() == -3))
                {
                    agentId = cache.GetId();
                    break;
                }
            }
            if (agentId == -1)
            {
                try
                {
                    SqlCommand command = new SqlCommand("dbo.Procedure_FS_AddAgent", cn);
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add(new SqlParameter("@Name", SqlDbType.VarChar, 150));
                    command.Parameters["@Name"].Value = name;
                    command.Parameters.Add(new SqlParameter("@Direction", SqlDbType.Int));
                    command.Parameters["@Direction"].Value = -3;
                    command.Parameters.Add(new SqlParameter("@ID", SqlDbType.Int));
                    command.Parameters["@ID"].Direction = ParameterDirection.ReturnValue;
                    command.ExecuteNonQuery();
                    // The new id comes back as the procedure's return value, not as a result set.
                    agentId = Convert.ToInt32(command.Parameters["@ID"].Value);
                    // Cached at once so the next call with this name finds it without a database
                    // call, until Reload rebuilds the list.
                    this.items.Add(new ItemInfo(agentId, name, 1, -3, false, 0));
                }
                catch (Exception exception)
                {
                    // On any failure the id stays -1, which the caller gets back, and nothing is
                    // cached.
                    Logger.Exception("AgentConfig: Caught exception in structured parameters initialization", exception);
                }
            }
        }
        return agentId;
    }
}
