''' <summary>
''' Carries a message text with sender and recipient identifiers in three independent string fields;
''' the untyped properties return them as Object.
''' </summary>
Public Class YUserInfo

    Dim fromID As String
    Dim toID As String
    Dim message As String

    Public Property From()
        Get
            Return fromID
        End Get
        Set(ByVal Value)
            fromID = Value
        End Set
    End Property

    Public Property ToFrom()
        Get
            Return toID
        End Get
        Set(ByVal Value)
            toID = Value
        End Set
    End Property

    Public Property Mess()
        Get
            Return message
        End Get
        Set(ByVal Value)
            message = Value
        End Set
    End Property

End Class
