/*
 * Serializable holder for proxy and chat settings: a proxy type string, HostPage and PortPage
 * strings, an EnableProxy flag, a user name and a password, and two chat flags exposed as VoidChat
 * and VideoChat. Every value is passed to the constructor in that order and can be changed later
 * through properties with no checks.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class PageSkype {
        private string pType;
        private string hPage;
        private string pPage;
        private bool enProxy;
        private string userName;
        /// <summary>
        /// Exposed as Password; as a field of a Serializable class, it is serialized along with the
        /// others.
        /// </summary>
        private string Pass;
        private bool voChat;
        private bool vdChat;

        public PageSkype(string _pType, string _hPage, string _pPage, bool _enProxy, string _userName, string _Pass, bool _voChat, bool _vdChat) {
            pType =_pType ;
            hPage = _hPage;
            pPage = _pPage;
            enProxy =_enProxy;
            userName = _userName;
            Pass =_Pass;
            voChat = _voChat;
            vdChat = _vdChat;
        }

        public string ProxyType {
            get { return pType; }
            set { pType = value; }
        }
 
        public string HostPage{
            get { return hPage; }
            set { hPage =value; }
        }

        /// <summary>
        /// The port is held as a string, so it is neither parsed nor range-checked here.
        /// </summary>
        public string PortPage {
            get { return pPage; }
            set { pPage = value; }
        }

        public bool EnableProxy {
            get { return enProxy; }
            set { enProxy = value; }
        }

        public string UserName {
            get { return userName; }
            set { userName = value; }
        }
        public string Password {
            get { return Pass; }
            set { Pass = value; }
        }
        public bool VoidChat {
            get { return voChat; }
            set { voChat = value; }
        }
        public bool VideoChat {
            get { return vdChat; }
            set { vdChat = value; }
        }
    }
}
