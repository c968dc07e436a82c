<%-- Stand-in for the larger program's sign-in page: takes a hospital code, keeps it as Session("HoCode") and
     returns to the page that sent the visitor. No passwords, no users. start.sh copies it into src/. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Request.HttpMethod = "POST" Then
            Session("HoCode") = Request.Form("HoCode")
            Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/OP/HospitalDashboard.aspx"))
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form method="post">
        <label>Hospital code <input name="HoCode" /></label>
        <button type="submit">Sign in</button>
    </form>
</body>
</html>
