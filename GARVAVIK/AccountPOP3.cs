using System;

namespace GARVAVIK
{
    /// <summary>
    /// The POP3 mail accounts of the preferences, in the order of the account list box.
    /// </summary>
    [Serializable]
    public class AccountPOP3 : System.Collections.CollectionBase
    {
        public int Add(PagePOP3 pp)
        {
            return List.Add(pp);
        }
        public void Remove(PagePOP3 pp)
        {
            List.Remove(pp);
        }
        //the same server and user name already listed
        public bool Contains(string server, string user)
        {
            foreach (PagePOP3 pp in List)
                if (pp.Server == server && pp.UserName == user)
                    return true;
            return false;
        }
        public PagePOP3 this[int index]
        {
            get
            {
                if (index < 0 || index >= List.Count)
                    throw new Exception("Out of POP3 account list.");
                return (PagePOP3)List[index];
            }
        }
        //account by its full name (user@domain)
        public PagePOP3 this[string fullName]
        {
            get
            {
                foreach (PagePOP3 pp in List)
                    if (pp.FullName == fullName)
                        return pp;
                throw new Exception("Out of POP3 account list.");
            }
        }
    }
}
