// Stand-in for the POP3 mail server and the web servers: Yahoo profile pages, Yahoo chat room list, Gmail Atom feed, avatar pictures.
/*
 * POP3 (network "pop3" of the accounts file): USER, PASS, STAT, LIST [n], UIDL, RETR n, NOOP, QUIT, as GARVAVIK/POP3client.cs speaks it.
 * HTTP/1.0, one request a connection, answered whole and closed (YahooProfile and YRoomList parse when the server closes):
 *   GET /<id>                         Yahoo profile page: <div id="ypfl-basics"> with "</dt> <dd>value</dd>" items (ID, then the
 *                                     profile fields) for a yahoo user, and "Yahoo! JAPAN ID" for a yahoojp user; 404 for neither.
 *   GET /ycontent/?chatroom_<cat>=0   chat room list of the category: <room id name><lobby count users voices webcams/></room>
 *   GET /mail/feed/atom               Gmail inbox feed of the gtalk user of the Basic authorization (401 when it is wrong)
 *   GET /avatar/<id>[/<network>]      the user's avatar PNG (network yahoo when left out)
 * The request target may be a whole URL ("GET http://host/path"): only its path counts.
 */
using System;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Security;
using System.Text;

namespace StandIn
{
    /// <summary>
    /// Answers two kinds of connection from the shared server's user data, taking its lock for each
    /// lookup. The first is a POP3 session over a pop3 user's mailbox. The second is a single HTTP
    /// request, routed by its path to the Atom feed, the chat room list or an avatar; any other
    /// path gives a profile page.
    /// </summary>
    static class MailWeb
    {
        static readonly Encoding Utf8 = new UTF8Encoding(false);

        /// <summary>
        /// RFC 1939 requires a POP3 server to support DELE and RSET. Here DELE, RSET, TOP and APOP
        /// are answered with -ERR unknown command once signed in. So no message is ever marked
        /// deleted, and QUIT leaves the mailbox as it was.
        /// </summary>
        public static void Pop3(Server srv, TcpClient tcp)
        {
            NetworkStream s = tcp.GetStream();
            StreamReader r = new StreamReader(s, Utf8);
            StreamWriter w = new StreamWriter(s, Utf8) { NewLine = "\r\n", AutoFlush = true };
            w.WriteLine("+OK stand-in POP3 server ready");
            User u = null;
            string name = "", line;
            while ((line = r.ReadLine()) != null)
            {
                string[] f = line.Split(new[] { ' ' }, 2);
                string cmd = f[0].ToUpperInvariant(), arg = f.Length > 1 ? f[1].Trim() : "";
                string[] box;
                lock (srv)
                    box = u == null ? null : u.Mail.Select((m, i) => srv.Message(u, i)).ToArray();
                int.TryParse(arg, out int n);
                if (cmd == "QUIT")
                {
                    w.WriteLine("+OK bye");
                    return;
                }
                else if (cmd == "USER" && u == null)
                {
                    name = arg;
                    lock (srv)
                        w.WriteLine(srv.Find("pop3", name) != null ? "+OK" : "-ERR no such mailbox");
                }
                else if (cmd == "PASS" && u == null)
                {
                    lock (srv)
                        u = srv.Find("pop3", name);
                    if (u != null && u.Password != arg)
                        u = null;
                    w.WriteLine(u != null ? "+OK mailbox open" : "-ERR invalid user or password");
                }
                else if (box == null)
                    w.WriteLine("-ERR not signed in");
                else if (cmd == "STAT")
                    w.WriteLine("+OK " + box.Length + " " + box.Sum(m => Utf8.GetByteCount(m)));
                else if (cmd == "LIST" && arg == "")
                {
                    w.WriteLine("+OK " + box.Length + " messages");
                    for (int i = 0; i < box.Length; i++)
                        w.WriteLine((i + 1) + " " + Utf8.GetByteCount(box[i]));
                    w.WriteLine(".");
                }
                else if (cmd == "UIDL" && arg == "")
                {
                    w.WriteLine("+OK");
                    for (int i = 0; i < box.Length; i++)
                        w.WriteLine((i + 1) + " " + (i + 1) + "." + u.Id);   // as in the Message-ID
                    w.WriteLine(".");
                }
                else if ((cmd == "LIST" || cmd == "RETR") && (n < 1 || n > box.Length))
                    w.WriteLine("-ERR no such message");
                else if (cmd == "LIST")
                    w.WriteLine("+OK " + n + " " + Utf8.GetByteCount(box[n - 1]));
                else if (cmd == "RETR")
                {
                    w.WriteLine("+OK " + Utf8.GetByteCount(box[n - 1]) + " octets");
                    foreach (string l in box[n - 1].Split(new[] { "\r\n" }, StringSplitOptions.None).Reverse().Skip(1).Reverse())
                        w.WriteLine(l.StartsWith(".") ? "." + l : l);
                    w.WriteLine(".");
                }
                else if (cmd == "NOOP")
                    w.WriteLine("+OK");
                else
                    w.WriteLine("-ERR unknown command");
            }
        }

