''' <summary>
''' Holds one chat room's name, numeric id and topic, plus an ordered list of lobby records that
''' grows only through AddLobby. Each GetLobby accessor takes a zero-based position in that list,
''' converts the stored item back to YLobbyInfo and returns one of its counters: lobby number, user
''' count, voice count or web count. A position outside 0 to CountLobby - 1 makes ArrayList throw
''' ArgumentOutOfRangeException.
''' </summary>
Public Class YRoomInfo

	Dim roomName As String
	Dim roomID As Integer
	Dim roomTopic As String
	Dim lobbyList As New ArrayList

	Public Property Name() As String
		Get
			Return roomName
		End Get
		Set(ByVal Value As String)
			roomName = Value
		End Set
	End Property

	Public Property ID() As Integer
		Get
			Return roomID
		End Get
		Set(ByVal Value As Integer)
			roomID = Value
		End Set
	End Property

	Public Property Topic() As String
		Get
			Return roomTopic
		End Get
		Set(ByVal Value As String)
			roomTopic = Value
		End Set
	End Property

	Public ReadOnly Property CountLobby() As Integer
		Get
			Return lobbyList.Count
		End Get
	End Property

	Public Sub AddLobby(ByVal lobbyInfo As YLobbyInfo)
		lobbyList.Add(lobbyInfo)
	End Sub

	Public Function GetLobbyNum(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Return objLobbyInfo._lobbyNum
	End Function

	Public Function GetLobbyCount(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Return objLobbyInfo._userCount
	End Function

	Public Function GetLobbyVoice(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Return objLobbyInfo._voiceCount
	End Function

	Public Function GetLobbyWeb(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Return objLobbyInfo._webCount
	End Function

End Class
