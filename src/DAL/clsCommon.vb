Imports System.Net

Namespace Global.Daltenor.Web.DAL

    Public Class clsCommon

        ' Reads a camera snapshot (or any file) from the camera server; file:// URLs work too.
        Public Shared Function GetBytesFromUrl(ByVal url As String) As Byte()
            Using client As New WebClient()
                Return client.DownloadData(url)
            End Using
        End Function

        ' True when the snapshot of this kind ("WEB": the page-sized one the URL names) can be read
        ' and is a picture; a missing, empty or broken file gives False.
        Public Shared Function IsCamImageValid(ByVal url As String, ByVal kind As String) As Boolean
            Try
                Using ms As New IO.MemoryStream(GetBytesFromUrl(url)), img As Drawing.Image = Drawing.Image.FromStream(ms)
                    Return img.Width > 0
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
