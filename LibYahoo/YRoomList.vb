' Fetches a chat room list for one category over HTTP through a SocketsClient and turns the markup
' reply into YRoomInfo objects with their lobbies. Connect resets the list and buffer, then opens
' the socket; the connect handler sends a GET built from the category set through CatRoom, so
' CatRoom should be set before Connect. Response bytes pile up in a buffer until the server closes
' the connection, and only then is the text parsed into _roomList and Completed raised. Callers
' read the results through RoomListCount and the default indexer.
Imports System, System.Net, System.Net.Sockets, System.Threading, System.Text

Public Class YRoomList
    Public _roomList As New ArrayList()

    Private WithEvents wsClient As SocketsClient

    Private strProfileHost As String = "insider.msg.yahoo.com"
    Private intProfilePort As Integer = 80
    Private strCatID As String
    ''' <summary>
    ''' Holds every byte of the current response, HTTP headers included, until the connection
    ''' closes.
    ''' </summary>
    Private received As New IO.MemoryStream()
    Public Sub New(ByVal hostName As String, ByVal port As Integer)
        ' Runs the parameterless constructor first so wsClient exists, then replaces the default
        ' host and port.
        Me.New()
        _roomList = New ArrayList()
        strProfileHost = hostName
        intProfilePort = port
    End Sub

    Public Sub New()
        wsClient = New SocketsClient()
    End Sub

    Public Event OnError(ByVal errors As String)
    Public Event Connected()
    Public Event Completed()
    Public Event Disconnect()

    Public Sub Connect()
        ' Clearing both the list and the buffer lets the same instance run Connect again without
        ' keeping rooms or bytes from the last reply.
        _roomList.Clear()
        received.SetLength(0)
        wsClient.Connect(strProfileHost, intProfilePort)
    End Sub

    Private Sub wsClient_onConnect() Handles wsClient.onConnect
        RaiseEvent Connected()
        ' strCatID comes only from CatRoom, so the category must be set before the connection
        ' opens.
        Dim strHeader As String = SendHeader("http://insider.msg.yahoo.com/ycontent/?chatroom_" & strCatID & "=0&intl=us")
        wsClient.SendData(wsClient.StringToBytes(strHeader))
    End Sub

    Private Sub wsClient_onError(ByVal Description As String) Handles wsClient.onError
        RaiseEvent OnError(Description)
    End Sub

    ''' <summary>
    ''' The server closes the connection at the end of the response (HTTP/1.0).
    ''' </summary>
    Private Sub wsClient_onDisconnect() Handles wsClient.onDisconnect
        ' A zero-length arrival tells the data handler the response is finished and triggers the
        ' one parse.
        wsClient_onDataArrival(New Byte() {}, 0)
    End Sub

    Private Sub wsClient_onDataArrival(ByVal Data() As Byte, ByVal totBytes As Integer) Handles wsClient.onDataArrival
        ' The arrivals are kept until the server has closed the connection; then the whole
        ' response is parsed once, rooms are appended to _roomList and Completed is raised.
        received.Write(Data, 0, totBytes)
        ' Only the zero-length call from the disconnect handler gets past this line.
        If totBytes > 0 Then Return
        Dim data2 As String = wsClient.BytestoString(received.ToArray())

        ' &apos; is decoded before &amp;, so "&amp;apos;" ends up as the literal text
        ' "&apos;".
        data2 = Replace(data2, "&apos;", "'")
        data2 = Replace(data2, "&amp;", "&")

        ' Element 0 holds everything before the first room tag, including the HTTP headers, so the
        ' loop starts at index 1.
        Dim arrData As String() = Split(data2, "<room ")

        For j As Integer = LBound(arrData) + 1 To UBound(arrData)
            Dim newRoom As New YRoomInfo()

            ' Element 1 after splitting on id=" is the text after the first match, and splitting
            ' that on a quote keeps the value; for id="5" this gives 5.
            Dim strID As String = Split(arrData(j), "id=""")(1)
            strID = Split(strID, """")(0)
            Dim strName As String = Split(arrData(j), "name=""")(1)
            strName = Split(strName, """")(0)
            ' For name="A&quot;B" the stored name is A"B.
            strName = Replace(strName, "&quot;", """")
            newRoom.ID = CInt(strID)
            newRoom.Name = strName

            Dim lobbyData As String() = Split(arrData(j), "<lobby ")
            Dim i As Integer
            Dim LobbyNum As String
            Dim userCount As String
            Dim WebCount As String
            Dim VoiceCount As String

            For i = LBound(lobbyData) + 1 To UBound(lobbyData)
                Dim lobbyInfo As New YLobbyInfo()

                ' The lobby's count attribute is what gets stored as its lobby number.
                LobbyNum = Split(lobbyData(i), "count=""")(1)
                LobbyNum = Split(LobbyNum, """")(0)
                lobbyInfo._lobbyNum = Convert.ToInt32(LobbyNum)

                userCount = Split(lobbyData(i), "users=""")(1)
                userCount = Split(userCount, """")(0)
                lobbyInfo._userCount = Convert.ToInt32(userCount)

                VoiceCount = Split(lobbyData(i), "voices=""")(1)
                VoiceCount = Split(VoiceCount, """")(0)
                lobbyInfo._voiceCount = Convert.ToInt32(VoiceCount)

                WebCount = Split(lobbyData(i), "webcams=""")(1)
                WebCount = Split(WebCount, """")(0)
                lobbyInfo._webCount = Convert.ToInt32(WebCount)

                newRoom.AddLobby(lobbyInfo)
            Next
            _roomList.Add(newRoom)
        Next
        RaiseEvent Completed()
    End Sub

    Public Sub ShutDownConnect()
        wsClient.Disconnect()
        RaiseEvent Disconnect()
    End Sub

    Private Function SendHeader(ByVal URL As String) As String
        Dim strHeader As String = "GET " & URL & " HTTP/1.0" & vbCrLf
        strHeader &= "Connection: Keep-Alive" & vbCrLf
        strHeader &= "Accept: */*" & vbCrLf
        strHeader &= "Accept-Language: en" & vbCrLf & vbCrLf
        Return strHeader
    End Function

    Public WriteOnly Property CatRoom() As Object
        Set(ByVal Value As Object)
            strCatID = CStr(Value)
        End Set
    End Property

    Public ReadOnly Property RoomListCount() As Integer
        Get
            Return _roomList.Count
        End Get
    End Property

    ''' <summary>
    ''' Indexes _roomList directly, so an index outside 0 to RoomListCount - 1 fails.
    ''' </summary>
    Default Public ReadOnly Property RoomListInfo(ByVal indexInfo As Integer) As YRoomInfo
        Get
            Return _roomList(indexInfo)
        End Get
    End Property
End Class
