' Stand-in for the OSGeo.MapGuide web API and the MapGuide server it talks to: web tier set-up,
' users and sessions, site connection and services. The config file named by MG_CONFIG (XML) holds
' the users, feature sources with their classes, layers and maps; sessions live in process memory.
Imports System.Xml.Linq

Namespace OSGeo.MapGuide

    Public Class MapGuideApi
        Friend Shared Config As XElement

        ''' <summary>Loads the config file; a relative path is taken from the application's folder.</summary>
        Public Shared Sub MgInitializeWebTier(ByVal configFile As String)
            Config = XElement.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, configFile))
        End Sub

        Friend Shared Function Cfg() As XElement
            If Config Is Nothing Then Throw New InvalidOperationException("MgInitializeWebTier was not called")
            Return Config
        End Function
    End Class

    Public Class MgUserInformation
        Friend SessionId, UserName, Password As String

        Public Sub New(ByVal sessionId As String)
            Me.SessionId = sessionId
        End Sub

        Public Sub New(ByVal userName As String, ByVal password As String)
            Me.UserName = userName
            Me.Password = password
        End Sub
    End Class

    Public Class MgSite
        Private Shared ReadOnly Sessions As New HashSet(Of String)
        Private _user As MgUserInformation

        ''' <summary>Checks a session id the site created, or a user name and password from the config.</summary>
        Friend Shared Sub Authenticate(ByVal user As MgUserInformation)
            If user.SessionId IsNot Nothing Then
                SyncLock Sessions
                    If Sessions.Contains(user.SessionId) Then Return
                End SyncLock
                Throw New UnauthorizedAccessException("Session has expired or is unknown: " & user.SessionId)
            End If
            For Each u As XElement In MapGuideApi.Cfg().Elements("User")
                If u.@name = user.UserName AndAlso u.@password = If(user.Password, "") Then Return
            Next
            Throw New UnauthorizedAccessException("Authentication failed for user " & user.UserName)
        End Sub

        Public Sub Open(ByVal userInfo As MgUserInformation)
            Authenticate(userInfo)
            _user = userInfo
        End Sub

        Public Function CreateSession() As String
            If _user Is Nothing Then Throw New InvalidOperationException("The site is not open")
            Dim id As String = Guid.NewGuid().ToString() & "_en"
            SyncLock Sessions
                Sessions.Add(id)
            End SyncLock
            Return id
        End Function
    End Class

    Public Class MgServiceType
        Public Const ResourceService As Integer = 0
        Public Const FeatureService As Integer = 2
    End Class

    Public Class MgService
    End Class

    Public Class MgResourceService
        Inherits MgService
    End Class

    Public Class MgSiteConnection
        Private _open As Boolean

        Public Sub Open(ByVal userInfo As MgUserInformation)
            MgSite.Authenticate(userInfo)
            _open = True
        End Sub

        Public Function CreateService(ByVal serviceType As Integer) As MgService
            If Not _open Then Throw New InvalidOperationException("The site connection is not open")
            Select Case serviceType
                Case MgServiceType.ResourceService : Return New MgResourceService()
                Case MgServiceType.FeatureService : Return New MgFeatureService()
            End Select
            Throw New ArgumentException("Unknown service type " & serviceType)
        End Function
    End Class

    Public Class MgResourceIdentifier
        Private ReadOnly _id As String

        Public Sub New(ByVal resourceId As String)
            _id = resourceId
        End Sub

        Public Overrides Function ToString() As String
            Return _id
        End Function
    End Class

End Namespace
