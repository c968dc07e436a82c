Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web

Public Class GenFunction

    ''' <summary>
    ''' Parsing is exact and uses the invariant culture, so strDate must match strFormat character
    ''' for character. On failure dtResult is left as it was and False is returned, so a caller can
    ''' preload a default into it.
    ''' </summary>
    Public Function ConvertToDate(ByVal strDate As String, ByRef dtResult As Date, ByVal strFormat As String) As Boolean
        Dim dtParsed As Date
        If Date.TryParseExact(strDate, strFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtParsed) Then
            dtResult = dtParsed
            Return True
        End If
        Return False
    End Function

    Public Function GetDateString(ByVal objValue As Object, ByVal strFormat As String) As String
        ' Both Nothing and DBNull give an empty string, so a database column with no value renders
        ' blank instead of making CDate throw.
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
        Return CDate(objValue).ToString(strFormat, CultureInfo.InvariantCulture)
    End Function

    Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strValue1 As String, ByVal strValue2 As String)
        ' Each entry is one line: the local timestamp and the message, followed by the exception
        ' type and message and the two optional values, each added after " | " only when present.
        Dim strLine As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & strMessage
        If ex IsNot Nothing Then strLine &= " | " & ex.GetType().FullName & ": " & ex.Message
        If strValue1 <> "" Then strLine &= " | " & strValue1
        If strValue2 <> "" Then strLine &= " | " & strValue2
        ' Carriage returns and line feeds become spaces so that a multi-line exception message
        ' stays on one log line. The path is the LogFile app setting resolved against the
        ' application base directory.
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("LogFile")), strLine.Replace(vbCr, " ").Replace(vbLf, " ") & Environment.NewLine)
    End Sub

    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        ' Convert.ToString turns a missing session value into an empty string, so an absent HoCode
        ' and an empty one both count as signed out.
        If Convert.ToString(context.Session("HoCode")) = "" Then
            ' Passing True ends the response after the redirect, so nothing after CheckSession
            ' runs for a signed-out visitor. The requested raw URL is URL-encoded into ReturnUrl
            ' so that sign-in can return to it.
            context.Response.Redirect(ConfigurationManager.AppSettings("LoginUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
        End If
    End Sub
End Class
