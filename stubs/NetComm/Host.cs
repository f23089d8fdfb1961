// Stand-in for the NetComm TCP host (NetComm.Host), written from the calls of 027's knob box controller
// (App/KnobControl/KnobController.vb): a TcpListener on the given port, one connection per user.
// Wire format of this stand-in: every frame is a 4-byte little-endian length followed by its bytes; the first
// frame a client sends is its user ID (ASCII), the following ones are its data.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace NetComm
{
    public class Host
    {
        public delegate void DataReceivedEventHandler(string ID, byte[] Data);
        public delegate void DataTransferredEventHandler(string Sender, string Recipient, byte[] Data);
        public delegate void ConnectionEventHandler(string id);
        public delegate void ErrorEventHandler(Exception ex);

        public event DataReceivedEventHandler DataReceived;
        public event DataTransferredEventHandler DataTransferred;
        public event ConnectionEventHandler OnConnection;
        public event ConnectionEventHandler LostConnection;
        public event ErrorEventHandler ErrEncounter;

        private readonly int port;
        private readonly SynchronizationContext context;
        private readonly Dictionary<string, TcpClient> clients = new Dictionary<string, TcpClient>();
        private TcpListener listener;

        public Host(int Port)
        {
            port = Port;
            context = SynchronizationContext.Current;
            SendBufferSize = 8192;
            ReceiveBufferSize = 8192;
        }

        public int SendBufferSize { get; set; }
        public int ReceiveBufferSize { get; set; }

        /// <summary>The IDs of the users connected now.</summary>
        public List<string> Users
        {
            get { lock (clients) return new List<string>(clients.Keys); }
        }

        public static byte[] Convert2Ascii(string Text)
        {
            return Encoding.ASCII.GetBytes(Text);
        }

        public void StartConnection()
        {
            listener = new TcpListener(IPAddress.Any, port);
            listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        public void SendData(string ID, byte[] Data)
        {
            TcpClient client;
            lock (clients)
                if (!clients.TryGetValue(ID, out client)) return;
            try
            {
                client.SendBufferSize = Math.Max(SendBufferSize, 1);
                NetworkStream stream = client.GetStream();
                stream.Write(BitConverter.GetBytes(Data.Length), 0, 4);
                stream.Write(Data, 0, Data.Length);
                Raise(() => DataTransferred?.Invoke("", ID, Data));
            }
            catch (Exception ex)
            {
                Raise(() => ErrEncounter?.Invoke(ex));
            }
        }

        public void DisconnectUser(string ID)
        {
            TcpClient client;
            lock (clients)
                if (!clients.TryGetValue(ID, out client)) return;
            client.Close();
        }

        /// <summary>Stops listening and drops every user.</summary>
        public void CloseConnection(object reason)
        {
            if (listener != null) listener.Stop();
            listener = null;
            foreach (string id in Users) DisconnectUser(id);
        }

        private void AcceptLoop()
        {
            TcpListener current = listener;
            try
            {
                while (true)
                {
                    TcpClient client = current.AcceptTcpClient();
                    new Thread(() => ClientLoop(client)) { IsBackground = true }.Start();
                }
            }
            catch (Exception ex)
            {
                if (listener == current) Raise(() => ErrEncounter?.Invoke(ex));
            }
        }

        private void ClientLoop(TcpClient client)
        {
            string id = null;
            try
            {
                client.ReceiveBufferSize = Math.Max(ReceiveBufferSize, 1);
                NetworkStream stream = client.GetStream();
                id = Encoding.ASCII.GetString(ReadFrame(stream));
                lock (clients) clients[id] = client;
                Raise(() => OnConnection?.Invoke(id));
                while (true)
                {
                    byte[] data = ReadFrame(stream);
                    Raise(() => DataReceived?.Invoke(id, data));
                }
            }
            catch (Exception)
            {
                // The client closed the connection or was disconnected.
            }
            client.Close();
            if (id != null)
            {
                lock (clients) clients.Remove(id);
                Raise(() => LostConnection?.Invoke(id));
            }
        }

        private static byte[] ReadFrame(Stream stream)
        {
            int length = BitConverter.ToInt32(ReadExactly(stream, 4), 0);
            return ReadExactly(stream, length);
        }

        private static byte[] ReadExactly(Stream stream, int count)
        {
            byte[] buffer = new byte[count];
            int done = 0;
            while (done < count)
            {
                int n = stream.Read(buffer, done, count - done);
                if (n <= 0) throw new EndOfStreamException();
                done += n;
            }
            return buffer;
        }

        // Events reach the caller on the thread that made the host (the window's), as a window's own events do.
        private void Raise(Action raise)
        {
            if (context != null) context.Post(_ => raise(), null);
            else raise();
        }
    }
}
