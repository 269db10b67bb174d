''' <summary>The page's general functions: dates, the log file and the session check.</summary>
Public Class GenFunction
    ''' <summary>The value, a Date or a date's text in the current culture, written in the given pattern.</summary>
    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
        Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads the text in exactly the given pattern into dateValue; text that does not fit leaves it as it was.</summary>
    Public Sub ConvertToDate(ByVal text As String, ByRef dateValue As Date, ByVal format As String)
        Dim parsed As Date
        If Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            dateValue = parsed
        End If
    End Sub

    ''' <summary>Appends the time, the message and the exception to the log file that the LogFile setting names.</summary>
    Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userName As String, ByVal screen As String)
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings("LogFile"))
        IO.File.AppendAllText(path, Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub

    ''' <summary>Sends a request with no signed-in user to the sign-in page, which comes back to the page asked for.</summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session("UserName") Is Nothing Then
            context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
        End If
    End Sub
End Class
