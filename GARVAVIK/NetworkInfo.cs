/*
 * Serializable record of network settings: an auto-detect flag and a public IP string, a manual
 * flag with start and end ports, a netProxy string, host, port, user and password strings, and a
 * proxy-authentication flag. All eleven values come in through the constructor in a fixed order
 * and are then read or overwritten through plain properties. Because the class is marked
 * Serializable, every private field, the password string included, is written out when an instance
 * is serialized.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class NetworkInfo {
        private bool autoDetect;
        private string publicIP;
        private bool checkManual;
        /// <summary>
        /// No check ties startPort to endPort, so a start of 5000 with an end of 4000 is stored
        /// exactly as passed.
        /// </summary>
        private int startPort;
        private int endPort;
        private string netProxy;
        private string netHost;
        /// <summary>
        /// Unlike startPort and endPort, this port is kept as a string, so it is neither parsed nor
        /// range-checked here.
        /// </summary>
        private string netPort;
        private string netUser;
        private string netPass;
        private bool ProxyAuthentication;

        public NetworkInfo(bool _autoDetect, string _publicIP, bool _checkManual, int _startPort, int _endPort, string _netProxy, string _netHost, string _netPort, string _netUser, string _netPass, bool _ProxyAuthentication) {
            autoDetect = _autoDetect;
            publicIP = _publicIP;
            checkManual = _checkManual;
            startPort = _startPort;
            endPort = _endPort;
            netProxy = _netProxy;
            netHost = _netHost;
            netPort = _netPort;
            netUser = _netUser;
            netPass = _netPass;
            ProxyAuthentication = _ProxyAuthentication;
        }

        public bool AutoDetect {
            get { return autoDetect; }
            set { autoDetect = value; }
        }
        public string PublicIP {
            get { return publicIP; }
            set { publicIP = value; }
        }
        public bool CheckManual {
            get { return checkManual; }
            set { checkManual = value; }
        }
        public int StartPort {
            get { return startPort; }
            set { startPort = value; }
        }
        public int EndPort {
            get { return endPort; }
            set { endPort = value; }
        }
        public string NetProxy {
            get { return netProxy; }
            set { netProxy = value; }
        }
        public string NetUser {
            get { return netUser; }
            set { netUser = value; }
        }
        public string NetPass {
            get { return netPass; }
            set { netPass = value; }
        }
        public string NetHost {
            get { return netHost; }
            set { netHost = value; }
        }
        public string NetPort {
            get { return netPort; }
            set { netPort = value; }
        }
        public bool ProxyAuthen {
            get { return ProxyAuthentication; }
            set { ProxyAuthentication = value; }
        }
    }
}
