<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.DocumentsSearch" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>DocumentsSearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" />
  <asp:Label ID="lblheadin" runat="server" />
  <asp:Panel ID="PanelTop" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" />
  <asp:Button ID="Button2" runat="server" />
  <asp:Panel ID="pnlmain" runat="server">
    <asp:Panel ID="leftPanelSubmittalssSearch" runat="server">
      <asp:Label ID="lblProjNo" runat="server" />
      <asp:Label ID="lblProjNm" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtproject_number_ft" runat="server" />
      <asp:TextBox ID="txtproject_name_ft" runat="server" />
      <asp:Label ID="lblContact" runat="server" Text="Contact Name" />
      <asp:TextBox ID="txtcontact_name_ft" runat="server" />
      <asp:Label ID="lblViewedBy" runat="server" Text="User Name" />
      <asp:TextBox ID="txtclc_user_name_ft" runat="server" />
      <asp:Label ID="lblTitle" runat="server" Text="Title" />
      <asp:TextBox ID="txttitle" runat="server" />
      <asp:Label ID="lblDesc" runat="server" Text="Description" />
      <asp:TextBox ID="txtdescription" runat="server" />
      <asp:Label ID="lblFindPath" runat="server" Text="File Path" />
      <asp:TextBox ID="txtclc_file_path" runat="server" />
      <asp:Label ID="lblFileNm" runat="server" />
      <asp:Label ID="lblFileExt" runat="server" />
      <asp:Label ID="lblFileType" runat="server" Text="File Name" />
      <asp:TextBox ID="txtfile_name" runat="server" />
      <asp:TextBox ID="txtclc_file_ext" runat="server" />
      <asp:TextBox ID="txtclc_file_type" runat="server" />
      <asp:Label ID="lblCreateDate" runat="server" />
      <asp:Label ID="lblBy" runat="server" Text="Create Date" />
      <asp:TextBox ID="txtcreate_date" runat="server" />
      <asp:TextBox ID="txtcclc_user_name_ft" runat="server" />
      <asp:Label ID="lblModDate" runat="server" />
      <asp:Label ID="lblModifBy" runat="server" Text="Modify Date" />
      <asp:TextBox ID="txtmodify_date" runat="server" />
      <asp:TextBox ID="txtmclc_user_name_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="rightPanelDocumentssSearch" runat="server">
      <asp:Label ID="LblEmail" runat="server" />
      <asp:Label ID="lblSentOn" runat="server" Text="Email Sent On" />
      <asp:TextBox ID="txtemail_sent_on_ft" runat="server" />
      <asp:Label ID="lblTo" runat="server" Text="Email To" />
      <asp:TextBox ID="txtemail_to_ft" runat="server" />
      <asp:Label ID="lblFrom" runat="server" Text="Email From" />
      <asp:TextBox ID="txtemail_from_ft" runat="server" />
      <asp:Label ID="lblCC" runat="server" Text="Email Cc" />
      <asp:TextBox ID="txtemail_cc_ft" runat="server" />
      <asp:Label ID="lblBCC" runat="server" Text="Email Bcc" />
      <asp:TextBox ID="txtemail_bcc_ft" runat="server" />
      <asp:Label ID="lblSub" runat="server" Text="Email Subject" />
      <asp:TextBox ID="txtemail_subject_ft" runat="server" />
      <asp:Label ID="lblBody" runat="server" Text="Email Text Body" />
      <asp:TextBox ID="txtemail_text_body_ft" runat="server" />
      <asp:Label ID="lblAttached" runat="server" Text="Filename Original" />
      <asp:TextBox ID="txtfilename_original_ft" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="bottomPanel" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
  <asp:Panel ID="crInfocontainer" runat="server" />
</form>
</body>
</html>
