<%@ Page Language="VB" AutoEventWireup="false" MasterPageFile="~/EMR/Doctor.master" CodeBehind="DoctorHome.aspx.vb" Inherits="EMR_DoctorHome" %>
<asp:Content ContentPlaceHolderID="DoctorContentPlaceHolder" runat="server">
    <input type="hidden" id="hdnDefaultRefTransCheck" runat="server" ClientIDMode="Predictable" />
    <input type="hidden" id="hdnStopSlno" runat="server" ClientIDMode="Predictable" />
    <input type="hidden" id="hdnBeingSeenOpt" runat="server" ClientIDMode="Predictable" />
    <input type="hidden" id="hdnTvToken" runat="server" ClientIDMode="Predictable" />
    <input type="hidden" id="hdnNotification" runat="server" ClientIDMode="Predictable" />
    <div id="divTriageI" runat="server" ClientIDMode="Predictable" class="radclass" style="display:none"></div>
    <div id="divTriageO" runat="server" ClientIDMode="Predictable" class="radclass" style="display:none"></div>
    <div id="divTriageW" runat="server" ClientIDMode="Predictable" class="radclass" style="display:none"></div>
    <div id="divTriageD" runat="server" ClientIDMode="Predictable" class="radclass" style="display:none"></div>
    <div id="divTriageE" runat="server" ClientIDMode="Predictable" class="radclass" style="display:none"></div>
    <textarea id="txtRemarks" runat="server" ClientIDMode="Predictable"></textarea>
    <div id="DivExternAdm" runat="server" ClientIDMode="Predictable"></div>
</asp:Content>
