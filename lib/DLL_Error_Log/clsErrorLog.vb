Imports System.IO

''' <summary>
''' Appends errors to ErrorLog.txt beside the program. Logging never throws.
''' </summary>
Public Class clsErrorLog

    Public Sub errLog(ByVal ex As Exception, ByVal s As String)
        Try
            Dim sPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
            File.AppendAllText(sPath, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & s & " " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
        Catch
        End Try
    End Sub

End Class
