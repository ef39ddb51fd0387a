Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports LibYahoo

''' <summary>
''' YahooClient against a loopback TcpListener that plays the YMSG server.
''' </summary>
Public Class YahooClientTests
    Implements IDisposable

    Private Shared ReadOnly Enc As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly S As String = Enc.GetString(New Byte() {&HC0, &H80})
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly client As New YahooClient()
    Private server As NetworkStream

    ' Runs the client's Invoke calls on the socket thread (ServerTests' clients too).
    Friend Class DirectInvoke
        Implements ISynchronizeInvoke
        Public ReadOnly Property InvokeRequired As Boolean Implements ISynchronizeInvoke.InvokeRequired
            Get
                Return False
            End Get
        End Property
        Public Function Invoke(ByVal method As [Delegate], ByVal args() As Object) As Object Implements ISynchronizeInvoke.Invoke
            Return method.DynamicInvoke(args)
        End Function
        Public Function BeginInvoke(ByVal method As [Delegate], ByVal args() As Object) As IAsyncResult Implements ISynchronizeInvoke.BeginInvoke
            Throw New NotSupportedException()
        End Function
        Public Function EndInvoke(ByVal result As IAsyncResult) As Object Implements ISynchronizeInvoke.EndInvoke
            Throw New NotSupportedException()
        End Function
    End Class

    Public Sub New()
        listener.Start()
        client.UserID = "me"
        client.PassW = "secret"
        client.SynchronizingObject = New DirectInvoke()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
        If server IsNot Nothing Then server.Close()
    End Sub

    ' Connects the client (by host name, or by address) and accepts it; returns the client's first packet.
    Private Function ConnectClient(Optional ByVal byAddress As Boolean = False) As Byte()
        If byAddress Then
            client.Connect(IPAddress.Loopback, CType(listener.LocalEndpoint, IPEndPoint).Port)
        Else
            client.Connect("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
        End If
        Dim accepted As Task(Of TcpClient) = listener.AcceptTcpClientAsync()
        Assert.True(accepted.Wait(5000), "client did not connect")
        server = accepted.Result.GetStream()
        server.ReadTimeout = 5000
        Return ReadPacket()
    End Function

    Private Function ReadBytes(ByVal count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim read As Integer = 0
        While read < count
            Dim n As Integer = server.Read(buf, read, count - read)
            Assert.True(n > 0, "connection closed")
            read += n
        End While
        Return buf
    End Function

    ' Whole packet: the 20-byte header, then as many body bytes as bytes 8-9 give.
    Private Function ReadPacket() As Byte()
        Dim head As Byte() = ReadBytes(20)
        Dim body As Byte() = ReadBytes(head(8) * 256 + head(9))
        Dim all(head.Length + body.Length - 1) As Byte
        head.CopyTo(all, 0)
        body.CopyTo(all, 20)
        Return all
    End Function

    Private Shared Function Fields(ByVal packet As Byte()) As String()
        Return Split(Enc.GetString(packet, 20, packet.Length - 20), S)
    End Function

    ' One write per packet, or two with a pause between when cutAt is given.
    Private Sub SendPacket(ByVal service As Byte, ByVal body As String, Optional ByVal session As String = vbNullChar & vbNullChar & vbNullChar & vbNullChar, Optional ByVal cutAt As Integer = 0)
        Dim n As Integer = Enc.GetByteCount(body)
        Dim b As Byte() = Enc.GetBytes("YMSG" & ChrW(0) & ChrW(12) & ChrW(0) & ChrW(0) & ChrW(n \ 256) & ChrW(n Mod 256) & ChrW(0) & ChrW(service) & New String(ChrW(0), 4) & session & body)
        server.Write(b, 0, If(cutAt > 0, cutAt, b.Length))
        If cutAt > 0 Then
            Thread.Sleep(300)
            server.Write(b, cutAt, b.Length - cutAt)
        End If
    End Sub

    ' Verify, then the 0x57 challenge; returns the client's 0x54 answer.
    Private Function LogIn(ByVal seed As String) As Byte()
        ConnectClient()
        SendPacket(&H4C, "")
        ReadPacket()
        SendPacket(&H57, "94" & S & seed & S & "13" & S & "1" & S, "ab12")
        Return ReadPacket()
    End Function

    Private Shared Sub AssertHeader(ByVal packet As Byte(), ByVal service As Byte)
        Assert.Equal("YMSG", Encoding.ASCII.GetString(packet, 0, 4))
        Assert.Equal(New Byte() {0, 12, 0, 0}, packet.Skip(4).Take(4).ToArray())
        Assert.Equal(packet.Length - 20, packet(8) * 256 + packet(9))
        Assert.Equal(New Byte() {0, service}, packet.Skip(10).Take(2).ToArray())
    End Sub

    <Fact>
    Public Sub Login_SendsVerifyThenAuthThenAuthRespWithEncryptorAnswers()
        Dim verify As Byte() = ConnectClient()
        AssertHeader(verify, &H4C)
        Assert.Equal(20, verify.Length)

        SendPacket(&H4C, "")
        Dim auth As Byte() = ReadPacket()
        AssertHeader(auth, &H57)
        Assert.Equal({"1", "me", ""}, Fields(auth))

        SendPacket(&H57, "94" & S & "3-1+(5*2)%7" & S & "13" & S & "1" & S, "ab12")
        Dim resp As Byte() = ReadPacket()
        AssertHeader(resp, &H54)
        Dim f As String() = Fields(resp)
        Dim expected As String() = Yahoo.Crypt.Encryptor.GetEncryptedStrings("secret", "3-1+(5*2)%7")
        Assert.Equal({"6", expected(0), "96", expected(1), "0", "me"}, f.Take(6).ToArray())
    End Sub

    <Fact>
    Public Sub LoginFailurePacket_RaisesLogInStatusAndMarksLoggedOut()
        Dim status As String = Nothing
        Dim raised As New ManualResetEvent(False)
        AddHandler client.LogInStatus, Sub(s As String)
                                           status = s
                                           raised.Set()
                                       End Sub
        LogIn("seed")
        SendPacket(&H54, "66" & S & "13" & S)

        Assert.True(raised.WaitOne(5000), "LogInStatus not raised")
        Assert.Equal("LogIn Failure !!!", status)
        Assert.True(client.IsLogOut)
    End Sub

    <Fact>
    Public Sub MessagePacket_RaisesPersonMessage()
        Dim info As YUserInfo = Nothing
        Dim raised As New AutoResetEvent(False)
        AddHandler client.PersonMessage, Sub(m As YUserInfo)
                                             info = m
                                             raised.Set()
                                         End Sub
        LogIn("seed")
        SendPacket(&H6, "5" & S & "me" & S & "4" & S & "bob" & S & "14" & S & "hello there" & S & "97" & S & "1" & S)

        Assert.True(raised.WaitOne(5000), "PersonMessage not raised")
        Assert.Equal("bob", info.From)
        Assert.Equal("me", info.ToFrom)
        Assert.Equal("hello there", info.Mess)

        ' A packet that comes in two reads, and a text that holds the packet marker.
        SendPacket(&H6, "5" & S & "me" & S & "4" & S & "bob" & S & "14" & S & "cut in two" & S & "97" & S & "1" & S, cutAt:=30)
        Assert.True(raised.WaitOne(5000), "PersonMessage not raised")
        Assert.Equal("cut in two", info.Mess)
        SendPacket(&H6, "5" & S & "me" & S & "4" & S & "bob" & S & "14" & S & "the YMSG header" & S & "97" & S & "1" & S)
        Assert.True(raised.WaitOne(5000), "PersonMessage not raised")
        Assert.Equal("the YMSG header", info.Mess)
    End Sub

    <Fact>
    Public Sub ConnectToAnAddress_LogsInThere()
        AssertHeader(ConnectClient(byAddress:=True), &H4C)
        SendPacket(&H4C, "")
        Assert.Equal({"1", "me", ""}, Fields(ReadPacket()))
    End Sub

    <Fact>
    Public Sub AddRequestToAnotherOfOurIds_RaisesAccessDeniedBuddy()
        Dim request As String = Nothing
        Dim raised As New ManualResetEvent(False)
        AddHandler client.AccessDeniedBuddy, Sub(from As String, toId As String, message As String)
                                                 request = from & " " & toId & " " & message
                                                 raised.Set()
                                             End Sub
        LogIn("seed")
        ' Key 1 at 21 and key 3 at 34 share no bits of their positions.
        SendPacket(&HF, "1" & S & "mealiasone" & S & "3" & S & "bob" & S & "14" & S & "hi" & S)
        Assert.True(raised.WaitOne(5000), "AccessDeniedBuddy not raised")
        Assert.Equal("bob mealiasone hi", request)
    End Sub

    <Fact>
    Public Sub BuddyListOnlineAndCustomStatus_OfANameEndingInTheStatusKey()
        Dim loaded As New ManualResetEvent(False), status As YID = Nothing, changed As New ManualResetEvent(False)
        AddHandler client.BuddyLoad, Sub() loaded.Set()
        AddHandler client.StatusBuddy, Sub(y As YID)
                                           status = y
                                           changed.Set()
                                       End Sub
        LogIn("seed")
        SendPacket(&H55, "87" & S & "Friends:bob19,carol" & vbLf & S & "88" & S)
        ' zed is not in the list
        SendPacket(&H1, "1" & S & "me" & S & "7" & S & "zed" & S & "10" & S & "0" & S & "13" & S & "1" & S &
                   "7" & S & "bob19" & S & "10" & S & "99" & S & "19" & S & "Out to lunch" & S & "47" & S & "0" & S & "13" & S & "1" & S)
        SendPacket(&H12, "")
        Assert.True(loaded.WaitOne(5000), "BuddyLoad not raised")
        Dim list = client.BuddyList.Cast(Of YProfile)().OrderBy(Function(p) p.UserID).ToArray()
        Assert.Equal({"bob19", "carol"}, list.Select(Function(p) p.UserID).ToArray())
        Assert.Equal("Out to lunch", list(0).StatusInfo)

        SendPacket(&HC6, "7" & S & "bob19" & S & "10" & S & "99" & S & "19" & S & "At lunch" & S & "47" & S & "1" & S & "13" & S & "1" & S)
        Assert.True(changed.WaitOne(5000), "StatusBuddy not raised")
        Assert.Equal("bob19 At lunch", status.YaID & " " & status.StatusInfo)
    End Sub

    <Fact>
    Public Sub AddBuddy_InATwoByteCodePage_TheLengthCountsBytes()
        Dim before As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("ja-JP")
            Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
            LogIn("seed")
            client.AddBuddy("bob", "友達", "")
            client.MeTying("bob")
            AssertHeader(ReadPacket(), &H83)
            AssertHeader(ReadPacket(), &H4B)   ' starts where the add packet ends
        Finally
            Globalization.CultureInfo.DefaultThreadCurrentCulture = Nothing
            Thread.CurrentThread.CurrentCulture = before
        End Try
    End Sub
End Class
