''' <summary>
''' Values are implicit and run from 0 to 9, so reordering members changes the stored numbers.
''' </summary>
Public Enum Status
    StatusInfo = 0
    Busy
    SteppedOut
    BeRightBack
    NotAtMyDesk
    OnThePhone
    OnLine
    Offline
    Invisible
    Available
End Enum

''' <summary>
''' Codes passed to OnOffBuddy on a LOGOFF packet, the same numbers MessageQueue.HandleOffline uses.
''' </summary>
Public Enum OnOff
    Offline = 7
    Online = 8
End Enum

Public Enum ProxyType
    None = 0
    Socks4
    Socks5
End Enum

'--- Below this line are obsolete, but still here for old programs. ---
Public Enum YStatusType
    ''' <summary>
    ''' These are explicit codes with gaps: Custom is 99 and Idle is 999.
    ''' </summary>
    UserStatusAvailable = 0
    UserStatusBRB = 1
    UserStatusBusy = 2
    UserStatusNotAtHome = 3
    UserStatusNotAtMyDesk = 4
    UserStatusNotInTheOffice = 5
    UserStatusOnThePhone = 6
    UserStatusOnVacation = 7
    UserStatusOutToLunch = 8
    UserStatusSteppedOut = 9
    UserStatusCustom = 99
    UserStatusIdle = 999
End Enum

Public Enum YStatusIcon
    ''' <summary>
    ''' These are implicit values 0, 1 and 2.
    ''' </summary>
    UserStatusIconOnline
    UserStatusIconBusy
    UserStatusIconIdle
End Enum

'--- Above this line are obsolete, but still here for old programs. ---
