Public Class YRoomInfo

	Dim roomName As String
	Dim roomID As Integer
	Dim roomTopic As String
	Dim lobbyList As New ArrayList

	Public Property Name() As String
		Get
			Dim s As String = roomName
			Return s
		End Get
		Set(ByVal Value As String)
			roomName = Value
		End Set
	End Property

	Public Property ID() As Integer
		Get
			Dim s As Integer = roomID
			Return s
		End Get
		Set(ByVal Value As Integer)
			roomID = Value
		End Set
	End Property

	Public Property Topic() As String
		Get
			Dim s As String = roomTopic
			Return s
		End Get
		Set(ByVal Value As String)
			roomTopic = Value
		End Set
	End Property

	Public ReadOnly Property CountLobby() As Integer
		Get
			Dim s As Integer = lobbyList.Count
			Return s
		End Get
	End Property

	Public Sub AddLobby(ByVal lobbyInfo As YLobbyInfo)
		lobbyList.Add(lobbyInfo)
	End Sub

	Public Function GetLobbyNum(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Dim num As Integer = objLobbyInfo._lobbyNum
		Return num
	End Function

	Public Function GetLobbyCount(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Dim num As Integer = objLobbyInfo._userCount
		Return num
	End Function

	Public Function GetLobbyVoice(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Dim num As Integer = objLobbyInfo._voiceCount
		Return num
	End Function

	Public Function GetLobbyWeb(ByVal lobbyIndex As Integer) As Integer
		Dim objLobbyInfo As New YLobbyInfo
		objLobbyInfo = lobbyList.Item(lobbyIndex)
		Dim num As Integer = objLobbyInfo._webCount
		Return num
	End Function

End Class
