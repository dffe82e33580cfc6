/*
 * Merges flow records pulled from the storage into per-key totals and writes them to SQL Server
 * through stored procedures. SetConfig must run before Start, because Start reads both the
 * collector settings and the parsed aggregator options. Start then loads the exporter-to-template
 * map and the subnet ranges, and starts a flush timer and the processor thread. The processor
 * thread merges records under bufferLock. The timer, an oversized buffer or Stop swaps the buffer
 * out and hands the old one to a new writer thread. The DEBUG define keeps the Debug.Print call in
 * LookupSubnet compiled in.
 */
#define DEBUG
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Threading;
using System.Xml;
using IPCollector;
using FlowCollector.Aggregator.Standalone;
using FlowCollector.Aggregator.Tariscope;
using SerializeExtensions;

public sealed class FlowAggregator : CollectorBase
{
	private bool running;

	/// <summary>
	/// Pending flows keyed by addresses, ports, protocol and rounded time; each key holds the first
	/// record seen, with later byte fields summed into it.
	/// </summary>
	private Dictionary<FlowKey, FlowRecord> buffer = new Dictionary<FlowKey, FlowRecord>();

	/// <summary>Guards buffer; the dictionary itself is swapped by FlushBuffer, so it cannot be the lock.</summary>
	private readonly object bufferLock = new object();

	private Thread processThread;

	private ManualResetEvent stopEvent;

	private FlowsStorage storage;

	/// <summary>
	/// Maps exporter address text to template id, filled by LoadExporterTemplates; the processor
	/// skips records whose exporter address is absent here.
	/// </summary>
	private Dictionary<string, int> exporterTemplates = new Dictionary<string, int>();

	private Timer flushTimer;

	private FlowCollectorConfig config;

	/// <summary>
	/// Exporter addresses already warned about, so each is logged once until more than 100 pile up
	/// and the list is cleared.
	/// </summary>
	private List<string> unknownExporters = new List<string>();

	/// <summary>
	/// Per template, address ranges kept in SubnetRangeComparer order and scanned by LookupSubnet.
	/// </summary>
	private SortedList<int, SortedList<SubnetRange, SubnetRange>> subnetTrees = new SortedList<int, SortedList<SubnetRange, SubnetRange>>();

	/// <summary>
	/// Per template, temporary ranges in load order; in ResolveAddress a hit here takes precedence
	/// over the trees.
	/// </summary>
	private SortedList<int, List<SubnetRange>> subnetLists = new SortedList<int, List<SubnetRange>>();

	private FlowUsageTracker usageTracker = new FlowUsageTracker();

	private TariscopeAggregatorConfiguration aggregatorConfig;

	public FlowAggregator(FlowsStorage a, ManualResetEvent b)
		: base(a, b)
	{
		processThread = new Thread(ProcessLoop)
		{
			Name = "Processor"
		};
		stopEvent = b;
		storage = a;
	}

