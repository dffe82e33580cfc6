/*
 * Receives flow-export packets over UDP on one or more configured ports, appends each raw packet
 * to a rotating binary log, parses it into flow records that pass the configured filter into a
 * FlowsStorage, and for the record aggregator streams each stored record as text to TCP clients.
 * In file-processing mode, Start instead replays log files named on the command line through the
 * same parser on a background thread. Each logged packet is an address length, the address bytes,
 * a data length and the data, which is exactly what the replay loop reads back. SetConfig must be
 * called before Start, since nearly every method reads the config.
 */
using Ionic.Zip;
using Ionic.Zlib;
using IPCollector;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

/// <summary>
/// Packet handlers share binWriter, binStream, binFileSize and nextLogTime, which are guarded by
/// the static syncRoot, so that lock is shared by every instance of the class.
/// </summary>
public sealed class NetFlowCollector
{
	/// <summary>
	/// One receiver per entry in the configured Ports list; filled by Start and emptied by Stop.
	/// </summary>
	private List<UdpCollector> collectors;

	private TcpBroadcaster broadcaster;

	/// <summary>
	/// Set through the ref parameter of OpenBinStream each time a log is opened.
	/// </summary>
	private string binFileName;

	/// <summary>
	/// Advanced one period from its previous value on rotation, not from the current time.
	/// </summary>
	private DateTime nextLogTime;

	private Stream binStream;

	private BinaryWriter binWriter;

	/// <summary>
	/// Counts only packet data bytes written since the current log was opened; the length prefixes
	/// and address bytes are not included.
	/// </summary>
	private long binFileSize;

	private ManualResetEvent stopEvent;

	private FlowsStorage storage;

	private FlowReader reader;

	/// <summary>
	/// Set by Start, cleared by Stop or when the replay thread finishes.
	/// </summary>
	private bool running = false;

	private EventHandler statusChanged;

	/// <summary>
	/// Read by every live packet handler, so it must be assigned before Start.
	/// </summary>
	public List<IPAddress> IgnoredAddresses;

	/// <summary>
	/// Exporters that already produced a flow source entry; the list is also its own lock object.
	/// </summary>
	private List<IPAddress> knownSources = new List<IPAddress>();

	private IPCollector.FlowCollectorConfig config;

	private static readonly object syncRoot = new object();

	public NetFlowCollector(FlowsStorage storage, ManualResetEvent stopEvent)
	{
		this.stopEvent = stopEvent;
		this.storage = storage;
	}

	/// <summary>
	/// Lock-free add: combines the handler into the current delegate and retries until
	/// CompareExchange finds the field unchanged, so a concurrent subscribe or unsubscribe is not
	/// lost.
	/// </summary>
	public void SubscribeStatusChanged(EventHandler handler)
	{
		EventHandler current = statusChanged;
		EventHandler expected;
		do
		{
			expected = current;
			EventHandler value = (EventHandler)Delegate.Combine(expected, handler);
			current = Interlocked.CompareExchange(ref statusChanged, value, expected);
		}
		while (current != expected);
	}

	/// <summary>
	/// Same retry loop as SubscribeStatusChanged; removing a handler that was never added leaves
	/// the delegate unchanged.
	/// </summary>
	public void UnsubscribeStatusChanged(EventHandler handler)
	{
		EventHandler current = statusChanged;
		EventHandler expected;
		do
		{
			expected = current;
			EventHandler value = (EventHandler)Delegate.Remove(expected, handler);
			current = Interlocked.CompareExchange(ref statusChanged, value, expected);
		}
		while (current != expected);
	}

	private string GetServiceId()
	{
		return GetConfig().ServiceID;
	}

	public IPCollector.FlowCollectorConfig GetConfig()
	{
		return config;
	}

	public void SetConfig(IPCollector.FlowCollectorConfig value)
	{
		config = value;
	}

	/// <summary>
	/// Returns null for any other aggregator type, or after logging when the broadcaster fails to
	/// start; callers test for null.
	/// </summary>
	private TcpBroadcaster CreateBroadcaster()
	{
		if (GetConfig().AggregateType != IPCollector.FlowCollectorConfig.AggregatorTypeEnum.RecordAggregator)
		{
			return null;
		}
		try
		{
			TcpBroadcaster result = new TcpBroadcaster();
			result.StartAccepting();
			Logger.Status(Labels.GetLabel02());
			return result;
		}
		catch (Exception ex)
		{
			Logger.Exception(StringCache.GetString(888333516), ex);
			return null;
		}
	}

