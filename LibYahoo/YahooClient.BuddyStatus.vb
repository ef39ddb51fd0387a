' Turns incoming buddy-related packets into events, and builds one outgoing deny-buddy packet.
' Incoming packets are strings whose fields are separated by PacketDeli, with a 20-character
' header before the body. Each value is found by splitting on a key followed by a delimiter, such
' as "3" & PacketDeli, and taking the text up to the next delimiter. Two parsers also take a raw
' copy of the packet and split it on a two-byte delimiter decoded from code page 1252 to read
' status text. Results leave only through events such as StatusBuddy, DeniedBuddy,
' AccessDeniedBuddy, MailInfo and OnOffBuddy, and the shared ID, PacketDeli and _mySocket are only
' read.
Imports System.Net.Sockets
Imports System.Text
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Org.Mentalis.Network.ProxySocket
Imports System.Security.Cryptography


Partial Public Class YahooClient
    Inherits System.ComponentModel.Component


    ''' <summary>
    ''' Reads one add-buddy reply. Its If blocks are independent, so one packet can raise
    ''' AccessDeniedBuddy, DeniedBuddy and StatusBuddy in turn. Both strFrom and myID carry over
    ''' from one block to the next.
    ''' </summary>
    Private Sub ParseAddBuddy(ByVal strRecvData As String, ByVal strRecvTmp As String)

        Dim strFrom As String
        Dim strFrom1 As String
        Dim strFrom2 As String
        Dim strReason As String
        Dim strReason1 As String
        Dim strStatus As String
        Dim bytIn(1) As Byte
        Dim strIso88961 As String
        Dim myID As New YID


        ReDim bytIn(1)

        ' These two bytes, decoded through code page 1252, form the field delimiter of strRecvTmp.
        ' The log call swaps both delimiters for "$$" so the two copies can be read side by side.
        bytIn(0) = Convert.ToByte(192)
        bytIn(1) = Convert.ToByte(128)
        strIso88961 = System.Text.Encoding.GetEncoding(1252).GetString(bytIn)

        WriteToErrorLog(Replace(Mid(strRecvData, 21), PacketDeli, "$$"), "Parse Add Buddy", Replace(Mid(strRecvTmp, 21), strIso88961, "$$"))

        ' The sender is the value after key 3. The code first tries the key with a leading
        ' delimiter, then without it, then falls back to the first field after the first delimiter
        ' whenever a split gives too few parts. For example, a body "1¦me¦3¦bob¦" gives "bob".
        If UBound(Strings.Split(strRecvData, "3" & PacketDeli)) > 0 Then
            Try
                strFrom = Strings.Split(Strings.Split(strRecvData, PacketDeli & "3" & PacketDeli)(1), PacketDeli)(0)
            Catch
                Try
                    strFrom = Strings.Split(Strings.Split(strRecvData, "3" & PacketDeli)(1), PacketDeli)(0)
                Catch
                    strFrom = Strings.Split(Strings.Split(strRecvData, PacketDeli)(1), PacketDeli)(0)
                End Try
            End Try
        End If

        ' Taken when our own ID is a whole field directly followed by key 3 and the sender. The
        ' reason is the key 14 value found after key 3, if there is one.
        If InStr(strRecvData, PacketDeli & ID & PacketDeli & "3" & PacketDeli & strFrom) > 0 Then
            Dim strTemp() As String
            strTemp = Split(strRecvData, PacketDeli & "3" & PacketDeli)
            If UBound(Strings.Split(strTemp(1), "14" & PacketDeli)) > 0 Then
                strReason = Strings.Split(strTemp(1), "14" & PacketDeli)(1)
                strReason = Strings.Split(strReason, PacketDeli)(0)
            End If
            WriteToErrorLog("From :" & strFrom, "Parse Add Buddy 0", "To :" & ID)
            RaiseEvent AccessDeniedBuddy(strFrom, ID, strReason)

        ElseIf InStr(1, strRecvData, "1" & PacketDeli) > 0 AndAlso InStr(1, strRecvData, (PacketDeli & "3" & Chr(192))) > 0 AndAlso InStr(1, strRecvData, "1" & PacketDeli & "3" & PacketDeli) = 0 Then
            ' Taken when key 1 exists, key 3 is followed by Chr(192) instead of a delimiter, and
            ' key 1 is not directly followed by key 3. The denying user is then the value of key 3
            ' and the target is the value of key 1.
            strFrom2 = Strings.Split(strRecvData, PacketDeli & "3" & PacketDeli)(1)
            strFrom2 = Strings.Split(strFrom2, PacketDeli)(0)
            strFrom1 = Strings.Split(strRecvData, "1" & PacketDeli)(1)
            strFrom1 = Strings.Split(strFrom1, PacketDeli)(0)
            If UBound(Strings.Split(strRecvData, PacketDeli & "14" & PacketDeli)) > 0 Then
                strReason1 = Strings.Split(strRecvData, PacketDeli & "14" & PacketDeli)(1)
                strReason1 = Strings.Split(strReason1, PacketDeli)(0)
            End If
            WriteToErrorLog("From :" & strFrom2, "Parse Add Buddy 1", "To :" & strFrom1)
            RaiseEvent AccessDeniedBuddy(strFrom2, strFrom1, strReason1)
        End If

        ' Key 97, then key 1, then key 3 and the sender, marks a denial. The reason is the first
        ' key 14 value anywhere in the packet, or empty.
        If InStr(1, strRecvData, "97" & PacketDeli & "1" & PacketDeli & "3" & PacketDeli & strFrom & PacketDeli) > 0 Then
            strReason = ""
            If InStr(strRecvData, "14" & PacketDeli) Then
                strReason = Strings.Split(strRecvData, "14" & PacketDeli)(1)
                strReason = Strings.Split(strReason, PacketDeli)(0)
            End If

            RaiseEvent DeniedBuddy(strFrom, strReason)
        ElseIf InStr(1, strRecvData, PacketDeli & strFrom & PacketDeli) > 0 And Not String.Compare(strFrom, "1") = 0 And Not String.Compare(strFrom, "10") = 0 Then
            ' Taken when the sender stands as a whole field and is neither "1" nor "10", which
            ' would match key names instead of a user. DeniedBuddy is raised only if the packet
            ' does not contain our own ID.
            If strRecvData.Contains(ID) = False Then
                strReason = ""
                If InStr(strRecvData, "14" & PacketDeli) Then
                    strReason = Strings.Split(strRecvData, "14" & PacketDeli)(1)
                    strReason = Strings.Split(strReason, PacketDeli)(0)
                End If

                RaiseEvent DeniedBuddy(strFrom, strReason)
            End If

        ElseIf InStr(1, strRecvData, PacketDeli & strFrom & PacketDeli & "14" & PacketDeli & "Request is denied" & PacketDeli) > 0 Then
            ' Third denial form: the sender is followed by key 14 with the fixed text "Request is
            ' denied".
            strReason = ""
            If InStr(strRecvData, "14" & PacketDeli) Then
                strReason = Strings.Split(strRecvData, "14" & PacketDeli)(1)
                strReason = Strings.Split(strReason, PacketDeli)(0)
            End If

            RaiseEvent DeniedBuddy(strFrom, strReason)
        End If

        ' The user is the text after the first "7" & PacketDeli in the part before key 10, and the
        ' status code is the value of key 10.
        If InStr(1, strRecvData, PacketDeli & "10" & PacketDeli) Then
            strFrom = Split(Split(strRecvData, PacketDeli & "10" & PacketDeli)(0), "7" & PacketDeli)(1)
            strStatus = Strings.Split(Strings.Split(strRecvData, PacketDeli & "10" & PacketDeli)(1), PacketDeli)(0)
            ' Code 99 carries free status text in key 19 of the raw copy and a flag in key 47. If
            ' the text is not one of the known phrases, flag 1 gives Busy and anything else gives
            ' Available.
            If strStatus = "99" Then
                strReason = Strings.Split(Strings.Split(strRecvTmp, strIso88961 & "19" & strIso88961)(1), strIso88961)(0)
                strReason1 = Convert.ToByte(Strings.Split(Strings.Split(strRecvData, PacketDeli & "47" & PacketDeli)(1), PacketDeli)(0))
            End If

            myID.UserName = strFrom
            myID.YaID = strFrom
            ' Codes 0, 1, 2, 4, 6 and 9 map to fixed statuses. Any other code except 99 assigns
            ' neither Status_ID nor StatusInfo, but StatusBuddy is still raised with the user
            ' name.
            Select Case strStatus
                Case "0"
                    myID.Status_ID = Status.Available
                    myID.StatusInfo = "Available"
                Case "1"
                    myID.Status_ID = Status.BeRightBack
                    myID.StatusInfo = "Be Right Back"
                Case "2"
                    myID.Status_ID = Status.Busy
                    myID.StatusInfo = "Busy"
                Case "4"
                    myID.Status_ID = Status.NotAtMyDesk
                    myID.StatusInfo = "Not At My Desk"
                Case "6"
                    myID.Status_ID = Status.OnThePhone
                    myID.StatusInfo = "On The Phone"
                Case "9"
                    myID.Status_ID = Status.SteppedOut
                    myID.StatusInfo = "Stepped Out"
                Case "99"
                    Select Case strReason
                        Case "Be Right Back"
                            myID.Status_ID = Status.BeRightBack
                            myID.StatusInfo = "Be Right Back"
                        Case "Busy"
                            myID.Status_ID = Status.Busy
                            myID.StatusInfo = "Busy"
                        Case "Not At My Desk"
                            myID.Status_ID = Status.NotAtMyDesk
                            myID.StatusInfo = "Not At My Desk"
                        Case "On The Phone"
                            myID.Status_ID = Status.OnThePhone
                            myID.StatusInfo = "On The Phone"
                        Case "Stepped Out"
                            myID.Status_ID = Status.SteppedOut
                            myID.StatusInfo = "Stepped Out"
                        Case Else
                            If strReason1 = 1 Then
                                myID.Status_ID = Status.Busy
                            Else
                                myID.Status_ID = Status.Available
                            End If
                            myID.StatusInfo = strReason
                    End Select
            End Select
            RaiseEvent StatusBuddy(myID)
        End If

        ' The check starts at character 20, the last header character. If the body there begins
        ' with key 8 and value 0, or with a delimiter, 0 and a delimiter, a placeholder Invisible
        ' entry is raised. This reuses myID, so UserName set by the status block above carries
        ' over.
        If (InStr(1, Mid(strRecvData, 20), "8" & PacketDeli & "0" & PacketDeli, CompareMethod.Binary) = 1) Or (InStr(1, Mid(strRecvData, 20), PacketDeli & "0" & PacketDeli, CompareMethod.Binary) = 1) Then
            myID.YaID = "waiting for authentication"
            myID.StatusInfo = "waiting for authentication"
            myID.Status_ID = Status.Invisible
            RaiseEvent StatusBuddy(myID)
        End If

    End Sub

    ''' <summary>
    ''' Sends a deny packet that holds our ID under key 1, the target user under key 7 and the
    ''' message under key 14, after a 20-byte header. Nothing is sent unless the socket is
    ''' connected, and a send error is raised as DisconnectError.
    ''' </summary>
    Public Sub DenyBuddy(ByVal toUser As String, ByVal strMessage As String)
        Dim bytIn() As Byte
        Dim bytIn2() As Byte
        Dim bytBaho As Integer
        Dim strTemp As String
        Dim lngTemp As Integer
        Dim lngBuff1 As Integer
        Dim lngBuff2 As Integer
        Dim strLength As Integer
        Dim strData As String
        Dim strOut As String

        strData = "1" & PacketDeli & ID & PacketDeli & "7" & PacketDeli & toUser & PacketDeli & "14" & PacketDeli & strMessage & PacketDeli


        ' The length is the byte count of the body in the system ANSI code page, so non-ASCII text
        ' counts at its encoded size.
        strLength = System.Text.Encoding.GetEncoding(GetACP()).GetByteCount(strData)
        bytBaho = 132
        ' The body length is sent as two big-endian bytes, so 300 bytes gives 1 and 44.
        lngBuff1 = Int(strLength / 256)
        lngBuff2 = Int(strLength Mod 256)
        strTemp = "YMSG" & Chr(0) & Chr(12)
        strTemp = strTemp & New String(Chr(0), 2) & Chr(lngBuff1) & Chr(lngBuff2)
        strOut = strTemp & Chr(0)

        bytIn = System.Text.Encoding.GetEncoding(GetACP).GetBytes(strOut)
        ' Only the first byte of this code page 1252 encoding becomes the next header byte, making
        ' 12 header bytes so far.
        bytIn2 = System.Text.Encoding.GetEncoding(1252).GetBytes("†")

        ReDim Preserve bytIn(UBound(bytIn) + 1)
        bytIn(UBound(bytIn)) = bytIn2(0)

        ' Eight zero bytes finish the 20-byte header, and the body follows them in the same array.
        bytIn2 = System.Text.Encoding.GetEncoding(GetACP).GetBytes(New String(Chr(0), 8) & strData)

        ' The array grows to one slot more than needed, and the loop writes from the old length
        ' onward. For a 12-byte header and 8 + body bytes, writing starts at index 12. The extra
        ' trailing slot is trimmed afterwards.
        ReDim Preserve bytIn(UBound(bytIn) + UBound(bytIn2) + 2)

        For lngTemp = 0 To UBound(bytIn2)
            bytIn(UBound(bytIn) - UBound(bytIn2) + lngTemp - 1) = bytIn2(lngTemp)
        Next

        ReDim Preserve bytIn(UBound(bytIn) - 1)
        Try
            If _mySocket.Connected Then
                _mySocket.Send(bytIn)
            End If
        Catch ex As Exception
            RaiseEvent DisconnectError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a mail notice from the body fields. If field 2 is not numeric, field 1 is the unread
    ''' count; for example, "9¦3¦" splits into "9", "3", "" and gives 3 unread. Otherwise fields 3,
    ''' 5 and 7 give the sender, address and subject. With fewer than three fields the unread count
    ''' is 0, and MailInfo is raised in every case.
    ''' </summary>
    Private Sub ParseMail(ByVal strRecvData As String)

        Dim oMailInfo As New YMailInfo
        Dim tabDataInMail() As String
        tabDataInMail = Strings.Split(Mid(strRecvData, 21), PacketDeli)

        If UBound(tabDataInMail) >= 2 Then
            If Not IsNumeric(tabDataInMail(2)) Then
                oMailInfo.UnRead = CInt(tabDataInMail(1))

            Else
                oMailInfo.From = tabDataInMail(3)
                oMailInfo.Address = tabDataInMail(5)
                oMailInfo.Title = tabDataInMail(7)
            End If
        Else
            oMailInfo.UnRead = 0
        End If
        RaiseEvent MailInfo(oMailInfo)

    End Sub

    ''' <summary>
    ''' Reports one user's status. The user is the second field of sData, and the status is the
    ''' value of the first key 10 after that name. Select Case compares the code numerically.
    ''' </summary>
    Private Sub HandleUserStatus(ByVal sData As String, ByVal sDataTmp As String)

        Dim strStatus As String
        Dim bytIn(1) As Byte
        Dim strIso88961 As String
        Dim arrStatus(1) As String
        Dim uID As String
        Dim myID As New YID

        ReDim bytIn(1)

        bytIn(0) = Convert.ToByte(192)
        bytIn(1) = Convert.ToByte(128)
        strIso88961 = System.Text.Encoding.GetEncoding(1252).GetString(bytIn)

        WriteToErrorLog(Replace(sData, PacketDeli, "$$"), "Handle User Status", Replace(sDataTmp, strIso88961, "$$"))

        uID = Split(sData, PacketDeli)(1)

        ' For "7¦alice¦10¦2¦", the text after "alice" is "¦10¦2¦", the value after key 10 is "2",
        ' and the status becomes Busy.
        arrStatus(0) = Mid(sData, InStr(1, sData, uID) + Len(uID), Len(sData))
        arrStatus(0) = Split(arrStatus(0), "10" & PacketDeli)(1)
        arrStatus(0) = Split(arrStatus(0), PacketDeli)(0)

        Select Case arrStatus(0)
            Case 0
                myID.YaID = uID
                myID.Status_ID = Status.Available
                myID.StatusInfo = "Available"
            Case 1
                myID.YaID = uID
                myID.Status_ID = Status.BeRightBack
                myID.StatusInfo = "Be Right Back"
            Case 2
                myID.YaID = uID
                myID.Status_ID = Status.Busy
                myID.StatusInfo = "Busy"
            Case 4
                myID.YaID = uID
                myID.Status_ID = Status.NotAtMyDesk
                myID.StatusInfo = "Not At My Desk"
            Case 6
                myID.YaID = uID
                myID.Status_ID = Status.OnThePhone
                myID.StatusInfo = "On The Phone"
            Case 9
                myID.YaID = uID
                myID.Status_ID = Status.SteppedOut
                myID.StatusInfo = "Stepped Out"
            Case 99
                ' For code 99, the flag in key 47 sets Busy or Available first. A recognised
                ' status text, read from key 19 of the raw copy, then overrides it, so text "Busy"
                ' with flag 0 ends as Busy.
                strStatus = Split(sDataTmp, strIso88961 & "19" & strIso88961)(1)
                strStatus = Split(strStatus, strIso88961)(0)
                arrStatus(1) = Split(sData, PacketDeli & "47" & PacketDeli)(1)
                arrStatus(1) = Split(arrStatus(1), PacketDeli)(0)
                myID.YaID = uID
                myID.StatusInfo = strStatus
                If arrStatus(1) = "1" Then
                    myID.Status_ID = Status.Busy
                Else
                    myID.Status_ID = Status.Available
                End If

                Select Case strStatus
                    Case "Available"
                        myID.Status_ID = Status.Available
                    Case "Be Right Back"
                        myID.Status_ID = Status.BeRightBack
                    Case "Busy"
                        myID.Status_ID = Status.Busy
                    Case "Not At My Desk"
                        myID.Status_ID = Status.NotAtMyDesk
                    Case "On The Phone"
                        myID.Status_ID = Status.OnThePhone
                    Case "Stepped Out"
                        myID.Status_ID = Status.SteppedOut

                End Select

        End Select
        WriteToErrorLog("UserName : " & myID.YaID.ToString() & " - " & uID, "Handle User Status", "Status : " & myID.StatusInfo.ToString())
        RaiseEvent StatusBuddy(myID)
        uID = String.Empty
        strStatus = String.Empty

    End Sub

    ''' <summary>
    ''' Key 66 with value 42, or an empty body past the 20-character header, raises DisconnectError
    ''' with "YouHaveBeenSignedOut". The online/offline check below still runs afterwards.
    ''' </summary>
    Private Sub HandleOffline(ByVal sData As String)

        Dim sOf As String
        Dim sPacket As String
        sPacket = Mid(sData, 21, Len(sData))
        If InStr(1, sData, "66" & PacketDeli & "42" & PacketDeli) Or sPacket.Length = 0 Then
            RaiseEvent DisconnectError("YouHaveBeenSignedOut")
        End If

        If InStr(1, sData, PacketDeli & "10" & PacketDeli) Then
            ' The user is the second field of the part before key 10; for example, "7¦bob¦10¦0¦"
            ' gives "bob".
            sOf = Split(sData, PacketDeli & "10" & PacketDeli)(0)

            sOf = Split(sOf, PacketDeli)(1)
            ' A key 198 field anywhere in the packet means Online, and its absence means Offline.
            If InStr(1, sData, PacketDeli & "198" & PacketDeli) > 0 Then
                RaiseEvent OnOffBuddy(sOf, OnOff.Online)

            Else

                RaiseEvent OnOffBuddy(sOf, OnOff.Offline)

            End If

            sOf = String.Empty

        End If

    End Sub


End Class
