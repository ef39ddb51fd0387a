/*
 * Holds two alert flags, exposed as AlertMess and ChkPlaySound, plus a sound string, as a
 * serializable value object that is set by the constructor and then read or overwritten through
 * properties.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class AlertContactOnline {
        private bool alertMess;
        private bool chkPlaySound;
        private string playSound;


        /// <summary>
        /// Each argument is stored unchanged, and a null string is kept as null because nothing
        /// checks it.
        /// </summary>
        public AlertContactOnline(bool _alertMess, bool _chkPlaySound, string _playSound){
            alertMess =_alertMess;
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
