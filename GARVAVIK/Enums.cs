using System;

namespace GARVAVIK
{
    //サービスの種類 (FrmAddAccount uses the value as the index of its service combo)
    public enum Service
    {
        Yahoo = 0,
        YahooJapan = 1,
        Skype = 2,
        MSN = 3,
        ICQ = 4,
        AIM = 5,
        GTalk = 6,
        Facebook = 7
    }

    //コンタクトの状態 (the Yahoo services store LibYahoo's Status value minus one)
    public enum ContactStatus
    {
        DoNotDisturb = 0,
        Away = 1,
        NotAvailable = 2,
        Occupied = 3,
        Online = 5,
        Offline = 6,
        Invisible = 7,
        FreeForChat = 8,
        SkypeMe = 9,
        Pending = 10,
        Block = 11
    }

    //アカウントの接続状態
    public enum ConnectionState
    {
        Disconnected = 0,
        Connecting,
        Connected
    }

    //コンタクトリストの並べ方 (the value of FrmMain.SortType)
    public enum SortType
    {
        Service = 1,
        Status = 2,
        Group = 3
    }

    //プロキシの種類 (compared with the stored proxy type text)
    public enum ProxyTypes
    {
        NoProxy = 0,
        SOCKS4,
        SOCKS5,
        GlobalProxy
    }
}

namespace GARVAVIK.Services
{
    //ICQアカウントの状態
    public enum ICQAccountStatus
    {
        Online = 0,
        Away,
        NotAvailable,
        Occupied,
        DN,
        Free,
        Invisible
    }

    //AIMアカウントの状態
    public enum AIMAccountStatus
    {
        Offline = 0,
        Connecting,
        Available,
        Away,
        Invisible
    }

    public enum AIMBlockContact
    {
        UnBlock = 0,
        Blocked
    }

    public enum AIMType
    {
        None = 0,
        Add
    }

    //ICQのSSI編集の種類
    public enum ICQSSIEdit
    {
        None = 0,
        Add,
        Modify,
        Remove
    }
}
