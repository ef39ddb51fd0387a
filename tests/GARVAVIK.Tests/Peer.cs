// The other side of a chat in the network tests: a plain client of the stand-in server's line protocol, keeping each line it gets.
using System.Collections.Generic;
using System.Linq;
using StandIn;
using Xunit;

namespace GARVAVIK.Tests
{
    class Peer
    {
        public readonly LineClient Client = new LineClient();
        readonly List<string> lines = new List<string>();

        /// <summary>Signs id in to network ("aim", "icq", "msn", ...) on the line port.</summary>
        public Peer(int port, string network, string id, string password)
        {
            Client.Received += (cmd, f) => { lock (lines) lines.Add(cmd + " " + string.Join(" ", f)); };
            Client.Connect("127.0.0.1", port);
            Assert.True(Client.SignIn(network, id, password));
        }

        /// <summary>A line that starts with start and holds part came in.</summary>
        public bool Got(string start, string part = "") { lock (lines) return lines.Any(l => l.StartsWith(start) && l.Contains(part)); }
        public string Last(string start) { lock (lines) return lines.LastOrDefault(l => l.StartsWith(start)); }
    }
}
