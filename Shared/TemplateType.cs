namespace IPCollector
{
    /// <summary>
    /// NetFlow v9 field type numbers (RFC 3954, section 8); values from 128 up are enterprise fields.
    /// SRC_BYTES/DST_BYTES are the flow's incoming and outgoing byte counters (IN_BYTES, OUT_BYTES).
    /// </summary>
    public enum TemplateType
    {
        SRC_BYTES = 1, packet_delta_count = 2, flows = 3, protocol_identifier = 4, ip_class_of_service = 5,
        tcp_control_bits = 6, source_transport_port = 7, source_ipv4_address = 8, source_ipv4_prefix_length = 9,
        ingress_interface = 10, destination_transport_port = 11, destination_ipv4_address = 12,
        destination_ipv4_prefix_length = 13, egress_interface = 14, ip_next_hop_ipv4_address = 15,
        bgp_source_as_number = 16, bgp_destination_as_number = 17, bgp_next_hop_ipv4_address = 18,
        post_mcast_packet_delta_count = 19, post_mcast_octet_delta_count = 20, flow_end_sys_up_time = 21,
        flow_start_sys_up_time = 22, DST_BYTES = 23, post_packet_delta_count = 24, minimum_ip_total_length = 25,
        maximum_ip_total_length = 26, source_ipv6_address = 27, destination_ipv6_address = 28,
        source_ipv6_prefix_length = 29, destination_ipv6_prefix_length = 30, flow_label_ipv6 = 31,
        icmp_type_code_ipv4 = 32, igmp_type = 33, sampling_interval = 34, sampling_algorithm = 35,
        flow_active_timeout = 36, flow_idle_timeout = 37, engine_type = 38, engine_id = 39,
        exported_octet_total_count = 40, exported_message_total_count = 41, exported_flow_record_total_count = 42,
        source_ipv4_prefix = 44, destination_ipv4_prefix = 45, mpls_top_label_type = 46,
        mpls_top_label_ipv4_address = 47, sampler_id = 48, sampler_mode = 49, sampler_random_interval = 50,
        minimum_ttl = 52, maximum_ttl = 53, fragment_identification = 54, post_ip_class_of_service = 55,
        SourceMacAddress = 56, post_destination_mac_address = 57, vlan_id = 58, post_vlan_id = 59,
        ip_version = 60, flow_direction = 61, ip_next_hop_ipv6_address = 62, bgp_next_hop_ipv6_address = 63,
        ipv6_extension_headers = 64, mpls_top_label_stack_section = 70, mpls_label_stack_section2 = 71,
        mpls_label_stack_section3 = 72, mpls_label_stack_section4 = 73, mpls_label_stack_section5 = 74,
        mpls_label_stack_section6 = 75, mpls_label_stack_section7 = 76, mpls_label_stack_section8 = 77,
        mpls_label_stack_section9 = 78, mpls_label_stack_section10 = 79, DestinationMacAddress = 80,
        post_source_mac_address = 81, interface_name = 82, interface_description = 83, sampler_name = 84,
        octet_total_count = 85, packet_total_count = 86, fragment_offset = 88, forwarding_status = 89
    }
}
