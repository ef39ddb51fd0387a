/*
 * Serializable pair of settings, a sound flag and an integer, set by the constructor and
 * replaceable through properties.
 */
using System;

namespace GARVAVIK {
    [Serializable]
    public class PageAlert {
        private bool alertSound;
        /// <summary>
        /// Any int is accepted and stored unchanged.
        /// </summary>
        private int alertWhen ;
        public PageAlert(bool _alertSound,int _alertWhen) {
            alertSound = _alertSound;
            alertWhen = _alertWhen;
        }

        public bool AlertSound{
            get { return alertSound; }
            set { alertSound = value; }
        }

        public int AlertWhen {
            get { return alertWhen; }
            set { alertWhen = value; }
        }
    }
}
