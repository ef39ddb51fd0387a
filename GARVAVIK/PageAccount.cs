/*
 * Serializable holder for an image index, a name exposed as NickName, and three icon flags exposed
 * as DefaultIcon, OtherIcon and NotIcon. The constructor sets all five, and the properties read or
 * replace them one at a time.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class PageAccount {
        private int indexImage;
        private string nName;
        private bool dIcon;
        private bool oIcon;
        private bool nIcon;

        /// <summary>
        /// The three flags are stored independently, so nothing stops more than one of them being
        /// true at once.
        /// </summary>
        public PageAccount(int _indexImage, string _nName, bool _dIcon, bool _oIcon, bool _nIcon) {
            indexImage = _indexImage;
            nName = _nName;
            dIcon = _dIcon;
            oIcon = _oIcon;
            nIcon = _nIcon;
        }

        public int IndexImage {
            get { return indexImage; }
            set { indexImage = value; }
        }
        public string NickName {
            get { return nName; }
            set { nName = value; }
        }
        public bool DefaultIcon {
            get { return dIcon; }
            set { dIcon = value; }
        }
        public bool OtherIcon {
            get { return oIcon; }
            set { oIcon = value; }
        }
        public bool NotIcon {
            get { return nIcon; }
            set { nIcon = value; }
        }
    }
}
