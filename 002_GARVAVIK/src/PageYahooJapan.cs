using System;

namespace GARVAVIK {
    /// <summary>
    /// Yahoo Japan page of the preferences, the same fields as PageYahoo. Serialized field by field,
    /// so renaming a private field breaks loading settings saved earlier.
    /// </summary>
    [Serializable]
    public class PageYahooJapan {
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

        public PageYahooJapan(string _hostProxyType, string _portProxyType, string _userProxyType, string _passProxyType, string _hPage, string _pPage, string _hTranfer, string _pTranfer, string _lChatRoom, string _pType, bool _voChat, bool _vdChat, bool _fTranfer, bool _ProxyAuthentication) {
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

        public bool ProxyAuthen {
            get { return ProxyAuthentication; }
            set { ProxyAuthentication = value; }
        }
    }
}
