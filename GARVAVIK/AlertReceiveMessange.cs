/*
 * Serializable holder for three flags and a sound string. All four are supplied through the
 * constructor and later read or replaced through properties that do no validation.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class AlertReceiveMessange {
        private bool alertFlash;
        private bool chkPlaySound;
        private bool botMess;
        private string playSound;

        public AlertReceiveMessange(bool _alertFlash, bool _chkPlaySound, bool _botMess, string _playSound) {
            alertFlash = _alertFlash;
            chkPlaySound = _chkPlaySound;
            botMess = _botMess;
            playSound = _playSound;
        }

        public bool ChkPlaySound {
            get { return chkPlaySound; }
            set { chkPlaySound = value; }
        }
        public bool AlertFlash {
            get { return alertFlash; }
            set { alertFlash = value; }
        }
        /// <summary>
        /// Exposes the botMess field under the name BotomMess, so callers must use this property
        /// name and not the field's.
        /// </summary>
        public bool BotomMess {
            get { return botMess; }
            set { botMess = value; }
        }
        public string PlaySound {
            get { return playSound; }
            set { playSound = value; }
        }
    }
}
