' Holds the shared database handles, settings, format strings and enums used across the site, plus
' a helper that reloads the window that opened the current page. The three Database objects are
' created from named connection entries when the module is first used. The VmsDAO queries go
' through db.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Configuration
Imports System
Imports System.Reflection
Imports System.Data.Common
Imports System.Web.UI
Module modMain
    Public db As Database = DatabaseFactory.CreateDatabase("LLM2")
    Public webDB As Database = DatabaseFactory.CreateDatabase("WEBDB_CONN")
    Public dpDB As Database = DatabaseFactory.CreateDatabase("DPDB_CONN")
    Public MAPTYPE As String
    Public Const VMS_ROOT_FOLDER_KEY As String = "vmsRootFolder"
    ''' <summary>
    ''' Read from appSettings once at module start, and Nothing when the key is missing.
    ''' </summary>
    Public vmsRootFolder As String = ConfigurationManager.AppSettings(VMS_ROOT_FOLDER_KEY)
    Public Const VMS_PAGE_DURATION As String = "vmsPageDuration"
    ''' <summary>
    ''' The setting key names sit beside their defaults, but only the root folder is read from
    ''' configuration in this module, so these fields hold 5, 60000 and True.
    ''' </summary>
    Public vmsPageDuration As Integer = 5
    Public Const VMS_REFRESH_INTERVAL As String = "vmsRefreshInterval"
    Public vmsRefreshInterval As Integer = 60000
    Public Const VMS_AUTO_REFRESH As String = "vmsAutoRefresh"
    Public vmsAutoRefresh As Boolean = True
    ''' <summary>
    ''' VmsMessage splits its Message text on this character to get page ids.
    ''' </summary>
    Public Const TRAFFIC_DATA_DELIMITER As String = "|"
    Public Const VMS_CHARACTER_FOLDER As String = "Character"
    Public Const VMS_PICTOGRAM_FOLDER As String = "Pictogram"
    Public Const VMS_EMPTY_MESSAGE_FOLDER As String = "EmptyMessage"
    Public Const VMS_WIGWAG_DURATION As Integer = 500
    ''' <summary>
    ''' VmsDAO.GetVmsProperty matches these three codes against EQUIP_PROPERTY_CODE.
    ''' </summary>
    Public Const VMS_PROPERTY_LOCATION_ID As String = "LOCATION"
    Public Const VMS_PROPERTY_LOCALE_NAME_ID As String = "LOCALE_NAME"
    Public Const VMS_PROPERTY_VMS_TYPE_ID As String = "VMS_TYPE"
    Public Const ALARM_STATTUS_RECOVERED As String = "RECOVERED"
    ''' <summary>
    ''' This Oracle date mask and the .NET DATE_FORMAT below describe the same 24-hour
    ''' day-month-year layout, one for SQL and one for formatting in code.
    ''' </summary>
    Public Const DATETIME_ORA_DEFAULT_FORMAT As String = "DD-MON-YYYY HH24:MI:SS"
    Public Const SESSION_USERNAME_KEY As String = "USERNAME"
    Public Const DATE_FORMAT As String = "dd-MMM-yyyy HH:mm:ss"
    Public Const APP_NAME As String = "i.tac"

#Region "Enum"

    Public Enum ReturnStatus
        CI_OK = 0
        CI_Fail = -1
    End Enum
    Public Enum RecordAction
        [NEW] = 0
        EDIT = 1
        VIEW = 2
    End Enum

    Public Enum SaveType
        Save = 1
        SaveAndNew = 2
        SaveAndClose = 3
    End Enum

    ''' <summary>
    ''' VmsMessage.WigwagOption is an Integer, so it compares with these values as 0, 1 and 2.
    ''' </summary>
    Public Enum WigwagOption
        WigwagOff = 0
        WigwagFlash = 1
        WigwagWigwag = 2
    End Enum

#End Region

    ''' <summary>
    ''' The Guid key is new on each call, so repeated calls register separate scripts. The script
    ''' runs after the UpdatePanel's postback and calls Reload on window.opener.
    ''' </summary>
    Public Function RefreshParentWindow(ByVal up As UpdatePanel) As Integer
        Dim strScript As String = "window.opener.Reload();"
        System.Web.UI.ScriptManager.RegisterStartupScript(up, up.GetType(), Guid.NewGuid().ToString(), strScript, True)
    End Function

End Module