	/// <summary>
	/// Polls the storage every 500 ms while running is set, so clearing the flag in Stop ends the
	/// loop after the current pass.
	/// </summary>
	private void ProcessLoop(object a)
	{
		try
		{
			while (running)
			{
				Thread.Sleep(500);
				List<FlowRecord> records;
				if ((records = storage.GetRecords()) != null && records.Count > 0)
				{
					Logger.Debug("Process records: ", records.Count);
					lock (bufferLock)
					{
						foreach (FlowRecord item in records)
						{
							int templateId;
							// Records from an exporter with no template are dropped here, before
							// any usage is tracked.
							if (!exporterTemplates.TryGetValue(item.ExporterAddress, out templateId))
							{
								continue;
							}
							if (GetConfig().LogLevel == LogLevels.DEBUG)
							{
								Logger.Debug("Process record: ", item.ToString());
							}
							// With online charging on, usage counts the raw record's total bytes
							// and ports, before any ports are zeroed for the key.
							if (aggregatorConfig.OnlineCharging)
							{
								usageTracker.RecordUsage(item.ipv4SrcAddr, item.SrcPort, item.DstPort, item.RecordDate, item.outBytes + item.inBytes);
							}
							uint ipv4SrcAddr = item.ipv4SrcAddr;
							uint ipv4DstAddr = item.ipv4DstAddr;
							ushort srcPort = 0;
							ushort dstPort = 0;
							byte protocol = 0;
							// Zeroed ports or protocol make records that differ only there share
							// one key and merge.
							if (!aggregatorConfig.AggregatePort)
							{
								srcPort = item.SrcPort;
								dstPort = item.DstPort;
							}
							if (!aggregatorConfig.AggregateProtocol)
							{
								protocol = item.ProtocolID;
							}
							Ipv4Address source = ResolveAddress(ipv4SrcAddr, templateId);
							Ipv4Address destination = ResolveAddress(ipv4DstAddr, templateId);
							// Only in INCOMING_TRAFFIC mode is an address rewritten: each side
							// whose lookup is not blocked takes its resolved Address, and a
							// blocked side keeps its raw value. If both sides are blocked, or in
							// any other mode, the raw addresses stay.
							if (!source.IsBlocked || !destination.IsBlocked)
							{
								if (source.IsBlocked && !destination.IsBlocked)
								{
									if (aggregatorConfig.AggregateMode == FlowCollectorConfig.AggregateModeEnum.INCOMING_TRAFFIC)
									{
										ipv4DstAddr = destination.Address;
									}
								}
								else if (!source.IsBlocked && destination.IsBlocked)
								{
									if (aggregatorConfig.AggregateMode == FlowCollectorConfig.AggregateModeEnum.INCOMING_TRAFFIC)
									{
										ipv4SrcAddr = source.Address;
									}
								}
								else if (!source.IsBlocked && !destination.IsBlocked && aggregatorConfig.AggregateMode == FlowCollectorConfig.AggregateModeEnum.INCOMING_TRAFFIC)
								{
									ipv4DstAddr = destination.Address;
									ipv4SrcAddr = source.Address;
								}
							}
							FlowKey key = new FlowKey
							{
								sourceAddress = ipv4SrcAddr,
								destinationAddress = ipv4DstAddr,
								sourcePort = srcPort,
								destinationPort = dstPort,
								protocol = protocol,
								timestamp = RoundRecordDate(item.RecordDate)
							};
							// A repeated key keeps the stored record and sums the new record's
							// DST_BYTES and SRC_BYTES fields into it; the new record itself is not
							// kept.
							if (buffer.TryGetValue(key, out var stored))
							{
								AggregateProcessor.TryAggregateField(stored.Fields, item.Fields, TemplateType.DST_BYTES, AggregationType.Sum);
								AggregateProcessor.TryAggregateField(stored.Fields, item.Fields, TemplateType.SRC_BYTES, AggregationType.Sum);
								continue;
							}
							buffer.Add(key, item);
							// FlushBuffer takes the buffer lock again. This thread already holds
							// it, and Monitor locks are reentrant, so the swap happens here
							// without deadlock; the records after it go to the new buffer.
							if (buffer.Count > GetConfig().MaxRecordsInBuffer)
							{
								// Example: with a limit of 1000, adding the 1001st distinct key
								// triggers the flush.
								Logger.Warning(string.Format("MaxRecordsInBuffer threshold exceeded, {0}", buffer.Count));
								FlushBuffer();
							}
						}
					}
				}
			}
		}
		catch (ThreadAbortException)
		{
			Logger.Status("Process thread stoped");
		}
		catch (Exception e)
		{
			// Any other exception is logged and ends this thread's loop.
			Logger.Exception("Fatal error", e);
		}
	}

	public override bool Stop()
	{
		// Clearing the flag first lets the processor loop exit at its next check; disposing the
		// timer keeps new timer flushes from starting alongside the final one.
		running = false;
		if (flushTimer != null)
		{
			flushTimer.Dispose();
			flushTimer = null;
		}
		// The processor thread is joined first, as it may still be merging its last records;
		// then pending records and usage totals are written out, the tracker's timers stopped
		// first, as the flush timer was.
		if (processThread != null)
		{
			stopEvent.Set();
			processThread.Join();
		}
		FlushBuffer();
		usageTracker.Stop();
		usageTracker.FlushAll();
		return true;
	}

