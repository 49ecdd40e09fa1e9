<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Register.aspx.vb" Inherits="Assignment2_WebAppDevelopment.Register" %>
<!DOCTYPE html>
<html>
<head><title>Register</title></head>
<body>
<form runat="server">
    <h2>Register</h2>
    <p><asp:Literal runat="server" ID="ErrorMessage" /></p>
    <p><label for="UserName">User name</label> <asp:TextBox runat="server" ID="UserName" />
        <asp:RequiredFieldValidator runat="server" ControlToValidate="UserName" ErrorMessage="Required" /></p>
    <p><label for="Password">Password</label> <asp:TextBox runat="server" ID="Password" TextMode="Password" />
        <asp:RequiredFieldValidator runat="server" ControlToValidate="Password" ErrorMessage="Required" /></p>
    <p><label for="ConfirmPassword">Confirm password</label> <asp:TextBox runat="server" ID="ConfirmPassword" TextMode="Password" />
        <asp:RequiredFieldValidator runat="server" ControlToValidate="ConfirmPassword" ErrorMessage="Required" />
        <asp:CompareValidator runat="server" ControlToCompare="Password" ControlToValidate="ConfirmPassword" ErrorMessage="The passwords do not match." /></p>
    <asp:Button runat="server" OnClick="CreateUser" Text="Register" />
</form>
</body>
</html>
