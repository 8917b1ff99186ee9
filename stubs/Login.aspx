<%-- Stand-in for the larger program's sign-in page: any user name signs in, and no password is
     asked. It returns to the page that sent the browser here. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Request.Form("user") <> "" Then
            Session("UserName") = Request.Form("user")
            Response.Redirect(Request.QueryString("ReturnUrl"))
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<body>
    <form method="post">User <input name="user" /> <input type="submit" value="Sign in" /></form>
</body>
</html>