	public override bool Start()
	{
		SqlConnectionStringBuilder sqlConnectionStringBuilder;
		// A second Start while running only logs and returns false.
		if (!running)
		{
			// The application name is written back into the config, so every later connection
			// carries it, including those of flush threads and the usage tracker.
			sqlConnectionStringBuilder = new SqlConnectionStringBuilder(GetConfig().ConnectionString);
			sqlConnectionStringBuilder.ApplicationName = AppInfo.ApplicationName();
			GetConfig().ConnectionString = sqlConnectionStringBuilder.ConnectionString;
			// Connection and load failures are only logged; start goes on and returns true
			// regardless.
			CheckConnection();
			PrepareDatabase();
			// The first tick comes after one interval, then one comes every interval.
			flushTimer = new Timer(OnFlushTimer, null, GetConfig().DatabaseFlushInterval, GetConfig().DatabaseFlushInterval);
			running = true;
			// A thread runs once, so each start gets a new one.
			processThread = new Thread(ProcessLoop)
			{
				Name = "Processor"
			};
			processThread.Start();
			return true;
		}
		Logger.Error("Already started");
		return false;
	}

	public override bool IsRunning()
	{
		return running;
	}

	public override FlowCollectorConfig GetConfig()
	{
		return config;
	}

	public override void SetConfig(FlowCollectorConfig a)
	{
		config = a;
		try
		{
			// Options come from the XML in AggregatorSpecialOptions; any parse failure falls back
			// to hourly, both-direction aggregation with ports merged, protocols kept and online
			// charging off.
			aggregatorConfig = Serializer.FromXML<TariscopeAggregatorConfiguration>(aggregatorConfig, GetConfig().AggregatorSpecialOptions);
		}
		catch
		{
			aggregatorConfig = new TariscopeAggregatorConfiguration();
			aggregatorConfig.AggregateMode = FlowCollectorConfig.AggregateModeEnum.BOTH_DIRECTIONS;
			aggregatorConfig.AggregatePort = true;
			aggregatorConfig.AggregateTime = AggregateTimeModeEnum.Hourly;
			aggregatorConfig.OnlineCharging = false;
			aggregatorConfig.AggregateProtocol = false;
		}
	}

	private void PrepareDatabase()
	{
		try
		{
			Logger.Debug("Preparing database");
			LoadExporterTemplates();
			LoadSubnetTrees();
			LoadSubnetLists();
			// The tracker always gets the connection string, but its storage is set up only when
			// online charging is on.
			usageTracker.SetConnectionString(GetConfig().ConnectionString);
			if (aggregatorConfig.OnlineCharging)
			{
				usageTracker.InitializeStorage();
			}
			Logger.Debug("Database prepared");
		}
		catch (Exception e)
		{
			Logger.Exception("Error in database at start", e);
		}
	}

