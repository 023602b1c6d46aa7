<%@ Page Language="C#" AutoEventWireup="false" Inherits="editor_phone_params_schemes" MasterPageFile="~/editor/builder/mp_editor.master" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<%@ Register Assembly="App" Namespace="ASP" TagPrefix="uc" %>
<asp:Content ID="Content1" ContentPlaceHolderID="cph_01" runat="server">
    <asp:HiddenField ID="hid_schemeGUID" runat="server" />
    <asp:HiddenField ID="hid_AlphaIndex" runat="server" />
    <asp:HiddenField ID="hid_AgentGUID" runat="server" />
    <asp:HiddenField ID="hid_ExportSchemeGUID" runat="server" />
    <table style="width:100%">
        <tr>
            <td><uc:editor_builder_alphaindex_ascx ID="alphaIndex" runat="server" /></td>
            <td id="td_brands" runat="server"><asp:ImageButton ID="btn_Brands" runat="server" /></td>
            <td id="td_agents" runat="server"><asp:DropDownList ID="dd_Agents" runat="server" /></td>
            <td id="td_forSuperAdmin" runat="server"></td>
        </tr>
    </table>
    <telerik:RadGrid ID="rGrid" runat="server" />
    <table id="tbl_DuplicateScheme" runat="server" style="display:none">
        <tr><td id="td_DuplicateSchemeDesc" runat="server"></td></tr>
        <tr><td><asp:RadioButtonList ID="rad_DuplicateScheme" runat="server" /></td></tr>
        <tr><td><asp:ImageButton ID="btn_DuplicateScheme" runat="server" /></td></tr>
    </table>
</asp:Content>
