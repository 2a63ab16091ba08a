''' <summary>
''' Appends timestamped lines to two log files, one for ordinary messages and one for errors. Both
''' files sit beside the running assembly, and AbsolutePath builds those and other paths in that
''' folder.
''' </summary>
Public Class Helper

    Public Shared Sub Log(ByVal strText As String)
        System.IO.File.AppendAllText(AbsolutePath("logAX.log"), Date.Now.ToString + vbTab + strText + Environment.NewLine)
    End Sub
    Public Shared Sub LogError(ByVal strText As String)
        System.IO.File.AppendAllText(AbsolutePath("logAXErr.log"), Date.Now.ToString + vbTab + strText + Environment.NewLine)
    End Sub

    Public Shared Function AbsolutePath(ByVal strFilename As String) As String
        Dim strPath As String

        strPath = System.Reflection.Assembly.GetExecutingAssembly().Location

        strPath = System.IO.Path.GetDirectoryName(strPath)

        Return System.IO.Path.Combine(strPath, strFilename)

    End Function

End Class
