<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="RegisterExternalLogin.aspx.vb" Inherits="Assignment2_WebAppDevelopment.RegisterExternalLogin" %>
<!DOCTYPE html>
<html>
<head><title>Register an external login</title></head>
<body>
<form runat="server">
    <h2>Register with your <%: ProviderName %> account</h2>
    <p><label for="userName">User name</label> <asp:TextBox runat="server" ID="userName" />
        <asp:RequiredFieldValidator runat="server" ControlToValidate="userName" ErrorMessage="Required" /></p>
    <asp:Button runat="server" Text="Log in" OnClick="logIn_Click" />
    <asp:Button runat="server" Text="Cancel" CausesValidation="false" OnClick="cancel_Click" />
</form>
</body>
</html>
