<%-- Sign-in stand-in: the hospital application's own sign-in is not rebuilt here. There is no password. --%>
<%@ Page Language="VB" AutoEventWireup="false" %>
<script runat="server">
    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsPostBack Then Return
        If txtUserCode.Text.Trim() = "" Or txtDoCode.Text.Trim() = "" Then
            lblMessage.Text = "Enter both codes."
        Else
            Session("UserCode") = txtUserCode.Text.Trim()
            Session("DoCode") = txtDoCode.Text.Trim()
            Response.Redirect("EMR/DoctorHome.aspx")
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<body>
    <form id="form1" runat="server">
        User code <asp:TextBox ID="txtUserCode" runat="server" />
        Doctor code <asp:TextBox ID="txtDoCode" runat="server" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" />
        <asp:Label ID="lblMessage" runat="server" />
    </form>
</body>
</html>