	/// <summary>
	/// Example: with Day and 10:00 today it returns 10:00 tomorrow; any other period moves fifty
	/// years ahead, so only the size limit triggers rotation.
	/// </summary>
	private DateTime GetNextLogTime(DateTime time)
	{
		switch (GetConfig().NewLogPeriod)
		{
		case IPCollector.FlowCollectorConfig.NewLogPeriodEnum.Hour:
			return time.AddHours(1.0);
		case IPCollector.FlowCollectorConfig.NewLogPeriodEnum.Day:
			return time.AddDays(1.0);
		case IPCollector.FlowCollectorConfig.NewLogPeriodEnum.Month:
			return time.AddMonths(1);
		default:
			return time.AddYears(50);
		}
	}

	public void Start()
	{
		if (GetConfig().IsFileProcessing)
		{
			Thread thread = new Thread((ThreadStart)delegate
			{
				Thread.Sleep(1000);
				reader = new FlowReader();
				// The first three command-line arguments are dropped, so at least three must
				// exist; every remaining argument is treated as a log file path.
				List<string> list = new List<string>(Environment.GetCommandLineArgs());
				list.RemoveAt(0);
				list.RemoveAt(0);
				list.RemoveAt(0);
				foreach (string item in list)
				{
					// Paths that do not exist are skipped without a message.
					if (File.Exists(item))
					{
						using (Stream stream = OpenReadStream(item))
						{
							BinaryReader binaryReader = new BinaryReader(stream);
							int packetCount = 0;
							DateTime now = DateTime.Now;
							try
							{
								while (true)
								{
									packetCount++;
									// A read past the end throws EndOfStreamException, which is
									// the normal way the loop ends at the end of a file; packetCount then
									// counts one attempt more than the packets read.
									int count = binaryReader.ReadInt32();
									// At the end of the stream ReadBytes returns fewer bytes
									// instead of throwing.
									byte[] ip = binaryReader.ReadBytes(count);
									int length = binaryReader.ReadInt32();
									byte[] data = binaryReader.ReadBytes(length);
									if (data == null)
									{
										break;
									}
									ParsePacket(data, length, new IPAddress(ip), storage);
									// Example: with MaxRecordsInBuffer 100, once storage holds
									// more than 1000 records the reader sleeps one second after
									// each packet, giving consumers time to drain it.
									if (storage.RecordsCount > GetConfig().MaxRecordsInBuffer * 10)
									{
										Logger.Info(string.Format(StringCache.GetString(888333655), storage.RecordsCount));
										Thread.Sleep(1000);
									}
								}
							}
							catch (EndOfStreamException)
							{
							}
							catch (Exception ex)
							{
								Logger.Exception(ex);
							}
							Logger.Info(string.Format(StringCache.GetString(888333582), item, DateTime.Now - now, packetCount));
						}
					}
				}
				// Tells storage that no more records will arrive, after every file has been read.
				storage.IsCollectorTerminated = true;
				running = false;
			});
			thread.Name = StringCache.GetString(888333539);
			thread.IsBackground = true;
			thread.Start();
			// Set as soon as the thread starts, before any file has been read.
			running = true;
			return;
		}
		reader = new FlowReader();
		broadcaster = CreateBroadcaster();
		nextLogTime = GetNextLogTime(DateTime.Now);
		// A null previous stream opens the first log without closing anything.
		binStream = OpenBinStream(null, ref binFileName);
		binWriter = new BinaryWriter(binStream);
		collectors = new List<UdpCollector>();
		char[] separator = new char[1] { ',' };
		// Each comma-separated entry is converted on its own; one that is not a number is logged
		// as critical and skipped while the other ports are still used.
		string[] ports = GetConfig().Ports.Split(separator);
		foreach (string portText in ports)
		{
			try
			{
				int port = Convert.ToInt32(portText);
				UdpCollector collector = new UdpCollector(port);
				collector.AddReceivedHandler(delegate(UDPPacketBuffer packet)
				{
					try
					{
						IPEndPoint exporter = (IPEndPoint)packet.RemoteEndPoint;
						// Four bytes for IPv4 and sixteen for IPv6, written with their length so
						// replay can rebuild the address.
						byte[] addressBytes = exporter.Address.GetAddressBytes();
						// The first packet from an address not ignored and not yet seen adds it to
						// the configured sources as inactive and raises statusChanged once; packets are
						// handled side by side, so the lock keeps a second one from adding it again.
						lock (knownSources)
						if (!IgnoredAddresses.Contains(exporter.Address) && !knownSources.Contains(exporter.Address))
						{
							Logger.Status(string.Format(StringCache.GetString(888333328), exporter.Address));
							knownSources.Add(exporter.Address);
							List<IPCollector.FlowSource> flowSources = GetConfig().FlowSources;
							IPCollector.FlowSource flowSource = new IPCollector.FlowSource();
							flowSource.Address = exporter.Address.ToString();
							flowSource.Description = string.Empty;
							flowSource.IsActive = false;
							flowSources.Add(flowSource);
							// Read once, so a handler removed meanwhile cannot leave a null to call.
							EventHandler changed = statusChanged;
							if (changed != null)
							{
								changed(this, new EventArgs());
							}
						}
						// Keeps the four fields of one packet contiguous in the log and stops two
						// receivers from rotating at once.
						object obj = syncRoot;
						Monitor.Enter(obj);
						try
						{
							try
							{
								// Empty packets are not logged but are still passed to ParsePacket
								// below.
								if (packet.DataLength > 0)
								{
									binWriter.Write(addressBytes.Length);
									binWriter.Write(addressBytes);
									binWriter.Write(packet.DataLength);
									binWriter.Write(packet.Data, 0, packet.DataLength);
								}
							}
							catch (Exception ex)
							{
								Logger.Exception(ex);
							}
							try
							{
								binFileSize += packet.DataLength;
							}
							catch
							{
							}
							// Example: with MaxBinFileSize 1000000, the packet that pushes the
							// count past it stays in the old file and the next packet goes to a
							// new one with the count reset to zero.
							if (binFileSize > GetConfig().MaxBinFileSize || DateTime.Now > nextLogTime)
							{
								// Closing the writer flushes its buffer into the stream before the
								// stream is replaced.
								binWriter.Close();
								nextLogTime = GetNextLogTime(nextLogTime);
								binStream = OpenBinStream(binStream, ref binFileName);
								binWriter = new BinaryWriter(binStream);
							}
						}
						finally
						{
							Monitor.Exit(obj);
						}
						// Runs after the lock is released, so other receivers can log while this
						// packet is parsed.
						ParsePacket(packet.Data, packet.DataLength, exporter.Address, storage);
						// Only the record aggregator streams text to clients; the broadcaster is
						// created only for that type, and is null when it could not start.
						if (GetConfig().AggregateType != IPCollector.FlowCollectorConfig.AggregatorTypeEnum.RecordAggregator || broadcaster == null)
						{
							return;
						}
						// Every record in the copy is formatted as one line and sent to all
						// clients.
						List<FlowRecord> list = storage.GetRecordsCopy();
						if (list != null && list.Count > 0)
						{
							try
							{
								for (int i = 0; i < list.Count; i++)
								{
									string value = string.Format(StringCache.GetString(888333375), list[i].FlowExporter, list[i].InputInterfaceID, list[i].OutputInterfaceID, list[i].srcIP, list[i].dstIP, list[i].SrcPort, list[i].DstPort, list[i].inBytes, list[i].outBytes, list[i].InPKTS, list[i].OutPKTS, list[i].ProtocolID, list[i].GetDeltaSeconds(), list[i].RecordDate.ToString(StringCache.GetString(888333697)));
									broadcaster.Broadcast(value);
								}
							}
							catch (Exception ex)
							{
								Logger.Exception(StringCache.GetString(888333721), ex);
							}
						}
					}
					catch (Exception ex)
					{
						// Any failure is logged and only this packet is lost; the receiver keeps
						// running.
						Logger.Exception(StringCache.GetString(888333639), ex);
					}
				});
				collectors.Add(collector);
			}
			catch (Exception ex)
			{
				Logger.CriticalError<string>(StringCache.GetString(888333567), portText, ex.Message);
			}
		}
		// Lists only the ports whose receiver actually started.
		List<string> listeningPorts = new List<string>();
		foreach (UdpCollector item in collectors)
		{
			try
			{
				item.Start();
				listeningPorts.Add(item.GetPort().ToString());
			}
			catch (Exception ex)
			{
				Logger.CriticalError<string>(StringCache.GetString(888333567), item.GetPort().ToString(), ex.Message);
			}
		}
		running = true;
		Logger.Status<string>(StringCache.GetString(888333478), string.Join(StringCache.GetString(888333423), listeningPorts.ToArray()));
		// When no port could be opened the whole application exits.
		if (listeningPorts.Count == 0)
		{
			Application.Exit();
		}
	}

