<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.DocumentsSearch" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Find Documents</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:Label ID="lblheadin" runat="server" />
  <asp:Panel ID="PanelTop" runat="server"></asp:Panel>
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" Text="Button1" />
  <asp:Button ID="Button2" runat="server" Text="Button2" />
  <asp:Panel ID="pnlmain" runat="server">
  <asp:Panel ID="leftPanelSubmittalssSearch" runat="server">
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:Label ID="lblProjNm" runat="server" />
  <asp:TextBox ID="txtproject_number_ft" runat="server" />
  <asp:TextBox ID="txtproject_name_ft" runat="server" />
  <asp:Label ID="lblContact" runat="server" />
  <asp:TextBox ID="txtcontact_name_ft" runat="server" />
  <asp:Label ID="lblViewedBy" runat="server" />
  <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txttitle" runat="server" />
  <asp:Label ID="lblDesc" runat="server" />
  <asp:TextBox ID="txtdescription" runat="server" />
  <asp:Label ID="lblFindPath" runat="server" />
  <asp:TextBox ID="txtclc_file_path" runat="server" />
  <asp:Label ID="lblFileNm" runat="server" />
  <asp:Label ID="lblFileExt" runat="server" />
  <asp:Label ID="lblFileType" runat="server" />
  <asp:TextBox ID="txtfile_name" runat="server" />
  <asp:TextBox ID="txtclc_file_ext" runat="server" />
  <asp:TextBox ID="txtclc_file_type" runat="server" />
  <asp:Label ID="lblCreateDate" runat="server" />
  <asp:Label ID="lblBy" runat="server" />
  <asp:TextBox ID="txtcreate_date" runat="server" />
  <asp:TextBox ID="txtcclc_user_name_ft" runat="server" />
  <asp:Label ID="lblModDate" runat="server" />
  <asp:Label ID="lblModifBy" runat="server" />
  <asp:TextBox ID="txtmodify_date" runat="server" />
  <asp:TextBox ID="txtmclc_user_name_ft" runat="server" />
  </asp:Panel>
  <asp:Panel ID="rightPanelDocumentssSearch" runat="server">
  <asp:Label ID="LblEmail" runat="server" />
  <asp:Label ID="lblSentOn" runat="server" />
  <asp:TextBox ID="txtemail_sent_on_ft" runat="server" />
  <asp:Label ID="lblTo" runat="server" />
  <asp:TextBox ID="txtemail_to_ft" runat="server" />
  <asp:Label ID="lblFrom" runat="server" />
  <asp:TextBox ID="txtemail_from_ft" runat="server" />
  <asp:Label ID="lblCC" runat="server" />
  <asp:TextBox ID="txtemail_cc_ft" runat="server" />
  <asp:Label ID="lblBCC" runat="server" />
  <asp:TextBox ID="txtemail_bcc_ft" runat="server" />
  <asp:Label ID="lblSub" runat="server" />
  <asp:TextBox ID="txtemail_subject_ft" runat="server" />
  <asp:Label ID="lblBody" runat="server" />
  <asp:TextBox ID="txtemail_text_body_ft" runat="server" />
  <asp:Label ID="lblAttached" runat="server" />
  <asp:TextBox ID="txtfilename_original_ft" runat="server" />
  </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="bottomPanel" runat="server">
  <asp:Button ID="btnextend" runat="server" Text="Extend" />
  <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
  <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
  <asp:Panel ID="crInfocontainer" runat="server"></asp:Panel>
</form>
</body>
</html>
