/*
 * Tracks traffic volume and charges per usage key and writes them to SQL Server through a stored
 * procedure. InitializeStorage loads the caches and starts two timers. RecordUsage resolves each
 * flow to a window, contract and usage entry, builds a monthly key, and adds the bytes to
 * trafficCounters and the priced amount to pendingCharges. The flush timer hands charges above
 * 0.01 to SaveCharges on a background thread, and the sweep timer sends byte counts through
 * FlushBuckets. Both lists are shared by timer threads and callers and are guarded by locking the
 * list objects themselves.
 */
#define DEBUG
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Threading;
using System.Timers;
using IPCollector;

public sealed class FlowUsageTracker
{
	public string GetConnectionString()
	{
		return this.connectionString;
	}

	public void SetConnectionString(string value)
	{
		this.connectionString = value;
	}

	/// <summary>
	/// The interval is in milliseconds, as System.Timers.Timer uses; the default is 5000.
	/// </summary>
	public void SetFlushInterval(double value)
	{
		this.flushTimer.Interval = value;
	}

	public void SetSweepInterval(double value)
	{
		this.sweepTimer.Interval = value;
	}

	/// <summary>
	/// Loads each cache in turn and stops at the first one that reports a non-zero result. The
	/// timers are wired and started only when every load succeeds; a failure is logged.
	/// </summary>
	public void InitializeStorage()
	{
		SqlConnection sqlConnection = new SqlConnection(this.GetConnectionString());
		try
		{
			sqlConnection.Open();
			// Only a result above zero stops the sequence, and it leaves every later cache
			// unloaded and both timers stopped.
			if (this.startupValidator.Reload(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888338476));
			}
			if (this.recordStore.Load(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888338906));
			}
			if (this.deviceChecker.Reload(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888338829));
			}
			if (this.usageAggregator.LoadEntries(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888338758));
			}
			if (this.recordCounter.LoadInterfaceMaps(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888338694));
			}
			if (this.flowLoader.Load(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888338743));
			}
			if (this.timeBandResolver.LoadTable(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888339183));
			}
			if (this.rateRuleStore.LoadGroups(sqlConnection) > 0)
			{
				throw new Exception(StringCache.GetString(888339106));
			}
			this.priceHistory.LoadPrices(sqlConnection);
			// The builder takes the connection string as a property, because GetOrLoadByteCount is
			// later called without a connection.
			this.monthlyBuilder.ConnectionString = this.GetConnectionString();
			// Each flush tick snapshots charges and saves them on a new thread. Each sweep tick
			// runs FlushBuckets on a thread-pool thread while it holds the counters lock.
			this.flushTimer.Elapsed += delegate(object sender, ElapsedEventArgs e)
			{
				this.CollectPendingCharges(sender, e);
			};
			this.flushTimer.Start();
			this.sweepTimer.Elapsed += delegate(object sender, ElapsedEventArgs e)
			{
				this.FlushBuckets(null);
			};
			this.sweepTimer.Start();
		}
		catch (Exception ex)
		{
			Logger.Exception(ex);
		}
		finally
		{
			sqlConnection.Dispose();
		}
	}

	/// <summary>
	/// Stops the flush and sweep timers, as the aggregator that owns this tracker stops.
	/// </summary>
	public void Stop()
	{
		this.flushTimer.Stop();
		this.sweepTimer.Stop();
	}

	private void CollectPendingCharges(object sender, ElapsedEventArgs e)
	{
		SortedList<string, decimal> sortedList = new SortedList<string, decimal>();
		lock (this.pendingCharges)
		{
			int i = 0;
			while (i < this.pendingCharges.Count)
			{
				// Amounts of 0.01 or less stay in the list and keep accumulating.
				if (this.pendingCharges.Values[i] > 0.01m)
				{
					sortedList.Add(this.pendingCharges.Keys[i], this.pendingCharges.Values[i]);
					// Assigning to an existing key through the indexer changes only the value, so
					// Count and positions stay fixed and the index loop stays valid. For example,
					// 0.005 stays in place, while 0.02 moves to the snapshot and becomes 0.
					this.pendingCharges[this.pendingCharges.Keys[i]] = 0m;
				}
				i++;
			}
		}
		// A background thread starts on every tick, even for an empty snapshot, so a slow database
		// does not hold up the timer, and the thread does not keep the process alive.
		Thread thread = new Thread(new ParameterizedThreadStart(this.SaveCharges));
		thread.Name = StringCache.GetString(888339030);
		thread.IsBackground = true;
		thread.Start(sortedList);
	}

	public void CheckConnection()
	{
		// Reloads only the price history. Any failure, including a failed open, is logged rather
		// than thrown, so the caller gets no result to test.
		SqlConnection sqlConnection = new SqlConnection(this.GetConnectionString());
		try
		{
			sqlConnection.Open();
			this.priceHistory.LoadPrices(sqlConnection);
		}
		catch (Exception ex)
		{
			Logger.Exception(ex);
		}
		finally
		{
			sqlConnection.Dispose();
		}
	}

	public void RecordUsage(uint srcIp, int srcPort, int dstPort, DateTime flowCaptureTime, ulong bytesTransfered)
	{
		// The -1 defaults stay only when FindBlock returns null, and in that case nothing is
		// counted or charged.
		ValidityWindow validity = null;
		int windowId = -1;
		int priority = -1;
		int contractId = -1;
		int portGroup = -1;
		int usageId = 0;
		string key = string.Empty;
		string description = null;
		int agentId = 0;
		SqlConnection sqlConnection = new SqlConnection(this.GetConnectionString());
		try
		{
			sqlConnection.Open();
			validity = this.startupValidator.FindBlock(srcIp, srcPort, flowCaptureTime);
			if (validity != null)
			{
				windowId = validity.Id;
				priority = validity.Priority;
				// The destination port is mapped twice: once to the contract id used for record
				// lookups and pricing, and once to the port group that ComputeCharge passes to the
				// time band lookup.
				contractId = this.recordCounter.GetInputIndex(dstPort);
				portGroup = this.recordCounter.GetOutputIndex(dstPort);
				usageId = 0;
				key = string.Empty;
				try
				{
					description = this.recordStore.GetDescription(this.recordStore.GetLatestValue(contractId, priority));
					agentId = this.deviceChecker.FindOrInsert(description, sqlConnection);
					bool passed = this.recordStore.HasPassed(contractId, this.recordStore.GetLatestValue(contractId, priority));
					// When passed is true, the window version goes into the usage entry and the
					// key; otherwise 0 and the description are used.
					usageId = this.usageAggregator.FindOrCreateEntry(windowId, agentId, passed ? validity.GetVersion() : 0, sqlConnection);
					if (usageId == 0)
					{
						// A zero id drops the flow, and the outer finally still disposes the
						// connection.
						return;
					}
					// The key covers the whole calendar month of the capture, from day 1 at
					// 00:00:00 to the last day at 23:59:59, for example day 30 in a 30-day month.
					DateTime monthStart = new DateTime(flowCaptureTime.Year, flowCaptureTime.Month, 1, 0, 0, 0);
					DateTime monthEnd = new DateTime(flowCaptureTime.Year, flowCaptureTime.Month, DateTime.DaysInMonth(flowCaptureTime.Year, flowCaptureTime.Month), 23, 59, 59);
					// Six fields are joined with one separator: window id, usage id, month start,
					// month end, version or a cached string, and a cached string or the
					// description. SaveCharges and FlushBuckets split the key by position, so this
					// order must not change.
					key = string.Concat(new object[]
					{
						windowId,
						StringCache.GetString(888340326),
						usageId,
						StringCache.GetString(888340326),
						monthStart.ToString(StringCache.GetString(888340334)),
						StringCache.GetString(888340326),
						monthEnd.ToString(StringCache.GetString(888340334)),
						StringCache.GetString(888340326),
						passed ? validity.GetVersion().ToString() : StringCache.GetString(888339052),
						StringCache.GetString(888340326),
						passed ? StringCache.GetString(888339060) : description
					});
					// The first sighting of a key seeds its counter with the stored monthly total.
					// Later flows add to that counter on top of the seed.
					// Under the locks that the sweep and the flush take as they walk these lists.
					lock (this.trafficCounters)
					if (!this.trafficCounters.ContainsKey(key))
					{
						UlongPair counter = new UlongPair();
						counter.SetLow(this.monthlyBuilder.GetOrLoadByteCount(windowId, usageId, monthStart, monthEnd));
						this.trafficCounters.Add(key, counter);
						lock (this.pendingCharges)
						if (!this.pendingCharges.ContainsKey(key))
						{
							this.pendingCharges.Add(key, 0m);
						}
						else
						{
							Logger.Debug(StringCache.GetString(888339068) + key);
						}
					}
				}
				catch (Exception ex)
				{
					Logger.Exception(StringCache.GetString(888338974), ex);
				}
				// This line is also reached after an exception above. Without a counter for the
				// key, the flow is neither counted nor charged.
				if (!this.trafficCounters.ContainsKey(key))
				{
					Debug.WriteLine(string.Format(StringCache.GetString(888339435), windowId, usageId));
					return;
				}
				// The counter's low part, which holds the seeded or stored total, is passed to
				// GetShares together with this flow's bytes.
				ulong trafficInMB = this.trafficCounters[key].GetLow();
				int numActivePTContract;
				decimal rate = this.ComputeCharge(contractId, priority, flowCaptureTime, portGroup, out numActivePTContract);
				List<Statistic> shares = null;
				// ComputeCharge reports -1 here when no contract entry matches the priority. Then
				// no shares are fetched, and this flow adds neither bytes nor money.
				if (numActivePTContract != -1)
				{
					shares = this.GetShares(numActivePTContract, trafficInMB, bytesTransfered);
				}
				if (rate == -1m)
				{
					rate = 0m;
				}
				if (shares != null)
				{
					foreach (Statistic share in shares)
					{
						// Bytes are converted to units of 1048576 and priced at the rate times the
						// share's ratio. For example, 2097152 bytes at rate 0.5 and ratio 1 give 2
						// × 0.5 = 1.0.
						decimal charge = share.GetTotal() / 1048576m * (rate * (decimal)(double)share.GetRatio());
						lock (this.pendingCharges)
						{
							// pendingCharges entries are never removed in this class, so the key
							// added with its counter is still there.
							this.pendingCharges[key] = this.pendingCharges[key] + charge;
						}
						lock (this.trafficCounters)
						{
							// FlushBuckets may have removed the counter after a rejected write,
							// between the earlier check and this lock; then the bytes are only
							// logged.
							if (this.trafficCounters.ContainsKey(key))
							{
								this.trafficCounters[key].Add(share.GetTotal());
							}
							else
							{
								Debug.WriteLine(StringCache.GetString(888339330) + key);
							}
						}
					}
				}
			}
		}
		catch (Exception ex)
		{
			Logger.Exception(StringCache.GetString(888325341), ex);
		}
		finally
		{
			sqlConnection.Dispose();
		}
	}

	public decimal ComputeCharge(int srcContractID, int priority, DateTime flowCaptureTime, int portGroup, out int numActivePTContract)
	{
		decimal rate = 0;
		decimal basePrice = 0;
		int activeContract = -1;
		int priceVersion = 0;
		List<FlowRecord2> entries = null;
		List<FlowCounters> rules = null;
		SortedList<DateTime, int> byStart = new SortedList<DateTime, int>();
		// The hour is compared inclusively with each rule's bounds, so a rule from 8 to 17 covers
		// every minute of hour 17.
		int hour = flowCaptureTime.Hour;
		short timeBand = this.timeBandResolver.GetDayType(flowCaptureTime, portGroup);
		entries = this.recordStore.GetEntries(srcContractID);
		if (entries != null)
		{
			foreach (FlowRecord2 entry in entries)
			{
				if (entry.ProtocolNumber() == priority)
				{
					// Of two matching entries with the same start time, the later one counts.
					byStart[entry.StartTime()] = entry.SourcePort();
				}
			}
		}
		if (byStart.Count > 0)
		{
			// byStart is sorted by start time, so its last value comes from the matching entry
			// with the latest start, and that entry's SourcePort serves as the active contract id.
			activeContract = byStart.Values[byStart.Count - 1];
			// The base price and price version come from the first entry in list order whose
			// SourcePort equals that id.
			foreach (FlowRecord2 entry in entries)
			{
				if (entry.SourcePort() == activeContract)
				{
					basePrice = entry.ByteCount();
					priceVersion = entry.PacketCount();
					break;
				}
			}
		}
		if (activeContract != -1)
		{
			rules = this.rateRuleStore.GetGroup(activeContract);
			if (rules != null)
			{
				foreach (FlowCounters rule in rules)
				{
					// The first rule that matches the contract, the time band from GetDayType and
					// the hour wins.
					if (rule.ProfileId() == activeContract && rule.DayType() == timeBand && rule.FromHour() <= hour && hour <= rule.ToHour())
					{
						rate = rule.Rate();
						break;
					}
				}
			}
			// A matched rate of 0 counts as no match, which leaves the entry's base price in
			// place.
			if (rate != 0)
			{
				basePrice = rate;
			}
			// PriceHistory turns the base price into the final rate for the capture time and price
			// version. With no active contract, the method returns 0.
			rate = this.priceHistory.ApplyRate(flowCaptureTime, priceVersion, basePrice);
		}
		numActivePTContract = activeContract;
		return rate;
	}

	public List<Statistic> GetShares(int contractID, ulong trafficInMB, ulong numBytes)
	{
		return this.flowLoader.GetShares(contractID, trafficInMB, numBytes);
	}

	/// <summary>
	/// Writes one row per key through the stored procedure. Counter values are sent as DBNull, so
	/// each row carries only the charge amount. The charges not written go back to pendingCharges.
	/// </summary>
	public void SaveCharges(object pData)
	{
		SortedList<string, decimal> charges = (SortedList<string, decimal>)pData;
		SqlConnection sqlConnection = new SqlConnection(this.GetConnectionString());
		int i = 0;
		try
		{
			sqlConnection.Open();
			SqlCommand sqlCommand = StoredProcedureFactory.CreateCommand(sqlConnection, StringCache.GetString(888325364), true);
			for (i = 0; i < charges.Count; i++)
			{
				// Fields are read by position from the key built in RecordUsage: 0 is the window
				// id, 1 the usage id, 2 the month start, 4 the version, and 5 the cached string or
				// description. Field 3, the month end, is not sent.
				string[] parts = charges.Keys[i].Split(new char[] { '|' });
				sqlCommand.Parameters[StringCache.GetString(888340363)].Value = int.Parse(parts[0]);
				sqlCommand.Parameters[StringCache.GetString(888340380)].Value = int.Parse(parts[1]);
				int version = int.Parse(parts[4]);
				// A version of 0 is sent as DBNull, and so is field 5 when it equals the cached
				// string.
				sqlCommand.Parameters[StringCache.GetString(888340397)].Value = ((version == 0) ? ((object)DBNull.Value) : ((object)version));
				sqlCommand.Parameters[StringCache.GetString(888325272)].Value = ((parts[5] == StringCache.GetString(888339060)) ? ((object)DBNull.Value) : ((object)parts[5]));
				sqlCommand.Parameters[StringCache.GetString(888340257)].Value = DateTime.ParseExact(parts[2], StringCache.GetString(888340334), null);
				sqlCommand.Parameters[StringCache.GetString(888325298)].Value = DBNull.Value;
				sqlCommand.Parameters[StringCache.GetString(888325195)].Value = charges.Values[i];
				sqlCommand.ExecuteNonQuery();
			}
		}
		catch (Exception ex)
		{
			Logger.Exception(StringCache.GetString(888325209), ex);
			lock (this.pendingCharges)
			{
				// i still points at the row that failed, so that row and every later one go back.
				// Adding to the current value keeps amounts that RecordUsage added meanwhile: a
				// failed 2.00 with 0.30 accrued leaves 2.30.
				for (; i < charges.Count; i++)
				{
					decimal pending;
					this.pendingCharges.TryGetValue(charges.Keys[i], out pending);
					this.pendingCharges[charges.Keys[i]] = pending + charges.Values[i];
				}
			}
		}
		finally
		{
			sqlConnection.Dispose();
		}
	}

	public void FlushBuckets(object state)
	{
		// The counters lock is held for the whole sweep, including every database call, so
		// RecordUsage waits on new keys and on counting bytes until the sweep ends.
		lock (this.trafficCounters)
		{
			try
			{
				SqlConnection sqlConnection = new SqlConnection(this.GetConnectionString());
				try
				{
					sqlConnection.Open();
					SqlCommand sqlCommand = StoredProcedureFactory.CreateCommand(sqlConnection, StringCache.GetString(888325364), true);
					List<KeyValuePair<int, int>> rejected = new List<KeyValuePair<int, int>>();
					for (int i = 0; i < this.trafficCounters.Count; i++)
					{
						string key = this.trafficCounters.Keys[i];
						UlongPair counter = this.trafficCounters.Values[i];
						string[] parts = key.Split(new char[] { '|' });
						// Only counters with a non-zero high part are written. Each row carries
						// that amount and DBNull for the charge.
						if (counter.GetHigh() > 0UL)
						{
							sqlCommand.Parameters[StringCache.GetString(888340363)].Value = int.Parse(parts[0]);
							sqlCommand.Parameters[StringCache.GetString(888340380)].Value = int.Parse(parts[1]);
							int version = int.Parse(parts[4]);
							sqlCommand.Parameters[StringCache.GetString(888340397)].Value = ((version == 0) ? ((object)DBNull.Value) : ((object)version));
							sqlCommand.Parameters[StringCache.GetString(888325272)].Value = ((parts[5] == StringCache.GetString(888339060)) ? ((object)DBNull.Value) : ((object)parts[5]));
							sqlCommand.Parameters[StringCache.GetString(888340257)].Value = DateTime.ParseExact(parts[2], StringCache.GetString(888340334), null);
							sqlCommand.Parameters[StringCache.GetString(888325298)].Value = counter.GetHigh();
							sqlCommand.Parameters[StringCache.GetString(888325195)].Value = DBNull.Value;
							// A timeout leaves the counter untouched, so its high part is sent
							// again on the next sweep. A SqlException rejects the window and usage
							// pair, and other errors are only logged.
							try
							{
								sqlCommand.ExecuteNonQuery();
								// A non-zero first parameter counts as success. The low part then
								// takes the total returned in the byte-count parameter and the
								// high part is cleared, so those bytes are not sent again. A zero
								// counts as a rejection.
								if ((int)sqlCommand.Parameters[0].Value != 0)
								{
									ulong total = Convert.ToUInt64(sqlCommand.Parameters[StringCache.GetString(888325298)].Value);
									this.trafficCounters[key].SetLow(total);
									this.trafficCounters[key].SetHigh(0UL);
								}
								else
								{
									Debug.WriteLine(StringCache.GetString(888325236) + int.Parse(parts[0]) + StringCache.GetString(888325143) + int.Parse(parts[1]));
									rejected.Add(new KeyValuePair<int, int>(int.Parse(parts[0]), int.Parse(parts[1])));
								}
							}
							catch (TimeoutException)
							{
							}
							catch (SqlException)
							{
								Debug.WriteLine(StringCache.GetString(888325153) + int.Parse(parts[0]) + StringCache.GetString(888325143) + int.Parse(parts[1]));
								rejected.Add(new KeyValuePair<int, int>(int.Parse(parts[0]), int.Parse(parts[1])));
							}
							catch (Exception ex)
							{
								Logger.Exception(StringCache.GetString(888325596), ex);
							}
						}
					}
					// For each rejected pair, every counter whose key starts with that window and
					// usage id is dropped, across all months, and the pair's usage aggregator
					// entry is removed.
					foreach (KeyValuePair<int, int> keyValuePair in rejected)
					{
						for (int j = 0; j < this.trafficCounters.Count; j++)
						{
							// The separator after the usage id keeps 1|2 from matching 1|23; the index
							// steps back after a removal, so the next entry is not skipped.
							if (this.trafficCounters.Keys[j].StartsWith(keyValuePair.Key + StringCache.GetString(888340326) + keyValuePair.Value + StringCache.GetString(888340326)))
							{
								this.trafficCounters.RemoveAt(j--);
							}
							this.usageAggregator.RemoveEntry(keyValuePair.Key, keyValuePair.Value);
						}
					}
				}
				finally
				{
					sqlConnection.Dispose();
				}
			}
			catch (Exception ex)
			{
				Logger.Exception(StringCache.GetString(888325526), ex);
			}
		}
	}

	/// <summary>
	/// Saves a snapshot of the pending charges, taken and reset under their lock as the flush timer
	/// does, so the timer does not save them again.
	/// </summary>
	public void FlushAll()
	{
		try
		{
			SortedList<string, decimal> charges;
			lock (this.pendingCharges)
			{
				// The copy includes zero and small amounts, unlike the timer path, so every key
				// gets a row.
				charges = new SortedList<string, decimal>(this.pendingCharges);
				foreach (string key in charges.Keys)
				{
					this.pendingCharges[key] = 0m;
				}
			}
			// Runs on the calling thread, so charges are written before the byte counters are
			// swept. Each step logs its own failures.
			this.SaveCharges(charges);
			this.FlushBuckets(null);
		}
		catch (Exception ex)
		{
			Logger.Exception(StringCache.GetString(888325553), ex);
		}
	}

	private void ReloadCaches(SqlConnection connection)
	{
		DateTime now = DateTime.Now;
		Debug.WriteLine(StringCache.GetString(888325443) + now.ToString(StringCache.GetString(888325392)));
		SqlConnection sqlConnection = new SqlConnection(this.GetConnectionString());
		try
		{
			sqlConnection.Open();
			// Reloads four caches in the same order as InitializeStorage, and the monthly cache is
			// cleared only after all four succeed. When the validator's last error is set, its
			// message, module and method name go into the thrown message.
			if (this.startupValidator.Reload(sqlConnection) > 0)
			{
				Exception ex = this.startupValidator.lastError;
				if (ex != null)
				{
					throw new Exception(string.Format(StringCache.GetString(888325407), ex.Message, ex.TargetSite.Module.Name, ex.TargetSite.Name));
				}
				throw new Exception(StringCache.GetString(888325854));
			}
			else
			{
				if (this.recordStore.Load(sqlConnection) > 0)
				{
					throw new Exception(StringCache.GetString(888325886));
				}
				if (this.deviceChecker.Reload(sqlConnection) > 0)
				{
					throw new Exception(StringCache.GetString(888325796));
				}
				if (this.usageAggregator.LoadEntries(sqlConnection) > 0)
				{
					throw new Exception(StringCache.GetString(888325712));
				}
				lock (this.monthlyBuilder)
				{
					this.monthlyBuilder.ClearCache();
				}
			}
		}
		catch (Exception ex)
		{
			Logger.Exception(StringCache.GetString(888325635), ex);
		}
		finally
		{
			sqlConnection.Dispose();
		}
		Debug.WriteLine(StringCache.GetString(888325656) + DateTime.Now.ToString(StringCache.GetString(888325392)));
	}

	private string connectionString;

	private SqlCommand command = new SqlCommand(StringCache.GetString(888338458));

	/// <summary>
	/// Maps a key to a pair of counts. The low part is seeded from the stored monthly total and
	/// refreshed by FlushBuckets, and the high part is written and then cleared by FlushBuckets.
	/// RecordUsage and FlushBuckets lock this list.
	/// </summary>
	private SortedList<string, UlongPair> trafficCounters = new SortedList<string, UlongPair>();

	/// <summary>
	/// Maps a key to money not yet saved. Keys are never removed here, and amounts reset to 0 when
	/// they are handed to SaveCharges. Every access is made under this list's lock.
	/// </summary>
	private SortedList<string, decimal> pendingCharges = new SortedList<string, decimal>();

	private List<UsageLimit> usageLimits = new List<UsageLimit>();

	private StartupValidator startupValidator = new StartupValidator();

	private RecordStore recordStore = new RecordStore();

	private DeviceChecker deviceChecker = new DeviceChecker();

	private UsageAggregator usageAggregator = new UsageAggregator();

	private MonthlyBuilder monthlyBuilder = new MonthlyBuilder();

	private RecordCounter recordCounter = new RecordCounter();

	private FlowLoader flowLoader = new FlowLoader();

	private TimeBandResolver timeBandResolver = new TimeBandResolver();

	private RateRuleStore rateRuleStore = new RateRuleStore();

	private PriceHistory priceHistory = new PriceHistory();

	private static object sharedLock = new object();

	/// <summary>
	/// Both timers run at 5000 ms until the setters change them. They are wired and started in
	/// InitializeStorage.
	/// </summary>
	private System.Timers.Timer flushTimer = new System.Timers.Timer(5000.0);

	private System.Timers.Timer sweepTimer = new System.Timers.Timer(5000.0);

	private object syncRoot = new object();
}
