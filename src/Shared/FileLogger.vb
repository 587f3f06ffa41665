Imports System.IO
Imports System.Web.Hosting

Namespace Global.Daltenor.Shared

    ''' <summary>
    ''' Appends lines "yyyy-MM-dd HH:mm:ss [level] where: text" to a log file. A path such as
    ''' "\Log\Daltenor.Congest.txt" is taken from the site's root folder (the application base
    ''' folder outside a web host); its folder is created when missing.
    ''' </summary>
    Public Class FileLogger

        Private Shared ReadOnly WriteLock As New Object
        Private ReadOnly mPath As String

        Public Sub New(ByVal path As String)
            Dim root As String = If(HostingEnvironment.ApplicationPhysicalPath, AppDomain.CurrentDomain.BaseDirectory)
            mPath = System.IO.Path.Combine(root, path.Replace("\"c, System.IO.Path.DirectorySeparatorChar).TrimStart(System.IO.Path.DirectorySeparatorChar))
        End Sub

        Public Sub WriteLine(ByVal level As Integer, ByVal where As String, ByVal text As String)
            SyncLock WriteLock
                Directory.CreateDirectory(System.IO.Path.GetDirectoryName(mPath))
                File.AppendAllText(mPath, String.Format("{0:yyyy-MM-dd HH:mm:ss} [{1}] {2}: {3}{4}", Now, level, where, text, Environment.NewLine))
            End SyncLock
        End Sub

    End Class

End Namespace