	/// <summary>
	/// Swaps in an empty buffer under the lock and writes the old one on a new thread, so the
	/// caller, which may be the processor holding the lock, does not wait on SQL; Stop returns
	/// before that write ends.
	/// </summary>
	private void FlushBuffer()
	{
		try
		{
			if (buffer.Values.Count <= 0)
			{
				return;
			}
			Logger.Debug("Flush to database");
			Dictionary<FlowKey, FlowRecord> pending;
			lock (bufferLock)
			{
				pending = buffer;
				buffer = new Dictionary<FlowKey, FlowRecord>();
			}
			// The count is checked again on the swapped-out dictionary, because the first check
			// runs before the lock is taken.
			if (pending.Count <= 0)
			{
				return;
			}
			Thread thread = new Thread((object a) =>
			{
				Dictionary<FlowKey, FlowRecord> dictionary = (Dictionary<FlowKey, FlowRecord>)a;
				using SqlConnection sqlConnection = new SqlConnection(GetConfig().ConnectionString);
				try
				{
					sqlConnection.Open();
				}
				catch (Exception e)
				{
					// If the connection cannot open, the exception is logged and this batch is
					// dropped.
					Logger.Exception(e);
					return;
				}
				using SqlCommand sqlCommand = StoredProcedureFactory.CreateCommand(sqlConnection, "upsert_flows", true);
				sqlCommand.Connection = sqlConnection;
				Logger.Info(string.Format("Flow flush started, {0}", dictionary.Count));
				foreach (KeyValuePair<FlowKey, FlowRecord> item in dictionary)
				{
					FlowRecord flowRecord = item.Value;
					if (GetConfig().LogLevel == LogLevels.DEBUG)
					{
						Logger.Debug("Flush record: ", flowRecord.ToString());
					}
					// The template is looked up again by exporter address; a miss skips the row.
					if (!exporterTemplates.TryGetValue(flowRecord.ExporterAddress, out var value))
					{
						if (!unknownExporters.Contains(flowRecord.ExporterAddress))
						{
							unknownExporters.Add(flowRecord.ExporterAddress);
							Logger.Warning(string.Format("Router interface with IP '{0}' not found at TO_IF_ADDRESS of Device table", flowRecord.ExporterAddress));
							if (unknownExporters.Count > 100)
							{
								unknownExporters.Clear();
							}
						}
						continue;
					}
					try
					{
						SqlParameterCollection parameters = sqlCommand.Parameters;
						parameters["@templateID"].Value = value;
						// True for every time mode ordered after Exact in the enum.
						parameters["@useFullTimePeriod"].Value = aggregatorConfig.AggregateTime > AggregateTimeModeEnum.Exact;
						parameters["@recordDate"].Value = item.Key.timestamp;
						// Addresses go to SQL as int through BitConverter and NetworkConverter;
						// the same two values serve both directions.
						int sourceIp = NetworkConverter.BytesToInt32(BitConverter.GetBytes(item.Key.sourceAddress));
						int destinationIp = NetworkConverter.BytesToInt32(BitConverter.GetBytes(item.Key.destinationAddress));
						parameters["@From_IP"].Value = sourceIp;
						parameters["@From_Port"].Value = item.Key.sourcePort;
						parameters["@To_IP"].Value = destinationIp;
						parameters["@To_Port"].Value = item.Key.destinationPort;
						parameters["@Bytes"].Value = flowRecord.outBytes;
						parameters["@Protocol_ID"].Value = item.Key.protocol;
						// Each record may give two rows: outBytes from source to destination, then
						// inBytes with addresses and ports swapped, while template, date and
						// protocol stay. A side with zero bytes writes nothing; for example,
						// outBytes 500 and inBytes 0 give one row of 500 bytes.
						if (flowRecord.outBytes > 0)
						{
							sqlCommand.ExecuteNonQuery();
						}
						if (flowRecord.inBytes > 0)
						{
							parameters["@To_IP"].Value = sourceIp;
							parameters["@To_Port"].Value = item.Key.sourcePort;
							parameters["@From_IP"].Value = destinationIp;
							parameters["@From_Port"].Value = item.Key.destinationPort;
							parameters["@Bytes"].Value = flowRecord.inBytes;
							sqlCommand.ExecuteNonQuery();
						}
					}
					catch (Exception e2)
					{
						// A failed row is logged and the loop moves on to the next record.
						Logger.Exception(e2);
					}
				}
				Logger.Info(string.Format("Flow flush ended, {0}", dictionary.Count));
			});
			thread.Name = "Flushing to database " + pending.Count;
			thread.Start(pending);
		}
		catch (Exception e)
		{
			Logger.Exception(e);
		}
	}

	private void OnFlushTimer(object a)
	{
		FlushBuffer();
	}

	/// <summary>
	/// Opens one connection only to log server details; a failure is reported as critical but not
	/// thrown.
	/// </summary>
	private void CheckConnection()
	{
		try
		{
			using SqlConnection sqlConnection = new SqlConnection(GetConfig().ConnectionString);
			sqlConnection.Open();
			Logger.Status("checkConnection", string.Format("DataBase connection: DataSource ='{0}' ServerVersion='{1}'  Database='{2}'", sqlConnection.DataSource, sqlConnection.ServerVersion, sqlConnection.Database));
		}
		catch (Exception e)
		{
			Logger.CriticalError("Error in database connection", e.Message);
		}
	}

