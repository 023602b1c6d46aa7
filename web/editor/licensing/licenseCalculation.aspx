<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_licensing_licenseCalculation" MasterPageFile="~/editor/builder/mp_editor.master" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <telerik:RadComboBox ID="cmb_customers" runat="server" />
    <telerik:RadComboBox ID="cmb_schemes" runat="server" />
    <asp:Button ID="btn_get" runat="server" Text="Calculate" OnClientClick="if(!checkInputs()) return false;" UseSubmitBehavior="false" />
    <asp:Table ID="tbl_pdfResults" runat="server" />
    <div id="div_results" runat="server"></div>
    <div id="div_licenseCalculation_console" runat="server"></div>
</asp:Content>
