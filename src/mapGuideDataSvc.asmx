<%@ WebService Language="vb" CodeBehind="mapGuideDataSvc.asmx.vb" Class="Daltenor.Congest.mapGuideDataSvc" %>
