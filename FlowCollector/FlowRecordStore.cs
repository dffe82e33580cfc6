/*
 * Collects flow records into an in-memory DataTable and writes them in batches to
 * FlowCollector.StatNonHandled with SqlBulkCopy. AddRecord turns each record into a row. Before
 * that, it registers unknown exporters and interfaces through stored procedures and caches their
 * IDs, and it flushes once the row count reaches the threshold. A timer also flushes on every
 * interval. Flush swaps the buffer for a fresh table under syncRoot and hands the old table to a
 * new thread, so rows keep arriving while a batch is sent. A second timer checks hourly whether a
 * new accounting interval began and, if so, runs the period reset procedure.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using IPCollector;
using QuataRo.FlowCollector.Storage;

/// <summary>
/// Buffers flow records and inserts them into the database in bulk
/// </summary>
public sealed class FlowRecordStore
{
    /// <summary>
    /// The current buffer. Its column order must match the destination table, because AddRecord
    /// fills cells by index and SqlBulkCopy without column mappings matches columns by ordinal.
    /// </summary>
    private DataTable dataTable;
    /// <summary>Guards dataTable; the table itself is replaced by Flush, so it cannot be the lock.</summary>
    private readonly object syncRoot = new object();
    private string connectionString;
    private Timer resetTimer;
    private System.Timers.Timer insertTimer;
    private int insertBufferSize;
    private int maxInterfaces;
    private int basicTimerPeriod;

    /// <summary>
    /// Maps an exporter's IPv4 address, as a uint, to the database ID returned by
    /// spAddFlowExporter; it is filled by DefineExporter and used only while syncRoot is held.
    /// </summary>
    private Dictionary<uint, int> routerCache = new Dictionary<uint, int>();
    /// <summary>
    /// Interfaces already registered, keyed by exporter address and interface index (kept in Port).
    /// Only the presence of a key is checked, and the count of entries is what BoundCheckInterface
    /// compares with the limit.
    /// </summary>
    private Dictionary<EndpointKey, bool> interfaceCache = new Dictionary<EndpointKey, bool>();

    /// <summary>
    /// Initializes the collector object
    /// </summary>
    public FlowRecordStore(string SqlServerConnectionString)
    {
        connectionString = SqlServerConnectionString;
        SetFlushThreshold(200);
        // With Int32.MaxValue the limit can never be exceeded, since the dictionary count cannot
        // be greater than that; -1 switches the check off in AddRecord.
        SetMaxInterfaces(Int32.MaxValue);
        // Must be set before InitTimers, which reads the interval once when it creates the insert
        // timer; later calls do not change the running timer.
        SetTimerInterval(20000);
        // Builds the first buffer before the timers start, since the insert timer's Flush swaps
        // this table.
        CreateSchema();
        InitTimers();
    }

    public int GetFlushThreshold()
    {
        return insertBufferSize;
    }

    public void SetFlushThreshold(int value)
    {
        // Takes effect on the next AddRecord; zero or a negative value makes every added record
        // trigger a flush.
        insertBufferSize = value;
    }

    public int GetMaxInterfaces()
    {
        return maxInterfaces;
    }

    public void SetMaxInterfaces(int value)
    {
        maxInterfaces = value;
    }

    public int GetTimerInterval()
    {
        return basicTimerPeriod;
    }

    public void SetTimerInterval(int value)
    {
        basicTimerPeriod = value;
    }

    #region Schema Creation

    /// <summary>
    /// Replaces dataTable with a new empty table of 21 columns. Columns created without a type
    /// default to string, so values stored in them are converted to text. Flush calls this under
    /// syncRoot to start a fresh buffer.
    /// </summary>
    private void CreateSchema()
    {
        DataColumnCollection col;
        dataTable = new DataTable();

        try
        {
            col = dataTable.Columns;
            col.Add(new DataColumn("recordID", typeof(SqlGuid)));
            col.Add(new DataColumn("dataExporterID"));
            col.Add(new DataColumn("recDate"));
            col.Add(new DataColumn("srcPrefix"));
            col.Add(new DataColumn("dstPrefix"));
            col.Add(new DataColumn("srcPort", typeof(ushort)));
            col.Add(new DataColumn("dstPort", typeof(ushort)));
            col.Add(new DataColumn("protocolID"));
            col.Add(new DataColumn("TOSByte"));
            col.Add(new DataColumn("inBytes", typeof(SqlInt64)));
            col.Add(new DataColumn("outBytes", typeof(SqlInt64)));
            col.Add(new DataColumn("deltaSeconds"));
            col.Add(new DataColumn("InputInterfaceID"));
            col.Add(new DataColumn("OutputInterfaceID"));
            col.Add(new DataColumn("direction", typeof(SqlBoolean)));
            col.Add(new DataColumn("tagged", typeof(SqlBoolean)));
            col.Add(new DataColumn("inPkts", typeof(SqlInt32)));
            col.Add(new DataColumn("outPkts", typeof(SqlInt32)));
            col.Add(new DataColumn("srcMac"));
            col.Add(new DataColumn("dstMac"));
            col.Add(new DataColumn("nextHop"));
        }
        catch (Exception e)
        {
             throw new Exception("CreateSchema error:" + e.Message);
        }
    }

    #endregion

    #region Initializers

    /// <summary>
    /// Starts the hourly reset check and the insert timer
    /// </summary>
    private void InitTimers()
    {
        // The reset check runs at once (due time 0) and then every 3,600,000 ms, that is hourly,
        // on a thread-pool thread.
        resetTimer = new Timer(new TimerCallback(ResetTimer_Tick), null, 0, 3600000);
        // Elapsed fires every interval (20,000 ms by default) whatever the buffer holds; a flush
        // of an empty table still starts a thread, which then writes nothing.
        insertTimer = new System.Timers.Timer(GetTimerInterval());
        insertTimer.Elapsed += new System.Timers.ElapsedEventHandler(InsertTimer_Elapsed);
        insertTimer.Start();
    }

    /// <summary>
    /// Stops the reset and insert timers, as the aggregator that made this store stops
    /// </summary>
    public void Stop()
    {
        // Disposing stops further callbacks; rows still in the buffer are not written here.
        resetTimer.Dispose();
        insertTimer.Dispose();
    }

    #endregion

    #region Timer Callback Functions

    /// <summary>
    /// Sends the buffered records to the database
    /// </summary>
    private void InsertTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
    {
        Flush();
    }

    /// <summary>
    /// Resets all fields when there is a new accounting interval
    /// </summary>
    private void ResetTimer_Tick(object obj)
    {
        using (SqlConnection connection = new SqlConnection(connectionString))
        {
            // Every failure, including a failed connection, is caught and logged, so nothing
            // escapes the timer callback.
            try
            {
                Logger.Debug("ResetTimer call");
                connection.Open();
                SqlCommand command = StoredProcedureFactory.CreateCommand(connection, "[FlowCollector].[spCheckAccountingInterval]", true);
                command.Parameters["@CurrentDate"].Value = new SqlDateTime(DateTime.Now);
                object result = command.ExecuteScalar();
                // A null result means no row came back, and nothing is reset. The scalar's text
                // must parse as a boolean, so a DBNull result (empty text) throws FormatException
                // and ends in the catch.
                if (result != null && bool.Parse(result.ToString()))
                {
                    Logger.Debug("New accounting interval, resetting fields");
                    command = new SqlCommand("[FlowCollector].[spResetForCurrentPeriod]", connection);
                    command.CommandType = CommandType.StoredProcedure;
                    // Allows the reset up to 1200 seconds (20 minutes) instead of the default 30.
                    command.CommandTimeout = 1200;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            Logger.Debug("ResetTimer done");
        }
    }
    #endregion

    /// <summary>
    /// Adds a flow record to the buffer and flushes the buffer when it is full
    /// </summary>
    public void AddRecord(FlowRecord record)
    {
        try
        {
            try
            {
                // All work on dataTable and both caches happens under syncRoot, so Flush cannot
                // swap the table mid-row; the database calls in DefineExporter and InsertInterface
                // also run while the lock is held.
                lock (syncRoot)
                {
                    DataRow row = dataTable.NewRow();
                    uint exporterIp = AddressHelpers.AddressToUInt(record.FlowExporter.Address);
                    int exporterID = -1;
                    // TryGetValue sets exporterID to 0 when the address is missing, overwriting
                    // the -1, so 0 is what marks an unknown exporter here.
                    routerCache.TryGetValue(exporterIp, out exporterID);
                    if (exporterID == 0)
                    {
                        // If the exporter cannot be registered, the record is dropped; the row
                        // from NewRow was never added, so it does not count toward the buffer.
                        if (!DefineExporter(exporterIp))
                        {
                            return;
                        }
                        // Reads back the ID that DefineExporter just cached.
                        routerCache.TryGetValue(exporterIp, out exporterID);
                    }
                    row[0] = new SqlGuid(Guid.NewGuid());
                    row[1] = exporterID;
                    row[2] = record.RecordDate;
                    row[3] = record.ipv4SrcAddr;
                    row[4] = record.ipv4DstAddr;
                    row[5] = record.SrcPort;
                    row[6] = record.DstPort;
                    row[7] = record.ProtocolID;
                    row[8] = record.TypeOfService;
                    row[9] = new SqlInt64((long)record.inBytes);
                    row[10] = new SqlInt64((long)record.outBytes);
                    row[16] = (int)record.InPKTS;
                    row[17] = (int)record.OutPKTS;
                    object srcMac = NetworkConverter.GetHexString(record.TryGetField(TemplateType.SourceMacAddress));
                    if (srcMac == null)
                    {
                        srcMac = DBNull.Value;
                    }
                    row[18] = srcMac;
                    object dstMac = NetworkConverter.GetHexString(record.TryGetField(TemplateType.DestinationMacAddress));
                    if (dstMac == null)
                    {
                        dstMac = DBNull.Value;
                    }
                    row[19] = dstMac;
                    row[20] = record.NextHopIP;
                    uint deltaSeconds = record.GetDeltaSeconds();
                    // A zero duration is stored as 1 second, so deltaSeconds is never 0 in the
                    // table.
                    if (deltaSeconds == 0)
                    {
                        deltaSeconds = 1;
                    }
                    row[11] = deltaSeconds;
                    // -1 disables the limit. A new interface is refused once the cache holds more
                    // entries than the limit: with a limit of 2, a third interface is still
                    // accepted (a count of 2 is not greater than 2), and a fourth is refused
                    // (count 3), dropping the record.
                    if (GetMaxInterfaces() != -1 && BoundCheckInterface(record.InputInterfaceID, exporterIp))
                    {
                        return;
                    }
                    row[12] = record.InputInterfaceID;
                    // The input interface is registered before the output interface is checked, so
                    // a record dropped at the output check may still have added its input
                    // interface.
                    InsertInterface(record.InputInterfaceID, exporterIp);
                    if (GetMaxInterfaces() != -1 && BoundCheckInterface(record.OutputInterfaceID, exporterIp))
                    {
                        return;
                    }
                    row[13] = record.OutputInterfaceID;
                    InsertInterface(record.OutputInterfaceID, exporterIp);
                    // Direction's text must parse as a SqlBoolean; if it doesn't, the catch below
                    // drops this record.
                    row[14] = SqlBoolean.Parse(record.Direction.ToString());
                    // Every buffered row is marked tagged.
                    row[15] = SqlBoolean.True;
                    dataTable.Rows.Add(row);
                }
            }
            catch (Exception ex)
            {
                // Only this record is lost: its row was never added, and the rows buffered so far
                // stay.
                Logger.Exception(ex);
                return;
            }
            // The count is read after the lock is released, so a concurrent Flush may already have
            // swapped in a new table; Flush takes syncRoot itself.
            Logger.Debug<int>("Buffered rows: {0} of {1}", dataTable.Rows.Count, GetFlushThreshold());
            if (dataTable.Rows.Count >= GetFlushThreshold())
            {
                Flush();
            }
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
        }
    }

    /// <summary>
    /// Writes a buffered table to the database
    /// </summary>
    private void TimedThreadInsert(object obj)
    {
        // Runs on the thread that Flush starts, using the table Flush detached, which no other
        // code still writes to. A null or empty table is skipped without opening a connection.
        DataTable tableData = (DataTable)obj;

        if (tableData != null)
        {
            if (tableData.Rows.Count > 0)
            {
                try
                {
                    using (SqlConnection connection = new SqlConnection(connectionString))
                    {
                        connection.Open();
                        using (SqlBulkCopy sbc = new SqlBulkCopy(connection))
                        {
                            sbc.DestinationTableName = "FlowCollector.StatNonHandled";
                            // Copies every row into FlowCollector.StatNonHandled; if this throws,
                            // the exception is logged and the table is not kept, so its rows are
                            // not written.
                            sbc.WriteToServer(tableData);
                            sbc.Close();
                        }
                        Logger.Debug<int>("Inserted elements: {0}", tableData.Rows.Count);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
        }
    }

    /// <summary>
    /// Registers a flow exporter by its ip address unless it is already known
    /// </summary>
    private bool DefineExporter(uint ip)
    {
        // Returns true when the address is already cached or was just registered, and false on any
        // failure. Nothing is cached on failure, so the next record from that exporter tries
        // again.
        try
        {
            if (!routerCache.ContainsKey(ip))
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    connection.Open();
                    SqlCommand command = StoredProcedureFactory.CreateCommand(connection, "[FlowCollector].[spAddFlowExporter]", true);
                    // The address is sent as a uint, together with its text form and version 1.
                    command.Parameters["@ExportFlowExporterID"].Value = ip;
                    command.Parameters["@epIPAddrExp"].Value = AddressHelpers.IPv4ToString(ip);
                    command.Parameters["@Version"].Value = 1;
                    command.ExecuteNonQuery();
                    // The new ID is read from the command's first parameter after execution.
                    routerCache.Add(ip, (int)command.Parameters[0].Value);
                }
            }
            return true;
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
            return false;
        }
    }

    /// <summary>
    /// Inserts a new interface name for specific router
    /// </summary>
    private void InsertInterface(int inet_index, uint flowExporterID)
    {
        EndpointKey key = default(EndpointKey);
        key.IpAddress = flowExporterID;
        key.Port = inet_index;
        try
        {
            // Each exporter and interface pair goes to spAddInterface only while it is missing
            // from the cache. On failure it is logged and not cached, so the next record using it
            // retries; the record itself is still buffered.
            if (!(interfaceCache.ContainsKey(key)))
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    connection.Open();
                    SqlCommand command = StoredProcedureFactory.CreateCommand(connection, "[FlowCollector].[spAddInterface]", true);
                    command.Parameters["@InterfaceID"].Value = inet_index;
                    // For interface 3 the name is "Interface 3 (" followed by the exporter address
                    // from AddressHelpers.IPv4ToString and then ")".
                    command.Parameters["@Name"].Value = "Interface " + inet_index + " (" + AddressHelpers.IPv4ToString(flowExporterID) + ")";
                    command.Parameters["@ExportFlowExporterID"].Value = flowExporterID;
                    command.ExecuteNonQuery();
                    interfaceCache.Add(key, true);
                }
            }
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
        }
    }

    /// <summary>
    /// Checks whether an interface ID will overflow current databse schema
    /// </summary>
    private bool BoundCheckInterface(int inet_index, uint flowExporterID)
    {
        EndpointKey key = default(EndpointKey);
        key.IpAddress = flowExporterID;
        key.Port = inet_index;
        // Known interfaces always pass; only a new one counts against the limit.
        return !(interfaceCache.ContainsKey(key)) && interfaceCache.Count > GetMaxInterfaces();
    }

    /// <summary>
    /// Swaps the buffer for an empty one and writes the old buffer in a separate thread
    /// </summary>
    public void Flush()
    {
        try
        {
            DataTable copy;
            // Swapping under syncRoot gives the inserter thread a table that no AddRecord call
            // touches again, while new rows go into the fresh table from CreateSchema.
            lock (syncRoot)
            {
                copy = dataTable;
                CreateSchema();
            }
            // Each flush starts its own thread, so several bulk copies can run at once when
            // flushes come faster than inserts finish.
            Thread inserter = new Thread(new ParameterizedThreadStart(TimedThreadInsert));
            inserter.Name = "DataTransfer";
            inserter.Start(copy);
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
        }
    }
}
