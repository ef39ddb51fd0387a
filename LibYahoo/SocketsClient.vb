Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Plain TCP client for the HTTP requests of YRoomList and YahooProfile. Events are raised on the
''' socket's worker thread; onDisconnect follows when the server closes the connection.
''' </summary>
Public Class SocketsClient
    Private _socket As Socket
    Private _buffer(4095) As Byte

    Public Event onConnect()
    Public Event onError(ByVal Description As String)
    Public Event onDataArrival(ByVal Data() As Byte, ByVal totBytes As Integer)
    Public Event onDisconnect()

    Public Sub Connect(ByVal host As String, ByVal port As Integer)
        Try
            _socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            _socket.BeginConnect(host, port, AddressOf ConnectCallback, _socket)
        Catch ex As Exception
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    Private Sub ConnectCallback(ByVal ar As IAsyncResult)
        Dim sock As Socket = CType(ar.AsyncState, Socket)
        Try
            sock.EndConnect(ar)
            RaiseEvent onConnect()
            sock.BeginReceive(_buffer, 0, _buffer.Length, SocketFlags.None, AddressOf ReceiveCallback, sock)
        Catch ex As Exception
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        Dim sock As Socket = CType(ar.AsyncState, Socket)
        Dim count As Integer
        Try
            count = sock.EndReceive(ar)
        Catch ex As Exception
            RaiseEvent onError(ex.Message)
        End Try
        If count <= 0 Then
            Disconnect()
            RaiseEvent onDisconnect()
            Return
        End If
        Dim data(count - 1) As Byte
        Array.Copy(_buffer, data, count)
        RaiseEvent onDataArrival(data, count)
        Try
            sock.BeginReceive(_buffer, 0, _buffer.Length, SocketFlags.None, AddressOf ReceiveCallback, sock)
        Catch ex As Exception
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    Public Sub SendData(ByVal Data() As Byte)
        Try
            _socket.Send(Data)
        Catch ex As Exception
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    Public Function StringToBytes(ByVal Data As String) As Byte()
        Return Encoding.UTF8.GetBytes(Data)
    End Function

    Public Function BytestoString(ByVal Data() As Byte) As String
        Return Encoding.UTF8.GetString(Data)
    End Function

    Public Sub Disconnect()
        Try
            If _socket IsNot Nothing AndAlso _socket.Connected Then _socket.Shutdown(SocketShutdown.Both)
            If _socket IsNot Nothing Then _socket.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