        public static void Http(Server srv, TcpClient tcp)
        {
            NetworkStream s = tcp.GetStream();
            StreamReader r = new StreamReader(s, Utf8);
            string request = r.ReadLine(), auth = "", line;
            if (request == null)
                return;
            while (!string.IsNullOrEmpty(line = r.ReadLine()))
                if (line.StartsWith("Authorization:", StringComparison.OrdinalIgnoreCase))
                    auth = line.Substring(14).Trim();
            // Only the second word of the request line is read, so the method is ignored. A HEAD
            // request, which under HTTP gets headers only, gets the whole body here, and POST is
            // served like GET.
            string target = request.Split(' ').Skip(1).FirstOrDefault() ?? "/";
            if (target.StartsWith("http://", StringComparison.OrdinalIgnoreCase))
                target = target.IndexOf('/', 7) < 0 ? "/" : target.Substring(target.IndexOf('/', 7));
            string path = Uri.UnescapeDataString(target.Split('?')[0]), status = "200 OK", type = "text/html; charset=utf-8", extra = "";
            byte[] body;
            lock (srv)
            {
                if (path == "/mail/feed/atom")
                {
                    User u = Basic(srv, auth);
                    body = u == null ? null : Utf8.GetBytes(Atom(srv, u));
                    if (u != null)
                        type = "application/atom+xml; charset=utf-8";
                    else
                    {
                        status = "401 Unauthorized";
                        extra = "WWW-Authenticate: Basic realm=\"Gmail\"\r\n";
                    }
                }
                else if (path.StartsWith("/ycontent/"))
                {
                    type = "text/xml; charset=utf-8";
                    body = Utf8.GetBytes(RoomList(srv, target));
                }
                else if (path.StartsWith("/avatar/"))
                {
                    string[] p = path.Split('/');
                    User u = srv.Find(p.Length > 3 ? p[3] : "yahoo", p[2]);
                    type = "image/png";
                    body = u == null ? null : srv.Avatar(u);
                }
                else
                    body = Profile(srv, path.Trim('/'));
            }
            if (body == null && status == "200 OK")
            {
                status = "404 Not Found";
                type = "text/html; charset=utf-8";
            }
            body = body ?? Utf8.GetBytes("<html><body>" + status + "</body></html>");
            byte[] head = Encoding.ASCII.GetBytes("HTTP/1.0 " + status + "\r\nContent-Type: " + type + "\r\nContent-Length: " + body.Length +
                "\r\n" + extra + "Connection: close\r\n\r\n");
            s.Write(head.Concat(body).ToArray(), 0, head.Length + body.Length);
        }

        static string X(string text) => SecurityElement.Escape(text ?? "");

