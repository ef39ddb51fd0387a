Imports System.Threading

Public Class YahooProfile
    ''' <summary>
    ''' Underlying socket whose connect, data, error and disconnect events drive the whole lookup;
    ''' the response is parsed only once the server closes the connection.
    ''' </summary>
    Dim WithEvents wsClient As New SocketsClient
    Dim strParse As String
    Dim intPerson As Integer
    ''' <summary>
    ''' Parsed profile values; the US path fills indices 1 to 8 and the other path fills indices 0,
    ''' 1 and 3.
    ''' </summary>
    Dim sPersonInfo(8) As String
    Dim strUserID As String
    Dim strProfileHost As String = "profiles.yahoo.com"
    Dim intProfilePort As Integer = 80
    Dim waitForReadToComplete As AutoResetEvent
    Dim strService As String = "US"
    Public Event OnError(ByVal errors As String)
    Public Event Connected()
    Public Event Completed()
    Public Event Disconnect()
    Sub New(ByVal hostName As String, ByVal port As Integer, _
    ByVal serviceID As String)
        ' Field initializers supply the defaults (port 80, service "US") when the parameterless
        ' constructor is used.
        MyClass.New()
        strProfileHost = hostName
        intProfilePort = port
        strService = serviceID
    End Sub
    Sub New()
    End Sub
    Public Sub Connect()
        ' Clears the buffer and the count from any earlier lookup; values already in sPersonInfo
        ' are not cleared.
        strParse = "" : intPerson = 0
        wsClient.Connect(strProfileHost, intProfilePort)
    End Sub

    Private Sub wsClient_onConnect() Handles wsClient.onConnect
        RaiseEvent Connected()
        ' BuddyID must be set before Connect, because the user ID becomes the request path here.
        Dim msg As String = SendHeader("http://" & strProfileHost & "/" & strUserID)
        wsClient.SendData(wsClient.StringToBytes(msg))
    End Sub

    Private Sub wsClient_onError(ByVal Description As String) Handles wsClient.onError
        RaiseEvent OnError(Description)
    End Sub

    Private Sub wsClient_onDisconnect() Handles wsClient.onDisconnect

        Dim intPos, intEndPos As Integer

        If strService = "US" Then
            ' Finds the 22-character opening tag of the basics block; the buffer has already been
            ' flattened to single spaces by onDataArrival.
            intPos = InStr(strParse, Chr(60) & "div id=" & Chr(34) & "ypfl-basics" & Chr(34) & Chr(62))
            If intPos > 0 Then

                intEndPos = InStr(intPos, strParse, Chr(60) & "/div" & Chr(62) & " ")
                If intEndPos >= intPos + 23 Then
                    ' Skips the 22-character tag plus one following character (the space left by
                    ' flattening) and stops just before the closing "</div> ".
                    Dim strChunk As String = strParse.Substring(intPos + 22, intEndPos - intPos - 23)
                    intPos = 1 : intEndPos = 1

                    ' Stops once intPerson reaches UBound (8), so at most eight values are stored,
                    ' at indices 1 to 8.
                    While intPos > 0 AndAlso intPerson < UBound(sPersonInfo)
                        intPos = InStr(intEndPos, strChunk, Chr(60) & "/dt" & Chr(62) & " " & Chr(60) & "dd" & Chr(62))
                        If intPos > 0 Then
                            intEndPos = InStr(intPos, strChunk, Chr(60) & "/dd" & Chr(62))
                            If intEndPos <= intPos + 9 Then Exit While
                            ' The value starts 10 characters past the 1-based match of "</dt>
                            ' <dd>": a match at 5 with "</dd>" at 17 gives Substring(14, 2), the
                            ' two characters between the tags.
                            Dim strType As String = strChunk.Substring(intPos + 9, intEndPos - intPos - 10)
                            intPerson += 1
                            sPersonInfo(intPerson) = strType
                        End If
                    End While
                Else
                    intPerson = 0
                End If

            Else
                intPerson = 0
            End If
        Else
            ' Any other service only checks for the marker text and fills the ID and a derived
            ' address; index 2 is left unchanged.
            intPos = InStr(strParse, "Yahoo! JAPAN ID")
            If intPos > 0 Then
                intPerson = 1
                sPersonInfo(0 + 0) = strUserID
                sPersonInfo(0 + 1) = strUserID
                sPersonInfo(0 + 3) = strUserID & "@yahoo.co.jp"
            Else
                intPerson = 0
            End If
        End If
        ' Raised whether or not anything was parsed; callers check bResult.
        RaiseEvent Completed()
    End Sub

    Private Sub wsClient_onDataArrival(ByVal Data() As Byte, ByVal totBytes As Integer) Handles wsClient.onDataArrival

        Dim strBuff As String = wsClient.BytestoString(Data)
        ' The whole accumulated buffer is re-normalized on every chunk, so a line break split
        ' across two chunks is still handled.
        strParse = strParse + strBuff
        strParse = FixFeed(strParse)

        strParse = Convert2SingleLine(strParse)

    End Sub

    Public Sub ShutDownConnect()
        wsClient.Disconnect()
        RaiseEvent Disconnect()
    End Sub

    Private Function SendHeader(ByVal URL As String) As String
        ' Sends the absolute URL over a plain HTTP/1.0 request; the parse waits for the server to
        ' close the socket.
        Dim strHT = "GET " & URL & " HTTP/1.0" & vbCrLf
        strHT = strHT & "Connection: Keep-Alive" & vbCrLf
        strHT = strHT & "Accept: */*" & vbCrLf
        strHT = strHT & "Accept-Language: en" & vbCrLf & vbCrLf


        Return strHT

    End Function

    Private Function FixFeed(ByVal Data As String) As String
        Dim str As String
        ' The placeholder keeps existing CRLF pairs intact while lone LF and then lone CR are
        ' turned into CRLF, so every line ending comes out as CRLF.
        str = Replace(Data, vbCrLf, "BEGIN:::REPLACE THIS AFTER:::END")
        str = Replace(str, vbLf, vbCrLf)
        str = Replace(str, vbCrLf, "BEGIN:::REPLACE THIS AFTER:::END")
        str = Replace(str, vbCr, vbCrLf)
        str = Replace(str, "BEGIN:::REPLACE THIS AFTER:::END", vbCrLf)
        Return str
    End Function

    Private Function Convert2SingleLine(ByVal str As String) As String
        Dim repl As String = " "
        Dim tab As String = vbTab
        Dim lf As String = vbLf
        Dim cr As String = vbCr

        str = ReplaceAscii(str, tab, repl)
        str = ReplaceAscii(str, lf, repl)
        str = ReplaceAscii(str, cr, repl)
        str = CleanDoubleSpaces(str)
        ' Collapsing leaves at most one leading space, so removing a single character is enough.
        If Left(str, 1) = " " Then str = Right(str, Len(str) - 1)
        Convert2SingleLine = str
    End Function

    Private Function ReplaceAscii(ByVal str As String, ByVal f As String, ByVal r As String) As String
        Dim ret As String
        If str Is Nothing Or str Is String.Empty Then
            ret = str
        Else
            ' Repeats until no match remains; with a single-space replacement the loop ends after
            ' one pass.
            While InStr(str, f) > 0
                str = Replace(str, f, r)
            End While
            ret = str
        End If
        Return ret
    End Function

    Private Function CleanDoubleSpaces(ByVal str As String) As String
        ' The string "32" converts to the numeric code 32, the space character.
        str = CleanRepeatedAscii(str, "32")
        CleanDoubleSpaces = str
    End Function

    Private Function CleanRepeatedAscii(ByVal str As String, ByVal ac As Long) As String
        Dim s As String = Chr(ac)
        Dim f As String = s & s
        If str Is Nothing Or str Is String.Empty Then
            str = "no text to clean from specified Ascii code"
        Else
            While InStr(str, f) > 0
                str = Replace(str, f, s)
            End While
            CleanRepeatedAscii = str
        End If
    End Function


    Public WriteOnly Property BuddyID()
        Set(ByVal Value)
            strUserID = Value
        End Set
    End Property

    Public ReadOnly Property Result() As String()
        Get
            ' Returns the field's own array, so a later lookup writes into the array callers
            ' already hold.
            Return sPersonInfo
        End Get
    End Property

    Public ReadOnly Property bResult() As Boolean
        Get
            ' True when at least one value was parsed or the non-US marker was found.
            If intPerson = 0 Then
                bResult = False
            Else
                bResult = True
            End If
        End Get
    End Property

End Class
