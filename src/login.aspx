<%@ Page Language="C#" Inherits="login" %>
<%-- Stand-in for the back office sign-in and menu: not part of the page "Adjust Ending Stock". --%>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Sign in (stand-in)</title></head>
<body>
    <form id="form1" runat="server">
        <p>Stand-in for the back office sign-in and menu.</p>
        <label>Staff ID <asp:TextBox ID="txtStaffID" runat="server" /></label>
        <label>Language
            <asp:DropDownList ID="ddlLang" runat="server">
                <asp:ListItem Value="1">English</asp:ListItem>
                <asp:ListItem Value="2" Selected="True">ไทย</asp:ListItem>
            </asp:DropDownList>
        </label>
        <asp:Button ID="btnLogin" runat="server" Text="Sign in" />
        <asp:Label ID="lbMessage" runat="server" ForeColor="Red" />
    </form>
</body>
</html>
