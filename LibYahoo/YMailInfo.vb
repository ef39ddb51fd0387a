''' <summary>
''' Holds mailbox counts and one message's sender, address and title, each in its own private field
''' with no checks between them.
''' </summary>
Public Class YMailInfo

    Dim numMail, unreadMail As Integer
    Dim fromID As String
    Dim addressFrom As String
    Dim titleMail As String

    ''' <summary>
    ''' Untyped, so Value arrives as Object and is converted to Integer when stored; "5" becomes 5,
    ''' while a non-numeric string raises InvalidCastException.
    ''' </summary>
    Public Property NumberOfMail()
        Get
            Return numMail
        End Get
        Set(ByVal Value)
            numMail = Value
        End Set
    End Property

    Public Property UnRead()
        Get
            Return unreadMail
        End Get
        Set(ByVal Value)
            unreadMail = Value
        End Set
    End Property

    Public Property From()
        Get
            Return fromID
        End Get
        Set(ByVal Value)
            fromID = Value
        End Set
    End Property

    Public Property Address()
        Get
            Return addressFrom
        End Get
        Set(ByVal Value)
            addressFrom = Value
        End Set
    End Property

    Public Property Title()
        Get
            Return titleMail
        End Get
        Set(ByVal Value)
            titleMail = Value
        End Set
    End Property

End Class
