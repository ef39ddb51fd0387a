/*
 * Holds six independent on/off flags, which the constructor sets all at once and matching
 * properties then read or change one at a time. The [Serializable] mark lets serializers that
 * honour that attribute store the private fields, which are the whole state of the object.
 */
using System;

namespace GARVAVIK {
    /// <summary>
    /// Typing notification page of the preferences: whether new contacts get typing notices and how
    /// a contact's typing is shown.
    /// </summary>
    [Serializable]
    public class TypingNotify {
        /// <summary>
        /// Each field backs exactly one property, with no checks or side effects, so any
        /// combination of values is allowed.
        /// </summary>
        private bool newContact;
        private bool showNotify;
        private bool updateWindows;
        private bool showNotiNoMess;
        private bool flash;
        private bool popup;

        /// <summary>
        /// Takes every flag by position, in field order, so swapping two bool arguments still
        /// compiles. There is no parameterless constructor.
        /// </summary>
        public TypingNotify(bool _newContact, bool _showNotify, bool _updateWindows, bool _showNotiNoMess, bool _flash, bool _popup) {
            newContact = _newContact;
            showNotify = _showNotify;
            updateWindows = _updateWindows;
            showNotiNoMess = _showNotiNoMess;
            flash = _flash;
            popup = _popup;
        }

        public bool NewContact {
            get { return newContact; }
            set { newContact = value; }
        }

        public bool ShowNotify {
            get { return showNotify; }
            set { showNotify = value; }
        }

        public bool UpdateWindows {
            get { return updateWindows; }
            set { updateWindows = value; }
        }

        public bool ShowNotiNoMess {
            get { return showNotiNoMess; }
            set { showNotiNoMess = value; }
        }

        public bool Flash {
            get { return flash; }
            set { flash = value; }
        }

        public bool Popup {
            get { return popup; }
            set { popup = value; }
        }
    }
}
