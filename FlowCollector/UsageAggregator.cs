using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using QuataRo;
using QuataRo.FlowCollector;

/// <summary>
/// Connect to the database and retrieve the collector assigned to each collector instance
/// </summary>
public sealed class UsageAggregator
{
    /// <summary>
    /// The list of assigned collectors, sorted by collector id
    /// </summary>
    SortedList<int, List<OrderRecord>> assignedCollectors = new SortedList<int, List<OrderRecord>>();

    /// <summary>
    /// Exposed constructor
    /// </summary>
    public UsageAggregator()
    {
    }

    /// <summary>
    /// loads the assigned collectors.
    /// </summary>
    public int LoadEntries( SqlConnection connection )
    {
        int colId = -1;
        List<OrderRecord> colList = null;
        int errorCode = 0;

        // lock the list so other treads which use it won't attempt to use an in-construction version
        lock ( assignedCollectors )
        {
            // reset the list to clear earlier entried
            assignedCollectors.Clear();

            // set the sql command for gathering data
            string sCommand = "pCollectorLoadScheduledTimes";

            try
            {
                SqlCommand cmd = new SqlCommand( sCommand, connection );
                cmd.CommandType = CommandType.StoredProcedure;

                using ( SqlDataReader dar = cmd.ExecuteReader() )
                {
                    while ( dar.Read() )
                    {
                        if ( dar[1] != DBNull.Value )
                        {
                            colId = dar.GetInt32( 1 );
                            int exporterId;
                            if ( !System.DBNull.Value.Equals( dar[6] ) )
                                exporterId = dar.GetInt32( 6 );
                            else
                                exporterId = -1;

                            DateTime startDate;
                            if ( !System.DBNull.Value.Equals( dar[3] ) )
                                startDate = dar.GetDateTime( 3 );
                            else
                                startDate = DateTime.MinValue;

                            DateTime endDate;
                            if ( !System.DBNull.Value.Equals( dar[4] ) )
                                endDate = dar.GetDateTime( 4 );
                            else
                                endDate = DateTime.MaxValue;

                            if ( assignedCollectors.TryGetValue( colId, out colList ) )
                            {
                                // if there is a list for the same collector id, add the current object to it
                                colList.Add( new OrderRecord( dar.GetInt32( 0 ), colId, dar.GetInt32( 2 ), startDate, endDate, dar.GetString( 5 ), exporterId, dar.GetDecimal( 7 ) ) );
                            }
                            else
                            {
                                colList = new List<OrderRecord>();
                                colList.Add( new OrderRecord( dar.GetInt32( 0 ), colId, dar.GetInt32( 2 ), startDate, endDate, dar.GetString( 5 ), exporterId, dar.GetDecimal( 7 ) ) );
                                // else create a new one
                                assignedCollectors.Add( colId, colList );
                            }
                        }
                    }
                    dar.Close();
                }
            }
            // catch any exception
            catch
            {
                errorCode = 1;
            }
        }
        // return the error code
        return errorCode;
    }

    /// <summary>
    /// returns any matching collector from the list, creating it if it doesn't exist in the database
    /// </summary>
    public int FindOrCreateEntry( int colId, int colGroupId, int expId, SqlConnection connection )
    {
        int retVal = -1;
        List<OrderRecord> cgl = null;

        // under the lock that LoadEntries and RemoveEntry take, so the list never changes under this search
        lock ( assignedCollectors )
        {
            if ( assignedCollectors.TryGetValue( colId, out cgl ) )
                foreach ( OrderRecord col in cgl )
                    if ( col.GetCollectorGroupId() == colGroupId )
                        if ( col.GetExporterId() == expId )
                        {
                            retVal = col.GetAssignmentId();
                            break;
                        }

            // if no matching assigned collector was loaded, insert it in the database and add it to the list
            if ( retVal == -1 )
            {
                try
                {
                    SqlCommand cmd = new SqlCommand( "pCollectorGroupsInsCollAssignmentFast", connection );
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add( new SqlParameter( "@iCollectorId", SqlDbType.Int ) );
                    cmd.Parameters["@iCollectorId"].Value = colId;
                    cmd.Parameters.Add( new SqlParameter( "@iCollectorGroupId", SqlDbType.Int ) );
                    cmd.Parameters["@iCollectorGroupId"].Value = colGroupId;
                    cmd.Parameters.Add( new SqlParameter( "@iExporterId", SqlDbType.Int ) );
                    if ( expId == 0 )
                        cmd.Parameters["@iExporterId"].Value = DBNull.Value;
                    else
                        cmd.Parameters["@iExporterId"].Value = expId;
                    cmd.Parameters.Add( new SqlParameter( "@iServiceResult", SqlDbType.Int ) );
                    cmd.Parameters["@iServiceResult"].Direction = ParameterDirection.ReturnValue;

                    if ( connection.State != ConnectionState.Open )
                        connection.Open();
                    cmd.ExecuteNonQuery();
                    retVal = Convert.ToInt32( cmd.Parameters["@iServiceResult"].Value );

                    if ( assignedCollectors.TryGetValue( colId, out cgl ) )
                    {
                        cgl.Add( new OrderRecord( retVal, colId, colGroupId, new DateTime( 1900, 1, 1, 0, 0, 0 ), new DateTime( 3000, 1, 1, 0, 0, 0 ), "1111111", expId, 1 ) );
                    }
                    else
                    {
                        cgl = new List<OrderRecord>();
                        cgl.Add( new OrderRecord( retVal, colId, colGroupId, new DateTime( 1900, 1, 1, 0, 0, 0 ), new DateTime( 3000, 1, 1, 0, 0, 0 ), "1111111", expId, 1 ) );
                        // else create a new one
                        assignedCollectors.Add( colId, cgl );
                    }
                }
                catch ( Exception ex )
                {
                    Logger.Exception( "Assigned collector could not be inserted for: ", ex );
                }
            }
        }

        // and finally return the collector id
        return retVal;
    }
    public void RemoveEntry( int colId, int assignmentId )
    {
        OrderRecord cg;
        List<OrderRecord> colList = null;
        int index = 0;
        lock ( assignedCollectors )
        {
            try
            {
                if ( assignedCollectors.TryGetValue( colId, out colList ) )
                    while ( index < colList.Count )
                    {
                        cg = colList[index];
                        // after a removal the next entry moves to this index
                        if ( cg.GetAssignmentId() == assignmentId )
                            colList.RemoveAt( index );
                        else
                            index++;
                    }
            }
            catch
            {
            }
        }
    }
}
