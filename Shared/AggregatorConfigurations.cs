using System.Collections.Generic;
using IPCollector;

namespace FlowCollector.Aggregator.Standalone
{
    /// <summary>The standalone aggregator's options: the record fields that make up its key.</summary>
    public class StandaloneAggregatorConfiguration
    {
        /// <summary>TemplateType names.</summary>
        public List<string> AggregateKeyFields = new List<string>();
        public QuataRo.FlowCollector.Storage.StorageProperties Storage;
    }

    /// <summary>How two values of one field are merged.</summary>
    public enum AggregationType { None, Sum }

    /// <summary>The fields of a NetFlow v5 record, as their v9 field numbers.</summary>
    public enum TemplateV5Fields
    {
        SRC_BYTES = TemplateType.SRC_BYTES, packet_delta_count = TemplateType.packet_delta_count,
        protocol_identifier = TemplateType.protocol_identifier, ip_class_of_service = TemplateType.ip_class_of_service,
        tcp_control_bits = TemplateType.tcp_control_bits, source_transport_port = TemplateType.source_transport_port,
        source_ipv4_address = TemplateType.source_ipv4_address, source_ipv4_prefix_length = TemplateType.source_ipv4_prefix_length,
        ingress_interface = TemplateType.ingress_interface, destination_transport_port = TemplateType.destination_transport_port,
        destination_ipv4_address = TemplateType.destination_ipv4_address, destination_ipv4_prefix_length = TemplateType.destination_ipv4_prefix_length,
        egress_interface = TemplateType.egress_interface, ip_next_hop_ipv4_address = TemplateType.ip_next_hop_ipv4_address,
        bgp_source_as_number = TemplateType.bgp_source_as_number, bgp_destination_as_number = TemplateType.bgp_destination_as_number,
        flow_end_sys_up_time = TemplateType.flow_end_sys_up_time, flow_start_sys_up_time = TemplateType.flow_start_sys_up_time
    }
}

namespace QuataRo.FlowCollector.Storage
{
    /// <summary>Where the standalone aggregator stores its results; the collector writes it with its defaults.</summary>
    public class StorageProperties
    {
    }
}
