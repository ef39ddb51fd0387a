''' <summary>
''' Holds a contact's identifier, name and status text, plus a numeric status code, in private
''' fields with read/write properties; the three untyped properties take and return Object.
''' </summary>
Public Class YID

    Dim UserID, Name, Status As String

    Public Property YaID()
        Get
            Return Me.UserID
        End Get
        Set(ByVal Value)
            Me.UserID = Value
        End Set
    End Property

    Public Property UserName()
        Get
            Return Me.Name
        End Get
        Set(ByVal Value)
            Me.Name = Value
        End Set
    End Property

    Public Property StatusInfo()
        Get
            Return Status
        End Get
        Set(ByVal Value)
            Status = Value
        End Set
    End Property

    Dim statusID As Integer

	''' <summary>
	''' Keeps the code as a plain Integer and converts through CType in both directions, so any
	''' integer round-trips unchanged.
	''' </summary>
	Public Property Status_ID() As Status
		Get
			Return CType(statusID, Status)
		End Get
		Set(ByVal Value As Status)
			statusID = CType(Value, Integer)
		End Set
	End Property


End Class
