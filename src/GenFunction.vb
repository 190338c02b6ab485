''' <summary>
''' Gives pages shared helpers that work through the current HttpContext and ScriptManager: error
''' logging to a file under App_Data, exact-format date parsing, client script registration and a
''' session check. A request whose session has no UserID is sent to Login.aspx carrying its own URL.
''' </summary>
Public Class GenFunction

    Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception)
        ' Response.Redirect ends the request by aborting the thread: that is no error
        If TypeOf ex Is System.Threading.ThreadAbortException Then Exit Sub
        System.IO.File.AppendAllText(HttpContext.Current.Server.MapPath("~/App_Data/error.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMessage & Environment.NewLine & ex.ToString() & Environment.NewLine)
    End Sub

    Public Function ConvertToDate(ByVal sDate As String, ByRef dtResult As Date, ByVal sFormat As String) As Boolean
        Return Date.TryParseExact(sDate, sFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtResult)
    End Function

    Public Sub RunScript(ByVal objPage As Page, ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' The key joins the time to a random number, so two scripts registered in the same request
        ' get different keys and neither is skipped.
        ScriptManager.RegisterClientScriptBlock(objPage, objPage.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session("UserID") Is Nothing Then
            context.Response.Redirect("~/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
        End If
    End Sub

End Class
