' Queues raw protocol packets and turns them, one per call, into roster, presence, mail and chat
' results that callers read from public fields once ProcessCompleted fires. AddMessage appends
' each packet as a raw copy and a wide copy to a first-in, first-out list. ProcessMessage takes
' the oldest entry and dispatches on its type code to a parser. Each parser it calls fills the
' shared result fields and raises ProcessCompleted with its own code. Fields are found by
' searching for numeric keys wrapped in a two-character delimiter, and the roster in _buddyCol
' persists and stays sorted across calls.
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.IO
Imports System.Windows.Forms

Public Class MessageQueue
    '// Collection to hold a list of connected users and our friends in our messenger list
    Private _buddyCol As New ArrayList
    ''' <summary>
    ''' Delimiter used when searching the raw MessageData string; the wide string is searched with a
    ''' copy decoded from bytes C0 80 through code page 1252 instead.
    ''' </summary>
    Private PacketDeli As String = Chr(192) & Chr(128)
    ''' <summary>
    ''' Group names from the most recent buddy list; it is cleared only when that list's section is
    ''' non-empty.
    ''' </summary>
    Private _groupCol As New ArrayList
    ''' <summary>
    ''' Pending packets in arrival order: AddMessage appends at the end and ProcessMessage always
    ''' takes index 0.
    ''' </summary>
    Private _messCol As ArrayList
    ''' <summary>
    ''' Chat lines built by ParseUserIM, cleared at the start of each multi-line parse and handed
    ''' out by reference through arrResult.
    ''' </summary>
    Public _messageCol As New ArrayList
    ''' <summary>
    ''' Set True when a packet is taken off the queue; the parsers that finish normally set it back
    ''' to False before raising the event.
    ''' </summary>
    Public bProcessing As Boolean
    ''' <summary>
    ''' Holds either the live roster list or the chat list, depending on which parser ran last;
    ''' listeners read it inside their ProcessCompleted handler.
    ''' </summary>
    Public arrResult As New ArrayList
    Public yidResult As New YID
    Public mailResult As New YMailInfo
    Public yuserResult As New YUserInfo
    ''' <summary>
    ''' Text result: the signed-out notice or an ID in HandleOffline, and the ID whose status
    ''' changed in HandleOnline.
    ''' </summary>
    Public sResult As String
    Public sResultAdd As String
    ''' <summary>
    ''' Status value in HandleOnline, or 7 or 8 in HandleOffline, read together with oMessType.
    ''' </summary>
    Public iResult As Integer
    ''' <summary>
    ''' The signed-in user's own ID; HandleOnline and ParseUserIM match their patterns against it,
    ''' so it must be set before packets are processed.
    ''' </summary>
    Public ID As String
    Private Encoder As Encoding
    ''' <summary>
    ''' Sub-kind of the last result; its meaning is set separately by each parser, such as 0, 1 or 2
    ''' in HandleOffline.
    ''' </summary>
    Public oMessType As Integer
    ''' <summary>
    ''' Progress log supplied through FormDebug; ProcessMessage calls Add on it whenever a packet is
    ''' dequeued.
    ''' </summary>
    Private arDebug As ArrayList

#Region "Public Event"
    ''' <summary>
    ''' Raised synchronously on the thread that called ProcessMessage; the argument is the parser's
    ''' code, for example 85 for the roster, 1 for online, 2 for offline, 18 for load and 11 for
    ''' mail.
    ''' </summary>
    Public Event ProcessCompleted(ByVal iMessType As Integer)
#End Region

#Region "Delegates"
    Private Delegate Sub RaiseProcessCompleted(ByVal iMessType As Integer)
