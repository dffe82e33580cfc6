/*
 * Loads a calendar of day types for each server id from a stored procedure and answers the day
 * type for a date. Each lookup tries the exact date, then the same month and day in year 3000,
 * then a weekday rule. A server id absent from the table gets 0.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

public sealed class TimeBandResolver
{
    public SortedList<int, SortedList<System.DateTime, byte>> table = new SortedList<int, SortedList<System.DateTime, byte>>();

    public int LoadTable(System.Data.SqlClient.SqlConnection conn)
    {
        System.Data.SqlClient.SqlCommand command = null;
        SqlDataReader reader = null;
        string cmdText = "dbo.Procedure_FS_GetCalendarList";
        try
        {
            // The table is cleared first. A duplicate date for one server makes Add throw; the
            // error is printed and 1 is returned, with the table holding only the rows read before
            // it.
            this.table.Clear();
            command = new System.Data.SqlClient.SqlCommand(cmdText, conn);
            command.CommandType = CommandType.StoredProcedure;
            reader = command.ExecuteReader();
            while (reader.Read())
            {
                SortedList<System.DateTime, byte> list;
                if (this.table.TryGetValue(reader.GetInt32(2), out list))
                {
                    list.Add(reader.GetDateTime(0), reader.GetByte(1));
                    continue;
                }
                list = new SortedList<System.DateTime, byte>();
                list.Add(reader.GetDateTime(0), reader.GetByte(1));
                this.table.Add(reader.GetInt32(2), list);
                list = null;
            }
            reader.Close();
        }
        catch (Exception exception)
        {
            if (reader != null)
            {
                reader.Close();
            }
            System.Diagnostics.Debug.Print("[CalendarConfig::CalReconfigure] " + exception.Message);
            return 1;
        }
        return 0;
    }

    public byte GetDayType(System.DateTime dayDate, int serverID)
    {
        byte dayType = 0;
        SortedList<System.DateTime, byte> list = null;
        this.table.TryGetValue(serverID, out list);
        if (list == null)
        {
            // A server with no calendar rows gets 0, not the weekday rule below.
            return dayType;
        }
        // Keys compare to the tick, so a date with a time part matches only an entry stored with
        // that same time.
        if (list.TryGetValue(dayDate, out dayType))
        {
            return dayType;
        }
        // Moves the date into year 3000 and keeps the month and day. 29 February becomes 28
        // February because 3000 is not a leap year.
        if (list.TryGetValue(dayDate.AddYears(3000 - dayDate.Year), out dayType))
        {
            return dayType;
        }
        // The weekday comes from the date itself. Saturday gives 2, Sunday gives 3, and any other
        // day gives 1.
        if (dayDate.DayOfWeek == DayOfWeek.Saturday)
        {
            return 2;
        }
        if (dayDate.DayOfWeek == DayOfWeek.Sunday)
        {
            return 3;
        }
        return 1;
    }
}
