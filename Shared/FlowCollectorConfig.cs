using System;
using System.Collections.Generic;
using System.IO;

namespace IPCollector
{
    /// <summary>One collector instance's settings, kept as an XML file beside its logs.</summary>
    public class FlowCollectorConfig
    {
        public enum AggregatorTypeEnum { SQLServer, File, FileDistributor, Aggregator2, StandaloneAggregator, RecordAggregator }
        public enum CompressionModeEnum { none, zip, gzip }
        public enum NewLogPeriodEnum { None, Hour, Day, Month }
        public enum AggregateModeEnum { BOTH_DIRECTIONS, INCOMING_TRAFFIC }

        public string ServiceID = string.Empty;
        public bool IsFileProcessing;
        /// <summary>UDP ports, comma separated.</summary>
        public string Ports = "2055";
        public string BinLogPath = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "FlowCollector"), "BinLogs");
        public string TextLogPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "FlowCollector");
        public long MaxBinFileSize = 10 * 1024 * 1024;
        public NewLogPeriodEnum NewLogPeriod = NewLogPeriodEnum.Day;
        public CompressionModeEnum CompressionMode = CompressionModeEnum.none;
        public LogLevels LogLevel = LogLevels.Info | LogLevels.Warning | LogLevels.Error | LogLevels.Exception;
        public AggregatorTypeEnum AggregateType = AggregatorTypeEnum.StandaloneAggregator;
        public string ConnectionString = string.Empty;
        public int MaxRecordsInBuffer = 5000;
        /// <summary>Milliseconds between flushes to the database.</summary>
        public int DatabaseFlushInterval = 60000;
        public bool RespectTimeZone;
        /// <summary>Records kept: empty keeps all, else "field=value" terms, comma separated (see FilterValidator).</summary>
        public string Filter = string.Empty;
        /// <summary>The aggregator's own settings, serialized XML.</summary>
        public string AggregatorSpecialOptions = string.Empty;
        public List<FlowSource> FlowSources = new List<FlowSource>();
    }

    /// <summary>An exporter that sends flows to the collector.</summary>
    public class FlowSource
    {
        public string Address { get; set; }
        public string Description { get; set; }
        public bool IsActive { get; set; }
    }
}
