/*
 * Value key for one flow record: source and destination address and port, protocol and a
 * timestamp. Equality and hashing cover all six fields, so the key can index hash-based
 * collections.
 */
using System;

public struct FlowKey
{
    public uint sourceAddress;
    public ushort sourcePort;
    public uint destinationAddress;
    public ushort destinationPort;
    public byte protocol;
    public DateTime timestamp;
    public override int GetHashCode()
    {
        // XOR ignores order, so a key and its mirror with source and destination swapped hash
        // alike. Equals still tells them apart.
        return (((((this.destinationAddress.GetHashCode() ^ this.sourceAddress.GetHashCode()) ^ this.sourcePort.GetHashCode()) ^ this.destinationPort.GetHashCode()) ^ this.protocol.GetHashCode()) ^ this.timestamp.GetHashCode());
    }

    public override bool Equals(object obj)
    {
        FlowKey data = (FlowKey) obj;
        return (((((this.destinationAddress == data.destinationAddress) && (this.destinationPort == data.destinationPort)) && ((this.sourceAddress == data.sourceAddress) && (this.sourcePort == data.sourcePort))) && (this.protocol == data.protocol)) && (this.timestamp == data.timestamp));
    }
}
