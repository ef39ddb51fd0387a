/*
 * Serializable holder for fourteen settings. It keeps four proxy strings exposed as HostProxyType,
 * PortProxyType, UserProxyType and PassProxyType, host and port strings for a page and for a
 * transfer, a LocaleChatRoom string, a ProxyType string, and four flags exposed as VoidChat,
 * VideoChat, FileTranfer and ProxyAuthen. The constructor takes all of them in field order, ten
 * strings and then four flags, and the properties read or replace each one without checks. Every
 * private field, the PassProxyType string included, is serialized with the instance.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class PageYahoo {
        private string hostProxyType;
        private string portProxyType;
        private string userProxyType;
        private string passProxyType;
        private string hPage;
        private string pPage;
        private string hTranfer;
        private string pTranfer;
        private string lChatRoom;
        private string pType;
        private bool voChat;
        private bool vdChat;
        private bool fTranfer;
        private bool ProxyAuthentication;

        /// <summary>
        /// With ten string parameters in a row, swapping two arguments still compiles, so callers
        /// must match the field order exactly.
        /// </summary>
        public PageYahoo(string _hostProxyType, string _portProxyType, string _userProxyType, string _passProxyType, string _hPage, string _pPage, string _hTranfer, string _pTranfer, string _lChatRoom, string _pType, bool _voChat, bool _vdChat, bool _fTranfer, bool _ProxyAuthentication) {
            hostProxyType = _hostProxyType;
            portProxyType = _portProxyType;
            userProxyType = _userProxyType;
            passProxyType = _passProxyType;
            hPage = _hPage;
            pPage = _pPage;
            hTranfer = _hTranfer;
            pTranfer = _pTranfer;
            lChatRoom = _lChatRoom;
            pType = _pType;
            voChat = _voChat;
            vdChat = _vdChat;
            fTranfer = _fTranfer;
            ProxyAuthentication = _ProxyAuthentication;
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

        public string HostPage {
            get { return hPage; }
            set { hPage = value; }
        }

        public string PortPage {
            get { return pPage; }
            set { pPage = value; }
        }

        public string HostTranfer {
            get { return hTranfer; }
            set { hTranfer = value; }
        }

        /// <summary>
        /// Backed by pTranfer, the value passed to the constructor right after _hTranfer.
        /// </summary>
        public string PostTranfer {
            get { return pTranfer; }
            set { pTranfer = value; }
        }

        public string LocaleChatRoom {
            get { return lChatRoom; }
            set { lChatRoom = value; }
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
        /// The backing field is named ProxyAuthentication while the property is ProxyAuthen, so
        /// code that sets the flag must use the property name.
        /// </summary>
        public bool ProxyAuthen {
            get { return ProxyAuthentication; }
            set { ProxyAuthentication = value; }
        }
    }
}
