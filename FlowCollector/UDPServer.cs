/*
 * Receives UDP datagrams asynchronously on every IPv4 interface and passes each to the subclass's
 * PacketReceived. Start binds the socket and posts one receive; each completion posts the next
 * before handling its own datagram. Stop clears the shared socket field before closing, which ends
 * the receive loop.
 */
using System;
using System.Net;
using System.Net.Sockets;

/// <summary>One received datagram and its sender.</summary>
public sealed class UDPPacketBuffer
{
    /// <summary>
    /// Large enough for any UDP payload, so no datagram is cut short.
    /// </summary>
    public byte[] Data = new byte[65536];
    public int DataLength;
    /// <summary>
    /// The receive call overwrites this with the sender's address.
    /// </summary>
    public EndPoint RemoteEndPoint = new IPEndPoint(IPAddress.Any, 0);
}

namespace QuataRo.FlowCollector.Protocols
{
    /// <summary>Listens on a UDP port and hands each datagram to PacketReceived on a pool thread.</summary>
    public abstract class UDPServer
    {
        private readonly int port;
        private Socket socket;

        protected UDPServer(int port)
        {
            this.port = port;
        }

        protected abstract void PacketReceived(UDPPacketBuffer buffer);

        protected abstract void PacketSent(UDPPacketBuffer buffer, int numBytes);

        public void Start()
        {
            socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            socket.Bind(new IPEndPoint(IPAddress.Any, port));
            Receive(socket);
        }

        public void Stop()
        {
            Socket s = socket;
            // OnReceived reads this field, so once it is null, later completions return without
            // posting another receive.
            socket = null;
            if (s != null)
                s.Close();
        }

        private void Receive(Socket s)
        {
            // Each receive gets a fresh buffer, so the next datagram cannot overwrite one still
            // being handled.
            UDPPacketBuffer buffer = new UDPPacketBuffer();
            try
            {
                s.BeginReceiveFrom(buffer.Data, 0, buffer.Data.Length, SocketFlags.None, ref buffer.RemoteEndPoint, OnReceived, buffer);
            }
            catch (ObjectDisposedException)
            {
            }
        }

        private void OnReceived(IAsyncResult result)
        {
            Socket s = socket;
            if (s == null)
                return;
            UDPPacketBuffer buffer = (UDPPacketBuffer)result.AsyncState;
            try
            {
                buffer.DataLength = s.EndReceiveFrom(result, ref buffer.RemoteEndPoint);
            }
            catch (ObjectDisposedException)
            {
                return;
            }
            catch (SocketException)
            {
                // A failed receive is dropped and listening continues.
                Receive(s);
                return;
            }
            // The next receive is posted first, so datagrams are taken in while this one is handled.
            Receive(s);
            PacketReceived(buffer);
        }
    }
}
