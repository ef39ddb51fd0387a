' Builds and sends YMSG packets for buddy-list actions and typing notices, and turns incoming
' typing packets into events. Each outgoing packet has a 20-byte header carrying the body length
' in two bytes and a service byte. The body follows as alternating keys and values, each closed by
' PacketDeli, with ID as the sender. AddBuddy, DeleteBuddy, IgnoreBuddy and DeleteBuddyJP assemble
' bytes and write to _mySocket only when it is connected, reporting send exceptions through
' DisconnectError. AccessBuddy and the typing methods hand a single string to SendData.
Imports Org.Mentalis.Network.ProxySocket

Partial Public Class YahooClient
    Inherits System.ComponentModel.Component

#Region "Definitions"

#End Region

#Region "Events"

#End Region

#Region "Friend Interface"

    ''' <summary>
    ''' Returns the value between the first "20"+PacketDeli and the next PacketDeli; for example,
    ''' 5,D,me,D,20,D,abc,D yields abc. It returns String.Empty when the key is absent or its value
    ''' is empty (the empty case is also logged), and Nothing if the split throws.
    ''' </summary>
    Public Function GetAvatarLink(ByVal strReceive As String) As String
        Dim strTemp As String

        strTemp = String.Empty
        If UBound(Split(strReceive, "20" + PacketDeli)) > 0 Then
            Try
                strTemp = Split(Split(strReceive, "20" + PacketDeli)(1), PacketDeli)(0)
                If String.IsNullOrEmpty(strTemp) = False Then
                    Return strTemp
                Else
                    WriteToErrorLog(" Get Avatar Link", strTemp, "")
                End If
            Catch ex As System.Exception
                WriteToErrorLog(ex.ToString, " Get Avatar", "")
                Return Nothing
            End Try
        End If

        Return String.Empty
    End Function

    Public Sub AddBuddy(ByVal buddyName As String, ByVal strGroup As String, ByVal strMessage As String)

        Dim msg As String
        Dim i As Integer, pktLen As Integer, service As Integer, PacketsLen As Integer, intLoc As Integer
        Dim FirstPacket As String, Para() As String
        Dim SPInByte As Byte(), Body() As Byte, BuddyByte() As Byte

        Dim total As String


        ' Key 14 gets an empty value and key 65 carries the group; strMessage is not placed in the
        ' body.
        Para = {"1", PacketDeli, ID, PacketDeli, "14", PacketDeli, PacketDeli, "65", PacketDeli, strGroup, PacketDeli, "97", PacketDeli, "1", PacketDeli, "7", PacketDeli, buddyName, PacketDeli}
        total = String.Concat(Para)

        pktLen = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(total)
        service = 131

        ' Int of the division floors, so this is the high byte and intLoc the low byte; e.g. 300
        ' bytes gives 1 and 44. The length counts the bytes of the ANSI code page, as sent below.
        PacketsLen = Int(pktLen / 256)
        intLoc = Int(pktLen Mod 256)

        ' The YMSG magic, then version bytes 0 and 12, two zero bytes, and the body length as high
        ' then low byte; the Chr(0) appended in msg is the high byte of the service field.
        FirstPacket = "YMSG" + Chr(0) + Chr(12) + New String(Chr(&H0), 2) + Chr(PacketsLen) + Chr(intLoc)
        msg = FirstPacket + Chr(0)

        Body = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(msg)

        ' Encoding this character with code page 1252 keeps the service low byte independent of
        ' GetACP's code page.
        SPInByte = System.Text.Encoding.GetEncoding(1252).GetBytes("ƒ")

        ReDim Preserve Body(UBound(Body) + 1)
        Body(UBound(Body)) = SPInByte(0)

        ' Eight zero bytes complete the 20-byte header ahead of the body.
        BuddyByte = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(New String(Chr(0), 8) & total)
        ' Body grows by one byte more than BuddyByte. With 12 header bytes and 58 payload bytes
        ' the upper bound becomes 11+57+2=70, the loop fills indices 12 to 69, and the later ReDim
        ' drops index 70.
        ReDim Preserve Body(UBound(Body) + UBound(BuddyByte) + 2)

        For i = 0 To UBound(BuddyByte)
            Body(UBound(Body) - UBound(BuddyByte) + i - 1) = BuddyByte(i)
        Next i

        ReDim Preserve Body(UBound(Body) - 1)

        Try
            ' When the socket is not connected, nothing is sent and no event is raised.
            If _mySocket.Connected Then
                _mySocket.Send(Body)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same framing as AddBuddy; only the body (buddy in key 7, group in key 65) and the
    ''' service byte differ.
    ''' </summary>
    Public Sub DeleteBuddy(ByVal buddyName As String, ByVal strGroup As String)

        Dim msg As String
        Dim i As Integer, pktLen As Integer, service As Integer, PacketsLen As Integer, intLoc As Integer
        Dim FirstPacket As String, Para() As String
        Dim SPInByte As Byte(), Body() As Byte, BuddyByte() As Byte

        Dim total As String

        Para = {"1", PacketDeli, ID, PacketDeli, "7", PacketDeli, buddyName, PacketDeli, "65", PacketDeli, strGroup, PacketDeli}
        total = String.Concat(Para)

        pktLen = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(total)
        service = 132

        PacketsLen = Int(pktLen / 256)
        intLoc = Int(pktLen Mod 256)

        FirstPacket = "YMSG" + Chr(0) + Chr(12) + New String(Chr(&H0), 2) + Chr(PacketsLen) + Chr(intLoc)
        msg = FirstPacket + Chr(0)

        Body = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(msg)

        SPInByte = System.Text.Encoding.GetEncoding(1252).GetBytes("„")

        ReDim Preserve Body(UBound(Body) + 1)
        Body(UBound(Body)) = SPInByte(0)

        BuddyByte = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(New String(Chr(0), 8) & total)
        ReDim Preserve Body(UBound(Body) + UBound(BuddyByte) + 2)

        For i = 0 To UBound(BuddyByte)
            Body(UBound(Body) - UBound(BuddyByte) + i - 1) = BuddyByte(i)
        Next i

        ReDim Preserve Body(UBound(Body) - 1)

        Try
            If _mySocket.Connected Then
                _mySocket.Send(Body)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' SessionID must have at least four characters, because its first four bytes are indexed
    ''' outside the Try and a shorter one throws to the caller.
    ''' </summary>
    Public Sub DeleteBuddyJP(ByVal buddyName As String, ByVal strGroup As String)
        Dim i As Integer
        Dim PacketsLen As Integer, intLoc As Integer
        Dim SessionByte() As Byte, YHeader() As Byte
        Dim Hs As Byte
        Dim nPos As Integer

        ' nPos starts at 3, the bytes already in buffer, and is read afterwards as the body
        ' length, so the HeaderPacketJP calls must advance it by what they append.
        nPos = 3
        Dim buffer() As Byte
        ReDim buffer(2)
        buffer(0) = &H31
        buffer(1) = &HC0
        buffer(2) = &H80
        HeaderPacketJP(buffer, nPos, ID)
        HeaderPacketJP(buffer, nPos, "7")
        HeaderPacketJP(buffer, nPos, buddyName)
        HeaderPacketJP(buffer, nPos, "65")
        HeaderPacketJP(buffer, nPos, strGroup)

        SessionByte = System.Text.Encoding.GetEncoding(1252).GetBytes(SessionID)

        PacketsLen = Int(nPos / 256)
        intLoc = Int(nPos Mod 256)
        Hs = &HFF
        YHeader = System.Text.Encoding.UTF8.GetBytes("YMSG")
        ReDim Preserve YHeader(UBound(YHeader) + 16)
        YHeader(UBound(YHeader) - 15) = &H0
        YHeader(UBound(YHeader) - 14) = &HC
        YHeader(UBound(YHeader) - 13) = &H0
        YHeader(UBound(YHeader) - 12) = &H0
        ' CByte of "&H" plus Hex returns the integer unchanged, so these are the length's high and
        ' low bytes; for example, 300 gives 1 and 44.
        YHeader(UBound(YHeader) - 11) = CByte("&H" + Hex(PacketsLen))
        YHeader(UBound(YHeader) - 10) = CByte("&H" + Hex(intLoc))
        YHeader(UBound(YHeader) - 9) = &H0
        YHeader(UBound(YHeader) - 8) = &H84
        YHeader(UBound(YHeader) - 7) = &H5A
        YHeader(UBound(YHeader) - 6) = &H55
        YHeader(UBound(YHeader) - 5) = &HAA
        YHeader(UBound(YHeader) - 4) = &H56
        YHeader(UBound(YHeader) - 3) = SessionByte(0)
        YHeader(UBound(YHeader) - 2) = SessionByte(1)
        YHeader(UBound(YHeader) - 1) = SessionByte(2)
        YHeader(UBound(YHeader)) = SessionByte(3)

        ' YHeader grows by exactly buffer's length, so the loop fills the tail and no trim
        ' follows.
        ReDim Preserve YHeader(UBound(YHeader) + UBound(buffer) + 1)

        For i = 0 To UBound(buffer)
            YHeader(UBound(YHeader) - UBound(buffer) + i) = buffer(i)
        Next i

        Try
            If _mySocket.Connected Then
                _mySocket.Send(YHeader)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' bIgnore True sends 1 under key 13 and False sends 2, framed like DeleteBuddy with a
    ''' different service byte.
    ''' </summary>
    Public Sub IgnoreBuddy(ByVal buddyName As String, ByVal bIgnore As Boolean)

        Dim msg As String
        Dim i As Integer, pktLen As Integer, service As Integer, PacketsLen As Integer, intLoc As Integer
        Dim FirstPacket As String, Para() As String
        Dim SPInByte As Byte(), Body() As Byte, BuddyByte() As Byte

        Dim total As String
        Dim sw As Byte

        If bIgnore Then
            sw = 1
        Else
            sw = 2
        End If

        Para = {"1", PacketDeli, ID, PacketDeli, "7", PacketDeli, buddyName, PacketDeli, "13", PacketDeli, sw.ToString(), PacketDeli}
        total = String.Concat(Para)

        pktLen = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(total)
        service = 132

        PacketsLen = Int(pktLen / 256)
        intLoc = Int(pktLen Mod 256)

        FirstPacket = "YMSG" + Chr(0) + Chr(12) + New String(Chr(&H0), 2) + Chr(PacketsLen) + Chr(intLoc)
        msg = FirstPacket + Chr(0)

        Body = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(msg)

        SPInByte = System.Text.Encoding.GetEncoding(1252).GetBytes("…")

        ReDim Preserve Body(UBound(Body) + 1)
        Body(UBound(Body)) = SPInByte(0)

        BuddyByte = System.Text.Encoding.GetEncoding(GetACP()).GetBytes(New String(Chr(0), 8) & total)
        ReDim Preserve Body(UBound(Body) + UBound(BuddyByte) + 2)

        For i = 0 To UBound(BuddyByte)
            Body(UBound(Body) - UBound(BuddyByte) + i - 1) = BuddyByte(i)
        Next i

        ReDim Preserve Body(UBound(Body) - 1)

        Try
            If _mySocket.Connected Then
                _mySocket.Send(Body)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try
    End Sub

    Public Sub AccessBuddy(ByVal buddyName As String, ByVal strGroup As String, ByVal strMessage As String)
        Dim Length As Integer
        Dim LenM As Integer
        Dim total As String
        Dim FirstPacket As String

        total = "1" + PacketDeli + ID + PacketDeli + "7" + PacketDeli + buddyName + PacketDeli + "65" + PacketDeli + strGroup + PacketDeli + "66" + PacketDeli + "0" + PacketDeli + "223" + PacketDeli + "1" + PacketDeli

        LenM = 0
        Length = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(total)
        ' Repeated subtraction splits the length like the division elsewhere: 300 leaves Length at
        ' 44 and LenM at 1.
        While Length > 255
            Length = (Length - 256)
            LenM = LenM + 1
        End While
        FirstPacket = "YMSG" + Chr(0) + Chr(12) + Chr(0) + Chr(0) + Chr(LenM) + Chr(Length) + Chr(0)
        ' The character after the length bytes fills the service position, and eight zeros
        ' complete the header before the body.
        FirstPacket = FirstPacket + "C" + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + total

        SendData(FirstPacket)

    End Sub

    ''' <summary>
    ''' Signals typing: key 5 carries buddyFrom, key 4 carries ID, key 13 is 1 and key 49 is TYPING.
    ''' </summary>
    Public Sub MeTying(ByVal buddyFrom As String)
        Dim Length As Integer
        Dim LenM As Integer
        Dim total As String
        Dim FirstPacket As String

        total = "5" + PacketDeli + buddyFrom + PacketDeli + "4" + PacketDeli + ID + PacketDeli + "14" + PacketDeli + " " + PacketDeli + "13" + PacketDeli + "1" + PacketDeli + "49" + PacketDeli + "TYPING" + PacketDeli

        LenM = 0
        Length = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(total)
        While Length > 255
            Length = (Length - 256)
            LenM = LenM + 1
        End While
        FirstPacket = "YMSG" + Chr(0) + Chr(12) + Chr(0) + Chr(0) + Chr(LenM) + Chr(Length) + Chr(0)
        FirstPacket = FirstPacket + "K" + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + total

        SendData(FirstPacket)
    End Sub

    ''' <summary>
    ''' Identical to MeTying except that key 13 is 0, which ParseBuddyTyping reads as a stop.
    ''' </summary>
    Public Sub MeTyingStop(ByVal buddyFrom As String)
        Dim Length As Integer
        Dim LenM As Integer
        Dim total As String
        Dim FirstPacket As String

        total = "5" + PacketDeli + buddyFrom + PacketDeli + "4" + PacketDeli + ID + PacketDeli + "14" + PacketDeli + " " + PacketDeli + "13" + PacketDeli + "0" + PacketDeli + "49" + PacketDeli + "TYPING" + PacketDeli

        LenM = 0
        Length = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(total)
        While Length > 255
            Length = (Length - 256)
            LenM = LenM + 1
        End While
        FirstPacket = "YMSG" + Chr(0) + Chr(12) + Chr(0) + Chr(0) + Chr(LenM) + Chr(Length) + Chr(0)
        FirstPacket = FirstPacket + "K" + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + Chr(0) + total

        SendData(FirstPacket)
    End Sub
#End Region
#Region "Event Trigger"
    ''' <summary>
    ''' Reads the buddy from the value after the first "4"+PacketDeli and the flag from the value
    ''' after the 14, space, 13 run that MeTying writes. A flag of 0 raises BuddyStopTyping and any
    ''' other value raises BuddyTyping.
    ''' </summary>
    Private Sub ParseBuddyTyping(ByVal strRecvData As String)
        Dim buddy As String
        Dim value As String

        buddy = Split(strRecvData, "4" + PacketDeli)(1)
        buddy = Split(buddy, PacketDeli)(0)
        ' If either marker is missing, Split returns one element and indexing (1) throws; nothing
        ' here catches it.
        value = Split(Split(strRecvData, PacketDeli + "14" + PacketDeli + " " + PacketDeli + "13" + PacketDeli)(1), PacketDeli)(0)

        If value = "0" Then
            RaiseEvent BuddyStopTyping(buddy)
        Else
            RaiseEvent BuddyTyping(buddy)
        End If

    End Sub
#End Region

End Class
