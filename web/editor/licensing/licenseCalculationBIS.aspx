<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_licensing_licenseCalculationBIS" MasterPageFile="~/editor/builder/mp_editor.master" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <asp:DropDownList ID="dd_customers" runat="server" />
    <asp:DropDownList ID="dd_schemes" runat="server" />
    <asp:Button ID="btn_get" runat="server" Text="Calculate" />
    <asp:HiddenField ID="hid_date" runat="server" />
    <div id="div_results" runat="server"></div>
    <div id="div_licenseCalculation_console" runat="server"></div>
</asp:Content>
