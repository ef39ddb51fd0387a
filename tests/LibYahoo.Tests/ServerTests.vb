Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading
Imports LibYahoo

''' <summary>
''' Two YahooClients signed in to the stand-in server (stubs/Server), started in-process on free ports.
''' </summary>
Public Class ServerTests
    Implements IDisposable

    Private ReadOnly accounts As String = Path.GetTempFileName()
    Private ReadOnly server As StandIn.Server

    ' A client whose events are kept as lines such as "pm alice hello".
    Private Class Probe
        Public ReadOnly Client As New YahooClient()
        Private ReadOnly events As New BlockingCollection(Of String)()

        Public Sub New(ByVal id As String, ByVal password As String)
            Client.UserID = id
            Client.PassW = password
            Client.SynchronizingObject = New YahooClientTests.DirectInvoke()
            AddHandler Client.LogInStatus, Sub(s As String) events.Add("login " & s)
            AddHandler Client.BuddyLoad, Sub() events.Add("loaded")
            AddHandler Client.OnOffBuddy, Sub(b As String, st As Integer) events.Add("onoff " & b & " " & st)
            AddHandler Client.PersonMessage, Sub(m As YUserInfo) events.Add("pm " & m.From & " " & m.Mess)
            AddHandler Client.StatusBuddy, Sub(y As YID) events.Add("status " & y.YaID & " " & y.StatusInfo)
            AddHandler Client.BuddyTyping, Sub(b As String) events.Add("typing " & b)
            AddHandler Client.BuddyStopTyping, Sub(b As String) events.Add("stoptyping " & b)
        End Sub

        ' Waits for the event, passing over others.
        Public Sub Expect(ByVal line As String)
            Dim e As String = Nothing
            Do
                Assert.True(events.TryTake(e, 5000), Client.UserID & " did not get: " & line)
            Loop Until e = line
        End Sub
    End Class

    Public Sub New()
        File.WriteAllLines(accounts, {"user yahoo alice apple", "user yahoo bob banana",
                                      "contact yahoo alice Friends bob", "contact yahoo bob Friends alice"}.Concat(
                           Enumerable.Range(1, 60).Select(Function(i) "room 1600004725 " & (1600326500 + i) & " Room" & i)).Concat(
                           {"room 1600004725 1600326561 Say ""hi"" here"}))
        server = StandIn.Server.Start(accounts, 0, 0, 0, 0, 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Stop()
        File.Delete(accounts)
    End Sub

    <Fact>
    Public Sub TwoClients_SeeEachOtherOnline_ExchangeMessagesStatusAndTyping()
        Dim alice As New Probe("alice", "apple"), bob As New Probe("bob", "banana")
        alice.Client.Connect("127.0.0.1", server.Ports(0))
        alice.Expect("loaded")
        bob.Client.Connect("127.0.0.1", server.Ports(0))
        bob.Expect("loaded")
        alice.Expect("onoff bob 6")
        Dim entry As YProfile = bob.Client.BuddyList.Cast(Of YProfile)().Single(Function(p) p.UserID = "alice")
        Assert.True(entry.Online)

        alice.Client.SendPM("bob", "hello bob")
        bob.Expect("pm alice hello bob")
        bob.Client.SendPM("alice", "hello alice")
        alice.Expect("pm bob hello alice")

        bob.Client.SendStatusInfo(99, 0, "At lunch")
        alice.Expect("status bob At lunch")

        alice.Client.MeTying("bob")
        bob.Expect("typing alice")
        alice.Client.MeTyingStop("bob")
        bob.Expect("stoptyping alice")
    End Sub

    <Fact>
    Public Sub RoomList_LongerThanOneRead_IsReadWholeOnceWithQuotedNames()
        Dim rooms As New YRoomList("127.0.0.1", server.Ports(4)), completed As Integer
        AddHandler rooms.Completed, Sub() Interlocked.Increment(completed)
        rooms.CatRoom = "1600004725"
        rooms.Connect()
        Assert.True(SpinWait.SpinUntil(Function() completed > 0, 5000), "Completed not raised")
        Thread.Sleep(300)
        Assert.Equal(1, completed)
        Assert.Equal(61, rooms.RoomListCount)
        Assert.Equal("Room60", rooms(59).Name)
        Assert.Equal("Say ""hi"" here", rooms(60).Name)

        ' Asked again, the list holds the rooms once.
        rooms.Connect()
        Assert.True(SpinWait.SpinUntil(Function() completed = 2, 5000), "Completed not raised again")
        Assert.Equal(61, rooms.RoomListCount)
    End Sub
End Class
