' Opens a TCP connection to a messaging server, directly or through a SOCKS4 or SOCKS5 proxy, and
' writes binary packets to it that are built as strings of 8-bit characters. Connecting by host
' name resolves the name and passes through the IPAddress overload to the IPEndPoint overload.
' That last overload recreates the socket, the pending-byte buffer, the debug list and the message
' queue on every call. Packets get a 20-byte header from Header, Header1 or LogOutSrv and go out
' through SendData, while Send writes raw ASCII under a lock. LogOutService relies on Connect
' having run first, because it uses arrDebug and _mySocket, which only Connect creates.
Imports Org.Mentalis.Network.ProxySocket
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.ComponentModel
Imports System.Text

Partial Public Class YahooClient : Inherits Component
    Private components As System.ComponentModel.IContainer
    ' Client socket 
    Private _mySocket As ProxySocket
    Private _packetSize As Integer = 4096
    Private _lineMode As Boolean = True
    ' ENDOF-LINE character
    Private _eolChar As Char = Chr(10)
    ' For protocol handling
    Private _ascii As New ASCIIEncoding()
    Private _syncObject As ISynchronizeInvoke
    ' Login Name
    Private ID As String
    ' Login Password
    Private Pass As String
    ' SessionID
    Private SessionID As String
    Private Encoder As Encoding
    Private Str() As String
    ' Buddy list of the read thread
    Private _buddyCol As ArrayList
    Public _messageCol As ArrayList
    Public _groupCol As ArrayList
    Public _chatRoomList As ArrayList
    Private CatID As String
    Private RoomName, RoomID As String
    Private GotList As Boolean
    Private bInvisible As Boolean = False
    Private sWhoTyping As String
    Private PacketDeli As String
    Private waitForReadToComplete As AutoResetEvent
    Private indexAvatar As Integer
    Public _BuddiesOnline As New ArrayList
    Private WithEvents messQueue As MessageQueue
    ''' <summary>
    ''' Reset to an empty array on every endpoint Connect, so bytes left over from one connection
    ''' never carry into the next.
    ''' </summary>
    Private _pending As Byte() = New Byte() {}
    Private bProcessing As Boolean = False
    Private arrDebug As ArrayList
    Dim WithEvents _timerPing As New System.Windows.Forms.Timer
    Private sServerName As String
    Private iServerPort As Integer
    Private sContactCount As Integer
    Private bLogOut As Boolean
    Private bUseProxy As Boolean
    Private _proxyType As ProxyType
    Private _proxyUser As String
    Private _proxyPass As String
    Private _proxyHost As String
    Private _proxyPort As Integer


    ''' <summary>
    ''' Chains to the parameterless constructor first, so the collections exist before the component
    ''' is registered; once registered, the container disposes this component along with itself.
    ''' </summary>
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        _buddyCol = New ArrayList
        _messageCol = New ArrayList
        _groupCol = New ArrayList
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#Region "Events"
    Public Event Receive As ReceiveEventHandler
    Public Event Connected As ConnectedEventHandler
    Public Event Exception As ExceptionEventHandler
    Public Event BuddyItem As BuddyItemEventHandler
    Public Event PersonMessage As PersonMessageEventHandler
    Public Event PersonOfflineMessage As PersonOfflineMessageEventHandler
    Public Event OnlineBuddy As OnlineBuddyEventHandler
    Public Event OnOffBuddy As OnOffBuddyEventHandler
    Public Event StatusBuddy As StatusBuddyEventHandler
    Public Event MailInfo As MailInfoEventHandler
    Public Event LogInStatus As LogInStatusEventHandler
    Public Event AccessDeniedBuddy As AccessDeniedBuddyEventHandler
    Public Event DeniedBuddy As DeniedBuddyEventHandler
    Public Event BuddyTyping As BuddyTypingEventHandler
    Public Event JoinChatRoom As JoinChatRoomEventHandler
    Public Event GetFile As GetFileEventHandler
    Public Event DisconnectError As DisconnectErrorEventHandler
    Public Event AvatarInfo As AvatarInfoEventHandler
    Public Event BuddyStopTyping As BuddyStopTypingEventHandler
    Public Event BuddyLoad As BuddyLoadEventHandler
    Public Event LogOut As LogOutEventHandler
    Public Event Disconect As DisconectEventHandler

