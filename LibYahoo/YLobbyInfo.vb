''' <summary>
''' Per-lobby counts parsed from one lobby element of a room-list reply.
''' </summary>
Public Structure YLobbyInfo
    Public _lobbyNum As Integer
    Public _userCount As Integer
    Public _webCount As Integer
    Public _voiceCount As Integer
End Structure
