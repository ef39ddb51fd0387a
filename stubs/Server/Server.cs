// Stand-in for the gone servers (Yahoo, Yahoo Japan, MSN, Google Talk, ICQ, AIM, Skype, POP3, Gmail feed, Yahoo web): entry point, accounts file, shared state.
/*
 * Run:  mono Server.exe [accounts file] [ymsg port] [ymsg Japan port] [line port] [pop3 port] [http port]
 *       defaults: accounts.txt beside Server.exe, 5050 5051 5060 1110 8080 (0 = any free port). It listens on 127.0.0.1 only;
 *       Enter (or the end of the process) stops it. Tests call Server.Start(file, ports...) and Stop().
 * Front ends: Ymsg.cs (Yahoo on the ymsg port, Yahoo Japan on the ymsg Japan port), LineServer.cs (msn, gtalk, icq, aim, skype),
 *       MailWeb.cs (POP3; HTTP: Yahoo profile pages, chat room list, Gmail Atom feed, avatars).
 * Accounts file: UTF-8 text, one record a line, fields split by blanks, the last field takes the rest of the line; '#' starts a
 * comment line. A user's line comes before the lines that name him as <id>.
 *   user    <network> <id> <password> [display name]
 *   contact <network> <id> <group> <contact id>     (<contact id> "-" makes an empty group; '_' in a group name is a blank)
 *   block   <network> <id> <blocked id>
 *   profile <network> <id> <label>: <value>          (profile fields in order)
 *   avatar  <network> <id> <png file, relative to the accounts file>
 *   mail    <network> <id> <from address> <subject>  (the account's mailbox, oldest first)
 *   room    <category id> <room id> <room name>       (Yahoo chat rooms)
 * Networks: yahoo, yahoojp, msn, gtalk, icq, aim, skype (each its own set of users) and pop3 (mailboxes only).
 * Changes made by the clients (status, contacts, groups, blocks, avatars, offline messages) last while the server runs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace StandIn
{
    class Contact
    {
        public string Id, Group, Nick;
    }

    class User
    {
        public string Net, Id, Password, Nick, Status = "", Text = "", Room;
        public bool Busy, Invisible;
        public byte[] Avatar;
        public Session Session;
        public readonly List<string> Groups = new List<string>(), Blocked = new List<string>();
        public readonly List<Contact> Contacts = new List<Contact>();
        /// <summary>Profile: {label, value}; Mail: {from, subject}; Pending: {kind, from id, text} kept until sign-in.</summary>
        public readonly List<string[]> Profile = new List<string[]>(), Mail = new List<string[]>(), Pending = new List<string[]>();

        public Contact Find(string id) => Contacts.Find(c => c.Id == id);
    }

    /// <summary>One signed-in (or signing-in) connection of a front end; all calls are made under the server lock.</summary>
    abstract class Session
    {
        public User Me;
        protected readonly Server Srv;
        protected readonly TcpClient Tcp;
        protected readonly NetworkStream Stream;

        protected Session(Server srv, TcpClient tcp)
        {
            Srv = srv;
            Tcp = tcp;
            tcp.NoDelay = true;
            tcp.SendTimeout = 5000;
            Stream = tcp.GetStream();
        }

        public void Run()
        {
            try { Loop(); }
            finally { lock (Srv) Srv.SignOut(this); }
        }

        protected abstract void Loop();
        /// <summary>A contact's presence changed; cameOnline when he was not shown before.</summary>
        public abstract void Presence(User who, bool cameOnline);
        /// <summary>kind: MSG, TYPING ("1"/"0"), ADDREQ, ACCEPTED, DENIED, AVATAR.</summary>
        public abstract void Push(string kind, string fromId, string text);
        /// <summary>The same user signed in elsewhere.</summary>
        public abstract void Kick();

        protected void Write(byte[] b)
        {
            try { Stream.Write(b, 0, b.Length); }
            catch (Exception) { Tcp.Close(); }
        }
    }

    public class Server
    {
        readonly Dictionary<string, User> users = new Dictionary<string, User>();
        readonly List<TcpListener> listeners = new List<TcpListener>();
        readonly List<TcpClient> open = new List<TcpClient>();
        /// <summary>{category id, room id, name}.</summary>
        internal readonly List<string[]> Rooms = new List<string[]>();
        internal readonly DateTime Loaded = DateTime.UtcNow;
        /// <summary>The ports listened on: ymsg, ymsg Japan, line, pop3, http.</summary>
        public int[] Ports;
        static bool verbose;

        public static void Main(string[] args)
        {
            verbose = true;
            string file = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt");
            int[] ports = { 5050, 5051, 5060, 1110, 8080 };
            for (int i = 1; i < args.Length && i <= ports.Length; i++)
                ports[i - 1] = int.Parse(args[i]);
            Server s = Start(file, ports);
            Console.WriteLine("Stand-in server on 127.0.0.1 with {0}: ymsg {1}, ymsg Japan {2}, line {3}, pop3 {4}, http {5}. Enter stops it.",
                file, s.Ports[0], s.Ports[1], s.Ports[2], s.Ports[3], s.Ports[4]);
            if (Console.ReadLine() == null)
                Thread.Sleep(Timeout.Infinite);
            s.Stop();
        }

        /// <summary>Loads the accounts file and listens on 127.0.0.1: ports ymsg, ymsg Japan, line, pop3, http (0 = any free port).</summary>
        public static Server Start(string accountsFile, params int[] ports)
        {
            Server s = new Server();
            s.Load(accountsFile);
            Action<TcpClient>[] fronts =
            {
                c => new Ymsg(s, c, "yahoo").Run(), c => new Ymsg(s, c, "yahoojp").Run(), c => new LineServer(s, c).Run(),
                c => MailWeb.Pop3(s, c), c => MailWeb.Http(s, c)
            };
            s.Ports = new int[fronts.Length];
            for (int i = 0; i < fronts.Length; i++)
            {
                TcpListener l = new TcpListener(IPAddress.Loopback, ports[i]);
                l.Start();
                s.Ports[i] = ((IPEndPoint)l.LocalEndpoint).Port;
                s.listeners.Add(l);
                Action<TcpClient> front = fronts[i];
                new Thread(() => s.Accept(l, front)) { IsBackground = true }.Start();
            }
            return s;
        }

        public void Stop()
        {
            foreach (TcpListener l in listeners)
                l.Stop();
            lock (open)
                foreach (TcpClient c in open.ToArray())
                    c.Close();
        }

        void Accept(TcpListener l, Action<TcpClient> front)
        {
            try
            {
                while (true)
                {
                    TcpClient c = l.AcceptTcpClient();
                    lock (open) open.Add(c);
                    new Thread(() =>
                    {
                        try { front(c); }
                        catch (Exception e) { if (!(e is IOException || e is ObjectDisposedException)) Log(e.ToString()); }
                        finally { lock (open) open.Remove(c); c.Close(); }
                    }) { IsBackground = true }.Start();
                }
            }
            catch (SocketException) { }     // stopped
            catch (ObjectDisposedException) { }
        }

        internal static void Log(string text)
        {
            if (verbose)
                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss ") + text);
        }

        void Load(string file)
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(file));
            string[] lines = File.ReadAllLines(file, Encoding.UTF8);
            for (int n = 0; n < lines.Length; n++)
            {
                string line = lines[n].Trim();
                if (line.Length == 0 || line[0] == '#')
                    continue;
                string kind = line.Split(' ', '\t')[0];
                string[] f = line.Split(new[] { ' ', '\t' }, kind == "block" || kind == "profile" || kind == "avatar" || kind == "room" ? 4 : 5,
                    StringSplitOptions.RemoveEmptyEntries);
                f[f.Length - 1] = f[f.Length - 1].Trim();
                if (kind == "room")
                {
                    Rooms.Add(new[] { f[1], f[2], f[3] });
                    continue;
                }
                User u = Find(f[1], f[2]);
                if (kind == "user")
                    users[f[1] + "\n" + f[2]] = new User { Net = f[1], Id = f[2], Password = f[3], Nick = f.Length > 4 ? f[4] : f[2] };
                else if (u == null)
                    throw new InvalidDataException(file + ":" + (n + 1) + ": no user line for " + f[1] + " " + f[2]);
                else if (kind == "contact")
                {
                    string group = Group(u, f[3].Replace('_', ' '));
                    if (f[4] != "-" && u.Find(f[4]) == null)
                        u.Contacts.Add(new Contact { Id = f[4], Group = group });
                }
                else if (kind == "block")
                    u.Blocked.Add(f[3]);
                else if (kind == "profile")
                {
                    int colon = f[3].IndexOf(':');
                    u.Profile.Add(new[] { f[3].Substring(0, Math.Max(colon, 0)).Trim(), f[3].Substring(colon + 1).Trim() });
                }
                else if (kind == "avatar")
                    u.Avatar = File.ReadAllBytes(Path.Combine(dir, f[3]));
                else if (kind == "mail")
                    u.Mail.Add(new[] { f[3], f.Length > 4 ? f[4] : "" });
                else
                    throw new InvalidDataException(file + ":" + (n + 1) + ": unknown record " + kind);
            }
        }

        // ---- shared state; every member below is called under lock (server) ----

        internal User Find(string net, string id)
        {
            users.TryGetValue(net + "\n" + id, out User u);
            return u;
        }

        internal IEnumerable<User> OfNet(string net) => users.Values.Where(u => u.Net == net);

        /// <summary>Whether 'who' shows as signed in to 'to': signed in, not invisible, not blocking him.</summary>
        internal static bool Sees(User who, User to) => who.Session != null && !who.Invisible && !who.Blocked.Contains(to.Id);

        /// <summary>Tells the signed-in users who have 'who' in their list.</summary>
        void Tell(User who, bool cameOnline)
        {
            foreach (User w in OfNet(who.Net).ToList())
                if (w.Session != null && w.Find(who.Id) != null)
                    w.Session.Presence(who, cameOnline);
        }

        internal void SignIn(Session s, User u, string status)
        {
            if (u.Session != null)
                u.Session.Kick();
            u.Session = s;
            s.Me = u;
            u.Status = status;
            u.Text = "";
            u.Busy = u.Invisible = false;
            Log(u.Net + " " + u.Id + " signed in");
            Tell(u, true);
        }

        internal void SignOut(Session s)
        {
            User u = s.Me;
            if (u == null || u.Session != s)
                return;
            u.Session = null;
            u.Room = null;
            Log(u.Net + " " + u.Id + " signed out");
            Tell(u, false);
        }

        internal void SetStatus(User u, string status, string text, bool busy, bool invisible)
        {
            bool wasHidden = u.Invisible;
            u.Status = status;
            u.Text = text;
            u.Busy = busy;
            u.Invisible = invisible;
            Tell(u, wasHidden && !invisible);
        }

        /// <summary>MSG, TYPING, ADDREQ, ACCEPTED, DENIED from one user to another of his network; kept for later (not TYPING) while he is away.</summary>
        internal void Send(User from, string toId, string kind, string text)
        {
            User to = Find(from.Net, toId);
            if (to == null || to.Blocked.Contains(from.Id))
                return;
            if (to.Session != null)
                to.Session.Push(kind, from.Id, text);
            else if (kind != "TYPING")
                to.Pending.Add(new[] { kind, from.Id, text });
        }

        internal string Group(User u, string group)
        {
            if (!u.Groups.Contains(group))
                u.Groups.Add(group);
            return group;
        }

        /// <summary>Adds id to u's list and asks id; false for an unknown user.</summary>
        internal bool Add(User u, string id, string group, string message)
        {
            if (Find(u.Net, id) == null || id == u.Id)
                return false;
            Group(u, group);
            if (u.Find(id) == null)
                u.Contacts.Add(new Contact { Id = id, Group = group });
            Send(u, id, "ADDREQ", message);
            return true;
        }

        /// <summary>u answers id's add request: accepted (and id added to group when one is given) or denied with a message.</summary>
        internal void Answer(User u, string id, bool accept, string groupOrMessage)
        {
            User r = Find(u.Net, id);
            if (r == null)
                return;
            if (accept && !string.IsNullOrEmpty(groupOrMessage) && u.Find(id) == null)
                u.Contacts.Add(new Contact { Id = id, Group = Group(u, groupOrMessage) });
            if (!accept)
                r.Contacts.RemoveAll(c => c.Id == u.Id);
            Send(u, id, accept ? "ACCEPTED" : "DENIED", accept ? "" : groupOrMessage);
        }

        internal void Remove(User u, string id) => u.Contacts.RemoveAll(c => c.Id == id);

        internal void Block(User u, string id, bool block)
        {
            u.Blocked.Remove(id);
            if (block)
                u.Blocked.Add(id);
            User o = Find(u.Net, id);
            if (o != null && o.Session != null && o.Find(u.Id) != null && u.Session != null && !u.Invisible)
                o.Session.Presence(u, !block);
        }

        /// <summary>The user's avatar, or a plain square in a colour of his id.</summary>
        internal byte[] Avatar(User u)
        {
            if (u.Avatar != null)
                return u.Avatar;
            int h = u.Id.Aggregate(7, (a, c) => a * 31 + c);
            using (Bitmap b = new Bitmap(96, 96))
            using (Graphics g = Graphics.FromImage(b))
            using (MemoryStream m = new MemoryStream())
            {
                g.Clear(Color.FromArgb(96 + (h & 127), 96 + ((h >> 7) & 127), 96 + ((h >> 14) & 127)));
                b.Save(m, ImageFormat.Png);
                return u.Avatar = m.ToArray();
            }
        }

        internal string AvatarUrl(User u) => "http://127.0.0.1:" + Ports[4] + "/avatar/" + u.Id + (u.Net == "yahoo" ? "" : "/" + u.Net);

        /// <summary>Mail i of u's mailbox is dated i - (count - 1) minutes from the start (the last one newest).</summary>
        internal DateTime MailDate(User u, int i) => Loaded.AddMinutes(i + 1 - u.Mail.Count);

        /// <summary>Mail i of u's mailbox as a message (CRLF lines).</summary>
        internal string Message(User u, int i) =>
            "From: " + u.Mail[i][0] + "\r\nTo: " + u.Id + "\r\nSubject: " + u.Mail[i][1] + "\r\nDate: " + MailDate(u, i).ToString("r") +
            "\r\nMessage-ID: <" + (i + 1) + "." + u.Id + "@127.0.0.1>\r\n\r\n" + u.Mail[i][1] + "\r\n";
    }
}
