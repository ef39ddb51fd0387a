Imports System
Imports System.IO
Imports System.Text
Imports System.Net.Sockets
Imports Yahoo.Crypt

Partial Public Class YahooClient
    Inherits System.ComponentModel.Component

    Protected Overridable Sub OnReceive(ByVal receivedData As String)
        RaiseEvent Receive(receivedData)
    End Sub

    Protected Overridable Sub OnConnected(ByVal connected As Boolean)
        RaiseEvent Connected(connected)
    End Sub

    Protected Overridable Sub OnExcpetion(ByVal ex As Exception)
        RaiseEvent Exception(ex)
    End Sub

#Region "Variables"

#End Region

#Region "Connect Handlers"

    Private Sub ConnectCallback(ByVal ar As IAsyncResult)
        Try
            _mySocket.EndConnect(ar)
            'If we successfully connected to the remote host
            'we can begin receiving any data sent the server
            BeginDataReceive(_mySocket)

        Catch ex As Exception
            RaiseEvent Disconect()
        End Try
    End Sub

    ''' <summary>
    ''' Continues to receive the data sent by the remote host until the connection is lost.
    ''' </summary>
    Private Sub BeginDataReceive(ByVal socket As Socket)
        Try
            SendData(Init())
            'Create a buffer
            Dim buf As Byte() = New Byte(_packetSize - 1) {}
            socket.BeginReceive(buf, 0, buf.Length, SocketFlags.None, AddressOf ReceiveCallBack, buf)
        Catch ex As Exception
            RaiseEvent Disconect()
        End Try
    End Sub

    'Receive the rest of the bytes that are left in the stream
    Private Sub ReceiveCallBack(ByVal ar As IAsyncResult)

        'Get the buffer that stores the data sent from the server
        Dim buf As Byte() = DirectCast(ar.AsyncState, Byte())

        'Read all of the data that is left in the stream
        Dim bytesReceived As Integer
        Try
            'Get the total number of bytes received
            bytesReceived = _mySocket.EndReceive(ar)
        Catch ex As Exception
        End Try
        If bytesReceived > 0 Then
            'Truncate the buffer
            ReDim Preserve buf(bytesReceived - 1)

            ' Packets are framed by the body length in header bytes 8-9; the part of a packet that
            ' a read cut off waits in _pending for the next read.
            Dim held As Integer = _pending.Length
            ReDim Preserve _pending(held + bytesReceived - 1)
            Array.Copy(buf, 0, _pending, held, bytesReceived)
            Do While _pending.Length >= 20 AndAlso _pending.Length >= 20 + _pending(8) * 256 + _pending(9)
                buf = New Byte(19 + _pending(8) * 256 + _pending(9)) {}
                Array.Copy(_pending, buf, buf.Length)
                Dim rest(_pending.Length - buf.Length - 1) As Byte
                Array.Copy(_pending, buf.Length, rest, 0, rest.Length)
                _pending = rest

                Dim strTmp As String = System.Text.Encoding.GetEncoding(GetACP()).GetString(buf)
                Dim strTmp2 As String = System.Text.Encoding.GetEncoding(1252).GetString(buf)
                Dim delReceivedAtDelegate As RaiseReceiveEvent = New RaiseReceiveEvent(AddressOf OnReceive)
                'Raise the data received event
                Dim arrReceive As Object() = {strTmp}
                Array.Clear(buf, 0, buf.Length)
                Try
                    _syncObject.Invoke(delReceivedAtDelegate, arrReceive)
                    SyncLock GetType(YahooClient) : ProcessCommands(CType(arrReceive(0), String), strTmp2) : End SyncLock ' one client at a time: all write the same log files
                Catch e As Exception
                    arrDebug.Add("ReceiveCallBack Error " & e.ToString)
                End Try
            Loop

        End If

        If IsConnected() = False Then
            'Raise the connected changed event
            Dim arrConnect As Object() = {False}
            Dim delConnectedAtDelegate As RaiseConnectedEvent = New RaiseConnectedEvent(AddressOf OnConnected)
            _syncObject.Invoke(delConnectedAtDelegate, arrConnect)
            Return
        End If

        'Create a new instance of the buffer that will store the data
        buf = New Byte(PacketSize - 1) {}

        'Begin receiving the next bytes
        Try
            _mySocket.BeginReceive(buf, 0, buf.Length, SocketFlags.None, AddressOf ReceiveCallBack, buf)
        Catch ex As Exception

            Dim arrException As Object() = {ex}
            Dim delExceptionAtDelegate As RaiseExceptionEvent = New RaiseExceptionEvent(AddressOf OnExcpetion)
            _syncObject.Invoke(delExceptionAtDelegate, arrException)

            If IsConnected() = False Then
                arrException(0) = False
                Dim delConnectedAtDelegate As RaiseConnectedEvent = New RaiseConnectedEvent(AddressOf OnConnected)
                _syncObject.Invoke(delConnectedAtDelegate, arrException)
            End If
        End Try
    End Sub


#End Region

#Region "Handle Packet"

    Private Sub ProcessCommands(ByVal Data As String, ByVal DataTmp As String)
        Dim strArr() As String = Split(Data, "YMSG", 2)
        Dim strArr2() As String = Split(DataTmp, "YMSG", 2)

        'Each call gets one whole packet (ReceiveCallBack frames them by length), so a "YMSG" in its body stays in it.

        If IsArray(strArr) And IsArray(strArr2) Then
            For i As Integer = 1 To strArr.GetUpperBound(0)
                strArr(i) = "YMSG" + strArr(i)
                strArr2(i) = "YMSG" + strArr2(i)
                PacketTypeParse(strArr(i), strArr2(i))
            Next
        Else
            If Data <> Nothing Then
                PacketTypeParse(Data, DataTmp)
            End If
        End If

    End Sub
    Private Sub PacketTypeParse(ByVal RawData As String, ByVal RawTmp As String)
        Dim byt(1) As Byte
        byt(0) = 192
        byt(1) = 128
        Dim strPacketType As String
        Dim strCompareTmp As String = System.Text.Encoding.GetEncoding(1252).GetString(byt)
        strPacketType = Mid(RawTmp, 11 + 1, 1)

        arrDebug.Add(Mid(RawTmp, 20 + 1))

        WriteToProcessLog(Replace(RawTmp, PacketDeli, "$$", , , CompareMethod.Binary), " Process index : " + Convert.ToString(Asc(strPacketType)) + " -- Hex : " + Hex(Asc(strPacketType)), Replace(RawData, PacketDeli, "$$", , , CompareMethod.Binary))
        Select Case Asc(strPacketType)
            Case 75 'Yahoo Buddy is Typing
                ParseBuddyTyping(RawData)
            'Login
            Case 76
                SendID()
            Case 87
                SessionID = Mid(RawData, 16 + 1, 4)
                YahooCrypt(RawData, Pass)
            Case 84
                bLogOut = True
                RaiseEvent LogInStatus("LogIn Failure !!!")

            Case 85 'Parse Yahoo Buddy List
                If InStr(1, RawTmp, "87" & strCompareTmp, CompareMethod.Binary) > 0 Then
                    arrDebug.Add("**** Parse Buddy List ****")
                    messQueue.ID = ID
                    messQueue.AddMessage(&H55, RawData, RawTmp)
                End If
            Case 1
                arrDebug.Add("**** Handle Online ****")
                messQueue.AddMessage(1, RawData, RawTmp)

            Case 2
                HandleOffline(RawData)
            Case 65
                HandleUserStatus(RawData, Mid(RawTmp, 20 + 1))

            Case 198 'Notified Yahoo enter the chat room and stay inside
                HandleUserStatus(RawData, Mid(RawTmp, 20 + 1))
            Case 6
                ParseUserIM(RawData, Mid(RawTmp, 20 + 1))
            Case 15
                ParseAddBuddy(RawData, RawTmp)

            Case 189
                ParseRequestAvatar(RawData)
            Case 190, &H3F 'Set, Get Avatar
                GetAvatar(RawData)

            Case 119 'Parse Send Filel
                Me.ParseGetFile(RawData)
            Case 18 'Load Buddy List  
                arrDebug.Add("**** Load Buddy List ****")
                messQueue.AddMessage(&H12, RawData, RawTmp)

            Case &HB 'Notify you got new mail
                arrDebug.Add("**** Parse Mail ****")
                messQueue.AddMessage(&HB, RawData, RawTmp)

        End Select
        If messQueue.bProcessing = False And Asc(strPacketType) <> 76 And Asc(strPacketType) <> 87 Then
            messQueue.ProcessMessage()
        End If
    End Sub
    Private Sub ParseRequestAvatar(ByVal sData As String)
        Dim strFrom, strTmp2 As String
        If InStr(sData, "5" & PacketDeli & ID & PacketDeli & "4" & PacketDeli) > 0 Then
            strFrom = Split(sData, PacketDeli & "4" & PacketDeli)(1)
            strTmp2 = Split(strFrom, PacketDeli & "192" & PacketDeli)(0)
            RaiseAvatar(strTmp2)
        End If

    End Sub
    Private Sub ParseAddOffline(ByVal strReceive As String)
        Dim strFrom As String
        Dim strReason As String
        Dim sArr(), sArr_Value() As String

        If InStr(strReceive, "3" & PacketDeli & ID & PacketDeli & "15" & PacketDeli) > 0 Then
            sArr = Strings.Split(strReceive, PacketDeli & "3" & PacketDeli)

            sArr_Value = Strings.Split(sArr(0), PacketDeli)
            strFrom = sArr_Value(1)
            sArr_Value = Strings.Split(sArr(1), "14" & PacketDeli)
            If UBound(sArr_Value) > 0 Then
                strReason = Strings.Split(sArr(1), "14" & PacketDeli)(1)
                sArr_Value = Strings.Split(strReason, PacketDeli)
                strReason = sArr_Value(0)
            End If

            RaiseEvent AccessDeniedBuddy(strFrom, ID, strReason)

        End If

    End Sub
    Private Sub AskBuddy(ByVal strReceive As String)
        Dim X1, X3, X14 As String
        X1 = Strings.Split(strReceive, PacketDeli & "3" & PacketDeli)(1)
        X1 = Strings.Split(X1, PacketDeli)(0)
        X3 = Strings.Split(strReceive, "1" & PacketDeli)(1)
        X3 = Strings.Split(X3, PacketDeli)(0)
        X14 = Strings.Split(strReceive, PacketDeli & "14" & PacketDeli)(1)
        X14 = Strings.Split(X14, PacketDeli)(0)

    End Sub
    Private Sub SendID()
        Dim strTmp As String = "1" + PacketDeli + ID + PacketDeli
        strTmp = Header("57", strTmp)
        SendData(strTmp)
    End Sub
    Private Sub YahooCrypt(ByVal Data As String, ByVal Pass As String)
        Dim strTmp As String
        Dim strArr() As String
        Dim strArr2() As String
        Try
            SessionID = Mid(Data, 16 + 1, 4)

            strArr = Split(Data, "94" & PacketDeli)
            strArr2 = Split(strArr(1), PacketDeli)

            GetS(Pass, strArr2(0))
            strTmp = "6" & PacketDeli & Str(0) & PacketDeli & "96" & PacketDeli & Str(1) & PacketDeli & "0" & PacketDeli & ID & PacketDeli & "2" & PacketDeli & "1" & PacketDeli & "1" & PacketDeli & ID & PacketDeli & "135" & PacketDeli & "5, 6, 0, 1347" & PacketDeli & "148" & PacketDeli & "300" & PacketDeli
            strTmp = Header("54", strTmp)
            SendData(strTmp)
        Catch ex As Exception
            RaiseEvent DisconnectError("Coundn't login account " & ID & " .")
        End Try

    End Sub

    Private Sub GetS(ByVal Pass As String, ByVal Seed As String)
        Dim Y As New Yahoo.Crypt.Encryptor
        Try
            Str = Yahoo.Crypt.Encryptor.GetEncryptedStrings(Pass, Seed)
        Catch ex As Exception
            RaiseEvent DisconnectError("Coundn't login account " & ID & " .")
        End Try

    End Sub

    Public Sub ParseGetFile(ByVal sData As String)
        Dim strFrom, strTo, strMessage As String
        strFrom = Split(sData, "4" & PacketDeli)(1)
        strFrom = Split(strFrom, PacketDeli)(0)
        strTo = Split(sData, "7" & PacketDeli)(1)
        strTo = Split(strTo, PacketDeli)(0)

        strMessage = Split(sData, "20" & PacketDeli)(1)
        strMessage = Split(strMessage, PacketDeli)(0)
        RaiseEvent GetFile(strFrom, strTo, strMessage)

    End Sub
    Public Sub SendFile(ByVal From As String, ByVal Whoto As String, ByVal fileName As String)
        Dim strTmp, strTmp2 As String
        Dim strLen As Integer
        Dim Hi As Integer
        strTmp = "1" & PacketDeli & From & PacketDeli & "5" & PacketDeli & Whoto & PacketDeli & "265" & PacketDeli & "AYyeinV_QphUoXMLaz1QIQ$$" & PacketDeli & "222" & PacketDeli & "1" & PacketDeli & "266" & PacketDeli & "1" & PacketDeli & "302" & PacketDeli & "268" & PacketDeli & "300" & PacketDeli & "268" & PacketDeli & "27" & PacketDeli
        strTmp = strTmp & fileName & PacketDeli & "28" & PacketDeli & "21488" & PacketDeli & "301" & PacketDeli & "268" & PacketDeli & "303" & PacketDeli & "268" & PacketDeli & "."
        Hi = 0
        strLen = Len(strTmp)
        Do While (strLen > 255)
            strLen = strLen - 256
            Hi = Hi + 1
        Loop
        strTmp2 = "YMSG" & Chr(0) & Chr(12) & Chr(0) & Chr(0) & Chr(Hi) & Chr(strLen) & Chr(0)
        strTmp2 = strTmp2 + Chr(220) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0)
        strTmp2 = strTmp2 & strTmp
        SendData(strTmp2)
    End Sub
    Public Sub RemoveContact(ByVal From As String, ByVal FriendToDelete As String, ByVal Group As String)

        Dim strTmp, strTmp2 As String
        Dim strLen As Integer
        Dim Hi As Integer
        strTmp = "1" & PacketDeli & From & PacketDeli & "7" & PacketDeli & FriendToDelete & PacketDeli & "65" & PacketDeli & Group & PacketDeli
        Hi = 0
        strLen = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(strTmp)
        Do While (strLen > 255)
            strLen = strLen - 256
            Hi = Hi + 1
        Loop
        strTmp2 = "YMSG" & Chr(0) & Chr(12) & Chr(0) & Chr(0) & Chr(Hi) & Chr(strLen) & Chr(0)
        strTmp2 = strTmp2 + Chr(132) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0)
        strTmp2 = strTmp2 & strTmp
        SendData(strTmp2)

    End Sub
    Public Sub Available()

        Dim strTmp As String
        If bInvisible = False Then
            strTmp = "10" & PacketDeli & "0" & PacketDeli & "19" & PacketDeli & PacketDeli
            strTmp = Header("C6", strTmp)
            SendData(strTmp)
            Exit Sub
        End If
        InvisibleToAvailable()

    End Sub
    Private Sub InvisibleToAvailable()

        Dim strTmp As String
        bInvisible = False
        strTmp = "13" + PacketDeli & "1" & PacketDeli
        strTmp = Header("C5", strTmp)
        SendData(strTmp)

    End Sub
    Public Sub Invisible()

        Dim strTmp As String
        bInvisible = True
        strTmp = "13" + PacketDeli & "2" & PacketDeli
        strTmp = Header("C5", strTmp)
        SendData(strTmp)

    End Sub
    Private Sub Handle_ChatJoin(ByVal sData As String)
        Dim RoomName, ChatID, strTmp As String
        Dim strArr() As String
        Dim UsersRoom As New ArrayList
        Dim I As Integer
        UsersRoom.Clear()
        ChatID = Split(sData, "104" & PacketDeli)(1)
        ChatID = Split(ChatID, PacketDeli)(0)
        RoomName = Split(sData, "105" & PacketDeli)(1)
        RoomName = Split(RoomName, PacketDeli)(0)

        strArr = Split(Mid(sData, InStr(1, sData, "109" & PacketDeli) + 5, Len(sData)), "109" & PacketDeli)

        For I = LBound(strArr) To UBound(strArr)
            strTmp = Split(strArr(I), PacketDeli & "110")(0)
            UsersRoom.Add(strTmp)
            strTmp = String.Empty
        Next
        RaiseEvent JoinChatRoom(ChatID, RoomName, UsersRoom)

    End Sub
    Public Sub ParseChatJoin(ByVal Room As String, ByVal CatID As String)
        Dim strTmp, strTmp2 As String
        strTmp = "1" & PacketDeli & ID & PacketDeli & "104" & PacketDeli & Room & PacketDeli & "129" & PacketDeli & CatID & PacketDeli & "62" & PacketDeli & "2" & PacketDeli
        strTmp2 = "YMSG" & Chr(0) & Chr(12) & Chr(0) & Chr(0) & CalcYMSG(strTmp) + Chr(0) & Chr(152) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & SessionID & strTmp
        SendData(strTmp2)
    End Sub
    Public Sub LoginChatRoom()
        Dim strTmp, strTmp2 As String
        strTmp = "109" & PacketDeli & ID & PacketDeli & "1" & PacketDeli & ID & PacketDeli & "6" & PacketDeli & "abcde" & PacketDeli & "98" & PacketDeli & "us" & PacketDeli & "135" & PacketDeli & "ym7,0,0,437" & PacketDeli
        strTmp2 = "YMSG" & Chr(0) & Chr(12) & Chr(0) & Chr(0) & CalcYMSG(strTmp) + Chr(0) & Chr(150) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & SessionID & strTmp
        SendData(strTmp2)
    End Sub
    Private Sub ParseUserNotification(ByVal strRecvData As String)
        Dim i As Integer, J As Integer
        Dim strUserMessage(2), strFlag(2) As String
        strFlag(0) = "4"
        strFlag(1) = "13"
        strFlag(2) = "49"
        Dim strSparate() As String = Split(strRecvData, PacketDeli)
        For i = LBound(strSparate) To UBound(strSparate)
            For J = LBound(strFlag) To UBound(strFlag)
                If strSparate(i) = strFlag(J) Then
                    strUserMessage(J) = strSparate(i + 1)
                End If
            Next
        Next
        If strUserMessage(2) = "TYPING" Then

        End If
    End Sub

    Public Sub RaiseAvatar(ByVal buddyName As String)

        Dim strTmp2, strTmp As String
        Dim strLen As Integer
        Dim Low, Hi, H As Integer
        Dim bytBody(), bytHeader(), bytMsg() As Byte
        Dim i As Integer
        strTmp = "1" & PacketDeli & ID & PacketDeli & "5" & PacketDeli & buddyName & PacketDeli & "13" & PacketDeli & "1" & PacketDeli
        strLen = Len(strTmp)
        H = &H83

        Hi = Int(strLen / 256)
        Low = Int(strLen Mod 256)
        strTmp2 = "YMSG" & vbNullChar & Chr(12)
        strTmp2 = strTmp2 & StrDup(2, vbNullChar) & Chr(Hi) & Chr(Low)

        strTmp2 = strTmp2 & vbNullChar
        bytHeader = Encoding.GetEncoding(GetACP()).GetBytes(strTmp2)
        bytMsg = Encoding.GetEncoding(1252).GetBytes("¾")
        ReDim Preserve bytHeader(UBound(bytHeader) + 1)
        bytHeader(UBound(bytHeader)) = bytMsg(0)
        bytBody = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(StrDup(8, vbNullChar) & strTmp)
        ReDim Preserve bytHeader(UBound(bytHeader) + UBound(bytBody) + 2)

        For i = 0 To UBound(bytBody)
            bytHeader(UBound(bytHeader) - UBound(bytBody) + i - 1) = bytBody(i)
        Next
        ReDim Preserve bytHeader(UBound(bytHeader) - 1)

        Try
            If _mySocket.Connected = True Then _mySocket.Send(bytHeader)
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try

    End Sub
    Public Sub GetAvatar(ByVal strReceive As String)

        Dim strFrom9 As String
        If UBound(Strings.Split(strReceive, "20" & PacketDeli)) > 0 Then
            Dim strTmp2 As String
            Try
                strFrom9 = Split(Split(strReceive, PacketDeli & "5" & PacketDeli)(0), PacketDeli)(1)

                strTmp2 = Split(Split(strReceive, "20" & PacketDeli)(1), PacketDeli)(0)
                WriteToErrorLog(strFrom9, " Get Avatar", strTmp2)
            Catch exAvatar As Exception
                RaiseEvent AvatarInfo(strFrom9, Nothing)
                WriteToErrorLog(exAvatar.ToString, " Get Avatar", "")
                Exit Sub
            End Try

            RaiseEvent AvatarInfo(strFrom9, strTmp2)

        Else
            If InStr(strReceive, "5" & PacketDeli & ID & PacketDeli & "4" & PacketDeli) > 0 Then
                strFrom9 = Split(strReceive, PacketDeli & "4" & PacketDeli)(1)
                strFrom9 = Split(strFrom9, PacketDeli)(0)
                RaiseAvatar(strFrom9)
            End If

        End If
    End Sub


#End Region

End Class