	public void Stop()
	{
		running = false;
		if (collectors != null && collectors.Count > 0)
		{
			collectors.ForEach(delegate(UdpCollector collector)
			{
				collector.Stop();
			});
			collectors.Clear();
		}
		if (broadcaster != null)
		{
			broadcaster.Stop();
		}
		Thread.Sleep(10000);
		// Null when Start ran in file-processing mode or was never called.
		if (binWriter != null)
		{
			binWriter.Close();
			binStream.Close();
			binStream.Dispose();
		}
		Logger.Status(StringCache.GetString(888333431));
	}

	public bool IsRunning()
	{
		return running;
	}

	/// <summary>
	/// Pins the buffer so FlowReader can read through a fixed pointer; length gives how many bytes
	/// of it are valid. Records that fail the configured filter are dropped, and a parse failure is
	/// logged.
	/// </summary>
	private void ParsePacket(byte[] data, int length, IPAddress address, FlowsStorage target)
	{
		IntPtr pointer = IntPtr.Zero;
		GCHandle gCHandle = GCHandle.Alloc(data, GCHandleType.Pinned);
		try
		{
			pointer = gCHandle.AddrOfPinnedObject();
			List<FlowRecord> list = reader.ParseFlowPacket(pointer, length, address);
			foreach (FlowRecord item in list)
			{
				if (FlowRecordExtensions.FilterValidator.TestPacket(GetConfig().Filter, item))
				{
					target.AddRecord(item);
				}
			}
		}
		catch (Exception ex)
		{
			Logger.Exception(ex);
		}
		// Placed after the catch so the pin is released whether or not parsing threw.
		gCHandle.Free();
	}

