Imports System.Globalization

Partial Public Class TestCongestion
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try
            ' The PL/SQL block reads the GEOMETRY dimension info from the spatial metadata, clips
            ' the segment with the given FID between KM_FROM and KM_TO with
            ' SDO_LRS.CLIP_GEOM_SEGMENT, then inserts the clipped geometry as a new row carrying
            ' the congestion status.
            Dim sql As String = "DECLARE geom_segment MDSYS.SDO_GEOMETRY; dim_array MDSYS.SDO_DIM_ARRAY; BEGIN SELECT m.sdo_diminfo into dim_array from MDSYS.SDO_GEOM_METADATA_TABLE m WHERE m.sdo_table_name = 'JALAN_LEBUHRAYA_WGS' AND m.sdo_column_name = 'GEOMETRY'; SELECT SDO_LRS.CLIP_GEOM_SEGMENT(geometry, dim_array, :KM_FROM, :KM_TO) into geom_segment FROM llmmap.jalan_lebuhraya_wgs WHERE fid = :FID; INSERT INTO llmmap.jalan_lebuhraya_wgs (CLASSID, REVISIONNUMBER, GEOMETRY, NAMA_JALAN, FID, BULKCOPY_ID, CONGESTION_STATUS) values(4, 0, geom_segment,:NAMA_JALAN, :FID, :BULKCOPY_ID, :CONGESTION_LEVEL_CODE); END;"
            ' Numbers are parsed and reformatted in the invariant culture, so 12.5 stays 12.5 on
            ' any server locale; non-numeric input throws and is reported by the Catch.
            sql = sql.Replace(":BULKCOPY_ID", Long.Parse(txtId.Text, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            sql = sql.Replace(":KM_FROM", Decimal.Parse(txtKmFrom.Text, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            sql = sql.Replace(":KM_TO", Decimal.Parse(txtKmTo.Text, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            ' The congestion code is inserted as a quoted literal with single quotes doubled.
            sql = sql.Replace(":CONGESTION_LEVEL_CODE", "'" & txtCongestLevel.Text.Replace("'", "''") & "'")
            ' Replace changes every occurrence, so the same FID of 3 is used both to select the
            ' source segment and in the inserted row.
            sql = sql.Replace(":FID", "3")
            sql = sql.Replace(":NAMA_JALAN", "'aaa'")
            db.ExecuteNonQuery(CommandType.Text, sql)

        Catch ex As Exception
            ' JavaScriptStringEncode escapes the message so quotes or line breaks in it stay
            ' inside the alert string.
            Page.ClientScript.RegisterStartupScript(GetType(Page), "error", "<script type='text/javascript'>alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "')</script>")
        End Try
    End Sub

    Protected Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click

    End Sub
End Class
