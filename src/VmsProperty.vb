' Holds the three descriptive values of a sign, its type, location and local name, which
' VmsDAO.GetVmsProperty fills from equipment property rows. It is a plain holder with no checks,
' and VmsPanelInformation keeps one instance of it.
Imports Microsoft.VisualBasic
Public Class VmsProperty

#Region "Fields & Properties"
    ''' <summary>
    ''' Fields start as empty strings, so a property with no matching database row reads as ""
    ''' rather than Nothing.
    ''' </summary>
    Private _type As String = ""
    Private _location As String = ""
    Private _localName As String = ""

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return _location
        End Get
        Set(ByVal value As String)
            _location = value
        End Set
    End Property

    Public Property LocalName() As String
        Get
            Return _localName
        End Get
        Set(ByVal value As String)
            _localName = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' This constructor overwrites the empty defaults as given, including with Nothing.
    ''' </summary>
    Public Sub New(ByVal pType As String, ByVal pLocation As String, ByVal pLocalName As String)
        _type = pType
        _location = pLocation
        _localName = pLocalName
    End Sub

#End Region

End Class