	/// <summary>
	/// Chooses the name format by compression mode, creates the log directory if needed, and fills
	/// the format with the service ID and the current time.
	/// </summary>
	private string BuildBinFileName()
	{
		string format = string.Empty;
		switch (GetConfig().CompressionMode)
		{
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.none:
			format = AppInfo.GetPlainFileNameFormat();
			break;
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.zip:
			format = AppInfo.GetZipFileNameFormat();
			break;
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.gzip:
			format = AppInfo.GetGzipFileNameFormat();
			break;
		default:
			format = AppInfo.GetPlainFileNameFormat();
			break;
		}
		PathHelpers.EnsurePathExists(GetConfig().BinLogPath);
		return Path.Combine(GetConfig().BinLogPath, string.Format(format, GetServiceId(), DateTime.Now.ToString(StringCache.GetString(888333622))));
	}

	/// <summary>
	/// Closes the previous stream, builds a new time-stamped file name and resets the size counter
	/// before opening the stream for the current compression mode. A file of that name is appended
	/// to, so a rotation within the same timestamp keeps what it holds.
	/// </summary>
	private Stream OpenBinStream(Stream previous, ref string fileName)
	{
		if (previous != null)
		{
			previous.Close();
			previous.Dispose();
		}
		fileName = BuildBinFileName();
		binFileSize = 0L;
		switch (GetConfig().CompressionMode)
		{
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.none:
			return new FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read);
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.zip:
		{
			ZipOutputStream zipOutputStream = new ZipOutputStream(fileName);
			zipOutputStream.CompressionLevel = CompressionLevel.BestSpeed;
			// All packets of one log go into this single entry.
			zipOutputStream.PutNextEntry(AppInfo.GetZipEntryName());
			return zipOutputStream;
		}
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.gzip:
		{
			return new GZipStream(new FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read), CompressionMode.Compress, false);
		}
		default:
			return new FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read);
		}
	}

	/// <summary>
	/// Decompression follows the current CompressionMode, not the file's name, so replayed files
	/// must have been written in the same mode. For zip only the first entry is read.
	/// </summary>
	private Stream OpenReadStream(string fileName)
	{
		switch (GetConfig().CompressionMode)
		{
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.none:
			return new FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read);
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.zip:
		{
			ZipInputStream zipInputStream = new ZipInputStream(fileName);
			zipInputStream.GetNextEntry();
			return zipInputStream;
		}
		case IPCollector.FlowCollectorConfig.CompressionModeEnum.gzip:
		{
			return new GZipStream(new FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read), CompressionMode.Decompress, false);
		}
		default:
			return new FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read);
		}
	}
}
