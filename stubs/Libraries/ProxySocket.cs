// Stand-in for the outside Org.Mentalis ProxySocket library: a Socket that connects directly or through a SOCKS4/SOCKS5 proxy.
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;

namespace Org.Mentalis.Network.ProxySocket
{
    /// <summary>
    /// The real enum also has an Https value for HTTP CONNECT proxies; this stub offers only the
    /// SOCKS kinds.
    /// </summary>
    public enum ProxyTypes
    {
        None,
        Socks4,
        Socks5
    }

    public class ProxySocket : Socket
    {
        public ProxySocket(AddressFamily addressFamily, SocketType socketType, ProtocolType protocolType)
            : base(addressFamily, socketType, protocolType)
        {
        }

        public ProxyTypes ProxyType { get; set; }

        public IPEndPoint ProxyEndPoint { get; set; }

        /// <summary>
        /// Without a proxy this is Socket.BeginConnect; with one, it connects to ProxyEndPoint and asks
        /// the proxy for host:port.
        /// </summary>
        public new IAsyncResult BeginConnect(string host, int port, AsyncCallback callback, object state)
        {
            if (ProxyType == ProxyTypes.None)
                return base.BeginConnect(host, port, callback, state);
            if (ProxyEndPoint == null)
                throw new InvalidOperationException("ProxyEndPoint is not set.");
            var done = new TaskCompletionSource<bool>(state);
            Task.Run(() =>
            {
                try
                {
                    Connect(ProxyEndPoint);
                    if (ProxyType == ProxyTypes.Socks4) Socks4(host, port); else Socks5(host, port);
                    done.SetResult(true);
                }
                catch (Exception ex)
                {
                    done.SetException(ex);
                }
                callback?.Invoke(done.Task);
            });
            return done.Task;
        }

        public new void EndConnect(IAsyncResult asyncResult)
        {
            var task = asyncResult as Task<bool>;
            if (task == null)
            {
                base.EndConnect(asyncResult);
                return;
            }
            try
            {
                task.Wait();
            }
            catch (AggregateException ex)
            {
                throw ex.InnerException;
            }
        }

        // SOCKS4 CONNECT: 4, 1, port, IPv4 address, empty user id; the reply's second byte 90 grants it.
        private void Socks4(string host, int port)
        {
            IPAddress ip = Array.Find(Dns.GetHostAddresses(host), a => a.AddressFamily == AddressFamily.InterNetwork);
            if (ip == null)
                throw new SocketException((int)SocketError.HostNotFound);
            byte[] request = new byte[9];
            request[0] = 4;
            request[1] = 1;
            request[2] = (byte)(port >> 8);
            request[3] = (byte)port;
            ip.GetAddressBytes().CopyTo(request, 4);
            Send(request);
            byte[] reply = ReceiveAll(8);
            if (reply[1] != 90)
                throw new SocketException((int)SocketError.ConnectionRefused);
        }

        // SOCKS5 with no authentication: greeting, then CONNECT by IPv4 address or domain name.
        private void Socks5(string host, int port)
        {
            // Only the no-authentication method is offered, so a proxy that demands a user name
            // and password fails here with AccessDenied; the real library also offers
            // username/password authentication using its ProxyUser and ProxyPass properties, which
            // this stub lacks.
            Send(new byte[] { 5, 1, 0 });
            byte[] choice = ReceiveAll(2);
            if (choice[0] != 5 || choice[1] != 0)
                throw new SocketException((int)SocketError.AccessDenied);

            IPAddress ip;
            byte[] address;
            if (IPAddress.TryParse(host, out ip) && ip.AddressFamily == AddressFamily.InterNetwork)
            {
                address = new byte[5];
                address[0] = 1;
                ip.GetAddressBytes().CopyTo(address, 1);
            }
            else
            {
                byte[] name = Encoding.ASCII.GetBytes(host);
                address = new byte[name.Length + 2];
                address[0] = 3;
                address[1] = (byte)name.Length;
                name.CopyTo(address, 2);
            }
            byte[] request = new byte[3 + address.Length + 2];
            request[0] = 5;
            request[1] = 1;
            address.CopyTo(request, 3);
            request[request.Length - 2] = (byte)(port >> 8);
            request[request.Length - 1] = (byte)port;
            Send(request);

            byte[] reply = ReceiveAll(5);
            if (reply[1] != 0)
                throw new SocketException((int)SocketError.ConnectionRefused);
            // The rest of the bound address: IPv4 4 bytes, name reply[4]+1 bytes, IPv6 16 bytes; then the port.
            int rest = reply[3] == 1 ? 3 : reply[3] == 3 ? reply[4] : 15;
            ReceiveAll(rest + 2);
        }

        private byte[] ReceiveAll(int count)
        {
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = Receive(buffer, read, count - read, SocketFlags.None);
                if (n <= 0)
                    throw new SocketException((int)SocketError.ConnectionReset);
                read += n;
            }
            return buffer;
        }
    }
}
