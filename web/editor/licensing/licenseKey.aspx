<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_licensing_licenseKey" MasterPageFile="~/editor/builder/mp_popup.master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <asp:HiddenField ID="hid_GUID" runat="server" />
    <asp:HiddenField ID="hid_update" runat="server" />
    <asp:HiddenField ID="hid_BrandID" runat="server" />
    <asp:HiddenField ID="hid_LicenseDate" runat="server" />
    <table>
        <tr><td><asp:Label ID="lbl_customerNumber" runat="server" /></td><td><asp:Label ID="val_customerNumber" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lbl_invoiceNumber" runat="server" /></td><td><asp:Label ID="val_invoiceNumber" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lbl_licenseKey" runat="server" /></td><td><asp:Label ID="val_licenseKey" runat="server" /> <asp:ImageButton ID="btn_generateCode" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lbl_licenseDate" runat="server" /></td><td><asp:TextBox ID="tbox_licenseDate" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lbl_licenseCounter" runat="server" /></td><td><asp:TextBox ID="tbox_licenseCounter" runat="server" /></td></tr>
        <tr><td><asp:Label ID="lbl_params" runat="server" /></td><td><asp:TextBox ID="tbox_params" runat="server" /></td></tr>
    </table>
    <asp:ImageButton ID="btn_save" runat="server" />
</asp:Content>
