<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Login.aspx.vb" Inherits="Assignment2_WebAppDevelopment.Login" %>
<%@ Register Src="~/Account/OpenAuthProviders.ascx" TagPrefix="uc" TagName="OpenAuthProviders" %>
<!DOCTYPE html>
<html>
<head><title>Log in</title></head>
<body>
<form runat="server">
    <h2>Log in</h2>
    <p><asp:Literal runat="server" ID="FailureText" /></p>
    <p><label for="UserName">User name</label> <asp:TextBox runat="server" ID="UserName" />
        <asp:RequiredFieldValidator runat="server" ControlToValidate="UserName" ErrorMessage="Required" /></p>
    <p><label for="Password">Password</label> <asp:TextBox runat="server" ID="Password" TextMode="Password" />
        <asp:RequiredFieldValidator runat="server" ControlToValidate="Password" ErrorMessage="Required" /></p>
    <asp:Button runat="server" OnClick="LogIn_Click" Text="Log in" />
    <p><a href="/Account/Register">Register</a> if you don't have a local account.</p>
    <uc:OpenAuthProviders runat="server" />
</form>
</body>
</html>
