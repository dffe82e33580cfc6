/*
 * Loads time-bounded windows for each address from a stored procedure, selected by a filter name.
 * It answers which window applies to an address, a category and a moment. Reload rebuilds the
 * whole table and FindBlock searches it, both under the lock on the table. Failures in either are
 * stored in lastError rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

public sealed class StartupValidator
{
    public Exception lastError;
    private SortedList<uint, List<ValidityWindow>> blocks = new SortedList<uint, List<ValidityWindow>>();
    private string filter = "default";

    public string GetFilter()
    {
        return this.filter;
    }

    public void SetFilter(string name)
    {
        this.filter = name;
    }

    public int Reload(SqlConnection conn)
    {
        List<ValidityWindow> list = null;
        uint key = 0;
        int windowId = 0;
        long iD = 0L;
        lock (this.blocks)
        {
            try
            {
                // The table is cleared first. On failure it keeps only the rows handled before the
                // error, and 1 is returned.
                this.blocks.Clear();
                DataTable dt = new DataTable();
                string cmdText = "dbo.Procedure_FS_GetHashMap";
                SqlCommand command = new SqlCommand(cmdText, conn);
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@Name", this.filter);
                SqlDataAdapter selectCommand = new SqlDataAdapter(command);
                selectCommand.Fill(dt);
                foreach (DataRow row in dt.Rows)
                {
                    key = AddressHelpers.StringToIPV4(row[5].ToString());
                    windowId = (int) row[0];
                    System.DateTime time = (System.DateTime) row[7];
                    System.DateTime time2 = (System.DateTime) row[8];
                    // The window is the overlap of two ranges: start is the later of columns 3 and
                    // 7, and end is the earlier of columns 4 and 8. With 08:00–17:00 and
                    // 09:00–16:00 it becomes 09:00–16:00. Ranges that do not overlap give a start
                    // after the end and the row is dropped; an equal start and end is kept.
                    System.DateTime time3 = (System.DateTime)row[3] < time ? time : (System.DateTime)row[3];
                    System.DateTime time4 = (System.DateTime)row[4] > time2 ? time2 : (System.DateTime)row[4];
                    if (System.DateTime.Compare(time3, time4) > 0)
                    {
                        continue;
                    }
                    if (this.blocks.TryGetValue(key, out list))
                    {
                        // Once any address gets a second window, iD becomes 1. It stays 1 for
                        // every later row, including the first window of a later address.
                        iD = 1L;
                        list.Add(new ValidityWindow(windowId, (int) row[1], (int) row[2], (int) row[6], time3, time4, iD));
                        list = null;
                        continue;
                    }
                    list = new List<ValidityWindow>();
                    list.Add(new ValidityWindow(windowId, (int) row[1], (int) row[2], (int) row[6], time3, time4, iD));
                    this.blocks.Add(key, list);
                    list = null;
                }
            }
            catch (Exception exception)
            {
                this.lastError = exception;
                return 1;
            }
        }
        return 0;
    }

    public ValidityWindow FindBlock(uint ip, int dir, System.DateTime packetTimestamp)
    {
        List<ValidityWindow> list = null;
        // Under the lock that Reload takes, so a reload never clears the blocks under this search.
        lock (this.blocks)
        {
            if (!this.blocks.TryGetValue(ip, out list))
            {
                return null;
            }
            try
            {
                // Windows are tried in row order, so the first one with the same category that
                // contains the timestamp wins.
                foreach (ValidityWindow cache in list)
                {
                    if (cache.Category == dir)
                    {
                        if (cache.IsWithin(packetTimestamp))
                        {
                            // A new object is returned, so the caller does not hold the list entry
                            // that a later Reload clears.
                            return new ValidityWindow(cache.Id, cache.Category, cache.Priority, cache.GetVersion(), cache.StartDate, cache.EndDate, cache.Size);
                        }
                        continue;
                    }
                }
            }
            catch (Exception exception)
            {
                this.lastError = exception;
                return null;
            }
        }
        return null;
    }
}
