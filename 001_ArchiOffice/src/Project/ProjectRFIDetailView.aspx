<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectRFIDetailView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectRFIDetailView</title>
<script type="text/javascript">
  // The RFI just saved or picked is the one the detail frame shows.
  function RefreshbottomGrid(projectId, rfiId) {
    document.getElementById('hdn_RFIID').value = rfiId;
    document.getElementById('frameDetail').src = 'ProjectRFIDetail.aspx?Page=Project&Project_ID=' + encodeURIComponent(projectId) + '&RFI_ID=' + encodeURIComponent(rfiId);
  }
</script></head>
<body>
<form id="TransactionDetailFrm" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" OnClientClick="location.href='../ListForms/RFIList.aspx'; return false;" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" OnClientClick="location.href='../Search/RFISearch.aspx'; return false;" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtfilterRFITo" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtfilterRFIFrom" runat="server" AutoPostBack="true" />
  <ao:MonoDataGrid ID="gridRFI" runat="server" AutoGenerateColumns="true" />
  <asp:RadioButtonList ID="creditaccountlst" runat="server" />
  <asp:HiddenField ID="hidden1" runat="server" />
  <asp:HiddenField ID="hdnDelRfi" runat="server" />
  <asp:HiddenField ID="hdnDelRfiall" runat="server" />
  <asp:HiddenField ID="hdn_RFIID" runat="server" />
  <asp:HiddenField ID="hdnModule" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <iframe id="frameDetail" name="frameDetail"></iframe>
</form>
</body>
</html>
