<%@ Page Language="vb" %>
<%-- Stand-in for the hospital system's sign-in page: signs in the user and hospital given, then returns to the page asked for. --%>
<script runat="server">
    Sub SignIn(ByVal sender As Object, ByVal e As EventArgs)
        Session("UserCode") = txtUser.Text
        Session("HoCode") = txtHospital.Text
        Response.Redirect(If(Request("ReturnUrl"), "~/InvestigationPackage.aspx"))
    End Sub
</script>
<html>
<body>
    <form id="SignInForm" runat="server">
        User <asp:TextBox ID="txtUser" runat="server" Text="DOC1" />
        Hospital <asp:TextBox ID="txtHospital" runat="server" Text="H1" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="SignIn" />
    </form>
</body>
</html>
