using System;

namespace GARVAVIK
{
    /// <summary>
    /// One account of the account list. Saved with the list (and with each ContactInfo), so it is
    /// serializable; the connection state is run-time only. The user ID is kept in lower case,
    /// because Account's lookups lowercase only their argument.
    /// </summary>
    [Serializable]
    public class AccountInfo
    {
        private Service service;
        private string userID;
        private string password;
        private bool rememberPassword;
        private bool autoLogin;
        private bool newMailNotification;
        [NonSerialized] private ConnectionState connectionState = ConnectionState.Disconnected;

        public AccountInfo(Service _service, string _userID, string _password, bool _rememberPassword, bool _autoLogin, bool _newMailNotification)
        {
            service = _service;
            UserID = _userID;
            password = _password;
            rememberPassword = _rememberPassword;
            autoLogin = _autoLogin;
            newMailNotification = _newMailNotification;
        }

        public Service Service
        {
            get { return service; }
            set { service = value; }
        }

        public string UserID
        {
            get { return userID; }
            set { userID = value == null ? null : value.ToLower(); }
        }

        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        public bool RememberPassword
        {
            get { return rememberPassword; }
            set { rememberPassword = value; }
        }

        public bool AutoLogin
        {
            get { return autoLogin; }
            set { autoLogin = value; }
        }

        public bool NewMailNotification
        {
            get { return newMailNotification; }
            set { newMailNotification = value; }
        }

        public ConnectionState ConnectionState
        {
            get { return connectionState; }
            set { connectionState = value; }
        }
    }
}
