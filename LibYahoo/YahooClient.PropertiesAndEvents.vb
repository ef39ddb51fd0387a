' Part of the YahooClient component: it turns chat escape formatting into HTML, exposes
' connection, proxy, login and synchronization settings, and writes daily text logs. It also
' reacts to two internal sources: a ping timer that checks the server, and the message queue's
' completion callback, which turns parsed results into public events. Both handlers append
' diagnostic lines to arrDebug. The buddy list stored when the queue reports type 85 also sets how
' many profiles the type 18 handler later logs. After handling any result type, the callback hands
' control back to the queue through ProcessMessage.
Imports System
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading 
Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports System.Security.cryptography

Imports System.Windows.Forms

Partial Public Class YahooClient
    Inherits System.ComponentModel.Component

#Region " Code"

    ''' <summary>
    ''' Rewrites each sequence of ESC, "[", a code and a closing "m" as an HTML opening tag and
    ''' collects the matching closing tags in endFont. Those closing tags are placed before the next
    ''' escape or at the end of the text. Example: ESC "[1m" &amp; "Hi" gives "&lt;b&gt;
    ''' Hi&lt;/b&gt;".
    ''' </summary>
    Public Function parse_HTML(ByVal strCheck As String) As String
        'can have multiple fonts cons: <0x1b>[3#Chat <0x1b>[3m
        Dim lastPosOne, lastPosTwo As Integer
        Dim endFont, strFront, strWarna As String
        Dim fontStrip As String

        ' Each pass rewrites the first escape still in the text, because every earlier one has
        ' already been replaced by a tag.
        While True

            ' LCase keeps the length, so positions found in the lowered copy are valid in
            ' strCheck; the "m" search therefore also stops at an uppercase "M".
            lastPosOne = InStr(1, LCase(strCheck), Chr(27))
            If lastPosOne > 0 Then

                lastPosTwo = InStr(lastPosOne, LCase(strCheck), "m")

                If lastPosTwo > 0 Then
                    ' A new escape in the middle of the text first closes the styles opened so
                    ' far, unless the character just before it is ">". On the first pass endFont
                    ' is unset, so Len gives 0 and nothing is inserted.
                    If lastPosOne > 1 Then
                        If Mid(strCheck, lastPosOne - 1, 1) <> ">" Then
                            strWarna = Mid(strCheck, lastPosOne)
                            strCheck = Mid(strCheck, 1, Len(strCheck) - Len(strWarna))
                            strCheck &= endFont & strWarna
                            ' The closing tags were inserted in front of the escape, so both
                            ' positions move right by their length to keep pointing at the ESC and
                            ' the "m".
                            lastPosOne += Len(endFont)
                            lastPosTwo += Len(endFont)
                            endFont = ""
                        End If
                    End If
                    ' An escape at the very start replaces endFont instead of adding to it,
                    ' because any earlier closing tags have already been written out.
                    If lastPosOne = 1 Then
                        ' The code character sits two places after ESC, past the "[". Code "3"
                        ' takes one digit as a color index, as in ESC "[38m" giving red. Any other
                        ' code reads six characters, as in ESC "[#00ff00m" giving color "#00ff00".
                        strWarna = Mid(strCheck, lastPosOne + 2, 1)
                        If strWarna = "3" Then
                            fontStrip = Mid(strCheck, lastPosOne + 3, 1)
                        Else
                            fontStrip = Mid(strCheck, lastPosOne + 3, 6)
                        End If
                        ' Drops everything up to and including the "m", so the escape text never
                        ' appears in the result; an unknown code is simply removed without adding
                        ' a tag.
                        strCheck = Mid(strCheck, lastPosTwo + 1)
                        Select Case strWarna
                            Case "1" 'bold
                                endFont = "</b>"
                                strCheck = "<b> " & strCheck
                            Case "2" 'italic
                                endFont = "</i>"
                                strCheck = "<i> " & strCheck
                            Case "4" 'underline
                                endFont = "</u>"
                                strCheck = "<u> " & strCheck
                            Case "#" 'font = "#7fffd4"
                                endFont = "</font>"
                                strCheck = "<font color=" & Chr(34) & "#" & fontStrip & Chr(34) & "> " & strCheck
                            Case "3" 'font color = 3 # color name
                                endFont = "</font>"
                                Select Case fontStrip
                                    Case "8" 'red
                                        strCheck = "<font color=" & Chr(34) & "#FF0000" & Chr(34) & "> " & strCheck
                                    Case "4" ' green
                                        strCheck = "<font color=" & Chr(34) & "#008000" & Chr(34) & "> " & strCheck
                                    Case "9" 'olive
                                        strCheck = "<font color=" & Chr(34) & "#808000" & Chr(34) & "> " & strCheck
                                    Case "1" 'aqua
                                        strCheck = "<font color=" & Chr(34) & "#00FFFF" & Chr(34) & "> " & strCheck
                                    Case "6" 'purple
                                        strCheck = "<font color=" & Chr(34) & "#800080" & Chr(34) & "> " & strCheck
                                    Case "2" 'blue
                                        strCheck = "<font color=" & Chr(34) & "#0000FF" & Chr(34) & "> " & strCheck
                                    Case "7" 'orange
                                        strCheck = "<font color=" & Chr(34) & "#FF9933" & Chr(34) & "> " & strCheck
                                    Case "5" 'pink
                                        strCheck = "<font color=" & Chr(34) & "#FF00FF" & Chr(34) & "> " & strCheck
                                    Case "3" 'grey
                                        strCheck = "<font color=" & Chr(34) & "#808080" & Chr(34) & "> " & strCheck
                                End Select
                        End Select

                    Else
                        ' The text before the escape is cut off here and rejoined after the tag is
                        ' added, so the positions still refer to the escape at the head of the
                        ' remainder.
                        strFront = Mid(strCheck, 1, lastPosOne - 1)
                        strWarna = Mid(strCheck, lastPosOne + 2, 1)
                        If strWarna = "3" Then
                            fontStrip = Mid(strCheck, lastPosOne + 3, 1)
                        Else
                            fontStrip = Mid(strCheck, lastPosOne + 3, 6)
                        End If
                        strCheck = Mid(strCheck, lastPosTwo + 1)
                        Select Case strWarna
                            Case "1" 'bold
                                ' New closing tags go in front of the older ones so nested styles
                                ' close in reverse order: bold then italic gives endFont
                                ' "</i></b>".
                                endFont = "</b>" & endFont
                                strCheck = "<b> " & strCheck
                            Case "2" 'italic
                                endFont = "</i>" & endFont
                                strCheck = "<i> " & strCheck
                            Case "4" 'underline
                                endFont = "</u>" & endFont
                                strCheck = "<u> " & strCheck
                            Case "#" 'font = "#7fffd4"
                                endFont = "</font>" & endFont
                                strCheck = "<font color=" & Chr(34) & "#" & fontStrip & Chr(34) & "> " & strCheck
                            Case "3" 'font color = 3 # color name
                                endFont = "</font>" & endFont
                                Select Case fontStrip
                                    Case "8" 'red
                                        strCheck = "<font color=" & Chr(34) & "#FF0000" & Chr(34) & "> " & strCheck
                                    Case "4" ' green
                                        strCheck = "<font color=" & Chr(34) & "#008000" & Chr(34) & "> " & strCheck
                                    Case "9" 'olive
                                        strCheck = "<font color=" & Chr(34) & "#808000" & Chr(34) & "> " & strCheck
                                    Case "1" 'aqua
                                        strCheck = "<font color=" & Chr(34) & "#00FFFF" & Chr(34) & "> " & strCheck
                                    Case "6" 'purple
                                        strCheck = "<font color=" & Chr(34) & "#800080" & Chr(34) & "> " & strCheck
                                    Case "2" 'blue
                                        strCheck = "<font color=" & Chr(34) & "#0000FF" & Chr(34) & "> " & strCheck
                                    Case "7" 'orange
                                        strCheck = "<font color=" & Chr(34) & "#FF9933" & Chr(34) & "> " & strCheck
                                    Case "5" 'pink
                                        strCheck = "<font color=" & Chr(34) & "#FF00FF" & Chr(34) & "> " & strCheck
                                    Case "3" 'grey
                                        strCheck = "<font color=" & Chr(34) & "#808080" & Chr(34) & "> " & strCheck
                                End Select
                        End Select
                        strCheck = strFront & strCheck
                    End If
                Else
                    ' An ESC with no "m" after it stops the rewriting; that escape and the rest of
                    ' the text are returned unchanged, followed by the pending closing tags.
                    Exit While
                End If
            Else
                ' No escape remains, so the pending closing tags finish the text.
                Return strCheck & endFont
            End If
        End While
        Return strCheck & endFont
    End Function

