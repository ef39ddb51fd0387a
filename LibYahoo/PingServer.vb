Imports System.Net.NetworkInformation

''' <summary>
''' ICMP ping of Host. Ping returns the round trip in milliseconds, or -1 when it fails; GetLastError
''' then tells why.
''' </summary>
Public Class PingServer
    Public TimeOut As Integer = 5000
    Public DataSize As Integer = 32
    Public Host As String
    Private _lastError As New PingError

    Public Class PingError
        Public Description As String
    End Class

    Public Function Ping() As Long
        Try
            Dim reply As PingReply = New Ping().Send(Host, TimeOut, New Byte(DataSize - 1) {})
            If reply.Status = IPStatus.Success Then Return reply.RoundtripTime
            _lastError.Description = reply.Status.ToString()
        Catch ex As Exception
            _lastError.Description = ex.Message
        End Try
        Return -1
    End Function

    Public Function GetLastError() As PingError
        Return _lastError
    End Function
End Class
