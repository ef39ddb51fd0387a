/*
 * Holds the Google Talk settings as four flags and five strings, set by the constructor and
 * exposed through properties that only read or write their field.
 */
using System;

namespace GARVAVIK {
    /// <summary>
    /// Google Talk page of the preferences (the class name is part of the saved data): proxy
    /// detection, proxy host, port and credentials, voice chat.
    /// </summary>
    [Serializable]
    public class PageGoggle {
        /// <summary>
        /// AutoProxy, UseProxy and ReqProxy are stored independently, and no rule here stops more
        /// than one being true, so the code that reads them decides which one wins.
        /// </summary>
        private bool autoProxy;
        private bool useProxy;
        private bool reqProxy;
        private bool voChat;
        private string host;
        private string port;
        private string userName;
        private string pass;
        private string pType;

        /// <summary>
        /// Four bools then five strings, all positional; two swapped strings such as host and port
        /// still compile.
        /// </summary>
        public PageGoggle(bool _autoProxy, bool _useProxy, bool _reqProxy, bool _voChat, string _host, string _port, string _userName, string _pass, string _pType) {
            autoProxy = _autoProxy;
            useProxy = _useProxy;
            reqProxy = _reqProxy;
            voChat = _voChat;
            host = _host;
            port = _port;
            userName = _userName;
            pass = _pass;
            pType = _pType;
        }

        public bool AutoProxy {
            get { return autoProxy; }
            set { autoProxy = value; }
        }

        public bool UseProxy {
            get { return useProxy; }
            set { useProxy = value; }
        }

        public bool ReqProxy {
            get { return reqProxy; }
            set { reqProxy = value; }
        }

        public bool VoidChat {
            get { return voChat; }
            set { voChat = value; }
        }

        public string Host {
            get { return host; }
            set { host = value; }
        }

        /// <summary>
        /// Port is text and is not parsed or range-checked here, so an empty or non-numeric value
        /// is stored as is.
        /// </summary>
        public string Port {
            get { return port; }
            set { port = value; }
        }

        public string UserName {
            get { return userName; }
            set { userName = value; }
        }

        public string Pass {
            get { return pass; }
            set { pass = value; }
        }

        public string ProxyType {
            get { return pType; }
            set { pType = value; }
        }
    }
}
