// Stand-in for the Yahoo and Yahoo Japan pager servers: YMSG as LibYahoo's YahooClient writes and parses it, in the packets and services below.
/*
 * Packet: "YMSG", 00 0C 00 00, body length (2 bytes), service (2 bytes), status (4), session (4), then key C0 80 value C0 80 ...
 * Each packet goes out whole in one write. Values pass as raw bytes (Latin-1 here),
 * so UTF-8, cp932 and cp1252 texts reach the other client as they were sent.
 * Login: 0x4C -> 0x4C; 0x57 (1 = id) -> 0x57 (94 = seed, session bytes); 0x54 (6, 96 = Yahoo.Crypt answers) -> refused: 0x54;
 *        accepted: 0x55 list "Group:id,id\n", 0x01 online contacts, 0x12 list done, 0x0B mail count, then what waited (0x06, 0x0F).
 * Then: 0x06 message, 0x4B typing, 0xC6 status, 0xC5 invisible/visible, 0x83 add, 0x84 remove, 0x85 ignore, 0x43 accept,
 *        0x86 deny, 0xBE avatar link, 0x98 chat room join, 0x02 sign off. Unblocking a contact sends his presence again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using Yahoo.Crypt;

namespace StandIn
{
    class Ymsg : Session
    {
        static readonly Encoding Raw = Encoding.GetEncoding(28591);
        const string S = "\u00C0\u0080";
        static readonly string[] Presets = { "0", "1", "2", "4", "6", "9" };
        /// <summary>Away codes the client has no preset for go out as custom text.</summary>
        static readonly Dictionary<string, string> Named = new Dictionary<string, string>
        { { "3", "Not At Home" }, { "5", "Not In The Office" }, { "7", "On Vacation" }, { "8", "Out To Lunch" }, { "999", "Idle" } };

        // Letters only: the client takes the seed from the first "94" and delimiter in the packet, so a seed ending in 94 was cut.
        readonly string net, seed = string.Concat(Guid.NewGuid().ToByteArray().Take(12).Select(b => (char)('a' + b % 26)));
        readonly byte[] sessionId = Encoding.ASCII.GetBytes(Guid.NewGuid().ToString("N").Substring(0, 4));
        string id;

        public Ymsg(Server srv, TcpClient tcp, string net) : base(srv, tcp)
        {
            this.net = net;
        }

        protected override void Loop()
        {
            byte[] head = new byte[20];
            while (Read(head))
            {
                byte[] body = new byte[head[8] * 256 + head[9]];
                if (!Read(body))
                    return;
                string[] f = Raw.GetString(body).Split(new[] { S }, StringSplitOptions.None);
                lock (Srv)
                    if (!Handle(head[11], f))
                        return;
            }
        }

        bool Read(byte[] buf)
        {
            for (int got = 0, n; got < buf.Length; got += n)
                if ((n = Stream.Read(buf, got, buf.Length - got)) <= 0)
                    return false;
            return true;
        }

        static string V(string[] f, string key)
        {
            for (int i = 0; i + 1 < f.Length; i += 2)
                if (f[i] == key)
                    return f[i + 1];
            return "";
        }

        bool Handle(int service, string[] f)
        {
            if (service == 0x4C)
                Send(0x4C);
            else if (service == 0x57)
            {
                id = V(f, "1");
                Send(0x57, "94", seed, "13", "1");
            }
            else if (service == 0x54 && Me == null)
            {
                User u = Srv.Find(net, id ?? "");
                string[] answer = u == null ? null : Encryptor.GetEncryptedStrings(u.Password, seed);
                if (answer == null || answer[0] != V(f, "6") || answer[1] != V(f, "96"))
                {
                    Server.Log(net + " " + id + " refused");
                    Send(0x54, "66", "13");
                    return false;
                }
                Srv.SignIn(this, u, "0");
                SignedIn();
            }
            else if (Me == null)
                return service != 0x02;
            else
                switch (service)
                {
                    case 0x06: Srv.Send(Me, V(f, "5"), "MSG", V(f, "14")); break;
                    case 0x4B: Srv.Send(Me, V(f, "5"), "TYPING", V(f, "13")); break;
                    case 0xC6: Srv.SetStatus(Me, V(f, "10"), V(f, "19"), V(f, "47") == "1", Me.Invisible); break;
                    case 0xC5: Srv.SetStatus(Me, Me.Status, Me.Text, Me.Busy, V(f, "13") == "2"); break;
                    case 0x83: Srv.Add(Me, V(f, "7"), V(f, "65"), V(f, "14")); break;
                    case 0x84: Srv.Remove(Me, V(f, "7")); break;
                    case 0x85:
                        Srv.Block(Me, V(f, "7"), V(f, "13") == "1");
                        // Unblocked: the contact's presence again, as the client shows him offline until told.
                        User o = Srv.Find(net, V(f, "7"));
                        if (V(f, "13") != "1" && o != null && Me.Find(o.Id) != null && Server.Sees(o, Me))
                            Presence(o, true);
                        break;
                    case 0x43: Srv.Answer(Me, V(f, "7"), true, V(f, "65")); break;
                    case 0x86: Srv.Answer(Me, V(f, "7"), false, V(f, "14")); break;
                    case 0x98: Me.Room = V(f, "104"); break;
                    case 0xBE:
                        User b = Srv.Find(net, V(f, "5"));
                        if (b != null)
                            Send(0xBE, "4", b.Id, "5", Me.Id, "13", "2", "20", Srv.AvatarUrl(b), "192", "1");
                        break;
                    case 0x02: return false;
                }
            return true;
        }

        void SignedIn()
        {
            StringBuilder list = new StringBuilder();
            foreach (string g in Me.Groups)
            {
                string[] ids = Me.Contacts.Where(c => c.Group == g).Select(c => c.Id).ToArray();
                if (ids.Length > 0)
                    list.Append(g).Append(':').Append(string.Join(",", ids)).Append('\n');
            }
            Send(0x55, "87", list.ToString(), "88", "");
            // List form: no "me 1 me 7" run, which the client takes for one contact coming online.
            List<string> online = new List<string> { "1", Me.Id };
            foreach (Contact c in Me.Contacts)
            {
                User b = Srv.Find(net, c.Id);
                if (b != null && Server.Sees(b, Me))
                    online.AddRange(new[] { "7", b.Id }.Concat(StatusKeys(b)).Concat(new[] { "13", "1" }));
            }
            if (online.Count > 2)
                Send(0x01, online.ToArray());
            Send(0x12);
            Send(0x0B, "9", Me.Mail.Count.ToString());
            // Messages that waited go out in batches (more than one sender key 4 in a packet is the client's offline form).
            List<string> batch = new List<string>();
            foreach (string[] p in Me.Pending.Where(p => p[0] == "MSG"))
            {
                batch.AddRange(new[] { "5", Me.Id, "4", p[1], "14", p[2] });
                if (batch.Sum(x => x.Length + 2) > 3000)
                {
                    Send(0x06, batch.ToArray());
                    batch.Clear();
                }
            }
            if (batch.Count > 0)
                Send(0x06, batch.ToArray());
            foreach (string[] p in Me.Pending.Where(p => p[0] != "MSG"))
                Push(p[0], p[1], p[2]);
            Me.Pending.Clear();
        }

        /// <summary>Keys 10 (and 19, 47 for text) as the client reads them.</summary>
        static string[] StatusKeys(User b)
        {
            if (Presets.Contains(b.Status) && b.Text == "")
                return new[] { "10", b.Status };
            return new[] { "10", "99", "19", Named.TryGetValue(b.Status, out string name) ? name : b.Text, "47", b.Busy ? "1" : "0" };
        }

        public override void Presence(User who, bool cameOnline)
        {
            string[] status = StatusKeys(who);
            if (!Server.Sees(who, Me))
                Send(0x02, "7", who.Id, "10", "0", "13", "0");
            else if (cameOnline)
            {
                Send(0x01, "0", Me.Id, "1", Me.Id, "7", who.Id, "10", status[1] == "99" ? "0" : status[1], "13", "1");
                if (status[1] == "99")
                    Send(0xC6, new[] { "7", who.Id }.Concat(status).Concat(new[] { "13", "1" }).ToArray());
            }
            else
                Send(0xC6, new[] { "7", who.Id }.Concat(status).Concat(new[] { "13", "1" }).ToArray());
        }

        public override void Push(string kind, string fromId, string text)
        {
            User from = Srv.Find(net, fromId);
            if (kind == "MSG")
                Send(0x06, "5", Me.Id, "4", fromId, "14", text, "97", "1");
            else if (kind == "TYPING")
                Send(0x4B, "5", Me.Id, "4", fromId, "14", " ", "13", text, "49", "TYPING");
            else if (kind == "ADDREQ")
                Send(0x0F, "1", Me.Id, "3", fromId, "14", text);
            else if (kind == "DENIED")
                Send(0x0F, "1", Me.Id, "97", "1", "3", fromId, "14", text);
            else if (kind == "ACCEPTED" && from != null && Server.Sees(from, Me))
                Send(0x0F, new[] { "1", Me.Id, "7", fromId }.Concat(StatusKeys(from)).Concat(new[] { "13", "1" }).ToArray());
        }

        public override void Kick()
        {
            Send(0x02, "66", "42");
            Tcp.Close();
        }

        /// <summary>One whole packet in one write; the session bytes only on the login challenge.</summary>
        void Send(int service, params string[] keysAndValues)
        {
            byte[] body = Raw.GetBytes(string.Concat(keysAndValues.Select(v => v + S)));
            byte[] packet = new byte[20 + body.Length];
            Encoding.ASCII.GetBytes("YMSG").CopyTo(packet, 0);
            packet[5] = 12;
            packet[8] = (byte)(body.Length >> 8);
            packet[9] = (byte)body.Length;
            packet[10] = (byte)(service >> 8);
            packet[11] = (byte)service;
            if (service == 0x57)
                sessionId.CopyTo(packet, 16);
            body.CopyTo(packet, 20);
            Write(packet);
        }
    }
}
