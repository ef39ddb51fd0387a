/*
 * Holds the MSN settings as fourteen private fields, filled by the constructor and exposed through
 * properties that do nothing beyond getting or setting the field. It shares the four proxy
 * strings, ProxyType, the three feature flags and ProxyAuthentication with PageAIM, but these are
 * separate members of an unrelated type, so code copying between the pages must map each one by
 * hand.
 */
using System;

namespace GARVAVIK {
    /// <summary>
    /// MSN page of the preferences: login server and port, notices and proxy. Serialized field by
    /// field; the port is kept as the text of the page.
    /// </summary>
    [Serializable]
    public class PageMSN {
        /// <summary>
        /// Formatter serialization keys on these field names, so property names such as ProxyType
        /// over pType can change without affecting saved data, but field names cannot.
        /// </summary>
        private string hostProxyType;
        private string portProxyType;
        private string userProxyType;
        private string passProxyType;
        private bool displayConv;
        private bool displayTime;
        private string loginServer;
        private string port;
        private bool useHTTP;
        private string pType;
        private bool voChat;
        private bool vdChat;
        private bool fTranfer;
        private bool proxyAuthentication;

        /// <summary>
        /// The fourteen positional parameters follow the field order; swapped strings such as
        /// loginServer and port, or any two bools, compile and silently misplace settings.
        /// </summary>
        public PageMSN(string _hostProxyType, string _portProxyType, string _userProxyType, string _passProxyType, bool _displayConv, bool _displayTime, string _loginServer, string _port, bool _useHTTP, string _pType, bool _voChat, bool _vdChat, bool _fTranfer, bool _proxyAuthentication) {
            hostProxyType = _hostProxyType;
            portProxyType = _portProxyType;
            userProxyType = _userProxyType;
            passProxyType = _passProxyType;
            displayConv = _displayConv;
            displayTime = _displayTime;
            loginServer = _loginServer;
            port = _port;
            useHTTP = _useHTTP;
            pType = _pType;
            voChat = _voChat;
            vdChat = _vdChat;
            fTranfer = _fTranfer;
            proxyAuthentication = _proxyAuthentication;
        }

        public string HostProxyType {
            get { return hostProxyType; }
            set { hostProxyType = value; }
        }

        public string PortProxyType {
            get { return portProxyType; }
            set { portProxyType = value; }
        }

        public string UserProxyType {
            get { return userProxyType; }
            set { userProxyType = value; }
        }

        public string PassProxyType {
            get { return passProxyType; }
            set { passProxyType = value; }
        }

        /// <summary>
        /// DisplayConv and DisplayTime are independent flags whose only value is what the
        /// constructor or a setter gives them.
        /// </summary>
        public bool DisplayConv {
            get { return displayConv; }
            set { displayConv = value; }
        }

        public bool DisplayTime {
            get { return displayTime; }
            set { displayTime = value; }
        }

        public string LoginServer {
            get { return loginServer; }
            set { loginServer = value; }
        }

        public string Port {
            get { return port; }
            set { port = value; }
        }

        /// <summary>
        /// UseHTTP is a flag only, and nothing here changes LoginServer or Port when it is set.
        /// </summary>
        public bool UseHTTP {
            get { return useHTTP; }
            set { useHTTP = value; }
        }

        public string ProxyType {
            get { return pType; }
            set { pType = value; }
        }

        public bool VoidChat {
            get { return voChat; }
            set { voChat = value; }
        }

        public bool VideoChat {
            get { return vdChat; }
            set { vdChat = value; }
        }

        public bool FileTranfer {
            get { return fTranfer; }
            set { fTranfer = value; }
        }

        /// <summary>
        /// ProxyAuthentication does not clear UserProxyType or PassProxyType when set false, so
        /// both keep their text.
        /// </summary>
        public bool ProxyAuthentication {
            get { return proxyAuthentication; }
            set { proxyAuthentication = value; }
        }
    }
}
