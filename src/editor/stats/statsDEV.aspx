<%@ Page Title="" Language="VB" MasterPageFile="~/editor/builder/mp_popup.master" AutoEventWireup="false" CodeBehind="statsDEV.aspx.vb" Inherits="editor_stats_statsDEV" %>
<asp:Content ContentPlaceHolderID="cph_01" runat="server">
    <style>
        .div_table { display:table; width:100%; }
        .div_table_cell { display:table-cell; vertical-align:top; }
    </style>
    <asp:HiddenField runat="server" ID="hid_schemeGUID" />
    <div class="div_table">
        <div class="div_table_cell"><telerik:RadGrid runat="server" ID="rGrid" /></div>
        <div class="div_table_cell"><div runat="server" id="div_chart" style="width:97%; height:600px; margin:0 auto;"></div></div>
    </div>
</asp:Content>
