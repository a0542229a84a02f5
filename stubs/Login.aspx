<%@ Page Language="VB" %>
<%-- Stand-in for the program's sign-in page, which is not among these files: it asks for the
     hospital code, keeps it in Session("HoCode") and goes on to SearchPatients.aspx. --%>
<script runat="server">
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If IsPostBack AndAlso txtHoCode.Text.Trim() <> "" Then
            Session("HoCode") = txtHoCode.Text.Trim()
            Response.Redirect("SearchPatients.aspx")
        End If
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form runat="server">
        Hospital code: <asp:TextBox ID="txtHoCode" runat="server" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" />
    </form>
</body>
</html>
