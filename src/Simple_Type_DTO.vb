''' <summary>
''' Holds a code and its description as one pair on top of the framework's BaseDTO. It is either
''' built empty and filled through Code and Description, or filled at once by the two-argument
''' constructor.
''' </summary>
Public Class Simple_Type_DTO
    Inherits daltenor.Web.Framework.BaseDTO

    Private _code As String
    Private _desc As String

    Public Sub New()
    End Sub
    Public Sub New(ByVal pCode As String, ByVal pDesc As String)
        _code = pCode
        _desc = pDesc
    End Sub

    Public Property Code() As String
        Get
            Return _code
        End Get
        Set(ByVal value As String)
            _code = value
        End Set
    End Property


    Public Property Description() As String
        Get
            Return _desc
        End Get
        Set(ByVal value As String)
            _desc = value
        End Set
    End Property
End Class
