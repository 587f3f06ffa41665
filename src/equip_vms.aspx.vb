Imports Daltenor.Congest.VmsDAO

Partial Public Class equip_vms
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These defaults stay in force until LoadGlobal replaces them from the appSettings keys named
    ''' by the constants below.
    ''' </summary>
    Public vmsRootFolder As String = "/Data/VMS/Message/VMS_Root/"
    Public rootDataFolder As String = ""
    Public vmsPageDuration As Integer = 5
    Public vmsRefreshInterval As Integer = 60000
    Public vmsAutoRefresh As Boolean = True

    Public Const VMS_ROOT_FOLDER_KEY As String = "vmsRootFolder"
    Public Const VMS_PAGE_DURATION As String = "vmsPageDuration"
    Public Const VMS_REFRESH_INTERVAL As String = "vmsRefreshInterval"
    Public Const VMS_AUTO_REFRESH As String = "vmsAutoRefresh"

    Public Const TRAFFIC_DATA_DELIMITER As String = "|"
    Public Const VMS_CHARACTER_FOLDER As String = "Character"
    Public Const VMS_PICTOGRAM_FOLDER As String = "Pictogram"
    Public Const VMS_EMPTY_MESSAGE_FOLDER As String = "EmptyMessage"
    Public Const VMS_WIGWAG_DURATION As Integer = 500

    Public Const VMS_PROPERTY_LOCATION_ID As String = "LOCATION"
    Public Const VMS_PROPERTY_LOCALE_NAME_ID As String = "LOCALE_NAME"
    Public Const VMS_PROPERTY_VMS_TYPE_ID As String = "VMS_TYPE"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Settings are read only on the first load, not on postbacks.
            If Not IsPostBack Then
                LoadGlobal()
            End If

            Dim devId As String = Request.Params("Code")
            ' The display control starts out visible and is hidden again only when the lookup
            ' finds nothing to show.
            CtrVDisplayVMSMessage1.Visible = True
            Dim panel As VmsPanelInformation = Daltenor.Congest.VmsDAO.GetVmsPanelInfomation(devId)
            ' A panel whose message has no equipment code counts as nothing to show, the same as a
            ' missing panel.
            If (Not panel Is Nothing AndAlso panel.Message.EquipmentCode IsNot Nothing) Then
                Dim uControl As CtrVDisplayVMSMessage = CType(CtrVDisplayVMSMessage1, CtrVDisplayVMSMessage)
                uControl.DisplayMessage(panel)
            Else
                CtrVDisplayVMSMessage1.Visible = False
            End If
        Catch ex As Exception
            ' Any failure in the lookup or in the display control shows up as an error box inside
            ' UpdatePanel1 instead of failing the page.
            Daltenor.Web.Framework.MsgBox.Show(UpdatePanel1, ex.Message, Daltenor.Web.Framework.MsgBox.MessageType.Error)
        End Try

    End Sub

    Private Sub LoadGlobal()
        Try
            ' The four reads share one Try, so when one fails, it and every read after it keep
            ' their earlier values and the error is dropped. The auto-refresh text must convert to
            ' a Boolean, such as True or False, and the duration and interval texts must convert
            ' to integers.
            vmsRootFolder = System.Configuration.ConfigurationManager.AppSettings(VMS_ROOT_FOLDER_KEY)
            vmsAutoRefresh = System.Configuration.ConfigurationManager.AppSettings(VMS_AUTO_REFRESH)
            vmsPageDuration = CType(System.Configuration.ConfigurationManager.AppSettings(VMS_PAGE_DURATION), Integer)
            vmsRefreshInterval = CType(System.Configuration.ConfigurationManager.AppSettings(VMS_REFRESH_INTERVAL), Integer)
        Catch ex As Exception

        End Try
    End Sub

End Class
