using System;
using System.IO;
using System.IO.Pipes;
using System.Text;

namespace NamedPipes
{
    /// <summary>
    /// Listens on a named pipe (a Unix socket under Mono) for one client at a time; each line of
    /// text a client writes (UTF-8, newline-terminated) is raised as MessageReceived.
    /// </summary>
    public sealed class Server
    {
        public delegate void MessageReceivedHandler(Client sender, string message);

        public event MessageReceivedHandler MessageReceived;

        public string PipeName { get; set; }

        private volatile NamedPipeServerStream stream;

        public void Start()
        {
            Listen();
        }

        public void Stop()
        {
            NamedPipeServerStream current = stream;
            stream = null;
            if (current != null)
                current.Dispose();
        }

        private void Listen()
        {
            NamedPipeServerStream next = new NamedPipeServerStream(PipeName, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
            stream = next;
            next.BeginWaitForConnection(OnConnected, next);
        }

        private void OnConnected(IAsyncResult result)
        {
            NamedPipeServerStream current = (NamedPipeServerStream)result.AsyncState;
            try
            {
                current.EndWaitForConnection(result);
                using (StreamReader reader = new StreamReader(current, Encoding.UTF8))
                {
                    Client client = new Client();
                    string line;
                    while ((line = reader.ReadLine()) != null)
                        MessageReceived?.Invoke(client, line);
                }
            }
            catch (ObjectDisposedException)
            {
                return;
            }
            catch (IOException)
            {
            }
            finally
            {
                current.Dispose();
            }
            // The next client is awaited on a new instance, unless Stop came meanwhile.
            if (stream == current)
                Listen();
        }

        /// <summary>The connected client that sent a message.</summary>
        public sealed class Client
        {
        }
    }
}
