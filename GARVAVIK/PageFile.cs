/*
 * Holds the file-transfer options in four strings and five flags, filled by the constructor and
 * read or replaced through plain get/set properties. No value is checked, so a folder or scanner
 * path may be empty, null or absent on disk, and callers must handle that.
 */
using System;

namespace GARVAVIK {
    /// <summary>
    /// File transfer page of the preferences: save folder, virus scanner, who may send files and
    /// the folder and window options.
    /// </summary>
    [Serializable]
    public class PageFile {
        /// <summary>
        /// With [Serializable], formatters store these private fields by name, so renaming one
        /// changes the stored form.
        /// </summary>
        private string saveFolder;
        private string scanVirus;
        private string listContact;
        private string notListContact;
        private bool chatNetwork;
        private bool myNetwork;
        private bool senderName;
        private bool miniWindows;
        private bool closeWindows;

        /// <summary>
        /// Four strings then five bools, all positional; a swap within either group still compiles.
        /// </summary>
        public PageFile(string _saveFolder, string _scanVirus, string _listContact, string _notListContact, bool _chatNetwork, bool _myNetwork, bool _senderName, bool _miniWindows, bool _closeWindows) {
            saveFolder = _saveFolder;
            scanVirus = _scanVirus;
            listContact = _listContact;
            notListContact = _notListContact;
            chatNetwork = _chatNetwork;
            myNetwork = _myNetwork;
            senderName = _senderName;
            miniWindows = _miniWindows;
            closeWindows = _closeWindows;
        }

        public string SaveFolder {
            get { return saveFolder; }
            set { saveFolder = value; }
        }

        public string ScanVirus {
            get { return scanVirus; }
            set { scanVirus = value; }
        }

        public string ListContact {
            get { return listContact; }
            set { listContact = value; }
        }

        public string NotListContact {
            get { return notListContact; }
            set { notListContact = value; }
        }

        /// <summary>
        /// ChatNetwork and MyNetwork are separate flags, and nothing here keeps them exclusive, so
        /// both may be true.
        /// </summary>
        public bool ChatNetwork {
            get { return chatNetwork; }
            set { chatNetwork = value; }
        }

        public bool MyNetwork {
            get { return myNetwork; }
            set { myNetwork = value; }
        }

        public bool SenderName {
            get { return senderName; }
            set { senderName = value; }
        }

        public bool MiniWindows {
            get { return miniWindows; }
            set { miniWindows = value; }
        }

        public bool CloseWindows {
            get { return closeWindows; }
            set { closeWindows = value; }
        }
    }
}