#End Region

    Public Sub New()
        _messCol = New ArrayList

    End Sub

    ''' <summary>
    ''' Wraps one packet and appends it to the queue; nothing is parsed until ProcessMessage is
    ''' called.
    ''' </summary>
    Public Sub AddMessage(ByVal _messType As Integer, ByVal _messData As String, ByVal _messDataW As String)
        Dim _messProcessing As MessageProcessing = New MessageProcessing
        _messProcessing.MessageType = _messType
        _messProcessing.MessageData = _messData
        _messProcessing.MessageDataW = _messDataW
        _messCol.Add(_messProcessing)
    End Sub

    Public Sub RemoveMessage(ByVal _messProcessing As MessageProcessing)
        _messCol.Remove(_messProcessing)
    End Sub

    ''' <summary>
    ''' Returns Nothing for any index outside 0 to Count - 1, so an empty queue gives Nothing for
    ''' index 0.
    ''' </summary>
    Public Function GetMessage(ByVal idx As Integer) As MessageProcessing
        If (idx < 0) Or (idx > _messCol.Count - 1) Then Return Nothing
        If _messCol.Item(idx) Is Nothing Then Return Nothing
        Return _messCol.Item(idx)

    End Function
    ''' <summary>
    ''' Handles at most one packet per call, so a caller drains the queue by calling it repeatedly.
    ''' The packet is removed before dispatch, so a packet whose type matches no Case is dropped
    ''' without raising any event.
    ''' </summary>
    Public Sub ProcessMessage()
        Dim _messProcessing As MessageProcessing = New MessageProcessing
        Dim PacketDeli As Byte() = New Byte(1) {}
        PacketDeli(0) = &HC0
        PacketDeli(1) = &H80
        ' Wide-text delimiter, used only to look for the buddy-list marker in MessageDataW.
        Dim strPacketDeli As String = Encoding.GetEncoding(1252).GetString(PacketDeli)
        _messProcessing = GetMessage(0)
        If _messProcessing Is Nothing Then Exit Sub
        ' Removing the packet before parsing means a parser exception does not leave the same
        ' packet at the head of the queue.
        RemoveMessage(_messProcessing)

        Dim _messData As String = _messProcessing.MessageData
        Dim _messDataW As String = _messProcessing.MessageDataW
        bProcessing = True
        Select Case _messProcessing.MessageType
            Case 85
                '// List of online users
                If InStr(1, _messDataW, "87" & strPacketDeli, CompareMethod.Binary) > 0 Then
                    arDebug.Add("Begin Processing Buddy List")
                    ParseBuddyList(_messDataW)
                    arDebug.Add("End Processing Buddy List")
                End If
            Case &H1
                '// A buddy has come online
                arDebug.Add("Begin Processing Online")
                HandleOnline(_messData, _messDataW)
                arDebug.Add("End Processing Online")
            Case &H2
                '// A buddy has gone offline
                arDebug.Add("Begin Processing Offline")
                HandleOffline(_messData)
                arDebug.Add("End Processing Offline")
            ' &H12 is 18, the code ParseLoad passes to ProcessCompleted.
            Case &H12
                arDebug.Add("Begin Processing Load Buddy")
                ParseLoad()
                arDebug.Add("End Processing Load Buddy")
            ' &HB is 11, the code ParseMail passes to ProcessCompleted.
            Case &HB
                arDebug.Add("Begin Processing Mail")
                ParseMail(_messData)
                arDebug.Add("End Processing Mail")
        End Select
        ' Runs for every dequeued packet, so arDebug must be set through FormDebug even for types
        ' that match no Case.
        arDebug.Add(" Processing :  " & bProcessing.ToString)
    End Sub
    ''' <summary>
    ''' Extracts the section between "87" plus delimiter and delimiter plus "88" and reads it as
    ''' lines of "group:id,id". For example "Friends:al,bo" + LF + "Work:ca" gives groups Friends
    ''' and Work and offline profiles al and bo in Friends and ca in Work. Each profile goes through
    ''' AddAddress, and _buddyCol is not cleared here, so every call appends to the existing roster.
    ''' </summary>
    Private Sub ParseBuddyList(ByVal sData As String)
        Dim x As Integer
        Dim i As Long
        Dim j As Long
        Dim _buddy As YProfile
        Dim PacketDeli As Byte() = New Byte(1) {}
        PacketDeli(0) = &HC0
        PacketDeli(1) = &H80
        Dim strPacketDeli As String = Encoding.GetEncoding(1252).GetString(PacketDeli)
        Dim a As Integer
        ' Element 1 is the text after the first marker; ProcessMessage has already checked that
        ' the marker is present.
        Dim sDataTemp As String = Split(sData, "87" & strPacketDeli)(1)
        sDataTemp = Split(sDataTemp, strPacketDeli & "88")(0)
        If sDataTemp <> "" Then
            ' Drops the section's final character, for example the trailing LF in "Friends:al,bo"
            ' + LF + "Work:ca" + LF.
            sDataTemp = Mid(sDataTemp, 1, Len(sDataTemp) - 1)
            _groupCol.Clear()

            ' If another field follows inside the section, only the part before its delimiter is
            ' kept as list text.
            If InStr(1, sDataTemp, strPacketDeli) > 0 Then
                sDataTemp = Split(sDataTemp, strPacketDeli)(0)
            End If

        End If

        ' A line feed means several group lines; without one the whole section is read as a single
        ' group.
        If InStr(1, sDataTemp, vbLf) > 0 Then
            '' With new protocol 
            Dim arrLine() As String = Split(sDataTemp, vbLf)
            Dim tmpGrp As String
            Dim tmpSentence As String
            Dim arrId() As String
            Dim tmpId As String
            For x = LBound(arrLine) To UBound(arrLine)
                ' Lines with no colon, such as an empty line, are skipped and produce no group.
                If InStr(1, arrLine(x), ":") > 0 Then
                    ' Group name is everything before the first colon; the ID list is everything
                    ' after it.
                    tmpGrp = Mid(arrLine(x), 1, InStr(1, arrLine(x), ":") - 1)
                    tmpSentence = Mid(arrLine(x), InStr(1, arrLine(x), ":") + 1)
                    _groupCol.Add(tmpGrp)
                    arrId = Split(tmpSentence, ",")
                    For a = LBound(arrId) To UBound(arrId)
                        _buddy = New YProfile
                        _buddy.UserID = arrId(a)
                        _buddy.Group = tmpGrp
                        _buddy.Online = False
                        Me.AddAddress(_buddy)
                    Next
                End If
            Next
            arrLine = Nothing
            sDataTemp = String.Empty
            tmpGrp = String.Empty
            tmpSentence = String.Empty
            tmpId = String.Empty
            i = 0
            j = 0
        Else
            ' Without a colon InStr returns 0, so Mid starts at 1 and the whole text becomes both
            ' the group name and the single ID.
            Dim tmpGrp As String = Split(sDataTemp, ":")(0)
            sDataTemp = Mid(sDataTemp, InStr(1, sDataTemp, ":") + 1, Len(sDataTemp))
            Dim arrId() As String = Split(sDataTemp, ",")
            _groupCol.Add(tmpGrp)
            For x = 0 To UBound(arrId)
                _buddy = New YProfile
                _buddy.UserID = arrId(x)
                _buddy.Group = tmpGrp
                _buddy.Online = False
                Me.AddAddress(_buddy)
            Next
        End If
        bProcessing = False
        ' Hands out the live roster list itself, not a copy, so later roster changes are visible
        ' through arrResult.
        arrResult = _buddyCol
        RaiseEvent ProcessCompleted(85)
    End Sub

    ''' <summary>
    ''' Reads a sign-off packet and sets sResult, iResult and oMessType for the listener. The first
    ''' check sets a fixed notice with 7 and 0. The second check, if it matches, overwrites sResult
    ''' with a user ID.
    ''' </summary>
    Private Sub HandleOffline(ByVal sData As String)
        Dim sTemp As String
        ' Everything after the first 20 characters; an empty remainder is treated the same as the
        ' forced sign-out pattern.
        sTemp = Mid(sData, 21)
        If InStr(1, sData, "66" & PacketDeli & "42" & PacketDeli) Or sTemp.Length = 0 Then
            sResult = "You have been signed out because you signed in on a different computer or device "
            iResult = 7
            oMessType = 0
        End If
        ' Takes the second delimiter-separated field of the text before the first
        ' delimiter-10-delimiter. For example "HDR" + D + "bob" + D + "10" + D gives "bob".
        If InStr(1, sData, PacketDeli & "10" & PacketDeli) Then
            Dim _messDataTemp As String
            _messDataTemp = Split(sData, PacketDeli & "10" & PacketDeli)(0)
            _messDataTemp = Split(_messDataTemp, PacketDeli)(1)
            sResult = _messDataTemp
            ' A delimiter-198-delimiter field selects 8 and 1; otherwise the result is 7 and 2.
            If InStr(1, sData, PacketDeli & "198" & PacketDeli) > 0 Then
                iResult = 8
                oMessType = 1
            Else
                iResult = 7
                oMessType = 2
            End If
            _messDataTemp = String.Empty
        End If
        RaiseEvent ProcessCompleted(2)
    End Sub

    ''' <summary>
    ''' Every online packet is first written to the daily log, with delimiters shown as "$$". If the
    ''' packet carries the user's own ID around key 1 and key 7, only sResult and iResult are set.
    ''' Otherwise the packet is passed to ProcessBuddyList, which updates entries in the roster.
    ''' </summary>
    Private Sub HandleOnline(ByVal sData As String, ByVal sDataTmp As String)
        WriteToErrorLog(Replace(sData, PacketDeli, "$$"), "Handle Online Message Queue", "")
        Dim sid As String
        If InStr(1, sData, ID & PacketDeli & "1" & PacketDeli & ID & PacketDeli & "7" & PacketDeli) Then
            ' The ID is the text between delimiter-7-delimiter and the next
            ' delimiter-10-delimiter.
            sid = Split(sData, PacketDeli & "7" & PacketDeli)(1)
            sid = Split(sid, PacketDeli & "10" & PacketDeli)(0)
            sResult = sid
            ' The value after key 10 picks the status: 2 Busy, 9 SteppedOut, 1 BeRightBack, 4
            ' NotAtMyDesk and 6 OnThePhone, each followed by delimiter and 13; anything else gives
            ' OnLine. For example "bob" + D + "10" + D + "2" + D + "13" gives Busy.
            If InStr(1, sData, sid & PacketDeli & "10" & PacketDeli & "2" & PacketDeli & "13") > 0 Then
                iResult = Status.Busy
            ElseIf InStr(1, sData, sid & PacketDeli & "10" & PacketDeli & "9" & PacketDeli & "13") > 0 Then
                iResult = Status.SteppedOut
            ElseIf InStr(1, sData, sid & PacketDeli & "10" & PacketDeli & "1" & PacketDeli & "13") > 0 Then
                iResult = Status.BeRightBack
            ElseIf InStr(1, sData, sid & PacketDeli & "10" & PacketDeli & "4" & PacketDeli & "13") > 0 Then
                iResult = Status.NotAtMyDesk
            ElseIf InStr(1, sData, sid & PacketDeli & "10" & PacketDeli & "6" & PacketDeli & "13") > 0 Then
                iResult = Status.OnThePhone
            Else
                iResult = Status.OnLine
            End If

            oMessType = 1
            WriteToErrorLog(sid, "Handle Online Message Queue", "")
        Else

            ProcessBuddyList(sData, sDataTmp)
        End If
        sid = String.Empty
        bProcessing = False
        RaiseEvent ProcessCompleted(1)
    End Sub

    ''' <summary>
    ''' Walks a multi-entry presence packet and, for each ID already in the roster, replaces its
    ''' profile with an online copy that carries the new status. The raw and wide strings are cut
    ''' into segments by the same delimiter-7-delimiter key and read by the same index. The name
    ''' comes from the raw segment and the custom status text from the wide one.
    ''' </summary>
    Private Sub ProcessBuddyList(ByVal sData As String, ByVal sDataTmp As String)
        Dim _yid As YID = New YID
        Dim _profile As YProfile = New YProfile
        Dim _notify As YProfile = New YProfile
        Dim _found As YProfile = New YProfile
        Dim idx As Integer
        Dim idxAddress As Integer
        Dim matchIdx As Integer

        Dim bytPacketDeli As Byte() = New Byte(1) {}
        bytPacketDeli(0) = &HC0
        bytPacketDeli(1) = &H80
        Dim strPacketDeli As String = Encoding.GetEncoding(1252).GetString(bytPacketDeli)

        If InStr(1, sData, "7" & PacketDeli) > 0 Then

            ' Both copies drop their first 20 characters so that their segments line up by index.
            Dim sMessTmp As String = Mid(sData, 21, Len(sData) - 20)
            Dim strMessDataW As String = Mid(sDataTmp, 21, Len(sDataTmp) - 20)

            Dim arrMess() As String = Split(sMessTmp, PacketDeli & "7" & PacketDeli)
            Dim arrMessW() As String = Split(strMessDataW, strPacketDeli & "7" & strPacketDeli)


            For idxAddress = LBound(arrMess) To UBound(arrMess)
                ' A segment needs a delimiter-10 key after the ID, and a wide segment at the same
                ' index, to be used.
                If idxAddress <= UBound(arrMessW) AndAlso InStr(1, arrMess(idxAddress), PacketDeli & "10") > 0 Then
                    Dim namaId As String = Split(arrMess(idxAddress), PacketDeli & "10")(0)
                    ' A plus sign in the ID is read as a space before it is compared with roster
                    ' IDs.
                    namaId = Replace(namaId, "+", Chr(32))
                    Dim namaIdW As String = Split(arrMessW(idxAddress), strPacketDeli & "10")(0)
                    namaIdW = Replace(namaIdW, "+", Chr(32))
                    Dim fullNamaIdW As String
                    If InStr(1, arrMessW(idxAddress), strPacketDeli & "19" & strPacketDeli) > 0 Then
                        ' Custom status text is the wide field after key 19, up to the next
                        ' delimiter.
                        fullNamaIdW = Split(arrMessW(idxAddress), strPacketDeli & "19" & strPacketDeli)(1)
                        fullNamaIdW = Split(fullNamaIdW, strPacketDeli)(0)
                    End If
                    matchIdx = -1
                    ' Linear search with exact, case-sensitive string comparison; if an ID appears
                    ' more than once, the last match wins.
                    For idx = 0 To _buddyCol.Count - 1
                        _profile = getAddress(idx)
                        If _profile.UserID = namaId Then
                            _notify = _profile
                            _found = _profile
                            matchIdx = idx
                        End If
                    Next
                    If matchIdx < 0 Then Continue For ' not in the buddy list
                    ' The profile is removed and then re-added after it is updated, so AddAddress
                    ' sorts it back into place.
                    DeleteData(_found)
                    _notify.Online = True
                    _notify.StatusIDInfo = Status.OnLine
                    _yid.YaID = namaId

                    ' A key 19 field means a custom message. Its sub-status after key 47 gives
                    ' Busy when it is "1", and Available otherwise or when the field is missing.
                    If InStr(1, arrMess(idxAddress), PacketDeli & "19" & PacketDeli) > 0 Then
                        _notify.StatusInfo = fullNamaIdW

                        Dim subStatus As String
                        If InStr(1, arrMess(idxAddress), PacketDeli & "47" & PacketDeli) > 0 Then
                            subStatus = Split(arrMess(idxAddress), PacketDeli & "47" & PacketDeli)(1)
                            subStatus = Split(subStatus, PacketDeli)(0)
                        End If

                        If subStatus = "1" Then
                            _notify.StatusIDInfo = Status.Busy
                        Else
                            _notify.StatusIDInfo = Status.Available
                        End If
                    End If

                    ' Standard away codes after key 10, followed by key 13 or key 47, override the
                    ' custom status. They are searched in the whole packet with the ID as prefix,
                    ' for example "bob" + D + "10" + D + "9" + D + "13" gives Stepped Out.
                    If InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "2" & PacketDeli & "13") > 0 Then
                        _notify.StatusInfo = "Busy"
                        _notify.StatusIDInfo = Status.Busy
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "2" & PacketDeli & "47") > 0 Then
                        _notify.StatusInfo = "Busy"
                        _notify.StatusIDInfo = Status.Busy
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "9" & PacketDeli & "13") > 0 Then
                        _notify.StatusInfo = "Stepped Out"
                        _notify.StatusIDInfo = Status.SteppedOut
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "9" & PacketDeli & "47") > 0 Then
                        _notify.StatusInfo = "Stepped Out"
                        _notify.StatusIDInfo = Status.SteppedOut
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "1" & PacketDeli & "13") > 0 Then
                        _notify.StatusInfo = "Be Right Back"
                        _notify.StatusIDInfo = Status.BeRightBack
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "1" & PacketDeli & "47") > 0 Then
                        _notify.StatusInfo = "Be Right Back"
                        _notify.StatusIDInfo = Status.BeRightBack
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "4" & PacketDeli & "13") > 0 Then
                        _notify.StatusInfo = "Not At My Desk"
                        _notify.StatusIDInfo = Status.NotAtMyDesk
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "4" & PacketDeli & "47") > 0 Then
                        _notify.StatusInfo = "Not At My Desk"
                        _notify.StatusIDInfo = Status.NotAtMyDesk
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "6" & PacketDeli & "13") > 0 Then
                        _notify.StatusInfo = "On The Phone"
                        _notify.StatusIDInfo = Status.OnThePhone
                    ElseIf InStr(1, sData, namaId & PacketDeli & "10" & PacketDeli & "6" & PacketDeli & "47") > 0 Then
                        _notify.StatusInfo = "On The Phone"
                        _notify.StatusIDInfo = Status.OnThePhone
                    End If
                    Me.AddAddress(_notify)
                    namaId = String.Empty
                End If
            Next idxAddress
        End If
    End Sub

    ''' <summary>
    ''' Parses an incoming chat packet in one of two ways. If the packet matches a fixed key 1, 112,
    ''' 32, 3, 5 header ending in ID, the text after key 14 goes to sResultAdd with oMessType 0.
    ''' Otherwise each delimiter-4-delimiter segment becomes a YUserInfo whose text comes from the
    ''' wide copy and passes through parse_HTML. The results go out through arrResult with oMessType
    ''' 1, or through yuserResult with oMessType 2 when there is only one line.
    ''' </summary>
    Private Sub ParseUserIM(ByVal strRecvData As String, ByVal strRecvText As String)
        Dim idx As Integer
        Dim strMess As String = ""
        Dim bytPacketDeli As Byte() = New Byte(1) {}
        Dim strMessW As String = ""
        bytPacketDeli(0) = &HC0
        bytPacketDeli(1) = &H80
        Dim strPacketDeli As String = Encoding.GetEncoding(1252).GetString(bytPacketDeli)
        If InStr(strRecvData, "1" & PacketDeli & "112" & PacketDeli & "32" & PacketDeli & "3" & PacketDeli & "5" & PacketDeli & ID & PacketDeli) > 0 Then
            Dim arrMess() As String = Split(strRecvData, PacketDeli & "4" & PacketDeli)
            ' The sender is the field right after key 4.
            Dim strPengirim As String = Split(arrMess(1), PacketDeli)(0)

            If UBound(Split(arrMess(1), "14" & PacketDeli)) > 0 Then

                strMess = Split(arrMess(1), "14" & PacketDeli)(1)
                strMess = Split(strMess, PacketDeli)(0)

            End If
            strMessW = strPengirim

            sResultAdd = strMess
            oMessType = 0

        Else
            If InStr(strRecvData, PacketDeli & ID) > 0 Then
                Dim arrMess() As String
                Dim arrMessW() As String
                Dim strPengirim As String
                Dim ytemp As YUserInfo

                Me._messageCol.Clear()
                arrMess = Split(strRecvData, PacketDeli & "4" & PacketDeli)
                arrMessW = Split(strRecvText, strPacketDeli & "4" & strPacketDeli)

                ' Segment 0 is the text before the first sender key, so the loop starts at 1.
                For idx = 1 To UBound(arrMess)
                    strPengirim = arrMess(idx)
                    strPengirim = Split(strPengirim, PacketDeli)(0)
                    strPengirim = Replace(strPengirim, "+", Chr(32))

                    ' Text is taken only when both the raw and wide segments contain the "14" key.
                    If UBound(Split(arrMess(idx), "14" & PacketDeli)) > 0 And UBound(Split(arrMessW(idx), "14" & strPacketDeli)) > 0 Then
                        strMess = Split(arrMess(idx), "14" & PacketDeli)(1)
                        strMessW = Split(arrMessW(idx), "14" & strPacketDeli)(1)


                        strMess = Split(strMess, PacketDeli)(0)
                        strMessW = Split(strMessW, strPacketDeli)(0)

                        strMess = parse_HTML(strMess)
                        strMessW = parse_HTML(strMessW)
                    End If
                    ytemp = New YUserInfo
                    ytemp.From = strPengirim
                    ytemp.ToFrom = ID
                    ytemp.Mess = strMessW
                    Me._messageCol.Add(ytemp)
                Next
                ' Two or more lines are handed out as the shared _messageCol list; a single line
                ' is parsed again from the whole packet below.
                If Me._messageCol.Count > 1 Then
                    Me.arrResult = Me._messageCol
                    Me.oMessType = 1
                ElseIf UBound(Split(strRecvData, "4" & PacketDeli)) >= 1 And UBound(Split(strRecvText, "4" & strPacketDeli)) >= 1 Then
                    strPengirim = Split(strRecvData, "4" & PacketDeli)(1)
                    strPengirim = Split(strPengirim, PacketDeli)(0)
                    strPengirim = Replace(strPengirim, "+", Chr(32))
                    If UBound(Split(strRecvData, "14" & PacketDeli)) >= 1 Then
                        strMess = Split(strRecvData, "14" & PacketDeli)(1)
                        strMess = Split(strMess, PacketDeli)(0)
                        strMessW = Split(strRecvText, "14" & strPacketDeli)(1)
                        strMessW = Split(strMessW, strPacketDeli)(0)
                        strMess = parse_HTML(strMess)
                        strMessW = parse_HTML(strMessW)
                        ytemp = New YUserInfo
                        ytemp.From = strPengirim
                        ytemp.ToFrom = ID
                        ytemp.Mess = strMessW
                        Me.yuserResult = ytemp
                        Me.oMessType = 2
                    End If

                End If
            End If
        End If

        bProcessing = False
        RaiseEvent ProcessCompleted(6)
    End Sub

    ''' <summary>
    ''' Completes type &amp;H12 without reading its payload, so the event carries only the code 18.
    ''' </summary>
    Private Sub ParseLoad()


        bProcessing = False
        RaiseEvent ProcessCompleted(18)
    End Sub
    ''' <summary>
    ''' Reads mail notices from the fields after the first 20 characters. If field 2 is not numeric,
    ''' field 1 is the unread count, for example "9" + D + "5" + D + "abc" gives UnRead 5. If field
    ''' 2 is numeric and at least eight fields exist, fields 3, 5 and 7 give sender, address and
    ''' subject. With fewer than three fields UnRead is 0.
    ''' </summary>
    Private Sub ParseMail(ByVal strRecvData As String)
        Dim sMessTmp As String = Mid(strRecvData, 21)
        ' A new local object each call, assigned to the field at the end, so a listener's earlier
        ' reference is not changed.
        Dim mailResult As New YMailInfo
        Dim arrMessage As String() = Split(sMessTmp, PacketDeli)

        If UBound(arrMessage, 1) >= 2 Then
            If Not IsNumeric(arrMessage(2)) Then
                ' CType raises InvalidCastException if field 1 is not a number.
                mailResult.UnRead = CType(arrMessage(1), Integer)

            Else


                If UBound(arrMessage, 1) >= 7 Then
                    mailResult.From = arrMessage(3)
                    mailResult.Address = arrMessage(5)
                    mailResult.Title = arrMessage(7)
                End If

            End If
        Else
            mailResult.UnRead = 0
        End If
        Me.mailResult = mailResult
        bProcessing = False
        RaiseEvent ProcessCompleted(11)

    End Sub
    ''' <summary>
    ''' Turns escape sequences of the form ESC, one character, a code and then "m" into HTML tags,
    ''' and appends the closing tags at the end. For example Chr(27) + "[1mhi" gives "&lt;b&gt;
    ''' hi&lt;/b&gt;". The closing tags for a run are inserted before the next escape, unless that
    ''' escape follows a "&gt;".
    ''' </summary>
    Public Function parse_HTML(ByVal strCheck As String) As String
        Dim strWarna As String
        Dim strTag As String
        Dim strNote As String
        Dim strFront As String
        Dim nPos As Integer
        Dim nPosBold As Integer

        Do While True

            ' LCase does not change ESC, but it makes the search for the closing "m" also match
            ' "M".
            nPos = InStr(1, LCase(strCheck), Chr(27))
            If nPos <= 0 Then Exit Do
            nPosBold = InStr(nPos, LCase(strCheck), "m")
            If nPosBold <= 0 Then Exit Do


            ' Pending closing tags go just before this escape, and both positions move right by
            ' the length of the inserted tags.
            If nPos > 1 Then
                If Mid(strCheck, nPos - 1, 1) <> ">" Then
                    strWarna = Mid(strCheck, nPos)
                    strCheck = Mid(strCheck, 1, Len(strCheck) - Len(strWarna))
                    strCheck = strCheck & strTag & strWarna
                    nPos = nPos + Len(strTag)
                    nPosBold = nPosBold + Len(strTag)
                    strTag = ""
                End If
            End If

            ' check Bold Italic
            If nPos = 1 Then

                ' The code is the character two past ESC: "1" bold, "2" italic, "4" underline, "#"
                ' six-character hex color, and "3" a one-digit palette color.
                strWarna = Mid(strCheck, nPos + 2, 1)

                If strWarna = "3" Then
                    strNote = Mid(strCheck, nPos + 3, 1)
                Else
                    strNote = Mid(strCheck, nPos + 3, 6)
                End If

                ' Drops the escape through its "m"; an unknown code removes the sequence without
                ' adding a tag.
                strCheck = Mid(strCheck, nPosBold + 1)

                Select Case strWarna
                    Case "1"
                        strTag = "</b>"
                        strCheck = "<b> " & strCheck
                    Case "2"
                        strTag = "</i>"
                        strCheck = "<i> " & strCheck
                    Case "4"
                        strTag = "</u>"
                        strCheck = "<u> " & strCheck
                    Case "#"
                        strTag = "</font>"
                        strCheck = "<font color=" & Chr(34) & "#" & strNote & Chr(34) & "> " & strCheck
                    Case "3"
                        strTag = "</font>"
                        ' Palette digit to color, for example "3" then "8" gives #FF0000.
                        Select Case strNote
                            Case "8"
                                strCheck = "<font color=" & Chr(34) & "#FF0000" & Chr(34) & "> " & strCheck
                            Case "4"
                                strCheck = "<font color=" & Chr(34) & "#008000" & Chr(34) & "> " & strCheck
                            Case "9"
                                strCheck = "<font color=" & Chr(34) & "#808000" & Chr(34) & "> " & strCheck
                            Case "1"
                                strCheck = "<font color=" & Chr(34) & "#00FFFF" & Chr(34) & "> " & strCheck
                            Case "6"
                                strCheck = "<font color=" & Chr(34) & "#800080" & Chr(34) & "> " & strCheck
                            Case "2"
                                strCheck = "<font color=" & Chr(34) & "#0000FF" & Chr(34) & "> " & strCheck
                            Case "7"
                                strCheck = "<font color=" & Chr(34) & "#FF9933" & Chr(34) & "> " & strCheck
                            Case "5"
                                strCheck = "<font color=" & Chr(34) & "#FF00FF" & Chr(34) & "> " & strCheck
                            Case "3"
                                strCheck = "<font color=" & Chr(34) & "#808080" & Chr(34) & "> " & strCheck
                        End Select

                End Select
            Else

                ' An escape in mid-text keeps the text before it and adds its closing tag in front
                ' of the pending ones, so nested tags close innermost first.
                strFront = Mid(strCheck, 1, nPos - 1)
                strWarna = Mid(strCheck, nPos + 2, 1)

                If strWarna = "3" Then
                    strNote = Mid(strCheck, nPos + 3, 1)
                Else
                    strNote = Mid(strCheck, nPos + 3, 6)
                End If

                strCheck = Mid(strCheck, nPosBold + 1)

                Select Case strWarna
                    Case "1"
                        strTag = "</b>" & strTag
                        strCheck = "<b> " & strCheck
                    Case "2"
                        strTag = "</i>" & strTag
                        strCheck = "<i> " & strCheck
                    Case "4"
                        strTag = "</u>" & strTag
                        strCheck = "<u> " & strCheck
                    Case "#"
                        strTag = "</font>" & strTag
                        strCheck = "<font color=" & Chr(34) & "#" & strNote & Chr(34) & "> " & strCheck
                    Case "3"
                        strTag = "</font>" & strTag
                        Select Case strNote
                            Case "8"
                                strCheck = "<font color=" & Chr(34) & "#FF0000" & Chr(34) & "> " & strCheck
                            Case "4"
                                strCheck = "<font color=" & Chr(34) & "#008000" & Chr(34) & "> " & strCheck
                            Case "9"
                                strCheck = "<font color=" & Chr(34) & "#808000" & Chr(34) & "> " & strCheck
                            Case "1"
                                strCheck = "<font color=" & Chr(34) & "#00FFFF" & Chr(34) & "> " & strCheck
                            Case "6"
                                strCheck = "<font color=" & Chr(34) & "#800080" & Chr(34) & "> " & strCheck
                            Case "2"
                                strCheck = "<font color=" & Chr(34) & "#0000FF" & Chr(34) & "> " & strCheck
                            Case "7"
                                strCheck = "<font color=" & Chr(34) & "#FF9933" & Chr(34) & "> " & strCheck
                            Case "5"
                                strCheck = "<font color=" & Chr(34) & "#FF00FF" & Chr(34) & "> " & strCheck
                            Case "3"
                                strCheck = "<font color=" & Chr(34) & "#808080" & Chr(34) & "> " & strCheck
                        End Select
                End Select

                strCheck = strFront & strCheck


            End If

        Loop

        ' Tags still open at the end are closed after the remaining text.
        Return strCheck & strTag

    End Function
    ''' <summary>
    ''' Sorts after every add using the default comparer, so the order depends on how YProfile
    ''' compares itself.
    ''' </summary>
    Private Sub AddAddress(ByVal aAddress As YProfile)
        _buddyCol.Add(aAddress)
        _buddyCol.Sort()
    End Sub

    ''' <summary>
    ''' ArrayList.Remove deletes only the first element equal to the argument, and does nothing if
    ''' none is found.
    ''' </summary>
    Private Sub DeleteData(ByVal anAddress As YProfile)
        _buddyCol.Remove(anAddress)                'Remove it from the Collection of online users
    End Sub

    ''' <summary>
    ''' Returns Nothing for an index out of range, like GetMessage.
    ''' </summary>
    Public Function getAddress(ByVal idx As Integer) As YProfile
        If (idx < 0) Or (idx > _buddyCol.Count - 1) Then Return Nothing
        If _buddyCol.Item(idx) Is Nothing Then Return Nothing
        Return _buddyCol.Item(idx)
    End Function
    ''' <summary>
    ''' Appends one block to a daily log file in a Log folder under the startup path, creating the
    ''' folder first if needed. The first open-and-close only makes sure the file exists, and the
    ''' second open appends. Because there is no error handling, any file error reaches the caller,
    ''' which here is HandleOnline.
    ''' </summary>
    Private Sub WriteToErrorLog(ByVal msg As String, ByVal stkTrace As String, ByVal title As String)
        Dim strmObj As FileStream
        Dim strmWriter As StreamWriter
        Dim TamObj As FileStream
        If (Not System.IO.Directory.Exists(Application.StartupPath & "\Log\")) Then
            System.IO.Directory.CreateDirectory(Application.StartupPath & "\Log\")
        End If

        ' The file name comes from the current date in day_month_year form, so each day gets its
        ' own file.
        strmObj = New FileStream(Application.StartupPath & "\Log\" & Now.Date().ToString("dd_MM_yyyy") & ".txt", System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite)
        strmWriter = New StreamWriter(strmObj)
        strmWriter.Close()
        strmObj.Close()

        TamObj = New FileStream(Application.StartupPath & "\Log\" & Now.Date().ToString("dd_MM_yyyy") & ".txt", System.IO.FileMode.Append, System.IO.FileAccess.Write)
        strmWriter = New StreamWriter(TamObj)
        ' The fields are written under labels that differ from the parameter names: title goes
        ' under Message, msg under MessageW and stkTrace under StackTrace.
        strmWriter.Write("Message: " & title & ControlChars.NewLine)
        strmWriter.Write("MessageW: " & msg & ControlChars.NewLine)
        strmWriter.Write("StackTrace: " & stkTrace & ControlChars.NewLine)
        strmWriter.Write("Date/Time: " & DateTime.Now.ToString() & ControlChars.NewLine)
        strmWriter.Write("================================================" & ControlChars.NewLine)
        strmWriter.Close()
        TamObj.Close()
    End Sub

    ''' <summary>
    ''' Supplies the list that ProcessMessage logs to; it must be set before the first call to
    ''' ProcessMessage.
    ''' </summary>
    Public WriteOnly Property FormDebug() As ArrayList
        Set(ByVal Value As ArrayList)
            arDebug = Value
        End Set
    End Property
End Class
