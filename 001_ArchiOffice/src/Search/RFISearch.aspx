<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.RFISearch" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>RFISearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:Panel ID="PanelTop" runat="server">
    <asp:Label ID="Label7" runat="server" />
    <asp:Button ID="Button1" runat="server" Text="Button1" />
    <asp:Button ID="Button2" runat="server" Text="Button2" />
  </asp:Panel>
  <asp:Panel ID="pnlmain" runat="server">
  <asp:Panel ID="panelRFISearch" runat="server">
    <asp:Label ID="lblprojNo" runat="server" />
    <asp:Label ID="lblProjNm" runat="server" />
    <asp:TextBox ID="txtproject_number_ft" runat="server" />
    <asp:TextBox ID="txtproject_name_ft" runat="server" />
    <asp:Label ID="lblContact" runat="server" />
    <asp:TextBox ID="txtcontact_id_ft" runat="server" />
    <asp:Label ID="lbldateRec" runat="server" />
    <uc:DateTimeRangeSelector ID="drsdate_received" runat="server" />
    <asp:Label ID="lblDueDate" runat="server" />
    <uc:DateTimeRangeSelector ID="drsclc_due_date" runat="server" />
    <asp:Label ID="lblDateRet" runat="server" />
    <uc:DateTimeRangeSelector ID="drsdate_returned" runat="server" />
    <asp:Label ID="lbldesc" runat="server" />
    <asp:TextBox ID="txtdescription" runat="server" />
    <asp:Label ID="lblCreatedate" runat="server" />
    <asp:Label ID="lbyCreatedBy" runat="server" />
    <asp:TextBox ID="txtcreate_date" runat="server" />
    <asp:TextBox ID="txtcreated_by_id" runat="server" />
    <asp:Label ID="lblModifDate" runat="server" />
    <asp:Label ID="lblModifBy" runat="server" />
    <asp:TextBox ID="txtmodify_date" runat="server" />
    <asp:TextBox ID="txtmodified_by_id" runat="server" />
    <asp:HiddenField ID="hdncontact_id_ft" runat="server" />
  </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="btnextend" />
    <asp:Button ID="btnreduce" runat="server" Text="btnreduce" />
    <asp:Button ID="btnsearch" runat="server" Text="btnsearch" />
  </asp:Panel>
</form>
</body>
</html>
