<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_licensing_licensePricing" MasterPageFile="~/editor/builder/mp_editor.master" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <asp:HiddenField ID="hid_schemeGUID" runat="server" />
    <asp:HiddenField ID="hid_customerGUID" runat="server" />
    <div id="div_licenseSchemes" runat="server"></div>
    <asp:Button ID="btn_dummy" runat="server" Text="Show prices" />
    <div id="div_licensePricing" runat="server"><telerik:RadGrid ID="rGrid" runat="server" /></div>
    <div id="div_datePicker" runat="server"><telerik:RadMonthYearPicker ID="rCal_CalculationStart" runat="server" /></div>
</asp:Content>
