' Parses incoming buddy-list, presence and instant-message packets into client state and events,
' and builds outgoing private-message packets. ParseBuddyList fills _groupCol and _buddyCol with
' offline profiles. HandleOnline and ProcessBuddyList then mark buddies online by deleting and
' re-adding their profiles, so a presence entry changes a profile only if a profile with that ID
' already exists. ParseUserIM turns message packets into YUserInfo records raised as events. The
' send methods all use the shared ID; the byte-level senders also need at least four characters in
' SessionID.
Imports System.Collections
Imports System.Drawing
Imports System.Text
Imports System.Net.Sockets
Imports System.Runtime.InteropServices.UnmanagedType
Imports Org.Mentalis.Network.ProxySocket

Partial Public Class YahooClient

    Inherits System.ComponentModel.Component


#Region "Parsing Function"
    ''' <summary>
    ''' Each piece after a "7" key begins with a buddy ID and is ended by a "10" key. Field 19 gives
    ''' the status text and field 47 the busy flag. Matching profiles are marked online and
    ''' re-added, and OnlineBuddy is raised with their old index.
    ''' </summary>
    Private Sub ProcessBuddyList(ByVal sData As String)
        Dim bData As Integer
        Dim idx As Integer
        Dim matchIdx As Integer
        Dim buddyID As String
        Dim aTemp, ListofBuddy() As String
        Dim ayID As New YID
        Dim matched As New YProfile
        Dim temp As New YProfile
        Dim tBuddy As New YProfile
        Dim busyFlag As String
        Dim aTempStatusInfo As String

        If InStr(1, sData, "7" & PacketDeli) > 0 Then
            ' Skips the first 20 characters before splitting on the "7" key, so only the text from
            ' character 21 onward is read as buddy entries.
            aTemp = Mid(sData, 21, Len(sData) - 20)
            ListofBuddy = Split(aTemp, PacketDeli & "7" & PacketDeli)
            For bData = LBound(ListofBuddy) To UBound(ListofBuddy)
                ' Pieces without a "10" key are ignored entirely, so they add nothing to
                ' _BuddiesOnline.
                If InStr(1, ListofBuddy(bData), PacketDeli & "10") > 0 Then
                    buddyID = Split(ListofBuddy(bData), PacketDeli & "10")(0)
                    ' A "+" in the ID becomes a space, so this text is compared to UserID in the
                    ' form "a b", not "a+b".
                    buddyID = Replace(buddyID, "+", Space(1))

                    ' busyFlag and aTempStatusInfo live across loop iterations, but they are only
                    ' read in the matching field-19 branch below, which holds only when these
                    ' lines have set them for this piece.
                    If InStr(1, ListofBuddy(bData), PacketDeli & "19" & PacketDeli) > 0 Then
                        aTempStatusInfo = Split(ListofBuddy(bData), PacketDeli & "19" & PacketDeli)(1)
                        aTempStatusInfo = Split(aTempStatusInfo, PacketDeli)(0)
                        busyFlag = Split(ListofBuddy(bData), PacketDeli & "47" & PacketDeli)(1)
                        busyFlag = Split(busyFlag, PacketDeli)(0)
                    End If

                    ' Added before the profile lookup, so an ID with no stored profile still lands
                    ' in _BuddiesOnline even though it raises no event.
                    _BuddiesOnline.Add(buddyID)

                    ' Scans the whole list, so if two profiles share this ID the last one wins.
                    ' matchIdx is the index before the profile is deleted and re-added; an ID that
                    ' is not in the list is passed over.
                    matchIdx = -1
                    For idx = 0 To _buddyCol.Count - 1
                        tBuddy = getAddress(idx)
                        If tBuddy.UserID = buddyID Then
                            temp = tBuddy
                            matched = tBuddy
                            matchIdx = idx
                        End If
                    Next
                    If matchIdx < 0 Then Continue For

                    ' The same profile object is removed and then re-added by AddAddress below, so
                    ' it moves rather than being copied; matchIdx keeps its position from before
                    ' the move.
                    DeleteData(matched)
                    temp.Online = True
                    ayID.YaID = buddyID

                    ' The fallback checks search the whole packet, not just this piece, for the ID
                    ' followed by key 10, a value, and key 13. Values 2, 9, 1, 4 and 6 map to
                    ' Busy, SteppedOut, BeRightBack, NotAtMyDesk and OnThePhone. If none matches,
                    ' the profile keeps its earlier status.
                    If (InStr(1, ListofBuddy(bData), PacketDeli & "19" & PacketDeli) > 0) Then
                        temp.StatusInfo = aTempStatusInfo
                        ' Only the exact string "1" counts as busy; any other value in field 47,
                        ' including an empty one, gives Available.
                        If busyFlag = "1" Then
                            temp.StatusIDInfo = Status.Busy
                        Else
                            temp.StatusIDInfo = Status.Available
                        End If
                    ElseIf (InStr(1, sData, buddyID & PacketDeli & "10" & PacketDeli & "2" & PacketDeli & "13")) > 0 Then
                        temp.StatusInfo = "Busy"
                        temp.StatusIDInfo = Status.Busy

                    ElseIf (InStr(1, sData, buddyID & PacketDeli & "10" & PacketDeli & "9" & PacketDeli & "13") > 0) Then
                        temp.StatusInfo = "Stepped Out"
                        temp.StatusIDInfo = Status.SteppedOut

                    ElseIf (InStr(1, sData, buddyID & PacketDeli & "10" & PacketDeli & "1" & PacketDeli & "13") > 0) Then
                        temp.StatusInfo = "Be Right Back"
                        temp.StatusIDInfo = Status.BeRightBack

                    ElseIf (InStr(1, sData, buddyID & PacketDeli & "10" & PacketDeli & "4" & PacketDeli & "13") > 0) Then
                        temp.StatusInfo = "Not At My Desk"
                        temp.StatusIDInfo = Status.NotAtMyDesk

                    ElseIf (InStr(1, sData, buddyID & PacketDeli & "10" & PacketDeli & "6" & PacketDeli & "13") > 0) Then
                        temp.StatusInfo = "On The Phone"
                        temp.StatusIDInfo = Status.OnThePhone
                    End If
                    AddAddress(temp)
                    RaiseEvent OnlineBuddy(ayID, matchIdx)
                    buddyID = String.Empty
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Takes one of two routes. Packets that carry the client's own ID under keys 0 and 1, followed
    ''' by a "7" key, are read as a single buddy coming online. Every other packet goes to
    ''' ProcessBuddyList.
    ''' </summary>
    Private Sub HandleOnline(ByVal sData As String)

        Dim aBuddy As String
        If InStr(1, sData, "0" & PacketDeli & ID & PacketDeli & "1" & PacketDeli & ID & PacketDeli & "7" & PacketDeli) <> 0 Then
            ' The buddy ID is the value after the first "7" key, cut at the next "10" key. For
            ' example, "…7<d>pal<d>10<d>0…" yields "pal", with <d> standing for PacketDeli.
            aBuddy = Split(sData, PacketDeli & "7" & PacketDeli)(1)
            aBuddy = Split(aBuddy, PacketDeli & "10" & PacketDeli)(0)
            RaiseEvent OnOffBuddy(aBuddy, Status.OnLine)
        Else
            ProcessBuddyList(sData)
        End If
        aBuddy = String.Empty
    End Sub

    ''' <summary>
    ''' Reads the packet twice, as strRecvData split on PacketDeli and as strRecvText split on
    ''' strPacketDeli. Senders come from the data copy, and message bodies placed in YUserInfo come
    ''' from the text copy. The result is an access-denied event, an offline batch, or a single
    ''' PersonMessage.
    ''' </summary>
    Private Sub ParseUserIM(ByVal strRecvData As String, ByVal strRecvText As String)
        'Message Format in Japanese
        'xxxxx14Đ-350yyyy0xxxxxxxx3503_b00c00Ž©•ª‚ÌŒ¾tDhgQàdw_w0_b000Pám#1_ac
        Dim tmp() As String
        Dim tmp2() As String
        Dim X As Integer
        Dim toFrom As String
        Dim strMess As String
        Dim toMessage As String = ""
        Dim specialChar As Byte()
        ' The text copy's delimiter is the byte pair 192, 128 decoded with code page 1252. It has
        ' to match how strRecvText was decoded, or none of the strPacketDeli splits below will
        ' find a field.
        specialChar = New Byte(1) {192, 128}

        'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/vblr7/html/vafctgetstring.asp
        Dim strPacketDeli As String = Encoding.GetEncoding(1252).GetString(specialChar)

        ' Both copies are logged with their delimiter shown as "$$".
        WriteToErrorLog(Replace(strRecvData, PacketDeli, "$$"), "Parse Person Message", Replace(strRecvText, strPacketDeli, "$$"))


        ' Not binds more loosely than <=, so this reads Not (InStr(...) <= 0). The branch runs
        ' only when the key sequence ending in the client's ID is found.
        If (Not InStr(strRecvData, "1" & PacketDeli & "112" & PacketDeli & "32" & PacketDeli & "3" & PacketDeli & "5" & PacketDeli & ID & PacketDeli) <= 0) Then
            tmp = Split(strRecvData, PacketDeli & "4" & PacketDeli)
            ' Requires at least one "4" field, or tmp(1) is out of range. strMess stays Nothing when
            ' there is no "14" field.
            toFrom = Split(tmp(1), PacketDeli)(0)
            If (UBound(Split(tmp(1), "14" & PacketDeli)) > 0) Then
                strMess = Split(tmp(1), "14" & PacketDeli)(1)
                strMess = Split(strMess, PacketDeli)(0)
            End If
            WriteToErrorLog("From :" & toFrom, "Parse Add Buddy 2", "To :" & ID)
            RaiseEvent AccessDeniedBuddy(toFrom, ID, strMess)
        ElseIf (InStr(strRecvData, PacketDeli & ID) > 0) Then
            Dim userData As YUserInfo
            Dim toFromText() As String

            ' _messageCol is rebuilt on every message packet, so the collection handed to
            ' PersonOfflineMessage is reused and cleared by the next call.
            _messageCol.Clear()

            tmp = Split(strRecvData, PacketDeli & "4" & PacketDeli)
            toFromText = Split(strRecvText, strPacketDeli & "4" & strPacketDeli)

            ' Piece 0 is the text before the first "4" key. Each later piece starts with one
            ' sender, and toFromText(X) must exist at the same index in the text copy.
            For X = 1 To UBound(tmp)
                toFrom = tmp(X)
                toFrom = Split(toFrom, PacketDeli)(0)
                toFrom = Replace(toFrom, "+", Space(1))

                ' When a piece lacks field 14 in either copy, toMessage keeps the previous piece's
                ' value, or the empty string for the first piece, and the record is still added.
                If (UBound(Split(tmp(X), "14" & PacketDeli)) > 0) And (UBound(Split(toFromText(X), "14" & strPacketDeli)) > 0) Then
                    strMess = Split(tmp(X), "14" & PacketDeli)(1)
                    toMessage = Split(toFromText(X), "14" & strPacketDeli)(1)

                    strMess = Split(strMess, PacketDeli)(0)
                    toMessage = Split(toMessage, strPacketDeli)(0)
                    strMess = parse_HTML(strMess)
                    toMessage = parse_HTML(toMessage)
                End If
                userData = New YUserInfo
                userData.From = toFrom
                userData.ToFrom = ID
                userData.Mess = toMessage
                _messageCol.Add(userData)

            Next

            ' Two or more "4" fields mean a batch. One field, or none, falls to the single-message
            ' path, which parses the packet again from scratch.
            If (_messageCol.Count > 1) Then
                RaiseEvent PersonOfflineMessage(_messageCol)
            Else
                Dim strMessageInitial As String


                ' The sender is searched only before the first "14" key. It is taken from key 4 if
                ' present, otherwise from key 1. If neither is found, toFrom keeps any value set
                ' by the loop above.
                strMessageInitial = Split(strRecvText, strPacketDeli & "14" & strPacketDeli)(0)
                'Get From
                If (UBound(Split(strMessageInitial, strPacketDeli & "4" & strPacketDeli)) >= 1) Then
                    toFrom = Split(strMessageInitial, strPacketDeli & "4" & strPacketDeli)(1)
                    toFrom = Split(toFrom, strPacketDeli)(0)
                    toFrom = Replace(toFrom, "+", Space(1))
                ElseIf (UBound(Split(strMessageInitial, strPacketDeli & "1" & strPacketDeli)) >= 1) Then
                    toFrom = Split(strMessageInitial, strPacketDeli & "1" & strPacketDeli)(1)
                    toFrom = Split(toFrom, strPacketDeli)(0)
                    toFrom = Replace(toFrom, "+", Space(1))
                End If

                ' No PersonMessage is raised unless the data copy has a "14" key; the text copy is
                ' then also assumed to have one.
                If (UBound(Split(strRecvData, "14" & PacketDeli)) >= 1) Then
                    strMess = Split(strRecvData, "14" & PacketDeli)(1)
                    strMess = Split(strMess, PacketDeli)(0)

                    toMessage = Split(strRecvText, "14" & strPacketDeli)(1)
                    toMessage = Split(toMessage, strPacketDeli)(0)

                    strMess = parse_HTML(strMess)
                    toMessage = parse_HTML(toMessage)

                    userData = New YUserInfo
                    userData.From = toFrom
                    userData.ToFrom = ID
                    userData.Mess = toMessage

                    ' sWhoTyping is reset only when a single message is delivered, not for offline
                    ' batches or access-denied packets.
                    sWhoTyping = ""
                    WriteToErrorLog("From :" & toFrom, "Parse Person Message", "PM :" & toMessage)
                    RaiseEvent PersonMessage(userData)

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the value between key 87 and key 88 as group lines of the form "Group:id1,id2". Each
    ''' group is added to _groupCol and each ID to _buddyCol as an offline profile. BuddyItem is
    ''' raised with the whole _buddyCol.
    ''' </summary>
    Private Sub ParseBuddyList(ByVal sData As String)
        Dim idx As Integer
        Dim buddyIdx As Integer
        Dim Added1 As Long
        Dim Added2 As Long
        Dim aTemp As String
        Dim BuddyCollection() As String
        Dim aBuddy As YProfile

        ' Key 87 must occur, or element (1) does not exist. Key 88 is optional; without it the
        ' value runs to the end and is then cut at the first delimiter.
        aTemp = Split(sData, "87" & PacketDeli)(1)
        aTemp = Split(aTemp, PacketDeli & "88")(0)
        If aTemp <> "" Then
            ' Drops the value's last character and clears _groupCol only when the value is
            ' non-empty. This method never clears _buddyCol, so repeated calls append profiles
            ' through AddAddress.
            aTemp = Mid(aTemp, 1, Len(aTemp) - 1)
            _groupCol.Clear()
            If InStr(1, aTemp, PacketDeli) > 0 Then
                aTemp = Split(aTemp, PacketDeli)(0)
            End If
        End If

        Dim sBuddyCodeline As String
        Dim sGroupName As String
        Dim sBuddyCollection As String
        Dim sGroupCol() As String

        ' With line feeds, each line is its own group. For example, "G1:u1,u2" and "G2:u3" give
        ' groups G1 and G2 and three profiles, with u1 and u2 in G1.
        If InStr(1, aTemp, vbLf) > 0 Then
            sGroupCol = Split(aTemp, vbLf)

            For idx = LBound(sGroupCol) To UBound(sGroupCol)
                ' Lines without a ":" are skipped, so they add neither a group nor any buddies.
                If InStr(1, sGroupCol(idx), ":") > 0 Then
                    sGroupName = Mid(sGroupCol(idx), 1, InStr(1, sGroupCol(idx), ":") - 1)
                    sBuddyCollection = Mid(sGroupCol(idx), InStr(1, sGroupCol(idx), ":") + 1)

                    _groupCol.Add(sGroupName)

                    BuddyCollection = Split(sBuddyCollection, ",")
                    For buddyIdx = LBound(BuddyCollection) To UBound(BuddyCollection)
                        aBuddy = New YProfile
                        aBuddy.UserID = BuddyCollection(buddyIdx)
                        aBuddy.Group = sGroupName
                        aBuddy.Online = False
                        AddAddress(aBuddy)
                    Next
                End If
            Next
            aTemp = String.Empty
            sBuddyCodeline = String.Empty
            sGroupName = String.Empty
            sBuddyCollection = String.Empty

            Added1 = 0
            Added2 = 0
        Else
            ' For a single line, the group name goes into _groupCol and the buddies are filed under
            ' it. Without a ":", InStr returns 0, so the whole text is also split as buddy IDs.
            sGroupName = Split(aTemp, ":")(0)
            aTemp = Mid(aTemp, InStr(1, aTemp, ":") + 1, Len(aTemp))
            BuddyCollection = Split(aTemp, ",")
            _groupCol.Add(sGroupName)
            For idx = 0 To UBound(BuddyCollection)
                aBuddy = New YProfile
                aBuddy.UserID = BuddyCollection(idx)
                aBuddy.Group = sGroupName
                aBuddy.Online = False
                AddAddress(aBuddy)
            Next
        End If
        RaiseEvent BuddyItem(_buddyCol)
    End Sub

#End Region

#Region "Sending Function"
    ''' <summary>
    ''' Sends the message as a text packet, wrapped in alt and font markup, and hands the whole
    ''' string to SendData. The header splices CalcYMSG's result in at the same offset where SendPM
    ''' writes its two length bytes.
    ''' </summary>
    Sub SendInstantMessage(ByVal toBuddy As String, ByVal message As String)
        Dim YMSGMessage As String
        Dim imText As String
        imText = 1 & PacketDeli & _
                 ID & PacketDeli & _
                 "5" & PacketDeli & _
                 toBuddy & PacketDeli & _
                 "14" & PacketDeli & _
                 "<alt id=""GARVAVIK""><font face=""MS Sans Serif"">" & message & "</font>" & PacketDeli & _
                 "97" & PacketDeli & _
                 "1" & PacketDeli & _
                 "48" & PacketDeli & _
                 "1" & PacketDeli & _
                 "63" & PacketDeli & _
                 ";0" & PacketDeli & _
                 "64" & PacketDeli & _
                 "0" & PacketDeli & _
                 "206" & PacketDeli & _
                 "2" & PacketDeli

        YMSGMessage = "YMSG" & Chr(0) & Chr(12) & Chr(0) & Chr(0) & CalcYMSG(imText) & Chr(0) & Chr(6) & "ZU" & Chr(170) & "V" & Chr(0) & Chr(0) & Chr(0) & Chr(0) & imText
        SendData(YMSGMessage)

    End Sub

    ''' <summary>
    ''' Same layout as SendPM, except that fields go through HeaderPacketJP and field 97 carries "0"
    ''' instead of "1".
    ''' </summary>
    Sub SendPMJP(ByVal toBuddy As String, ByVal message As String)
        Dim k, strLoc As Integer
        strLoc = 3
        Dim sendArray() As Byte

        ' The payload starts with 49 (ASCII "1") followed by 192, 128. strLoc starts at 3 to match
        ' these three bytes, and each HeaderPacketJP call is handed strLoc with the growing array.
        ReDim sendArray(2)
        sendArray(0) = 49
        sendArray(1) = 192
        sendArray(2) = 128

        HeaderPacketJP(sendArray, strLoc, ID)
        HeaderPacketJP(sendArray, strLoc, "5")
        HeaderPacketJP(sendArray, strLoc, toBuddy)
        HeaderPacketJP(sendArray, strLoc, "14")
        HeaderPacketJP(sendArray, strLoc, message)
        HeaderPacketJP(sendArray, strLoc, "97")
        HeaderPacketJP(sendArray, strLoc, "0")
        HeaderPacketJP(sendArray, strLoc, "63")
        HeaderPacketJP(sendArray, strLoc, ";0")
        HeaderPacketJP(sendArray, strLoc, "64")
        HeaderPacketJP(sendArray, strLoc, "0")
        HeaderPacketJP(sendArray, strLoc, "206")
        HeaderPacketJP(sendArray, strLoc, "2")

        Dim sessionArray() As Byte = Encoding.GetEncoding(1252).GetBytes(SessionID)

        Dim LenAA As Integer
        Dim LenBB As Integer
        ' strLoc is split into a high and a low byte. For example, strLoc = 300 gives LenAA = 1
        ' and LenBB = 44. The Hex round trip leaves each value unchanged, but a strLoc of 65536 or
        ' more makes LenAA exceed 255, and CByte then throws.
        LenAA = Int(strLoc / 256)
        LenBB = Int(strLoc Mod 256)
        Dim msgSend As Byte = 255

        Dim msgByte As Byte()
        msgByte = System.Text.Encoding.UTF8.GetBytes("YMSG")
        ' "YMSG" is four bytes, so UBound becomes 3 + 16 = 19. That makes a 20-byte header, filled
        ' at indices 4 through 19 below.
        ReDim Preserve msgByte(UBound(msgByte) + 16)

        msgByte(UBound(msgByte) - 15) = 0
        msgByte(UBound(msgByte) - 14) = 12
        msgByte(UBound(msgByte) - 13) = 0
        msgByte(UBound(msgByte) - 12) = 0
        msgByte(UBound(msgByte) - 11) = CByte("&H" + Hex(LenAA))
        msgByte(UBound(msgByte) - 10) = CByte("&H" + Hex(LenBB))
        msgByte(UBound(msgByte) - 9) = 0
        msgByte(UBound(msgByte) - 8) = 6
        msgByte(UBound(msgByte) - 7) = 90
        msgByte(UBound(msgByte) - 6) = 85
        msgByte(UBound(msgByte) - 5) = 170
        msgByte(UBound(msgByte) - 4) = 86
        ' Copies the first four bytes of SessionID encoded with code page 1252; a SessionID
        ' shorter than four characters makes these indexes fail.
        msgByte(UBound(msgByte) - 3) = sessionArray(0)
        msgByte(UBound(msgByte) - 2) = sessionArray(1)
        msgByte(UBound(msgByte) - 1) = sessionArray(2)
        msgByte(UBound(msgByte)) = sessionArray(3)

        ' Grows the buffer to hold the whole payload after the header. With a 3-byte sendArray,
        ' the buffer goes from 20 bytes to 23, and the loop writes indices 20 to 22.
        ReDim Preserve msgByte(UBound(msgByte) + UBound(sendArray) + 1)

        For k = 0 To UBound(sendArray)
            msgByte(UBound(msgByte) - UBound(sendArray) + k) = sendArray(k)
        Next

        Try
            ' A disconnected socket drops the packet silently. A send failure raises
            ' DisconnectError with the exception text instead of throwing to the caller.
            If (_mySocket.Connected = True) Then
                _mySocket.Send(msgByte)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds the byte-level packet: a payload of fields written by HeaderPacket, then a 20-byte
    ''' header carrying the payload length and four SessionID bytes, then the payload itself. The
    ''' packet goes straight to _mySocket rather than through SendData.
    ''' </summary>
    Sub SendPM(ByVal toBuddy As String, ByVal message As String)
        Dim k, strLoc As Integer
        strLoc = 3
        Dim sendArray() As Byte

        ReDim sendArray(2)
        sendArray(0) = 49
        sendArray(1) = 192
        sendArray(2) = 128

        HeaderPacket(sendArray, strLoc, ID)
        HeaderPacket(sendArray, strLoc, "5")
        HeaderPacket(sendArray, strLoc, toBuddy)
        HeaderPacket(sendArray, strLoc, "14")
        HeaderPacket(sendArray, strLoc, message)
        HeaderPacket(sendArray, strLoc, "97")
        HeaderPacket(sendArray, strLoc, "1")
        HeaderPacket(sendArray, strLoc, "63")
        HeaderPacket(sendArray, strLoc, ";0")
        HeaderPacket(sendArray, strLoc, "64")
        HeaderPacket(sendArray, strLoc, "0")
        HeaderPacket(sendArray, strLoc, "206")
        HeaderPacket(sendArray, strLoc, "2")

        Dim sessionArray() As Byte = Encoding.GetEncoding(1252).GetBytes(SessionID)

        Dim LenAA As Integer
        Dim LenBB As Integer
        ' The same high and low split as in SendPMJP. For example, strLoc = 513 gives 2 and 1.
        LenAA = Int(strLoc / 256)
        LenBB = Int(strLoc Mod 256)
        Dim msgSend As Byte = 255

        Dim msgByte As Byte()
        msgByte = System.Text.Encoding.UTF8.GetBytes("YMSG")
        ReDim Preserve msgByte(UBound(msgByte) + 16)

        msgByte(UBound(msgByte) - 15) = 0
        msgByte(UBound(msgByte) - 14) = 12
        msgByte(UBound(msgByte) - 13) = 0
        msgByte(UBound(msgByte) - 12) = 0
        msgByte(UBound(msgByte) - 11) = CByte("&H" + Hex(LenAA))
        msgByte(UBound(msgByte) - 10) = CByte("&H" + Hex(LenBB))
        msgByte(UBound(msgByte) - 9) = 0
        msgByte(UBound(msgByte) - 8) = 6
        msgByte(UBound(msgByte) - 7) = 90
        msgByte(UBound(msgByte) - 6) = 85
        msgByte(UBound(msgByte) - 5) = 170
        msgByte(UBound(msgByte) - 4) = 86
        msgByte(UBound(msgByte) - 3) = sessionArray(0)
        msgByte(UBound(msgByte) - 2) = sessionArray(1)
        msgByte(UBound(msgByte) - 1) = sessionArray(2)
        msgByte(UBound(msgByte)) = sessionArray(3)

        ' The payload is appended right after byte 19 of the header, so the header layout and the
        ' payload offset both depend on the fixed 16-byte ReDim above.
        ReDim Preserve msgByte(UBound(msgByte) + UBound(sendArray) + 1)

        For k = 0 To UBound(sendArray)
            msgByte(UBound(msgByte) - UBound(sendArray) + k) = sendArray(k)
        Next

        Try
            ' The connection is checked only at send time. Exceptions become a DisconnectError
            ' event, so callers get no return value or exception to tell whether the message went
            ' out.
            If (_mySocket.Connected = True) Then
                _mySocket.Send(msgByte)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString())
        End Try
    End Sub

#End Region

End Class