	private void LoadExporterTemplates()
	{
		try
		{
			using SqlConnection sqlConnection = new SqlConnection(GetConfig().ConnectionString);
			sqlConnection.Open();
			using SqlCommand sqlCommand = StoredProcedureFactory.CreateCommand(sqlConnection, "get_ro_ifs_config", true);
			// The map is rebuilt from scratch, so addresses no longer in the database disappear on
			// reload.
			exporterTemplates = new Dictionary<string, int>();
			Logger.Debug("Loading TemplateID of DeviceInterfaces from database");
			using SqlDataReader sqlDataReader = sqlCommand.ExecuteReader();
			while (sqlDataReader.Read())
			{
				// Column 1 is the template id; column 0 is an XML list whose IP_ADDRESS elements
				// hold the exporter addresses.
				int templateId = sqlDataReader.GetInt32(1);
				// A device without an address list (NULL) is skipped like an empty one.
				string addressList = sqlDataReader.IsDBNull(0) ? null : sqlDataReader.GetString(0);
				try
				{
					if (string.IsNullOrEmpty(addressList))
					{
						continue;
					}
					XmlDocument xmlDocument = new XmlDocument();
					xmlDocument.LoadXml(sqlDataReader.GetString(0));
					XmlNodeList elementsByTagName = xmlDocument.GetElementsByTagName("IP_ADDRESS");
					foreach (XmlNode item in elementsByTagName)
					{
						// An address that an earlier device already has keeps that device's
						// template; the rest of this row's addresses still load.
						if (exporterTemplates.ContainsKey(item.InnerText))
						{
							Logger.Warning(string.Format("Address '{0}' of template {1} already belongs to template {2}", item.InnerText, templateId, exporterTemplates[item.InnerText]));
							continue;
						}
						exporterTemplates.Add(item.InnerText, templateId);
						Logger.Debug(item.InnerText + " => " + templateId);
					}
				}
				catch (Exception e)
				{
					// A row with malformed XML is logged and skipped; later rows still load.
					Logger.Exception(e);
				}
			}
			if (exporterTemplates.Count == 0)
			{
				Logger.Error("No devices in database");
			}
		}
		catch (Exception e)
		{
			Logger.Exception(e);
		}
	}

	/// <summary>
	/// Linear scan of the template's temporary ranges; an unknown template or no containing range
	/// returns false.
	/// </summary>
	public bool MatchesSubnetList(uint a, int b)
	{
		Logger.Debug("Search temp IP address range for addr '{0}' '{1}'", a.ToString(), AddressHelpers.IPv4ToString(a));
		Logger.Debug("with template {0}", b);
		if (subnetLists.TryGetValue(b, out var value))
		{
			Logger.Debug("Found {0} ranges", value.Count);
			foreach (SubnetRange item in value)
			{
				if (item.Contains(a))
				{
					return true;
				}
			}
		}
		Logger.Debug("Nothing found");
		return false;
	}

	/// <summary>
	/// Returns the record of the first range, in comparer order, that contains the address; with
	/// none, a zeroed address with a false flag.
	/// </summary>
	public Ipv4Address LookupSubnet(uint a, int b)
	{
		Debug.Print("Search IP address range for addr " + AddressHelpers.IPv4ToString(a));
		if (subnetTrees.TryGetValue(b, out var value))
		{
			foreach (SubnetRange key in value.Keys)
			{
				if (key.Contains(a))
				{
					return key.ToRecord();
				}
			}
		}
		return new Ipv4Address(0u, 0, 0, false);
	}

	private Ipv4Address ResolveAddress(uint a, int b)
	{
		// A hit in the temporary list wins: the address comes back unchanged with a true flag, and
		// the trees are not consulted.
		if (MatchesSubnetList(a, b))
		{
			return new Ipv4Address(a, 0, 0, true);
		}
		return LookupSubnet(a, b);
	}

