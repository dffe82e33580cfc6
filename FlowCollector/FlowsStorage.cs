using System.Collections.Generic;

/// <summary>The parsed records waiting for the aggregator, shared between the receiving threads and it.</summary>
public sealed class FlowsStorage
{
    private readonly object sync = new object();
    private List<FlowRecord> records = new List<FlowRecord>();

    /// <summary>Set when file replay has read every file.</summary>
    public volatile bool IsCollectorTerminated;

    public int RecordsCount
    {
        get { lock (sync) return records.Count; }
    }

    public void AddRecord(FlowRecord record)
    {
        lock (sync)
            records.Add(record);
    }

    /// <summary>Takes every waiting record out.</summary>
    public List<FlowRecord> GetRecords()
    {
        lock (sync)
        {
            List<FlowRecord> taken = records;
            records = new List<FlowRecord>();
            return taken;
        }
    }

    /// <summary>A copy of the waiting records; they stay for the aggregator.</summary>
    public List<FlowRecord> GetRecordsCopy()
    {
        lock (sync)
            return new List<FlowRecord>(records);
    }
}
