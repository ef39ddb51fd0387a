/*
 * Serializable holder for four alert settings, three flags and one sound string. The constructor
 * fills every field, and the properties read or replace each one with no checks, so any mix of
 * values is kept as given.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class AlertReceiveEmail {
        private bool alertMess;
        private bool chkPlaySound;
        private bool alertIcon;
        private string playSound;

        /// <summary>
        /// The arguments map one to one onto the fields, in declaration order.
        /// </summary>
        public AlertReceiveEmail(bool _alertMess, bool _chkPlaySound, bool _alertIcon, string _playSound) {
            alertMess = _alertMess;
            chkPlaySound = _chkPlaySound;
            alertIcon = _alertIcon;
            playSound = _playSound;
        }

        public bool ChkPlaySound {
            get { return chkPlaySound; }
            set { chkPlaySound = value; }
        }
        public bool AlertMess {
            get { return alertMess; }
            set { alertMess = value; }
        }
        public bool AlertIcon {
            get { return alertIcon; }
            set { alertIcon = value; }
        }
        public string PlaySound {
            get { return playSound; }
            set { playSound = value; }
        }
    }
}
