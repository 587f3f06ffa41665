''' <summary>
''' Holds one alarm's description and status as plain text. Instances are filled either through the
''' two-argument constructor or, as AlarmDAO.GetAlarms does, through the empty constructor followed
''' by the property setters.
''' </summary>
Public Class Alarm
    Private _description As String
    Private _status As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal pDesc As String, ByVal pStatus As String)
        _description = pDesc
        _status = pStatus
    End Sub
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
        End Set
    End Property
End Class
