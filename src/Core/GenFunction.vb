Namespace Cylaza.Sysatro.CAS.Core

    Public Class GenFunction

        ' A session is valid while it holds the hospital code; otherwise the user signs in again.
        Public Sub CheckSession()
            ' A missing Session and a blank HoCode both send the user to sign in; OrElse stops the
            ' Session lookup from running when Session is Nothing, and CStr of a missing key gives
            ' Nothing, which VB's = treats as equal to "".
            Dim oContext As HttpContext = HttpContext.Current
            If oContext.Session Is Nothing OrElse CStr(oContext.Session("HoCode")) = "" Then
                ' Passing True ends the response, so nothing after the call on the page runs for
                ' this request.
                oContext.Response.Redirect("~/Login.aspx", True)
            End If
        End Sub

        ' Appends one dated line to the log file named by the LogFile appSetting.
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sUserID As String, ByVal sPageName As String)
            Dim sPath As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            ' CreateDirectory does nothing when the folder already exists, and makes the first
            ' write succeed when it does not.
            Directory.CreateDirectory(Path.GetDirectoryName(sPath))
            ' ex must not be Nothing, since its type and message are written. The invariant
            ' culture keeps the day/month/year order whatever the server's culture.
            File.AppendAllText(sPath, DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " | " & sMessage & " | " &
                               ex.GetType().FullName & ": " & ex.Message & " | User: " & sUserID & " | Page: " & sPageName & Environment.NewLine)
        End Sub

        Public Sub RunScript(ByVal oPage As Page, ByVal sScript As String, ByVal bAddScriptTags As Boolean)
            ' Each call uses a new Guid as the key, so several scripts registered on one page are
            ' all kept rather than merged as duplicates.
            ScriptManager.RegisterStartupScript(oPage, oPage.GetType(), Guid.NewGuid().ToString("N"), sScript, bAddScriptTags)
        End Sub

        Public Function ConvertToDate(ByVal sText As String, ByRef datResult As DateTime, ByVal sFormat As String) As Boolean
            ' sText must not be Nothing. Trim is needed because DateTimeStyles.None rejects
            ' surrounding spaces; an impossible day such as the 31st of February makes this return
            ' False.
            Return DateTime.TryParseExact(sText.Trim(), sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, datResult)
        End Function

        Public Function GetDateString(ByVal datValue As Date, ByVal sFormat As String) As String
            ' The invariant culture keeps "/" in the format as a literal slash.
            Return datValue.ToString(sFormat, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
