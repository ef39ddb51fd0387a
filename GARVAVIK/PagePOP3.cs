using System;
using System.Collections.Specialized;

namespace GARVAVIK {
    /// <summary>
    /// One POP3 mail account of the preferences. FullName (user@domain) is the name the account is
    /// listed and looked up under; POP3Mail keeps the ids of the mails already counted, so only
    /// new ones are reported.
    /// </summary>
    [Serializable]
    public class PagePOP3 {
        private string fullName;
        private string server;
        private string port;
        private string userName;
        private string password;
        private string emailProgram;
        private StringCollection pop3Mail;

        public PagePOP3(string _fullName, string _server, string _port, string _userName, string _password, string _emailProgram) {
            fullName = _fullName;
            server = _server;
            port = _port;
            userName = _userName;
            password = _password;
            emailProgram = _emailProgram;
            pop3Mail = new StringCollection();
        }

        public string FullName {
            get { return fullName; }
            set { fullName = value; }
        }

        public string Server {
            get { return server; }
            set { server = value; }
        }

        public string Port {
            get { return port; }
            set { port = value; }
        }

        public string UserName {
            get { return userName; }
            set { userName = value; }
        }

        public string Password {
            get { return password; }
            set { password = value; }
        }

        public string EmailProgram {
            get { return emailProgram; }
            set { emailProgram = value; }
        }

        public StringCollection POP3Mail {
            get { return pop3Mail; }
        }
    }
}
