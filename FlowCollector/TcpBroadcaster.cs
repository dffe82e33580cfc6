/*
 * Sends text to every TCP client that connects on a port, which is 10888 unless the constructor is
 * given another. The constructor binds and starts the listener. StartAccepting then runs a
 * background thread that accepts clients and adds them to the shared list under syncRoot.
 * Broadcast encodes the text plus an appended suffix as ASCII and writes it to each connected
 * client under the same lock. Stop aborts that thread, empties the list and stops the listener.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Threading;

public sealed class TcpBroadcaster
{
	private TcpListener listener;

	private List<TcpClient> clients;

	private Thread acceptThread;

	private int port = 10888;

	private object syncRoot = new object();

	public TcpBroadcaster()
	{
		this.StartListener();
	}

	public TcpBroadcaster(int portNo)
	{
		this.port = portNo;
		this.StartListener();
	}

	private void StartListener()
	{
		this.listener = new TcpListener(IPAddress.Any, this.port);
		this.listener.Start();
		this.clients = new List<TcpClient>();
	}

	public void StartAccepting()
	{
		this.acceptThread = new Thread(new ThreadStart(this.AcceptLoop));
		this.acceptThread.IsBackground = true;
		this.acceptThread.Start();
	}

	/// <summary>
	/// Clears the client list and closes the listener, so a new broadcaster can take the port; the
	/// client sockets stay open.
	/// </summary>
	public void Stop()
	{
		if (this.acceptThread != null)
		{
			if (this.acceptThread.ThreadState != ThreadState.Aborted)
			{
				this.acceptThread.Abort();
			}
		}
		lock (this.syncRoot)
		{
			this.clients.Clear();
		}
		this.listener.Stop();
	}

	private void AcceptLoop()
	{
		TcpClient tcpClient = null;
		try
		{
			while (true)
			{
				try
				{
					tcpClient = this.listener.AcceptTcpClient();
					// The one-second send timeout limits how long a stalled client can hold
					// syncRoot, and with it Broadcast.
					tcpClient.SendTimeout = 1000;
					lock (this.syncRoot)
					{
						this.clients.Add(tcpClient);
					}
				}
				catch (ThreadAbortException)
				{
					return;
				}
				catch (Exception)
				{
				}
			}
		}
		catch (ThreadAbortException)
		{
		}
	}

	public void Broadcast(string text)
	{
		byte[] bytes = Encoding.ASCII.GetBytes(text + StringCache.GetString(888333508));
		lock (this.syncRoot)
		for (int i = 0; i < this.clients.Count; i++)
		{
			try
			{
				if (this.clients[i].Connected)
				{
					this.clients[i].GetStream().Write(bytes, 0, bytes.Length);
				}
			}
			catch (IOException)
			{
			}
			catch (SocketException)
			{
			}
			catch (Exception)
			{
			}
		}
	}
}
