using System;

namespace GARVAVIK {
    /// <summary>
    /// Yahoo Japan page of the preferences: the same fields as PageYahoo.
    /// </summary>
    [Serializable]
    public class PageYahooJapan : PageYahoo {
        public PageYahooJapan(string _hostProxyType, string _portProxyType, string _userProxyType, string _passProxyType, string _hPage, string _pPage, string _hTranfer, string _pTranfer, string _lChatRoom, string _pType, bool _voChat, bool _vdChat, bool _fTranfer, bool _ProxyAuthentication)
            : base(_hostProxyType, _portProxyType, _userProxyType, _passProxyType, _hPage, _pPage, _hTranfer, _pTranfer, _lChatRoom, _pType, _voChat, _vdChat, _fTranfer, _ProxyAuthentication) {
        }
    }
}
