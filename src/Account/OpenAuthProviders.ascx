<%@ Control Language="VB" AutoEventWireup="false" CodeBehind="OpenAuthProviders.ascx.vb" Inherits="Assignment2_WebAppDevelopment.OpenAuthProvider" %>
<h3>Use another service to log in</h3>
<asp:ObjectDataSource runat="server" ID="providerSource" TypeName="Assignment2_WebAppDevelopment.OpenAuthProvider" SelectMethod="GetProviderNames" />
<asp:ListView runat="server" ID="providerDetails" DataSourceID="providerSource">
    <LayoutTemplate><p><asp:PlaceHolder runat="server" ID="itemPlaceholder" /></p></LayoutTemplate>
    <ItemTemplate>
        <button type="submit" name="provider" value="<%# HttpUtility.HtmlEncode(Container.DataItem) %>"><%# HttpUtility.HtmlEncode(Container.DataItem) %></button>
    </ItemTemplate>
</asp:ListView>
