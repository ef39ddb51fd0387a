/*
 * Holds the archive options as one string and six flags, set together by the constructor and
 * exposed through properties that only get or set their field, with no check on LogFormat.
 */
using System;

namespace GARVAVIK {
    /// <summary>
    /// Archive page of the preferences: log format, message and chat logs, and the system log
    /// options (login/logout, idle, away).
    /// </summary>
    [Serializable]
    public class PageArchive {
        private string logFormat;
        private bool instMess;
        private bool chat;
        private bool logSystem;
        private bool log;
        private bool idle;
        private bool logGo;

        /// <summary>
        /// The six bool parameters follow the field order; passing them out of order compiles and
        /// silently swaps settings.
        /// </summary>
        public PageArchive(string _logFormat, bool _instMess, bool _chat, bool _logSystem, bool _log, bool _idle, bool _logGo) {
            logFormat = _logFormat;
            instMess = _instMess;
            chat = _chat;
            logSystem = _logSystem;
            log = _log;
            idle = _idle;
            logGo = _logGo;
        }

        public string LogFormat {
            get { return logFormat; }
            set { logFormat = value; }
        }

        public bool InstMess {
            get { return instMess; }
            set { instMess = value; }
        }

        public bool Chat {
            get { return chat; }
            set { chat = value; }
        }

        public bool LogSystem {
            get { return logSystem; }
            set { logSystem = value; }
        }

        public bool Log {
            get { return log; }
            set { log = value; }
        }

        /// <summary>
        /// Ilde is the property over the idle field, and serialized data carries the field name.
        /// </summary>
        public bool Ilde {
            get { return idle; }
            set { idle = value; }
        }

        public bool LogGo {
            get { return logGo; }
            set { logGo = value; }
        }
    }
}
