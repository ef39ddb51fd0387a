using System;

namespace GARVAVIK {
    /// <summary>
    /// Settings for contacts going offline, the same fields as AlertContactOnline. The private
    /// field names fix the serialized layout.
    /// </summary>
    [Serializable]
    public class AlertContactOffline {
        private bool alertMess;
        private bool chkPlaySound;
        private string playSound;

        public AlertContactOffline(bool _alertMess, bool _chkPlaySound, string _playSound) {
            alertMess = _alertMess;
            chkPlaySound = _chkPlaySound;
            playSound = _playSound;
        }

        public bool AlertMess {
            get { return alertMess; }
            set { alertMess = value; }
        }

        public bool ChkPlaySound {
            get { return chkPlaySound; }
            set { chkPlaySound = value; }
        }

        public string PlaySound {
            get { return playSound; }
            set { playSound = value; }
        }
    }
}
