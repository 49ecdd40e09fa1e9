<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Manage.aspx.vb" Inherits="Assignment2_WebAppDevelopment.Manage" %>
<!DOCTYPE html>
<html>
<head><title>Manage Account</title></head>
<body>
<form runat="server">
    <h2>Manage Account</h2>
    <asp:PlaceHolder runat="server" ID="successMessage" Visible="false"><p><%: SuccessMessageText %></p></asp:PlaceHolder>
    <p><asp:Literal runat="server" ID="FailureText" /></p>
    <asp:PlaceHolder runat="server" ID="setPassword" Visible="false">
        <p>You have no local password. Set one to log in without an external login.</p>
        <p><label for="password">Password</label> <asp:TextBox runat="server" ID="password" TextMode="Password" />
            <asp:RequiredFieldValidator runat="server" ControlToValidate="password" ErrorMessage="Required" /></p>
        <p><label for="confirmPassword">Confirm password</label> <asp:TextBox runat="server" ID="confirmPassword" TextMode="Password" />
            <asp:RequiredFieldValidator runat="server" ControlToValidate="confirmPassword" ErrorMessage="Required" />
            <asp:CompareValidator runat="server" ControlToCompare="password" ControlToValidate="confirmPassword" ErrorMessage="The passwords do not match." /></p>
        <asp:Button runat="server" Text="Set Password" OnClick="setPassword_Click" />
    </asp:PlaceHolder>
    <asp:PlaceHolder runat="server" ID="changePasswordHolder" Visible="false">
        <p>You're logged in as <strong><asp:Label runat="server" ID="changePasswordUserName" /></strong>.</p>
        <p><asp:Label runat="server" ID="CurrentPasswordLabel" AssociatedControlID="CurrentPassword">Current password</asp:Label>
            <asp:TextBox runat="server" ID="CurrentPassword" TextMode="Password" />
            <asp:RequiredFieldValidator runat="server" ControlToValidate="CurrentPassword" ErrorMessage="Required" /></p>
        <p><asp:Label runat="server" ID="NewPasswordLabel" AssociatedControlID="NewPassword">New password</asp:Label>
            <asp:TextBox runat="server" ID="NewPassword" TextMode="Password" />
            <asp:RequiredFieldValidator runat="server" ControlToValidate="NewPassword" ErrorMessage="Required" /></p>
        <p><asp:Label runat="server" ID="ConfirmNewPasswordLabel" AssociatedControlID="ConfirmNewPassword">Confirm new password</asp:Label>
            <asp:TextBox runat="server" ID="ConfirmNewPassword" TextMode="Password" />
            <asp:RequiredFieldValidator runat="server" ControlToValidate="ConfirmNewPassword" ErrorMessage="Required" />
            <asp:CompareValidator runat="server" ControlToCompare="NewPassword" ControlToValidate="ConfirmNewPassword" ErrorMessage="The passwords do not match." /></p>
        <asp:Button runat="server" Text="Change password" OnClick="changePassword_Click" />
    </asp:PlaceHolder>
    <h3>Logins</h3>
    <asp:ObjectDataSource runat="server" ID="loginsSource" TypeName="Assignment2_WebAppDevelopment.Manage"
        SelectMethod="GetLogins" DeleteMethod="RemoveLogin" OnObjectCreating="loginsSource_ObjectCreating" />
    <asp:ListView runat="server" DataSourceID="loginsSource" DataKeyNames="LoginProvider,ProviderKey">
        <LayoutTemplate><table><asp:PlaceHolder runat="server" ID="itemPlaceholder" /></table></LayoutTemplate>
        <ItemTemplate>
            <tr><td><%# HttpUtility.HtmlEncode(Eval("LoginProvider")) %></td>
                <td><asp:Button runat="server" Text="Remove" CommandName="Delete" CausesValidation="false" Visible="<%# CanRemoveExternalLogins %>" /></td></tr>
        </ItemTemplate>
    </asp:ListView>
</form>
</body>
</html>
