' Builds and sends status packets over _mySocket, plus a few list helpers for room categories and
' the buddy collection. Each Send method starts a 4-byte body, appends fields one at a time while
' a running length (lenPac, starting at 4) is kept in step with the body size, and then puts a
' 20-byte header in front. That header begins with "YMSG", carries the body length big-endian at
' offsets 8 and 9, and ends with the first four bytes of SessionID. StatusPacket is the field
' appender used by SendBusyStatus, and HeaderPacketJP fills that role for the other three Send
' methods. Send failures are reported through the DisconnectError event rather than thrown.
Imports System.Text

Partial Public Class YahooClient
    Inherits System.ComponentModel.Component

    'Socket that holds my connection to the server.

#Region " Methods / Subs "
    'Variables needed throughout.

#Region " Packets "
    ''' <summary>
    ''' Builds the body from seven fields appended in a fixed order, with strStatus as the third
    ''' field, then prefixes the shared 20-byte header and sends the packet. SessionID must encode
    ''' to at least four bytes under code page 1252, one byte per character, or indexing sessionByte
    ''' fails before anything is sent.
    ''' </summary>
    Public Sub SendStatusInfo(ByVal statusTypeID As Integer, ByVal statusIcon As Integer, ByVal strStatus As String)
        'Initialize a byte array to store our packet prior to sending it.
        Dim bytesSend As Byte()

        'Holds the session bytes.
        Dim sessionByte As Byte()

        'Variables to tell which solts our data goes into.
        Dim verByte As Byte

        'Temporary buffer to build the header.
        Dim buffer As Byte()

        Dim x As Integer
        Dim hiLen As Integer, loLen As Integer

        '/// Initialize buffer which makes up our header.
        Dim lenPac As Integer = 4

        '/// Initialize buffer which makes up our header.
        ReDim buffer(3)

        ' Starting 3 bytes - version info - not sure what this represents just yet.
        buffer(0) = &H31
        buffer(1) = &H30
        buffer(2) = &HC0
        buffer(3) = &H80

        ' The order of these calls is the order of the fields in the body. lenPac must still equal
        ' the body's byte count when they finish, because the header length is taken from lenPac
        ' and not from UBound(buffer).
        HeaderPacketJP(buffer, lenPac, CStr(99))
        HeaderPacketJP(buffer, lenPac, CStr(19))
        HeaderPacketJP(buffer, lenPac, strStatus)
        HeaderPacketJP(buffer, lenPac, CStr(47))
        HeaderPacketJP(buffer, lenPac, CStr(statusIcon))
        HeaderPacketJP(buffer, lenPac, CStr(&HBB))
        HeaderPacketJP(buffer, lenPac, CStr(0))

        'Get the SessionID
        sessionByte = Encoding.GetEncoding(1252).GetBytes(SessionID)

        'Put the length in
        hiLen = CInt(Int(lenPac / 256))
        ' The length is split into a high byte and a low byte. For example, lenPac = 300 gives
        ' hiLen = 1 and loLen = 44.
        loLen = CInt(Int(lenPac Mod 256))
        verByte = &HFF

        'UTF-8 Encoding

        bytesSend = Encoding.UTF8.GetBytes("YMSG")
        ' Grows the 4-byte "YMSG" array to 20 bytes (indices 0..19). Each assignment below counts
        ' back from the new upper bound, so UBound - 15 is index 4 and UBound is index 19.
        ReDim Preserve bytesSend(UBound(bytesSend) + 16)
        bytesSend(UBound(bytesSend) - 15) = &H0
        bytesSend(UBound(bytesSend) - 14) = &HC
        bytesSend(UBound(bytesSend) - 13) = &H0
        bytesSend(UBound(bytesSend) - 12) = &H0
        ' The Hex string round trip yields the same value as the integer for 0..255. A body of
        ' 65536 bytes or more makes hiLen exceed 255, so CByte throws here, outside the Try, and
        ' the exception reaches the caller.
        bytesSend(UBound(bytesSend) - 11) = CByte("&H" & Hex(hiLen))
        bytesSend(UBound(bytesSend) - 10) = CByte("&H" & Hex(loLen))
        bytesSend(UBound(bytesSend) - 9) = &H0
        bytesSend(UBound(bytesSend) - 8) = &HC6
        bytesSend(UBound(bytesSend) - 7) = &H5A
        bytesSend(UBound(bytesSend) - 6) = &H55
        bytesSend(UBound(bytesSend) - 5) = &HAA
        bytesSend(UBound(bytesSend) - 4) = &H56
        ' Indices 16..19 take the first four session bytes. Any further bytes of SessionID are
        ' ignored.
        bytesSend(UBound(bytesSend) - 3) = sessionByte(0)
        bytesSend(UBound(bytesSend) - 2) = sessionByte(1)
        bytesSend(UBound(bytesSend) - 1) = sessionByte(2)
        bytesSend(UBound(bytesSend)) = sessionByte(3)
        ' Extends the header by the body length, and the loop copies the body into that tail. The
        ' finished packet is therefore 20 + (UBound(buffer) + 1) bytes long.
        ReDim Preserve bytesSend(UBound(bytesSend) + UBound(buffer) + 1)

        For x = 0 To UBound(buffer)
            bytesSend(UBound(bytesSend) - UBound(buffer) + x) = buffer(x)
        Next

        'Send the packet
        Try
            ' When the socket is not connected the packet is silently dropped: nothing is sent and
            ' no event is raised.
            If _mySocket.Connected Then
                _mySocket.Send(bytesSend)
            End If
        Catch exSend As Exception
            ' A send exception is turned into the DisconnectError event with the exception text.
            ' It is not rethrown, so callers never see it.
            RaiseEvent DisconnectError(exSend.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Appends one text field to header and grows lenPac by the same amount, so the two stay in
    ''' step. The field is encoded with code page 932 and followed by the two bytes C0 80. A field
    ''' whose text is exactly "19" gets C0 80 twice. Both header and lenPac are ByRef, so repeated
    ''' calls accumulate into the caller's buffer.
    ''' </summary>
    Private Sub StatusPacket(ByRef header As Byte(), ByRef lenPac As Integer, ByVal packet As String)
        Dim u As Integer
        Dim payload As Byte()
        Dim statusHead(2) As Byte

        statusHead(0) = &HC0
        statusHead(1) = &H80

        'Build up the payload
        payload = Encoding.GetEncoding(932).GetBytes(packet)
        'Increase the packet length
        lenPac = lenPac + UBound(payload) + 3

        ' Adds room for the payload and copies it into the new tail. The payload's byte count
        ' under code page 932 can exceed the string's character count.
        ReDim Preserve header(UBound(header) + UBound(payload) + 1)
        For u = 0 To UBound(payload)
            header(UBound(header) - UBound(payload) + u) = payload(u)
        Next

        'Tack on the header for YMSG
        ReDim Preserve header(UBound(header) + UBound(statusHead) + 1)

        ' statusHead has three elements because of the (2) bound. Its third element is zero and is
        ' appended only to be cut off by the final ReDim.
        For u = 0 To UBound(statusHead)
            header(UBound(header) - UBound(statusHead) + u) = statusHead(u)
        Next

        ' When the text is "19", the array grows by 2 and the three statusHead bytes are rewritten
        ' into the last three slots. The earlier trailing zero becomes C0, giving payload C0 80 C0
        ' 80 00. The extra two bytes are matched by adding 2 to lenPac.
        If packet = "19" Then
            lenPac = lenPac + 2
            ReDim Preserve header(UBound(header) + 2)
            For u = 0 To UBound(statusHead)
                header(UBound(header) - UBound(statusHead) + u) = statusHead(u)
            Next
        End If

        ' Drops the trailing zero byte. The net growth is len(payload) + 2, or + 4 for "19", which
        ' matches the lenPac increments. For example, "47" adds 4 bytes and "19" adds 6.
        ReDim Preserve header(UBound(header) - 1)

    End Sub

    ''' <summary>
    ''' Same packet framing as SendStatusInfo, but the body is built with StatusPacket from four
    ''' fields: statusTypeID, 19, 47 and statusIcon. For example, statusTypeID = 2 and statusIcon =
    ''' 1 add 3 + 6 + 4 + 3 bytes to the initial 4, so lenPac is 20 and the sent packet is 40 bytes.
    ''' </summary>
    Public Sub SendBusyStatus(ByVal statusTypeID As Integer, ByVal statusIcon As Integer)
        Dim x As Integer, hiLen As Integer, loLen As Integer
        Dim bytesSend() As Byte, sessionByte() As Byte
        Dim verByte As Byte
        Dim buffer() As Byte


        '/// Initialize buffer which makes up our header.
        Dim lenPac As Integer = 4

        '/// Initialize buffer which makes up our header.
        ReDim buffer(3)

        '/// Set status type : Busy
        ' Starting 3 bytes - version info - not sure what this represents just yet.
        buffer(0) = &H31
        buffer(1) = &H30
        buffer(2) = &HC0
        buffer(3) = &H80

        ' Field order in the body follows these calls. The literal 19 passes through
        ' StatusPacket's "19" branch and gets the doubled C0 80 separator.
        StatusPacket(buffer, lenPac, CStr(statusTypeID))
        StatusPacket(buffer, lenPac, CStr(19))
        StatusPacket(buffer, lenPac, CStr(47))
        StatusPacket(buffer, lenPac, CStr(statusIcon))

        'Get the SessionID
        sessionByte = Encoding.GetEncoding(1252).GetBytes(SessionID)

        'Put the length in
        hiLen = CInt(Int(lenPac / 256))
        ' With lenPac = 20 from the example above, hiLen is 0 and loLen is 20, so header bytes 8
        ' and 9 are 00 and 14 hex.
        loLen = CInt(Int(lenPac Mod 256))
        verByte = &HFF

        'UTF-8 Encoding
        bytesSend = Encoding.UTF8.GetBytes("YMSG")
        ReDim Preserve bytesSend(UBound(bytesSend) + 16)
        bytesSend(UBound(bytesSend) - 15) = &H0
        bytesSend(UBound(bytesSend) - 14) = &HC
        bytesSend(UBound(bytesSend) - 13) = &H0
        bytesSend(UBound(bytesSend) - 12) = &H0
        bytesSend(UBound(bytesSend) - 11) = CByte("&H" & Hex(hiLen))
        bytesSend(UBound(bytesSend) - 10) = CByte("&H" & Hex(loLen))
        bytesSend(UBound(bytesSend) - 9) = &H0
        bytesSend(UBound(bytesSend) - 8) = &HC6
        bytesSend(UBound(bytesSend) - 7) = &H5A
        bytesSend(UBound(bytesSend) - 6) = &H55
        bytesSend(UBound(bytesSend) - 5) = &HAA
        bytesSend(UBound(bytesSend) - 4) = &H56
        bytesSend(UBound(bytesSend) - 3) = sessionByte(0)
        bytesSend(UBound(bytesSend) - 2) = sessionByte(1)
        bytesSend(UBound(bytesSend) - 1) = sessionByte(2)
        bytesSend(UBound(bytesSend)) = sessionByte(3)
        ' Appends the StatusPacket-built body after the 20-byte header, the same way as in
        ' SendStatusInfo.
        ReDim Preserve bytesSend(UBound(bytesSend) + UBound(buffer) + 1)

        For x = 0 To UBound(buffer)
            bytesSend(UBound(bytesSend) - UBound(buffer) + x) = buffer(x)
        Next

        'Send the packet
        Try
            ' Same connected check and error reporting as the other Send methods.
            If _mySocket.Connected Then
                _mySocket.Send(bytesSend)
            End If
        Catch exSend As System.Exception
            RaiseEvent DisconnectError(exSend.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Produces byte-for-byte the same packet as SendStatusInfo for the same arguments: the same
    ''' seven HeaderPacketJP fields, the same header and the same session bytes.
    ''' </summary>
    Public Sub SendStatusInfoJP(ByVal statusTypeID As Integer, ByVal statusIcon As Integer, ByVal strStatus As String)
        'Initialize a byte array to store our packet prior to sending it.
        Dim bytesSend As Byte()

        'Holds the session bytes.
        Dim sessionByte As Byte()

        'Variables to tell which solts our data goes into.
        Dim verByte As Byte

        'Temporary buffer to build the header.
        Dim buffer As Byte()

        Dim x As Integer
        Dim hiLen As Integer, loLen As Integer

        '/// Initialize buffer which makes up our header.
        Dim lenPac As Integer = 4

        '/// Initialize buffer which makes up our header.
        ReDim buffer(3)

        ' Starting 3 bytes - version info - not sure what this represents just yet.
        buffer(0) = &H31
        buffer(1) = &H30
        buffer(2) = &HC0
        buffer(3) = &H80

        ' strStatus goes in as the third field here as well. The length bytes reflect whatever
        ' HeaderPacketJP adds to lenPac for it.
        HeaderPacketJP(buffer, lenPac, CStr(99))
        HeaderPacketJP(buffer, lenPac, CStr(19))
        HeaderPacketJP(buffer, lenPac, strStatus)
        HeaderPacketJP(buffer, lenPac, CStr(47))
        HeaderPacketJP(buffer, lenPac, CStr(statusIcon))
        HeaderPacketJP(buffer, lenPac, CStr(&HBB))
        HeaderPacketJP(buffer, lenPac, CStr(0))

        'Get the SessionID
        sessionByte = Encoding.GetEncoding(1252).GetBytes(SessionID)

        'Put the length in
        hiLen = CInt(Int(lenPac / 256))
        loLen = CInt(Int(lenPac Mod 256))
        verByte = &HFF

        'UTF-8 Encoding
        bytesSend = Encoding.UTF8.GetBytes("YMSG")
        ReDim Preserve bytesSend(UBound(bytesSend) + 16)
        bytesSend(UBound(bytesSend) - 15) = &H0
        bytesSend(UBound(bytesSend) - 14) = &HC
        bytesSend(UBound(bytesSend) - 13) = &H0
        bytesSend(UBound(bytesSend) - 12) = &H0
        bytesSend(UBound(bytesSend) - 11) = CByte("&H" & Hex(hiLen))
        bytesSend(UBound(bytesSend) - 10) = CByte("&H" & Hex(loLen))
        bytesSend(UBound(bytesSend) - 9) = &H0
        bytesSend(UBound(bytesSend) - 8) = &HC6
        bytesSend(UBound(bytesSend) - 7) = &H5A
        bytesSend(UBound(bytesSend) - 6) = &H55
        bytesSend(UBound(bytesSend) - 5) = &HAA
        bytesSend(UBound(bytesSend) - 4) = &H56
        bytesSend(UBound(bytesSend) - 3) = sessionByte(0)
        bytesSend(UBound(bytesSend) - 2) = sessionByte(1)
        bytesSend(UBound(bytesSend) - 1) = sessionByte(2)
        bytesSend(UBound(bytesSend)) = sessionByte(3)
        ReDim Preserve bytesSend(UBound(bytesSend) + UBound(buffer) + 1)

        For x = 0 To UBound(buffer)
            bytesSend(UBound(bytesSend) - UBound(buffer) + x) = buffer(x)
        Next

        'Send the packet
        Try
            If _mySocket.Connected Then
                _mySocket.Send(bytesSend)
            End If
        Catch exSend As Exception
            RaiseEvent DisconnectError(exSend.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Also builds the same seven-field HeaderPacketJP body and 20-byte header as SendStatusInfo,
    ''' so the only inputs that change the bytes are strStatus and statusIcon.
    ''' </summary>
    Public Sub SendStatusCustom(ByVal statusTypeID As Integer, ByVal statusIcon As Integer, ByVal strStatus As String)
        'Initialize a byte array to store our packet prior to sending it.
        Dim bytesSend As Byte()

        'Holds the session bytes.
        Dim sessionByte As Byte()

        'Variables to tell which solts our data goes into.
        Dim verByte As Byte

        'Temporary buffer to build the header.
        Dim buffer As Byte()

        Dim x As Integer
        Dim hiLen As Integer, loLen As Integer

        '/// Initialize buffer which makes up our header.
        Dim lenPac As Integer = 4

        '/// Initialize buffer which makes up our header.
        ReDim buffer(3)

        ' Starting 3 bytes - version info - not sure what this represents just yet.
        buffer(0) = &H31
        buffer(1) = &H30
        buffer(2) = &HC0
        buffer(3) = &H80

        HeaderPacketJP(buffer, lenPac, CStr(99))
        HeaderPacketJP(buffer, lenPac, CStr(19))
        HeaderPacketJP(buffer, lenPac, strStatus)
        HeaderPacketJP(buffer, lenPac, CStr(47))
        HeaderPacketJP(buffer, lenPac, CStr(statusIcon))
        HeaderPacketJP(buffer, lenPac, CStr(&HBB))
        HeaderPacketJP(buffer, lenPac, CStr(0))

        'Get the SessionID
        sessionByte = Encoding.GetEncoding(1252).GetBytes(SessionID)

        'Put the length in
        hiLen = CInt(Int(lenPac / 256))
        loLen = CInt(Int(lenPac Mod 256))
        verByte = &HFF

        'UTF-8 Encoding
        bytesSend = Encoding.UTF8.GetBytes("YMSG")
        ReDim Preserve bytesSend(UBound(bytesSend) + 16)
        bytesSend(UBound(bytesSend) - 15) = &H0
        bytesSend(UBound(bytesSend) - 14) = &HC
        bytesSend(UBound(bytesSend) - 13) = &H0
        bytesSend(UBound(bytesSend) - 12) = &H0
        bytesSend(UBound(bytesSend) - 11) = CByte("&H" & Hex(hiLen))
        bytesSend(UBound(bytesSend) - 10) = CByte("&H" & Hex(loLen))
        bytesSend(UBound(bytesSend) - 9) = &H0
        bytesSend(UBound(bytesSend) - 8) = &HC6
        bytesSend(UBound(bytesSend) - 7) = &H5A
        bytesSend(UBound(bytesSend) - 6) = &H55
        bytesSend(UBound(bytesSend) - 5) = &HAA
        bytesSend(UBound(bytesSend) - 4) = &H56
        bytesSend(UBound(bytesSend) - 3) = sessionByte(0)
        bytesSend(UBound(bytesSend) - 2) = sessionByte(1)
        bytesSend(UBound(bytesSend) - 1) = sessionByte(2)
        bytesSend(UBound(bytesSend)) = sessionByte(3)
        ReDim Preserve bytesSend(UBound(bytesSend) + UBound(buffer) + 1)

        For x = 0 To UBound(buffer)
            bytesSend(UBound(bytesSend) - UBound(buffer) + x) = buffer(x)
        Next

        'Send the packet
        Try
            ' An unconnected socket means nothing is sent. A send failure raises DisconnectError
            ' instead of propagating.
            If _mySocket.Connected Then
                _mySocket.Send(bytesSend)
            End If
        Catch exSend As Exception
            RaiseEvent DisconnectError(exSend.ToString)

        End Try

    End Sub
#End Region

#Region " Other Stuff "
    ''' <summary>
    ''' Returns the string's length as two characters, high part first, using the same split as
    ''' hiLen and loLen. For example, a 300-character Packet gives Chr(1) &amp; Chr(44).
    ''' </summary>
    Private Function CalcYMSG(ByVal Packet As String) As String
        Return Chr(Len(Packet) \ 256) & Chr(Len(Packet) Mod 256)
    End Function
#End Region

#Region " Lists "

    ''' <summary>
    ''' Maps a category display name to its CatID string by exact match on the Case labels. A name
    ''' with no matching Case leaves CatID unchanged, so whatever value it held from an earlier call
    ''' stays in place.
    ''' </summary>
    Private Sub GetCatID(ByVal RoomCat As String)
        Select Case RoomCat
            Case "Business & Finance"
                CatID = "1600000002"
            Case "Computers & Internet"
                CatID = "1600004725"
            Case "Cultures & Community"
                CatID = "1600008033"
            Case "By Language"
                CatID = "1600043325"
            Case "Countries and Cultures"
                CatID = "1600013556"
            Case "Crime"
                CatID = "1600307381"
            Case "Food and Drink"
                CatID = "1600041694"
            Case "Groups"
                CatID = "1600136382"
            Case "Lesbians, Gays, and Bisexuals"
                CatID = "1600014766"
            Case "Teen"
                CatID = "1600008562"
            Case "Issues and Causes"
                CatID = "1600063985"
            Case "Entertainment & Arts"
                CatID = "1600016068"
            Case "Movies"
                CatID = "1600020948"
            Case "Television"
                CatID = "1600035291"
            Case "Family & Home"
                CatID = "1600038063"
            Case "Games"
                CatID = "1600052895"
            Case "Government & Politics"
                CatID = "1600059353"
            Case "Health & Wellness"
                CatID = "1600060813"
            Case "Hobbies & Crafts"
                CatID = "1600062280"
            Case "Music"
                CatID = "1600417569"
            Case "Recreation & Sports"
                CatID = "1600064623"
            Case "Automotive"
                CatID = "1600064625"
            Case "Baseball"
                CatID = "1600066644"
            Case "Basketball"
                CatID = "1600066992"
            Case "National Basketball Association (NBA)"
                CatID = "1600067052"
            Case "Women's National Basketball Association (WNBA)"
                CatID = "1600067245"
            Case "Football (American)"
                CatID = "1600067622"
            Case "Hockey"
                CatID = "1600184035"
            Case "Wrestling"
                CatID = "1600070156"
            Case "Regional"
                CatID = "1600043463"
            Case "Asia"
                CatID = "1600043929"
            Case "Australia"
                CatID = "1600043471"
            Case "Canada"
                CatID = "1600043504"
            Case "China"
                CatID = "1600043564"
            Case "India"
                CatID = "1600043628"
            Case "Indonesia"
                CatID = "1600043695"
            Case "Ireland"
                CatID = "1600043699"
            Case "Malaysia"
                CatID = "1600043731"
            Case "New Zealand"
                CatID = "1600043773"
            Case "Philippines"
                CatID = "1600043794"
            Case "Singapore"
                CatID = "1600043818"
            Case "Thailand"
                CatID = "1600043852"
            Case "United States"
                CatID = "1600043956"
            Case "United Kingdom"
                CatID = "1600043863"
            Case "Vietnam"
                CatID = "1600014318"
            Case "Religion & Beliefs"
                CatID = "1600073831"
            Case "Romance"
                CatID = "1600083763"
            Case "Adult"
                CatID = "1600083764"
            Case "By Location"
                CatID = "1600089124"
            Case "Friends"
                CatID = "1600047754"
            Case "Schools & Education"
                CatID = "1600077623"
            Case "Science"
                CatID = "1600082641"
            Case "BDSM"
                CatID = "1600083801"
            Case "Fetishes"
                CatID = "1600085416"
            Case "Gay Male"
                CatID = "1600084215"
            Case "Lesbian"
                CatID = "1600084740"
            Case "Married But Looking"
                CatID = "1600084752"
            Case "Masturbation"
                CatID = "1600085693"
            Case "Role Playing"
                CatID = "1600086224"
            Case "Straight"
                CatID = "1600084891"
            Case "Voice Chat"
                CatID = "20377088"
        End Select
    End Sub

    ''' <summary>
    ''' Re-sorts the whole collection after every add, so the list stays ordered. As a result, an
    ''' index obtained earlier from getAddress can point to a different entry after an add.
    ''' </summary>
    Private Sub AddAddress(ByVal aAddress As YProfile)
        _buddyCol.Add(aAddress)
        _buddyCol.Sort()
    End Sub

    ''' <summary>
    ''' Removes the entry without re-sorting. Removal keeps the remaining items in order, but
    ''' indices after the removed entry shift down by one.
    ''' </summary>
    Private Sub DeleteData(ByVal anAddress As YProfile)
        _buddyCol.Remove(anAddress)
    End Sub

    ''' <summary>
    ''' Returns Nothing for any index outside 0..Count - 1. For example, with three buddies, idx = 3
    ''' or idx = -1 gives Nothing, while 0..2 return the stored entries in sorted order.
    ''' </summary>
    Public Function getAddress(ByVal idx As Integer) As YProfile
        ' Or evaluates both comparisons every time, which is harmless here because neither one
        ' touches the collection's items.
        If idx < 0 Or idx > _buddyCol.Count - 1 Then
            Return Nothing
        Else
            Dim anAddress As YProfile = CType(_buddyCol(idx), YProfile)

            ' An entry stored as Nothing is returned as Nothing, the same as an out-of-range
            ' index, so callers cannot tell the two cases apart.
            If anAddress Is Nothing Then
                Return Nothing
            Else
                Return anAddress
            End If
        End If
    End Function

#End Region

#End Region

End Class