        static User Basic(Server srv, string auth)
        {
            if (!auth.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase))
                return null;
            string pair;
            try { pair = Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6).Trim())); }
            catch (FormatException) { return null; }
            int colon = pair.IndexOf(':');
            string id = colon < 0 ? pair : pair.Substring(0, colon), password = colon < 0 ? "" : pair.Substring(colon + 1);
            User u = srv.Find("gtalk", id) ?? (id.Contains("@") ? srv.Find("gtalk", id.Substring(0, id.IndexOf('@'))) : srv.Find("gtalk", id + "@gmail.com"));
            return u != null && u.Password == password ? u : null;
        }

        /// <summary>Gmail's feed (Atom 0.3): fullcount, modified, the mails newest first with their sender as author.</summary>
        static string Atom(Server srv, User u)
        {
            StringBuilder b = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<feed version=\"0.3\" xmlns=\"http://purl.org/atom/ns#\">\n");
            b.Append("<title>Gmail - Inbox for ").Append(X(u.Id)).Append("</title>\n<fullcount>").Append(u.Mail.Count).Append("</fullcount>\n");
            b.Append("<modified>").Append(srv.Loaded.ToString("yyyy-MM-ddTHH:mm:ssZ")).Append("</modified>\n");
            for (int i = u.Mail.Count - 1; i >= 0; i--)
            {
                string from = u.Mail[i][0];
                b.Append("<entry><title>").Append(X(u.Mail[i][1])).Append("</title><summary>").Append(X(u.Mail[i][1]))
                 .Append("</summary><modified>").Append(srv.MailDate(u, i).ToString("yyyy-MM-ddTHH:mm:ssZ"))
                 .Append("</modified><id>tag:gmail.google.com,2004:").Append(i + 1).Append("</id><author><name>")
                 .Append(X(from.Split('@')[0])).Append("</name><email>").Append(X(from)).Append("</email></author></entry>\n");
            }
            return b.Append("</feed>\n").ToString();
        }

        /// <summary>The rooms of "chatroom_&lt;category&gt;=", with the signed-in Yahoo users who joined each as its users.</summary>
        static string RoomList(Server srv, string target)
        {
            int at = target.IndexOf("chatroom_", StringComparison.Ordinal);
            string category = at < 0 ? "" : target.Substring(at + 9).Split('=', '&')[0];
            StringBuilder b = new StringBuilder("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<content>\n<chatRooms>\n");
            foreach (string[] room in srv.Rooms.Where(x => x[0] == category))
            {
                int users = srv.OfNet("yahoo").Concat(srv.OfNet("yahoojp")).Count(u => u.Session != null && u.Room == room[2]);
                b.Append("<room type=\"yahoo\" id=\"").Append(X(room[1])).Append("\" name=\"").Append(X(room[2]))
                 .Append("\"><lobby count=\"1\" users=\"").Append(users).Append("\" voices=\"0\" webcams=\"0\" /></room>\n");
            }
            return b.Append("</chatRooms>\n</content>\n").ToString();
        }

        static byte[] Profile(Server srv, string id)
        {
            User us = srv.Find("yahoo", id), jp = srv.Find("yahoojp", id);
            if (us == null && jp == null)
                return null;
            StringBuilder b = new StringBuilder("<html><head><title>Yahoo! Profile - ").Append(X(id)).Append("</title></head>\n<body>\n");
            if (us != null)
            {
                string[] values = new[] { us.Id }.Concat(us.Profile.Select(p => p[1])).Concat(new[] { "", "" }).ToArray();
                string[] labels = new[] { "Yahoo! ID" }.Concat(us.Profile.Select(p => p[0])).Concat(new[] { "", "" }).ToArray();
                b.Append("<div id=\"ypfl-basics\">\n<dl>\n");
                for (int i = 0; i < Math.Max(3, us.Profile.Count + 1); i++)
                    b.Append("<dt>").Append(X(labels[i])).Append(":</dt> <dd>").Append(values[i] == "" ? "&nbsp;" : X(values[i])).Append("</dd>\n");
                b.Append("</dl>\n</div>\n");
            }
            if (jp != null)
                b.Append("<p>Yahoo! JAPAN ID: ").Append(X(jp.Id)).Append("</p>\n");
            return Utf8.GetBytes(b.Append("</body></html>\n").ToString());
        }
    }
}
