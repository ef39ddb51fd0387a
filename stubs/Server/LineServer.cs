// Stand-in for the MSN, Google Talk, ICQ, AIM and Skype servers: the line protocol of stubs/Libraries/LineClient.cs (described there).
using System;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;

namespace StandIn
{
    /// <summary>
    /// Serves one client connection of the line protocol. Each received line is split at tabs and
    /// its fields are unescaped. It is then handled under a lock on the shared server, which holds
    /// the users, contacts and presence. Replies go out as escaped fields joined by tabs, one line
    /// each. Until LOGIN succeeds, every other command gets an ERR reply. A successful LOGIN sends
    /// the groups, contacts and blocked ids, then LISTEND, the mail count and any pending pushes.
    /// LOGOUT ends the loop.
    /// </summary>
    class LineServer : Session
    {
        static readonly Encoding Utf8 = new UTF8Encoding(false);

        public LineServer(Server srv, TcpClient tcp) : base(srv, tcp)
        {
        }

        protected override void Loop()
        {
            StreamReader reader = new StreamReader(Stream, Utf8);
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                string[] f = line.TrimEnd('\r').Split('\t').Select(LineCodec.Unescape).ToArray();
                lock (Srv)
                    if (!Handle(f[0].ToUpperInvariant(), f))
                        return;
            }
        }

        static string A(string[] f, int i) => i < f.Length ? f[i] : "";

        bool Handle(string cmd, string[] f)
        {
            if (Me == null && cmd != "LOGIN")
                Send("ERR", cmd, "not signed in");
            else if (cmd == "LOGIN")
            {
                User u = Srv.Find(A(f, 1), A(f, 2));
                if (Me != null)
                    Send("ERR", cmd, "signed in already");
                else if (u == null || u.Net == "pop3")
                    Send("LOGIN", "REFUSED", "unknown user");
                else if (u.Password != A(f, 3))
                    Send("LOGIN", "REFUSED", "wrong password");
                else
                {
                    Srv.SignIn(this, u, "online");
                    Send("LOGIN", "OK", u.Nick);
                    foreach (string g in Me.Groups)
                        Send("GROUP", g);
                    foreach (Contact c in Me.Contacts)
                        SendContact(c);
                    foreach (string b in Me.Blocked)
                        Send("BLOCKED", b);
                    Send("LISTEND");
                    Send("MAIL", Me.Mail.Count.ToString());
                    foreach (string[] p in Me.Pending)
                        Push(p[0], p[1], p[2]);
                    Me.Pending.Clear();
                }
            }
            else
            {
                string id = A(f, 1);
                User other = Srv.Find(Me.Net, id);
                Contact c = Me.Find(id);
                switch (cmd)
                {
                    case "STATUS": Srv.SetStatus(Me, id, A(f, 2), false, id == "invisible" || id == "offline"); break;
                    case "MSG":
                    case "TYPING": Srv.Send(Me, id, cmd, A(f, 2)); break;
                    case "ADD":
                        if (Srv.Add(Me, id, A(f, 2), A(f, 3)))
                            SendContact(Me.Find(id));
                        else
                            Send("ERR", cmd, id, "no such user");
                        break;
                    case "REMOVE": Srv.Remove(Me, id); break;
                    case "BLOCK":
                    case "UNBLOCK": Srv.Block(Me, id, cmd == "BLOCK"); break;
                    case "ACCEPT":
                    case "DENY": Srv.Answer(Me, id, cmd == "ACCEPT", A(f, 2)); break;
                    case "RENAME": if (c != null) c.Nick = A(f, 2); break;
                    case "ADDGROUP": Srv.Group(Me, id); break;
                    case "SEARCH":
                        foreach (User u in Srv.OfNet(Me.Net))
                            if (new[] { u.Id, u.Nick }.Concat(u.Profile.Select(p => p[1])).Any(t => t.IndexOf(id, StringComparison.OrdinalIgnoreCase) >= 0))
                                Send("FOUND", u.Id, u.Nick, Status(u));
                        Send("SEARCHEND", id);
                        break;
                    case "PROFILE":
                        if (other == null)
                            Send("ERR", cmd, id, "no such user");
                        else
                            Send(new[] { "PROFILE", other.Id, other.Nick }.Concat(other.Profile.SelectMany(p => p)).ToArray());
                        break;
                    case "SETPROFILE":
                        Me.Profile.RemoveAll(p => p[0] == id);
                        Me.Profile.Add(new[] { id, A(f, 2) });
                        break;
                    case "AVATAR":
                        if (other == null)
                            Send("ERR", cmd, id, "no such user");
                        else
                            Send("AVATAR", other.Id, Convert.ToBase64String(Srv.Avatar(other)));
                        break;
                    case "SETAVATAR":
                        Me.Avatar = Convert.FromBase64String(id);
                        foreach (User w in Srv.OfNet(Me.Net))
                            if (w.Session != null && w.Find(Me.Id) != null && Server.Sees(Me, w))
                                w.Session.Push("AVATAR", Me.Id, id);
                        break;
                    case "MAIL": Send("MAIL", Me.Mail.Count.ToString()); break;
                    case "LOGOUT": return false;
                    default: Send("ERR", cmd, "unknown command"); break;
                }
            }
            return true;
        }

        /// <summary>The status 'who' shows to this user: his own word, or offline.</summary>
        string Status(User who) => Server.Sees(who, Me) ? who.Status : "offline";

        void SendContact(Contact c)
        {
            User u = Srv.Find(Me.Net, c.Id);
            Send("CONTACT", c.Id, c.Group, c.Nick ?? u?.Nick ?? c.Id, u == null ? "offline" : Status(u),
                u != null && Server.Sees(u, Me) ? u.Text : "", Me.Blocked.Contains(c.Id) ? "1" : "0");
        }

        public override void Presence(User who, bool cameOnline) =>
            Send("PRESENCE", who.Id, Status(who), Server.Sees(who, Me) ? who.Text : "", who.Nick);

        public override void Push(string kind, string fromId, string text)
        {
            Send(kind, fromId, text);
            User from = Srv.Find(Me.Net, fromId);
            if (kind == "ACCEPTED" && from != null)
                Presence(from, true);
        }

        public override void Kick()
        {
            Send("LOGOUT", "other");
            Tcp.Close();
        }

        void Send(params string[] f) => Write(Utf8.GetBytes(string.Join("\t", f.Select(LineCodec.Escape)) + "\n"));

    }
}
