// Client of the stand-in server's line protocol (stubs/Server), shared by the stand-in MSNLibrary, XMPP, OscarLib, AccCoreLib and libSkype.
/*
 * The line protocol (server side: stubs/Server/LineServer.cs; default port 5060 on 127.0.0.1):
 * one command a line, UTF-8, ended by LF; fields split by TAB; inside a field \\ \t \n \r stand for backslash, tab, LF, CR.
 * Each network (msn, gtalk, icq, aim, skype) is its own set of users; the client names its network when it signs in.
 * Client -> server
 *   LOGIN net user password      -> LOGIN OK nick, then GROUP name.., CONTACT id group nick status text blocked(1/0).., BLOCKED id..,
 *                                   LISTEND, MAIL count, then what waited (MSG, ADDREQ, ACCEPTED, DENIED);  or LOGIN REFUSED reason
 *   STATUS status text           status is the library's word (online, away, busy, ...); "invisible" or "offline" hides the user
 *   SETPROFILE label value       PROFILE id -> PROFILE id nick label value label value ..
 *   MSG to text                  TYPING to 1|0
 *   ADD id group message         -> CONTACT line for id (the other user gets ADDREQ);  REMOVE id;  BLOCK id;  UNBLOCK id
 *   ACCEPT id [group]            DENY id message  (the requester gets ACCEPTED id, or DENIED id message and loses the contact)
 *   RENAME id nick               ADDGROUP name
 *   SEARCH text                  -> FOUND id nick status.., SEARCHEND text  (id, nick or a profile value containing the text)
 *   AVATAR id                    -> AVATAR id base64-png;  SETAVATAR base64-png (contacts get AVATAR me base64-png)
 *   MAIL                         -> MAIL count;  LOGOUT (the server closes)
 * Server -> client, at any time: PRESENCE id status text nick (status "offline" when signed out, hidden or blocking), MSG from text,
 *   TYPING from 1|0, ADDREQ from message, ACCEPTED id, DENIED id message, AVATAR id base64-png, LOGOUT other (signed in elsewhere),
 *   ERR command [id] reason.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace StandIn
{
    public class LineClient
    {
        static readonly Encoding Utf8 = new UTF8Encoding(false);
        TcpClient tcp;
        NetworkStream stream;
        readonly ManualResetEvent answered = new ManualResetEvent(false);
        string[] loginAnswer;

        /// <summary>Every line from the server: its command and fields, raised on the reader thread (subscribe before SignIn).</summary>
        public event Action<string, string[]> Received;
        /// <summary>The connection has ended.</summary>
        public event Action Closed;

        /// <summary>Why the last SignIn failed ("unknown user", "wrong password", or "no answer").</summary>
        public string RefusedReason;

        public bool Connected => tcp != null && tcp.Connected;

        public void Connect(string host, int port)
        {
            tcp = new TcpClient(host, port) { NoDelay = true };
            stream = tcp.GetStream();
            new Thread(ReadLoop) { IsBackground = true }.Start();
        }

        /// <summary>Signs in and waits for the answer: true when accepted.</summary>
        public bool SignIn(string network, string user, string password)
        {
            answered.Reset();
            loginAnswer = null;
            Send("LOGIN", network, user, password);
            answered.WaitOne(10000);
            string[] a = loginAnswer;
            RefusedReason = a == null ? "no answer" : a[0] == "OK" ? null : a.Length > 1 ? a[1] : "";
            return RefusedReason == null;
        }

        public void SetStatus(string status, string text) => Send("STATUS", status, text);
        public void Message(string to, string text) => Send("MSG", to, text);
        public void Typing(string to, bool typing) => Send("TYPING", to, typing ? "1" : "0");
        public void Add(string id, string group, string message) => Send("ADD", id, group, message);
        public void Remove(string id) => Send("REMOVE", id);
        public void Block(string id, bool block) => Send(block ? "BLOCK" : "UNBLOCK", id);
        public void Rename(string id, string nick) => Send("RENAME", id, nick);
        /// <summary>Accepts (adding the user to group, if one is given) or denies an add request.</summary>
        public void Answer(string id, bool accept, string groupOrMessage) => Send(accept ? "ACCEPT" : "DENY", id, groupOrMessage);
        public void Search(string text) => Send("SEARCH", text);
        public void RequestProfile(string id) => Send("PROFILE", id);
        public void SetProfile(string label, string value) => Send("SETPROFILE", label, value);
        public void RequestAvatar(string id) => Send("AVATAR", id);
        public void SetAvatar(byte[] png) => Send("SETAVATAR", Convert.ToBase64String(png));

        public void SignOut()
        {
            Send("LOGOUT");
            Close();
        }

        public void Close()
        {
            if (tcp != null)
                tcp.Close();
        }

        /// <summary>Any command of the protocol (ADDGROUP, MAIL, ...); ignored when not connected.</summary>
        public void Send(string command, params string[] fields)
        {
            StringBuilder line = new StringBuilder(command);
            foreach (string f in fields)
                line.Append('\t').Append(LineCodec.Escape(f));
            byte[] b = Utf8.GetBytes(line.Append('\n').ToString());
            if (stream == null)
                return;
            try
            {
                lock (answered)
                    stream.Write(b, 0, b.Length);
            }
            catch (Exception e) when (e is IOException || e is ObjectDisposedException) { }
        }

        void ReadLoop()
        {
            try
            {
                StreamReader reader = new StreamReader(stream, Utf8);
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    string[] all = line.Split('\t');
                    string[] fields = new string[all.Length - 1];
                    for (int i = 1; i < all.Length; i++)
                        fields[i - 1] = LineCodec.Unescape(all[i]);
                    if (all[0] == "LOGIN")
                    {
                        loginAnswer = fields;
                        answered.Set();
                    }
                    try { Received?.Invoke(all[0], fields); }
                    catch (Exception e) { Console.Error.WriteLine("LineClient: " + all[0] + ": " + e); } // a handler's fault must not end the connection
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            answered.Set();
            Closed?.Invoke();
        }
    }
}
