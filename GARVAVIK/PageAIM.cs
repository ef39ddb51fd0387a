/*
 * Holds the AIM settings as twelve private fields, set all at once by the constructor and read or
 * changed one at a time through properties that do nothing but get or set the matching field.
 * Nothing is checked, so empty or null strings and any port text are stored as given, and callers
 * must parse and validate them.
 */
using System;

namespace GARVAVIK {
    /// <summary>
    /// AIM page of the preferences: authentication server, encoding and proxy. Serialized field by
    /// field; ports are kept as the text of the page.
    /// </summary>
    [Serializable]
    public class PageAIM {
        /// <summary>
        /// With [Serializable], formatters store these private fields by name, so renaming or
        /// retyping a field changes the saved form, while the property names can differ freely.
        /// </summary>
        private string hostProxyType;
        private string portProxyType;
        private string userProxyType;
        private string passProxyType;
        private string auHost;
        private string auPort;
        private string encode;
        private string pType;
        private bool voChat;
        private bool vdChat;
        private bool fTranfer;
        private bool proxyAuthentication;

        /// <summary>
        /// The parameters are positional and mostly of the same type, so two swapped strings or
        /// bools still compile; keep the argument order in step with the field list.
        /// </summary>
        public PageAIM(string _hostProxyType, string _portProxyType, string _userProxyType, string _passProxyType, string _auHost, string _auPort, string _encode, string _pType, bool _voChat, bool _vdChat, bool _fTranfer, bool _proxyAuthentication) {
            hostProxyType = _hostProxyType;
            portProxyType = _portProxyType;
            userProxyType = _userProxyType;
            passProxyType = _passProxyType;
            auHost = _auHost;
            auPort = _auPort;
            encode = _encode;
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

        public string AuHost {
            get { return auHost; }
            set { auHost = value; }
        }

        public string AuPort {
            get { return auPort; }
            set { auPort = value; }
        }

        public string Encode {
            get { return encode; }
            set { encode = value; }
        }

        /// <summary>
        /// ProxyType reads and writes pType, and the stored name is the field's, not the
        /// property's.
        /// </summary>
        public string ProxyType {
            get { return pType; }
            set { pType = value; }
        }

        /// <summary>
        /// VoidChat is backed by voChat, VideoChat by vdChat and FileTranfer by fTranfer.
        /// </summary>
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
        /// ProxyAuthentication is independent of the proxy strings; setting it false leaves
        /// UserProxyType and PassProxyType as they were.
        /// </summary>
        public bool ProxyAuthentication {
            get { return proxyAuthentication; }
            set { proxyAuthentication = value; }
        }
    }
}
