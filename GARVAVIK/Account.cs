/*
 * Holds a list of AccountInfo entries, with lookups by service and lowercased user ID, filtered
 * sub-lists per service, auto-login or connection state, and counts of accounts in each connection
 * state. Every filtered view scans the whole list and builds a new Account each time it is read,
 * so changes to that view's membership do not reach this list. The stop time is stored as a tick
 * count so it survives serialization.
 */
using System;
using System.Collections;

namespace GARVAVIK
{
    [Serializable]
    public class Account : System.Collections.CollectionBase
    {
        //プログラムが終了した時間 (kept as ticks: Mono's Soap formatter can't read a DateTime field back)
        private long timeStop;
        //プログラムが終了した時間
        public System.DateTime ClosedTime
        {
            get
            {
                // If the time was never set, timeStop is 0 and this returns DateTime.MinValue. The
                // Kind is not stored in the ticks, so the result always comes back as Unspecified.
                return new System.DateTime(timeStop);
            }
            set
            {
                timeStop = value.Ticks;
            }
        }
        //アカウントを追加する
        public int Add(AccountInfo ai)
        {
            // Returns the index the entry was placed at. Duplicates are not checked, so the same
            // user and service can be added twice.
            return List.Add(ai);
        }
        //アカウントを削除する
        public void Remove(AccountInfo ai)
        {
            List.Remove(ai);
        }
        //指定したアカウントがアカウントリストに存在するか
        public bool Contains(Service srv, string user)
        {
            // Only the argument is lowercased, so a stored UserID with capitals never matches. For
            // example, a stored "Bob" is not found by "bob" or "Bob". A null user throws on
            // ToLower.
            foreach (AccountInfo ai in List)
                if (ai.Service == srv && ai.UserID.Equals(user.ToLower()))
                    return true;
            return false;
        }
        //自動ログインアカウントのリスト
        public Account AutoLoginAccounts
        {
            get 
            { 
                // The new Account's ClosedTime is left at its default, so it reads as
                // DateTime.MinValue.
                Account AL = new Account(); 
                foreach(AccountInfo ai in List) 
                    if (ai.AutoLogin) AL.Add(ai);
                return AL; 
            }
        }
        public AccountInfo this[int index]    
        {
            get
            {
                // A negative index or one equal to or above Count is rejected with a plain
                // Exception, not an ArgumentOutOfRangeException.
                if(index<0 || index>=List.Count)
                    throw new Exception("Out of Account list.");
                return (AccountInfo)List[index];
            }
            set 
            { 
                if(index<0 || index>=List.Count)
                throw new Exception("Out of Account list.");
                List[index] = value; 
            }
        }
        //IDとサービスで該当アカウント取得
        public AccountInfo this[string user ,Service srv]
        {
            get
            {
                // Returns the first match in list order, so with duplicate entries the later ones
                // cannot be reached here. A missing entry throws instead of returning null.
                foreach (AccountInfo ai in List)
                    if (ai.UserID.Equals(user.ToLower()) && ai.Service == srv)
                        return ai;
                throw new Exception("Out of Account list.");
            }
            set
            {
                // Uses the same lowercase and service test as the getter and replaces only the
                // first matching slot. It cannot be used to add an entry: with no match it throws.
                for (int i = 0; i < List.Count; i++)
                    if (((AccountInfo)List[i]).UserID.Equals(user.ToLower()) && ((AccountInfo)List[i]).Service == srv)
                    {
                        List[i] = value;
                        return;
                    }
                throw new Exception("Out of Account list.");
            }
        }
        //Yahooアカウント
        public Account AccountYahoo
        {
            get
            {
                // Only Service.Yahoo entries are taken. YahooJapan accounts are gathered
                // separately by AccountYahooJanpan.
                Account ay = new Account();
                foreach (AccountInfo ai in List)
                    if (ai.Service == Service.Yahoo)
                        ay.Add(ai);
                return ay;
            }
        }
        //Yahooアカウント
        public Account AccountYahooJanpan
        {
            get
            {
                Account ay = new Account();
                foreach (AccountInfo ai in List)
                    if (ai.Service == Service.YahooJapan)
                        ay.Add(ai);
                return ay;
            }
        }
        //MSNアカウント
        public Account AccountMSN
        {
            get 
            { 
                Account am = new Account(); 
                foreach(AccountInfo ai in List)
                    if(ai.Service == Service.MSN)
                            am.Add(ai);
                return am; 
            }
        }
        //GTalkアカウント
        public Account AccountGTalk
        {
            get 
            { 
                Account ag = new Account(); 
                foreach(AccountInfo ai in List)
                    if(ai.Service == Service.GTalk)
                            ag.Add(ai);
                return ag; 
            }
        }
        //ICQアカウント
        public Account AccountICQ
        {
            get 
            {
                Account ai = new Account();
                foreach (AccountInfo i in List)
                    if (i.Service == Service.ICQ)
                        ai.Add(i);
                return ai;
            }
        }
        //AOLアカウント
        public Account AccountAIM
        {
            get
            {
                Account ai = new Account();
                foreach (AccountInfo i in List)
                    if (i.Service == Service.AIM)
                        ai.Add(i);
                return ai;
            }
        }
        //Skypeアカウント
        public Account AccountSkype
        {
            get
            {
                Account ai = new Account();
                foreach (AccountInfo i in List)
                    if (i.Service == Service.Skype)
                        ai.Add(i);
                return ai;
            }
        }
        //ログイン試行中 or オンライン のアカウント数
        public int NumberAccountOnConnect
        {
            get
            {
                int number = 0;
                // Counts every state other than Disconnected, so Connecting and Connected both
                // count. For example, with states Connected, Connecting and Disconnected, this
                // gives 2, while NumberAccountOnConnecting and NumberAccountConnected each give 1.
                foreach (AccountInfo ai in List)
                    if (ai.ConnectionState != ConnectionState.Disconnected)
                        number++;
                return number;
            }
        }
        //ログイン試行中 の アカウント数
        public int NumberAccountOnConnecting
        {
            get
            {
                int number = 0;
                foreach (AccountInfo ai in List)
                    if (ai.ConnectionState == ConnectionState.Connecting)
                        number++;
                return number;
            }
        }
        //ログイン中 の アカウント数
        public int NumberAccountConnected
        {
            get
            {
                int number = 0;
                foreach (AccountInfo ai in List)
                    if (ai.ConnectionState == ConnectionState.Connected)
                        number++;
                return number;
            }
        }
        public Account ConnectedAccount
        {
            get 
            {
                // Collects the same entries that NumberAccountConnected counts, so its Count
                // equals that number.
                Account AL = new Account();
                foreach (AccountInfo ai in List)
                    if (ai.ConnectionState == ConnectionState.Connected)
                        AL.Add(ai);
                return AL;
            }
        }
        /// <summary>
        /// Parameterless constructor that the filtered views use to build their result lists. It
        /// leaves the list empty and timeStop at 0.
        /// </summary>
        public Account()
        {
        }
    }
}
