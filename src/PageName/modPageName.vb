Namespace PageName
''' <summary>
''' Page collection
''' </summary>
Module modPageName

    '------------------------------PR Page------------------------------'
    ''' <summary>
    ''' PR_TRX_LIST.aspx page name
    ''' </summary>
    Public Const PR_TRX_LIST As String = "PR_Trx_List.aspx"

    ''' <summary>
    ''' PR_TRX_CARD.aspx page name
    ''' </summary>
    Public Const PR_TRX_CARD As String = "PR_Trx_Card.aspx"

    '------------------------------Map Marker Page------------------------------'
    ''' <summary>
    ''' MAP_MARKER_LIST.aspx page name
    ''' </summary>
    Public Const MAP_MARKER_LIST As String = "Map_Marker_List.aspx"

    ''' <summary>
    ''' MAP_MARKER_CARD.aspx page name
    ''' </summary>
    Public Const MAP_MARKER_CARD As String = "Map_Marker_Card.aspx"

    '------------------------------Congestion Page------------------------------'
    ''' <summary>
    ''' Congestion_Management_List.aspx page name
    ''' </summary>
    Public Const CONGEST_LIST As String = "Congestion_Management_List.aspx"

    ''' <summary>
    ''' Congestion_Management_Card.aspx page name
    ''' </summary>
    Public Const CONGEST_CARD As String = "Congestion_Management_Card.aspx"

End Module
End Namespace
