using System.Threading;

/// <summary>
/// Aggregator2: takes the stored records as they are into the database through FlowRecordStore.
/// </summary>
public sealed class FlowAggregator2 : CollectorBase
{
	private FlowsStorage storage;

	private FlowRecordStore store;

	private Thread processThread;

	private volatile bool running;

	public FlowAggregator2(FlowsStorage a, ManualResetEvent b)
		: base(a, b)
	{
		storage = a;
	}

	public override bool Start()
	{
		if (running)
		{
			Logger.Error("Already started");
			return false;
		}
		store = new FlowRecordStore(GetConfig().ConnectionString);
		running = true;
		processThread = new Thread(ProcessLoop) { Name = "Processor", IsBackground = true };
		processThread.Start();
		return true;
	}

	public override bool Stop()
	{
		running = false;
		if (processThread != null)
		{
			processThread.Join();
			store.Stop();
			// What the store still buffers goes out now, as FlowAggregator flushes on stop.
			store.Flush();
		}
		return true;
	}

	public override bool IsRunning()
	{
		return running;
	}

	private void ProcessLoop()
	{
		while (running)
		{
			Thread.Sleep(500);
			foreach (FlowRecord record in storage.GetRecords())
			{
				store.AddRecord(record);
			}
		}
	}
}
