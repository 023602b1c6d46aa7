<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_licensing_licenseKeys" MasterPageFile="~/editor/builder/mp_editor.master" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <asp:HiddenField ID="hid_gridExpands" runat="server" />
    <asp:HiddenField ID="hid_guid" runat="server" />
    <div id="div_filter" runat="server">
        <asp:Label ID="lbl_FilterSchemes" runat="server" /> <asp:DropDownList ID="dd_FilterSchemes" runat="server" />
        <asp:Label ID="lbl_FilterCustomerNumber" runat="server" /> <asp:TextBox ID="tBox_FilterCustomerNumber" runat="server" />
        <asp:Label ID="lbl_FilterInvoiceNumber" runat="server" /> <asp:TextBox ID="tBox_FilterInvoiceNumber" runat="server" />
        <asp:Label ID="lbl_FilterLicenseKey" runat="server" /> <asp:TextBox ID="tBox_FilterLicenseKey" runat="server" />
        <asp:Label ID="lbl_FilterPhoneID" runat="server" /> <asp:TextBox ID="tBox_FilterPhoneID" runat="server" />
        <asp:RadioButtonList ID="rad_TestKey" runat="server" />
        <asp:ImageButton ID="btn_FilterSet" runat="server" /> <asp:ImageButton ID="btn_FilterClear" runat="server" />
    </div>
    <div id="div_stats" runat="server">Statistics</div>
    <div id="div_datePicker" runat="server" style="display:none"><telerik:RadCalendar ID="rCal_ValidUntil" runat="server" /></div>
    <telerik:RadGrid ID="rGrid" runat="server" />
</asp:Content>
