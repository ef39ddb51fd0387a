''' <summary>
''' One buddy of the list: ID, group, online flag and status. Sorted by UserID.
''' </summary>
Public Class YProfile
    Implements IComparable

    Dim _userID As String
    Dim _group As String
    Dim _online As Boolean
    Dim _statusInfo As String
    Dim _statusIDInfo As Status

    Public Property UserID() As String
        Get
            Return _userID
        End Get
        Set(ByVal Value As String)
            _userID = Value
        End Set
    End Property

    Public Property Group() As String
        Get
            Return _group
        End Get
        Set(ByVal Value As String)
            _group = Value
        End Set
    End Property

    Public Property Online() As Boolean
        Get
            Return _online
        End Get
        Set(ByVal Value As Boolean)
            _online = Value
        End Set
    End Property

    Public Property StatusInfo() As String
        Get
            Return _statusInfo
        End Get
        Set(ByVal Value As String)
            _statusInfo = Value
        End Set
    End Property

    Public Property StatusIDInfo() As Status
        Get
            Return _statusIDInfo
        End Get
        Set(ByVal Value As Status)
            _statusIDInfo = Value
        End Set
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return String.Compare(_userID, CType(obj, YProfile).UserID, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
