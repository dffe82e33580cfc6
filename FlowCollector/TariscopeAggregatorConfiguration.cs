using IPCollector;

namespace FlowCollector.Aggregator.Tariscope
{
    /// <summary>Time slots that FlowAggregator merges flows into, finest first.</summary>
    public enum AggregateTimeModeEnum { Exact, Minute, TenMinutes, Hourly, Daily }

    /// <summary>FlowAggregator's options, read from the config's AggregatorSpecialOptions.</summary>
    public class TariscopeAggregatorConfiguration
    {
        public FlowCollectorConfig.AggregateModeEnum AggregateMode = FlowCollectorConfig.AggregateModeEnum.BOTH_DIRECTIONS;
        public bool AggregatePort = true;
        public bool AggregateProtocol;
        public AggregateTimeModeEnum AggregateTime = AggregateTimeModeEnum.Hourly;
        public bool OnlineCharging;
    }
}
