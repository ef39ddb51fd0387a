/*
 * Keeps every contact of every account in one flat list, with no index, so each lookup is a linear
 * scan. Two contacts match when their user IDs are equal ignoring case and their accounts match by
 * service and user ID, not by object identity. The indexer throws when nothing matches, so callers
 * check Contains first. CleanContact relies on ContactOfAccount returning a separate array.
 */
using System;
using System.Collections;

namespace GARVAVIK
{
    /// <summary>
    /// The contacts of every account (Program.contact). A contact is found by its user ID and by
    /// the service and user ID of its account, so contacts loaded from the saved file still match
    /// the accounts loaded from theirs.
    /// </summary>
    [Serializable]
    public class ContactStore : System.Collections.CollectionBase
    {
        //コンタクトを追加する
        public int Add(ContactInfo ci)
        {
            return List.Add(ci);
        }
        //コンタクトを削除する
        public void Remove(ContactInfo ci)
        {
            List.Remove(ci);
        }
        private static bool SameAccount(AccountInfo a, AccountInfo b)
        {
            // If either account is null there is no match. User IDs are compared ignoring case, so
            // "Foo" and "foo" on the same service count as the same account.
            return a != null && b != null && a.Service == b.Service && string.Equals(a.UserID, b.UserID, StringComparison.OrdinalIgnoreCase);
        }
        private static bool SameUser(ContactInfo ci, string user, AccountInfo ai)
        {
            // The contact's own user ID is also compared ignoring case.
            return string.Equals(ci.UserID, user, StringComparison.OrdinalIgnoreCase) && SameAccount(ci.AccountInfo, ai);
        }
        //指定したコンタクトが存在するか
        public bool Contains(string user, AccountInfo ai)
        {
            foreach (ContactInfo ci in List)
                if (SameUser(ci, user, ai))
                    return true;
            return false;
        }
        //IDとアカウントで該当コンタクト取得
        public ContactInfo this[string user, AccountInfo ai]
        {
            get
            {
                foreach (ContactInfo ci in List)
                    if (SameUser(ci, user, ai))
                        return ci;
                // It throws instead of returning null, so a lookup without a prior Contains check
                // has to handle the exception.
                throw new Exception("Out of Contact list.");
            }
            set
            {
                for (int i = 0; i < List.Count; i++)
                    if (SameUser((ContactInfo)List[i], user, ai))
                    {
                        // Replacing the entry in place keeps the contact's position in the list.
                        List[i] = value;
                        return;
                    }
                throw new Exception("Out of Contact list.");
            }
        }
        //アカウントのコンタクト
        public ContactInfo[] ContactOfAccount(AccountInfo ai)
        {
            ArrayList al = new ArrayList();
            foreach (ContactInfo ci in List)
                if (SameAccount(ci.AccountInfo, ai))
                    al.Add(ci);
            // The result is a new array, so changes to the store afterwards do not alter it.
            return (ContactInfo[])al.ToArray(typeof(ContactInfo));
        }
        //サーバーで確認されていないコンタクトを削除する
        public void CleanContact(AccountInfo ai)
        {
            // The loop runs over the snapshot array, so removing entries from List does not break
            // the enumeration.
            foreach (ContactInfo ci in ContactOfAccount(ai))
                if (!ci.OnServer)
                    List.Remove(ci);
        }
    }
}
