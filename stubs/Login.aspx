<%-- Stand-in for the hospital's sign-in service, which this project does not hold: any user name signs in. --%>
<%@ Page Language="VB" %>
<%
    If Request("user") <> "" Then
        Session("UserID") = Request("user")
        Response.Redirect(If(Request("ReturnUrl"), "~/insurance_reimbursment.aspx"))
    End If
%>
<!DOCTYPE html>
<html><body>
<form method="post">User name <input name="user" /> <button type="submit">Sign in</button></form>
</body></html>
