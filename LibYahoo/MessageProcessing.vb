''' <summary>
''' A packet waiting in the MessageQueue: its service number and the two decodings of its text.
''' </summary>
Public Class MessageProcessing
    Public MessageType As Integer
    Public MessageData As String
    Public MessageDataW As String
End Class