#End Region

    ' Determines the current ANSI code page (kernel32's GetACP is not there off Windows)
    Private Shared Function GetACP() As Integer
        ' SendData encodes with this code page.
        Return Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage
    End Function

    Private Shared _dummy As New ArrayList()
    ''' <summary>
    ''' The lock object is Shared, so socket calls from every YahooClient instance wait on this one
    ''' lock, not just calls from the same instance.
    ''' </summary>
    Private Shared _socketSyncObj As ArrayList = New ArrayList()

    ''' <summary>
    ''' Stores the host and port before resolving; the endpoint overload resets the rest of the
    ''' per-connection state. A resolution failure is rethrown with the host error as inner exception.
    ''' </summary>
    Public Overloads Sub Connect(ByVal hostNameOrAddress As String, ByVal port As Integer)
        Dim ip As System.Net.IPAddress
        Try
            sServerName = hostNameOrAddress
            iServerPort = port
            bLogOut = False
            ' Only the first resolved address is used. An empty address list throws here and
            ' surfaces as the wrapped resolution exception.
            ip = System.Net.Dns.Resolve(hostNameOrAddress).AddressList(0)
        Catch e As Exception
            Throw New Exception("Could not resolve Host name or Address.", e)
        End Try
        Try
            ' Errors from the IPAddress and endpoint overloads reach the caller unwrapped.
            Me.Connect(ip, port)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub LogOutService()
        ' The flag is set before the logout packet is sent. arrDebug is Nothing until Connect has
        ' run, so calling this before connecting throws.
        bLogOut = True
        Me.arrDebug.Clear()
        ' Sent before the shutdown. SendData drops it silently if the socket already reports not
        ' connected.
        LogOutSrv()
        If Me._mySocket.Connected Then
            Me._mySocket.Shutdown(SocketShutdown.Both)
        End If
        RaiseEvent LogOut()
    End Sub

    Private Sub LogOutSrv()
        Dim LogOutPacket As String
        Dim sPacket As String
        Dim iPklen As Integer
        Dim sPktHeader As String
        ' Two-character field separator, so the body reads as field "1" followed by the login ID,
        ' each closed by the separator.
        sPktHeader = Chr(192) & Chr(128)
        sPacket = "1" & sPktHeader & Me.ID & sPktHeader

        Dim hiLen, loLen As Integer

        ' Splits the body length into a high byte (hiLen) and low byte (loLen): a 300-character body
        ' gives hiLen = 1 and loLen = 44.
        hiLen = 0
        loLen = sPacket.Length
        Do While loLen > 255
            loLen -= 256
            hiLen = hiLen + 1
        Loop

        ' The header starts with "YMSG", the bytes 0 and 12, two zero bytes, then the body length
        ' high byte first. Chr(hiLen) needs a body under 65536 characters.
        LogOutPacket = "YMSG" & Chr(0) & Chr(12) & Chr(0) & Chr(0) & Chr(hiLen) & Chr(loLen) & Chr(0)

        ' The service code 0x0002 spans the trailing Chr(0) of the previous line and this Chr(2).
        ' Eight zero bytes follow, making 20 header bytes before the body.
        LogOutPacket = LogOutPacket & Chr(2) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & sPacket
        Me.SendData(LogOutPacket)
    End Sub

    Public Overloads Sub Connect(ByVal serverAddress As System.Net.IPAddress, ByVal port As Integer)
        Dim endPoint As New IPEndPoint(serverAddress, port)
        Try
            Me.Connect(endPoint)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Overloads Sub Connect(ByVal endPoint As System.Net.IPEndPoint)
        ' A new socket per connection. The debug list is shared with the message queue, so
        ' clearing it in LogOutService also clears what the queue sees.
        _mySocket = New ProxySocket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        _pending = New Byte() {}
        arrDebug = New ArrayList
        messQueue = New MessageQueue
        messQueue.FormDebug = arrDebug
        Dim ip As System.Net.IPAddress
        Dim Address As System.Net.IPEndPoint
        ' Any proxy type other than None and Socks4 is treated as SOCKS5.
        If _proxyType <> ProxyType.None Then
            If _proxyType = ProxyType.Socks4 Then
                _mySocket.ProxyType = ProxyTypes.Socks4
            Else
                _mySocket.ProxyType = ProxyTypes.Socks5
            End If
            ' The proxy host is resolved outside the Try, so a failed lookup propagates to the
            ' caller instead of raising Disconect.
            ip = System.Net.Dns.Resolve(_proxyHost).AddressList(0)
            Address = New System.Net.IPEndPoint(ip, _proxyPort)
            _mySocket.ProxyEndPoint = Address
        Else
            _mySocket.ProxyType = ProxyTypes.None
        End If
        Try
            ' BeginConnect returns before the connection completes, so Connected(True) fires here
            ' only if IsConnected already reports a connection at this point.
            _mySocket.BeginConnect(endPoint.Address.ToString(), endPoint.Port, AddressOf Me.ConnectCallback, _mySocket)
            If Me.IsConnected() Then
                RaiseEvent Connected(True)
            End If
        Catch ex As Exception
            ' Failures are reported through the Disconect event, not rethrown.
            _mySocket.Shutdown(SocketShutdown.Both)
            RaiseEvent Disconect()
        End Try
    End Sub

    ''' <summary>
    ''' Poll with SelectRead is true when data is waiting or the peer has closed. Poll true together
    ''' with Available = 0 therefore means a closed connection and returns False; every other
    ''' combination returns True.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Dim part1, part2 As Boolean
        If _mySocket Is Nothing Then
            Return False
        End If
        SyncLock _socketSyncObj
            part1 = _mySocket.Poll(1, SelectMode.SelectRead)
        End SyncLock

        If _mySocket Is Nothing Then
            Return False
        End If
        SyncLock _socketSyncObj
            part2 = (_mySocket.Available = 0)
        End SyncLock

        If part1 And part2 Then
            Return False
        End If
        Return True
    End Function

    Public Sub Send(ByVal data As String)
        Dim buff() As Byte
        ' Rather than throwing when disconnected, this raises Connected(False) and sends nothing.
        If Not Me.IsConnected Then
            RaiseEvent Connected(False)
            Return
        End If
        ' Convert the string data to a byte array 
        buff = _ascii.GetBytes(data)
        ' Begin the sending 
        SyncLock _socketSyncObj
            _mySocket.Send(buff, buff.Length, SocketFlags.None)
        End SyncLock
    End Sub

    Private Function Init() As String
        ' Four null characters.
        SessionID = New String(Nothing, 4)
        ' Prepare for sending converted string
        PacketDeli = Chr(192) & Chr(128)
        ' Len(Nothing) is 0, so this yields a bare 20-byte header with packet type 0x4C and an
        ' empty body.
        Return Header("4C", Nothing)
    End Function

    ''' <summary>
    ''' Builds the same bytes as Header. PacketType is a hex string, so "4C" becomes 76. A
    ''' 300-character packet gives length bytes 1 and 44.
    ''' </summary>
    Public Function Header1(ByVal PacketType As String, ByVal Packet As String) As String
        Dim PacketLen As Integer = Len(Packet)
        Header1 = "YMSG" & Chr(0) & Chr(12) & New String(Nothing, 2) & _
            Chr(Int(PacketLen / 256)) & Chr(Int(PacketLen Mod 256)) & _
            Chr(0) & Chr(CInt("&H" & PacketType)) & New String(Nothing, 4) & _
            New String(Nothing, 4) & Packet
    End Function

    Public Function Header(ByVal PacketType As String, ByVal Packet As String) As String
        Dim PacketLen, tmp, rawhead As Integer
        PacketLen = Len(Packet)
        rawhead = CInt("&H" & PacketType)
        ' Int floors the floating-point quotient: 300 / 256 = 1.17 becomes 1.
        tmp = Int(PacketLen / 256)
        PacketLen = Int(PacketLen Mod 256)
        Header = "YMSG" & Chr(0) & Chr(12) & New String(Nothing, 2) & _
            Chr(tmp) & Chr(PacketLen) & Chr(0) & Chr(rawhead) & New String(Nothing, 4) & _
            New String(Nothing, 4) & Packet
    End Function

    ''' <summary>
    ''' Appends the UTF-8 bytes of packet and then the separator 192,128 to header, which must not
    ''' be Nothing. mhead holds three elements, and the final ReDim drops the third, a zero. lenPac
    ''' grows by byte count + 2: "ab" adds 4, and an empty string adds only the separator's 2.
    ''' </summary>
    Public Sub HeaderPacket(ByRef header() As Byte, ByRef lenPac As Integer, ByVal packet As String)
        Dim i As Integer
        Dim mhead(2), mpacket() As Byte
        mhead(0) = 192
        mhead(1) = 128
        mpacket = Encoding.UTF8.GetBytes(packet)
        lenPac = lenPac + UBound(mpacket) + 3

        ReDim Preserve header(0 To UBound(header) + UBound(mpacket) + 1)
        For i = 0 To UBound(mpacket)
            header(UBound(header) - UBound(mpacket) + i) = mpacket(i)
        Next
        ' Add (192,128) to 3 last byte of the packet
        ReDim Preserve header(0 To UBound(header) + UBound(mhead) + 1)
        For i = 0 To UBound(mhead)
            header(UBound(header) - UBound(mhead) + i) = mhead(i)
        Next
        ' Remove last element
        ReDim Preserve header(0 To UBound(header) - 1)
    End Sub

    Public Sub HeaderPacketJP(ByRef header() As Byte, ByRef lenPac As Integer, ByVal packet As String)
        Dim i As Integer
        Dim mhead(2), mpacket() As Byte
        mhead(0) = 192
        mhead(1) = 128
        ' Identical to HeaderPacket except the text is encoded with code page 932 (Shift-JIS).
        mpacket = Encoding.GetEncoding(932).GetBytes(packet)
        ' Add (192,128) to 3 last byte of the packet
        lenPac = lenPac + UBound(mpacket) + 3
        ReDim Preserve header(0 To UBound(header) + UBound(mpacket) + 1)
        For i = 0 To UBound(mpacket)
            header(UBound(header) - UBound(mpacket) + i) = mpacket(i)
        Next
        ReDim Preserve header(0 To UBound(header) + UBound(mhead) + 1)
        For i = 0 To UBound(mhead)
            header(UBound(header) - UBound(mhead) + i) = mhead(i)
        Next
        ' Remove last element
        ReDim Preserve header(0 To UBound(header) - 1)
    End Sub

    Public Sub SendData(ByVal Data As String)
        ' Chr builds characters above 127 from the same ANSI code page. On single-byte code pages,
        ' encoding with it therefore maps Chr(192) and Chr(128) back to bytes 192 and 128.
        Dim RawData() As Byte = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(Data)
        Try
            ' Nothing is sent when the socket reports not connected, and send exceptions are
            ' discarded, so callers get no signal of either.
            If _mySocket.Connected Then
                _mySocket.Send(RawData)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing if IsConnected is already false.
    ''' </summary>
    Public Sub Close()
        If Me.IsConnected Then
            SyncLock _socketSyncObj
                _mySocket.Shutdown(SocketShutdown.Both)
                _mySocket.Close()
                _mySocket = Nothing
                ' _mySocket was just set to Nothing, so IsConnected returns False and
                ' Connected(False) is always raised. Re-entering SyncLock on the same lock from
                ' the same thread does not block.
                If Not Me.IsConnected Then
                    RaiseEvent Connected(False)
                End If
            End SyncLock
        End If
    End Sub

End Class
