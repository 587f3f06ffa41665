Imports System.Web.Services

''' <summary>
''' The service the mapGuideWS client calls: each operation is the card function of the same name.
''' </summary>
<WebService(Namespace:="http://tempuri.org/")>
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
Public Class mapGuideDataSvc
    Inherits WebService

    <WebMethod()>
    Public Function RetrieveMarkerId(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String) As Integer
        Return New MapMarker_Card().RetrieveMarkerId(Session, MG_CONFIG, Key)
    End Function

    <WebMethod()>
    Public Function RetrieveCongestionId(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String) As Integer
        Return New Congestion_Management_Card().RetrieveCongestionId(Session, MG_CONFIG, Key)
    End Function
End Class