#End Region

#Region " Properties & Var"

    '// Static instance of dummy object used for synclock.

    Public Property EOLChar() As Char
        Get
            ' Reads and writes of this and the next two settings lock on _dummy, so they are
            ' serialized with any other code that locks the same object.
            SyncLock _dummy
                Return _eolChar
            End SyncLock
        End Get
        Set(ByVal Value As Char)
            SyncLock _dummy
                _eolChar = Value
            End SyncLock
        End Set
    End Property

    Public Property LineMode() As Boolean
        Get
            SyncLock _dummy
                Return _lineMode
            End SyncLock
        End Get
        Set(ByVal Value As Boolean)
            SyncLock _dummy
                _lineMode = Value
            End SyncLock
        End Set
    End Property

    Public Property PacketSize() As Integer
        Get
            SyncLock _dummy
                Return _packetSize
            End SyncLock
        End Get
        Set(ByVal Value As Integer)
            SyncLock _dummy
                _packetSize = Value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' This property and PassW are untyped (Object) and just forward to the ID and Pass members, so
    ''' values pass through without conversion here.
    ''' </summary>
    Public Property UserID()
        Get
            Return Me.ID
        End Get
        Set(ByVal Value)
            Me.ID = Value
        End Set
    End Property

    Public Property PassW()
        Get
            Return Me.Pass
        End Get
        Set(ByVal Value)
            Me.Pass = Value
        End Set
    End Property

    ''' <summary>
    ''' Hands out the list object itself, not a copy; the type 85 queue result replaces it with the
    ''' queue's arrResult.
    ''' </summary>
    Public Property BuddyList() As ArrayList
        Get
            Return _buddyCol
        End Get
        Set(ByVal Value As ArrayList)
            _buddyCol = Value
        End Set
    End Property

    Public WriteOnly Property ChatRoomName()
        Set(ByVal Value)
            Me.RoomName = Value
        End Set
    End Property

    Public WriteOnly Property ChatRoomID()
        Set(ByVal Value)
            Me.RoomID = Value
        End Set
    End Property

    ''' <summary>
    ''' Collects text lines appended by the ping handler and the queue callback for inspection by
    ''' the host application.
    ''' </summary>
    Public ReadOnly Property DebugArray() As ArrayList
        Get
            Return arrDebug
        End Get
    End Property

    Public ReadOnly Property IsLogOut() As Boolean
        Get
            Return bLogOut
        End Get
    End Property

    Public Property ContactCount() As Integer
        Get
            Return sContactCount
        End Get
        Set(ByVal Value As Integer)
            sContactCount = Value
        End Set
    End Property

    Public Property TypeOfProxy() As ProxyType
        Get
            Return _proxyType
        End Get
        Set(ByVal Value As ProxyType)
            _proxyType = Value
        End Set
    End Property

    Public Property ProxyUser() As String
        Get
            Return _proxyUser
        End Get
        Set(ByVal Value As String)
            _proxyUser = Value
        End Set
    End Property

    Public Property ProxyPass() As String
        Get
            Return _proxyPass
        End Get
        Set(ByVal Value As String)
            _proxyPass = Value
        End Set
    End Property

    Public Property ProxyHost() As String
        Get
            Return _proxyHost
        End Get
        Set(ByVal Value As String)
            _proxyHost = Value
        End Set
    End Property

    Public Property ProxyPort() As Integer
        Get
            Return _proxyPort
        End Get
        Set(ByVal Value As Integer)
            _proxyPort = Value
        End Set
    End Property

    ''' <summary>
    ''' When no object has been set and the component is in design mode, the getter takes the
    ''' designer's root component. At run time the setter accepts one object: setting it again to
    ''' the same object is allowed, while a different one throws. In design mode the setter stores
    ''' nothing.
    ''' </summary>
    <BrowsableAttribute(False)> _
    Public Property SynchronizingObject() As ISynchronizeInvoke
        Get
            ' If not explicitley set, get it from the designer...
            If _syncObject Is Nothing And DesignMode Then
                ' Get designer host for this control
                Dim dh As IDesignerHost = GetService(GetType(IDesignerHost))
                If dh Is Nothing = False Then
                    'Then set _syncObject to the root container ( The form )
                    _syncObject = dh.RootComponent
                End If
            End If

            Return _syncObject

        End Get
        Set(ByVal Value As ISynchronizeInvoke)

            ' Only one setting is allowed at run time
            If DesignMode = False Then
                If Not _syncObject Is Nothing And Not _syncObject Is Value Then
                    Throw New Exception("Property ca not be set at run-time")
                End If

                _syncObject = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Writes one entry to a daily file under the Log folder beside the executable, creating the
    ''' folder if needed. The title is written as "Message", msg as "MessageW" and stkTrace as
    ''' "StackTrace", then a time stamp and a separator line follow.
    ''' </summary>
    Private Sub WriteToErrorLog(ByVal msg As String, ByVal stkTrace As String, ByVal title As String)
        If Not Directory.Exists(Application.StartupPath + "\Log\") Then
            Directory.CreateDirectory(Application.StartupPath + "\Log\")
        End If

        ' Opening with OpenOrCreate and closing at once makes sure today's file exists before it
        ' is reopened for appending.
        Dim aFile As FileStream = New FileStream(Application.StartupPath + "\Log\" + Now.Date.ToString("dd_MM_yyyy") + ".txt", FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim sw As StreamWriter = New StreamWriter(aFile)
        sw.Close()
        aFile.Close()

        ' Append mode adds each entry to the end of the same daily file.
        Dim errFile As FileStream = New FileStream(Application.StartupPath + "\Log\" + Now.Date.ToString("dd_MM_yyyy") + ".txt", FileMode.Append, FileAccess.Write)
        Dim s As StreamWriter = New StreamWriter(errFile)
        s.Write("Message: " + title + vbCrLf)
        s.Write("MessageW: " + msg + vbCrLf)
        s.Write("StackTrace: " + stkTrace + vbCrLf)
        s.Write("Date/Time: " + System.DateTime.Now.ToString() + vbCrLf)
        s.Write("================================================" + vbCrLf)
        s.Close()
        errFile.Close()
    End Sub

    ''' <summary>
    ''' Same format and steps as WriteToErrorLog, but it writes to a separate daily file ending in
    ''' "_pro.txt".
    ''' </summary>
    Private Sub WriteToProcessLog(ByVal msg As String, ByVal stkTrace As String, ByVal title As String)
        If Not Directory.Exists(Application.StartupPath + "\Log\") Then
            Directory.CreateDirectory(Application.StartupPath + "\Log\")
        End If

        Dim aFile As FileStream = New FileStream(Application.StartupPath + "\Log\" + Now.Date.ToString("dd_MM_yyyy") + "_pro.txt", FileMode.OpenOrCreate, FileAccess.ReadWrite)
        Dim sw As StreamWriter = New StreamWriter(aFile)
        sw.Close()
        aFile.Close()

        Dim errFile As System.IO.FileStream = New System.IO.FileStream(Application.StartupPath + "\Log\" + Now.Date.ToString("dd_MM_yyyy") + "_pro.txt", FileMode.Append, FileAccess.Write)
        Dim s As StreamWriter = New StreamWriter(errFile)
        s.Write("Message: " + title + vbCrLf)
        s.Write("MessageW: " + msg + vbCrLf)
        s.Write("StackTrace: " + stkTrace + vbCrLf)
        s.Write("Date/Time: " + System.DateTime.Now.ToString() + vbCrLf)
        s.Write("================================================" + vbCrLf)
        s.Close()
        errFile.Close()
    End Sub

#End Region


#Region " Event "

    ''' <summary>
    ''' Public handler signatures for the component's events.
    ''' </summary>
    Public Delegate Sub ConnectedEventHandler(ByVal connected As Boolean)
    Public Delegate Sub ReceiveEventHandler(ByVal receiveData As String)
    Public Delegate Sub ExceptionEventHandler(ByVal ex As Exception)
    Public Delegate Sub DeniedBuddyEventHandler(ByVal buddyName As String, ByVal strMessage As String)
    Public Delegate Sub OnlineBuddyEventHandler(ByVal buddy As YID, ByVal iLocation As Integer)
    Public Delegate Sub OnOffBuddyEventHandler(ByVal buddyid As String, ByVal status As Integer)
    Public Delegate Sub MailInfoEventHandler(ByVal mailInfo As YMailInfo)
    Public Delegate Sub AccessDeniedBuddyEventHandler(ByVal buddyName As String, ByVal buddy As String, ByVal message As String)
    Public Delegate Sub StatusBuddyEventHandler(ByVal buddy As YID)
    Public Delegate Sub AvatarInfoEventHandler(ByVal buddyName As String, ByVal avatarLink As String)
    Public Delegate Sub PersonMessageEventHandler(ByVal messageInfo As YUserInfo)
    Public Delegate Sub PersonOfflineMessageEventHandler(ByVal messageCol As ArrayList)
    Public Delegate Sub BuddyItemEventHandler(ByVal item As ArrayList)
    Public Delegate Sub LogInStatusEventHandler(ByVal status As String)
    Public Delegate Sub BuddyTypingEventHandler(ByVal buddyName As String)
    Public Delegate Sub BuddyStopTypingEventHandler(ByVal buddyName As String)
    Public Delegate Sub DisconectEventHandler()
    Public Delegate Sub GetFileEventHandler(ByVal from As String, ByVal fileName As String, ByVal fileUrl As String)
    Public Delegate Sub JoinChatRoomEventHandler(ByVal roomName As String, ByVal roomMess As String, ByVal roomUser As ArrayList)
    Public Delegate Sub LogOutEventHandler()
    Public Delegate Sub DisconnectErrorEventHandler(ByVal err As String)
    Public Delegate Sub BuddyLoadEventHandler()

    ''' <summary>
    ''' On each tick, pings sServerName four times with a 5 second timeout and 32 bytes of data, and
    ''' reports a network problem when failures outnumber successes.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timerPing.Tick

        Dim intI As Integer, intTimesFaild, intTimesOK As Integer
        Dim p As New PingServer()
        Dim PTime As Long

        intTimesFaild = 0
        intTimesOK = 0

        Try
            p.TimeOut = 5000
            p.DataSize = 32
            p.Host = sServerName

            ' One pass always ends the loop: any failure makes intTimesFaild nonzero, and four
            ' successes bring intTimesOK to 4.
            Do While intTimesFaild = 0 And intTimesFaild < 4 And intTimesOK < 4
                intTimesFaild = 0
                For intI = 0 To 3
                    PTime = p.Ping()
                    If PTime = -1 Then
                        intTimesFaild += 1
                    Else
                        intTimesOK += 1
                    End If
                Next
            Loop

            ' Example: three failed pings and one reply raise DisconnectError with PingServer's
            ' last error; two and two raise nothing.
            If intTimesFaild > intTimesOK Then
                RaiseEvent DisconnectError("Ping to server : " + p.GetLastError().Description + " . Please check your network ! ")
                arrDebug.Add("Ping to server : " + p.GetLastError().Description)
            End If
        Catch ex As Exception
            ' Ping or event-handler exceptions are recorded in arrDebug instead of leaving the
            ' timer handler.
            arrDebug.Add("Timer_Tick Error : " + ex.ToString)
        End Try

    End Sub

    ' ----------------------------------------------- nhung event yahoo gui ve -------------------------------------------------

    Private Sub MessQueue_ProcessCompleted(ByVal iTYpe As Integer) Handles messQueue.ProcessCompleted

        ' Called when the message queue finishes a result; the type code chooses which event to
        ' raise from the queue's result fields. Unlisted codes raise nothing.
        Dim pro As Integer
        Dim objProfile As New YProfile()

        Select Case iTYpe
            Case 85 'buddy list
                ' Example: with three buddies in arrResult, three UserIDs are logged between the
                ' two markers, each read by index through getAddress.
                _buddyCol = messQueue.arrResult
                RaiseEvent BuddyItem(_buddyCol)
                arrDebug.Add(" **** Buddy List ****")
                For pro = 0 To _buddyCol.Count - 1
                    objProfile = messQueue.getAddress(pro)
                    arrDebug.Add(objProfile.UserID)
                Next
                arrDebug.Add(" **** End List ****")
            Case 1 'state change
                ' A state change is forwarded only when the queue's oMessType is 1; the entry is
                ' also written to the error log with sResult as the message.
                If messQueue.oMessType = 1 Then
                    WriteToErrorLog(messQueue.sResult, "Handle Online", "")
                    RaiseEvent OnOffBuddy(messQueue.sResult, messQueue.iResult)
                End If

            Case 2 'logon error
                ' oMessType 0 turns a logon error into DisconnectError; any other value is
                ' forwarded as a buddy on/off change.
                If messQueue.oMessType = 0 Then
                    RaiseEvent DisconnectError(messQueue.sResult)
                Else
                    RaiseEvent OnOffBuddy(messQueue.sResult, messQueue.iResult)
                End If

            Case 18 'buddy load
                arrDebug.Add(" **** Load List ****")
                ' The loop bound comes from the list stored by the last type 85 result, so that
                ' list sets how many profiles are logged here.
                For pro = 0 To _buddyCol.Count - 1
                    objProfile = messQueue.getAddress(pro)
                    arrDebug.Add(objProfile.UserID & " : " & objProfile.StatusInfo)
                Next
                arrDebug.Add(" **** End List ****")
                RaiseEvent BuddyLoad()
            Case 11 'mail notification
                RaiseEvent MailInfo(messQueue.mailResult)
        End Select

        ' Runs after every type, including unlisted ones, returning control to the queue.
        messQueue.ProcessMessage()

    End Sub

#End Region

#Region " delegate "

    ''' <summary>
    ''' Private delegate types whose parameter lists each match one of the public handler signatures
    ''' above.
    ''' </summary>
    Private Delegate Sub RaiseReceiveEvent(ByVal receiveData As String)
    Private Delegate Sub RaiseExceptionEvent(ByVal ex As Exception)
    Private Delegate Sub RaiseOnlineBuddy(ByVal buddy As YID, ByVal iLocation As Integer)
    Private Delegate Sub RaiseMessage(ByVal messageInfo As YUserInfo)
    Private Delegate Sub RaiseOfflineMessage(ByVal messageCol As ArrayList)
    Private Delegate Sub RaiseConnectedEvent(ByVal connected As Boolean)
    Private Delegate Sub RaiseBuddyItem(ByVal item As ArrayList)
    Private Delegate Sub RaiseLogIn(ByVal status As String)
    Private Delegate Sub RaiseOnOffBuddy(ByVal buddyID As String, ByVal status As Integer)
    Private Delegate Sub RaiseMail(ByVal mailInfo As YMailInfo)
    Private Delegate Sub RaiseStatusBuddy(ByVal buddy As YID)
    Private Delegate Sub RaiseBuddyTyping(ByVal buddyName As String)
    Private Delegate Sub RaiseDisconect()
    Private Delegate Sub RaiseLogOut()
    Private Delegate Sub RaiseBuddyLoad()

#End Region


End Class
