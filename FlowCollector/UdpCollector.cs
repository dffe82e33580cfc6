/*
 * Wraps a UDP server on a fixed port and passes each received or sent datagram to delegate chains
 * that callers add and remove at run time. The chains change without locks and are read once per
 * packet, so handlers can be added or removed while packets flow, before or after the server
 * starts.
 */
using QuataRo.FlowCollector.Protocols;
using System;
using System.Threading;

public sealed class UdpCollector : UDPServer
{
    private PacketHandler receivedHandler;
    private PacketSentHandler sentHandler;
    /// <summary>
    /// Kept only so GetPort can report it; the base class is given the same value.
    /// </summary>
    private int port;

    internal UdpCollector(int port) : base(port)
    {
        this.port = port;
    }

    public void AddReceivedHandler(PacketHandler func)
    {
        PacketHandler expected;
        PacketHandler current = this.receivedHandler;
        do
        {
            // Compare-and-swap loop: build the combined chain from the value read and store it
            // only if the field still holds that value. Otherwise retry with the newer chain, so
            // concurrent adds are never lost.
            expected = current;
            PacketHandler value = (PacketHandler) Delegate.Combine(expected, func);
            current = Interlocked.CompareExchange<PacketHandler>(ref this.receivedHandler, value, expected);
        }
        while ((object) current != (object) expected);
    }

    public void AddSentHandler(PacketSentHandler func)
    {
        PacketSentHandler expected;
        PacketSentHandler current = this.sentHandler;
        do
        {
            expected = current;
            PacketSentHandler value = (PacketSentHandler) Delegate.Combine(expected, func);
            current = Interlocked.CompareExchange<PacketSentHandler>(ref this.sentHandler, value, expected);
        }
        while ((object) current != (object) expected);
    }

    public void RemoveReceivedHandler(PacketHandler func)
    {
        PacketHandler expected;
        PacketHandler current = this.receivedHandler;
        do
        {
            expected = current;
            // Removing a handler that is not in the chain leaves the chain unchanged. Removing the
            // last one sets the field to null, and received packets are then dropped.
            PacketHandler value = (PacketHandler) Delegate.Remove(expected, func);
            current = Interlocked.CompareExchange<PacketHandler>(ref this.receivedHandler, value, expected);
        }
        while ((object) current != (object) expected);
    }

    public void RemoveSentHandler(PacketSentHandler func)
    {
        PacketSentHandler expected;
        PacketSentHandler current = this.sentHandler;
        do
        {
            expected = current;
            PacketSentHandler value = (PacketSentHandler) Delegate.Remove(expected, func);
            current = Interlocked.CompareExchange<PacketSentHandler>(ref this.sentHandler, value, expected);
        }
        while ((object) current != (object) expected);
    }

    protected override void PacketReceived(UDPPacketBuffer buffer)
    {
        // With no handler registered the packet is dropped and nothing is logged. The chain is read
        // once, so a handler removed meanwhile cannot leave a null to call.
        PacketHandler handler = this.receivedHandler;
        if (handler != null)
        {
            Logger.Debug<string>("UDPListener: UDP packet received. Datagram length = {0}, remote endpoint = {1}", buffer.DataLength.ToString(), buffer.RemoteEndPoint.ToString());
            handler(buffer);
        }
    }

    protected override void PacketSent(UDPPacketBuffer buffer, int numBytes)
    {
        PacketSentHandler handler = this.sentHandler;
        if (handler != null)
        {
            // The byte count the base server reports for this send goes to every handler in the
            // chain.
            handler(buffer, numBytes);
        }
    }

    public void StartServer()
    {
        // Start and Stop go straight to the base server; this class adds no state of its own
        // around them.
        base.Start();
    }

    public void StopServer()
    {
        base.Stop();
    }

    public int GetPort()
    {
        return this.port;
    }

    public delegate void PacketHandler(UDPPacketBuffer buffer);

    public delegate void PacketSentHandler(UDPPacketBuffer buffer, int bytesSent);
}