	/// <summary>
	/// Every mode but Exact drops the seconds and their fractions. Example: 10:37:42.5 with
	/// TenMinutes gives 10:30:00.
	/// </summary>
	private DateTime RoundRecordDate(DateTime a)
	{
		switch (aggregatorConfig.AggregateTime)
		{
		case AggregateTimeModeEnum.Exact:
			return a;
		case AggregateTimeModeEnum.Minute:
			return a.AddTicks(0 - a.Ticks % TimeSpan.TicksPerMinute);
		case AggregateTimeModeEnum.TenMinutes:
		{
			DateTime minuteStart = a.AddTicks(0 - a.Ticks % TimeSpan.TicksPerMinute);
			return minuteStart.AddMinutes(0 - a.Minute % 10);
		}
		case AggregateTimeModeEnum.Hourly:
			// Example: 10:37:42.5 loses its seconds to become 10:37:00, then loses 37 minutes,
			// giving 10:00:00.
			return a.AddTicks(0 - a.Ticks % TimeSpan.TicksPerMinute).AddMinutes(0 - a.Minute);
		case AggregateTimeModeEnum.Daily:
			// Daily keeps only the date, so 10:37:42.5 becomes midnight of that day.
			return a.Date;
		default:
			// Values outside the listed modes leave the time as is.
			return a;
		}
	}

	public void LoadSubnetTrees()
	{
		using SqlConnection sqlConnection = new SqlConnection(GetConfig().ConnectionString);
		try
		{
			// The tree map is replaced before reading, so a failed load leaves only the ranges
			// read so far.
			subnetTrees = new SortedList<int, SortedList<SubnetRange, SubnetRange>>();
			sqlConnection.Open();
			using SqlCommand sqlCommand = StoredProcedureFactory.CreateCommand(sqlConnection, "get_if_address_ranges", true);
			Logger.Debug("Loading ranges from database");
			using SqlDataReader sqlDataReader = sqlCommand.ExecuteReader();
			string format = "\r\nTemplate ID {0} From address: {1} {2}  To address: {3} {4}";
			while (sqlDataReader.Read())
			{
				object[] array = new object[5];
				array[0] = sqlDataReader.GetInt32(0);
				array[1] = sqlDataReader.GetInt64(1);
				array[2] = sqlDataReader.GetInt64(2);
				array[3] = sqlDataReader.GetInt32(3);
				array[4] = sqlDataReader.GetInt32(4);
				Logger.Debug(string.Format(format, array));
				int templateId = sqlDataReader.GetInt32(0);
				// Columns 1 and 2 are read as 64-bit values and narrowed to uint; columns 3 and 4
				// pass through as read.
				SubnetRange range = new SubnetRange(templateId, (uint)sqlDataReader.GetInt64(1), (uint)sqlDataReader.GetInt64(2), sqlDataReader.GetInt32(3), sqlDataReader.GetInt32(4));
				if (subnetTrees.TryGetValue(templateId, out var value))
				{
					// SortedList.Add throws on a range the comparer rates equal to one already
					// held, which ends the whole load at that row through the catch below.
					value.Add(range, range);
				}
				else
				{
					subnetTrees.Add(templateId, new SortedList<SubnetRange, SubnetRange>(new SubnetRange.SubnetRangeComparer())
					{
						{ range, range }
					});
				}
			}
		}
		catch (Exception e)
		{
			Logger.Exception(e);
		}
	}

	public void LoadSubnetLists()
	{
		using SqlConnection sqlConnection = new SqlConnection(GetConfig().ConnectionString);
		try
		{
			// Unlike LoadSubnetTrees, this method does not recreate the map, so ranges are
			// appended to any already held; a list accepts duplicates.
			sqlConnection.Open();
			using SqlCommand sqlCommand = StoredProcedureFactory.CreateCommand(sqlConnection, "tmp_get_if_address_ranges", true);
			using SqlDataReader sqlDataReader = sqlCommand.ExecuteReader();
			Logger.Debug("Loading TMP ranges from database");
			while (sqlDataReader.Read())
			{
				int templateId = sqlDataReader.GetInt32(0);
				// Only the bounds are read; the last two range values are fixed at zero.
				SubnetRange range = new SubnetRange(templateId, (uint)sqlDataReader.GetInt64(1), (uint)sqlDataReader.GetInt64(2), 0, 0);
				Logger.Debug(range.ToString());
				if (subnetLists.TryGetValue(templateId, out var value))
				{
					value.Add(range);
				}
				else
				{
					subnetLists.Add(templateId, new List<SubnetRange> { range });
				}
			}
		}
		catch (Exception e)
		{
			Logger.Exception(e);
		}
	}
}
