Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace Cylaza.Mediware.CAS.Core

    Public Class GenFunction

        ' A request without a signed-in user goes to the sign-in page, which returns to it.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") Is Nothing Then
                ' Encoding RawUrl keeps the page's own query, such as VisitNo=V1&Pt_no=P1, inside
                ' the one ReturnUrl value instead of splitting it into further parameters.
                context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal userCode As String, ByVal moduleName As String)
            Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            Directory.CreateDirectory(folder)
            ' Each call appends one entry: the time, user, module and message on a line, then the
            ' exception text and a newline; the App_Data folder is made first when it is missing.
            File.AppendAllText(Path.Combine(folder, "ErrorLog.txt"),
                String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2} {3}{4}{5}{4}", DateTime.Now, userCode, moduleName, message, Environment.NewLine, ex))
        End Sub

        Public Function ConvertToDate(ByVal value As String, ByRef result As Date, ByVal format As String) As Boolean
            ' Only the exact format parses, under invariant culture: with dd/MM/yyyy, 15/12/2026
            ' succeeds while 2026-12-15 returns False.
            Return Date.TryParseExact(value, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function

    End Class

End Namespace
