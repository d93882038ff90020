<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectDocumentInfoView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Document</title><style>.hide { display: none; }</style>
<script type="text/javascript">
  // Who opened the document: a contact's documents (Page=Contact) or a project's; a removed link is taken from that one.
  window.addEventListener('load', function () {
    var page = /[?&]Page=([^&]*)/i.exec(location.search);
    document.getElementById('hdnopner').value = page ? decodeURIComponent(page[1]).toUpperCase() : '';
  });
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <div id="Links" runat="server"></div>
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txttype" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="lblDocumentPath" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" />
  <asp:Label ID="Label21" runat="server" />
  <asp:Button ID="btnRotateLeft" runat="server" Text="btnRotateLeft" />
  <asp:Button ID="btnRotateHorizontal" runat="server" Text="btnRotateHorizontal" />
  <asp:Button ID="loadThumbnailBtn" runat="server" Text="loadThumbnailBtn" />
  <asp:Button ID="btnRotateVertical" runat="server" Text="btnRotateVertical" />
  <asp:Button ID="btnRotateRight" runat="server" Text="btnRotateRight" />
  <div id="imageDiv" runat="server"></div>
  <asp:Image ID="imgLoadDoc" runat="server" />
  <asp:Button ID="btnLaunch" runat="server" Text="btnLaunch" />
  <asp:Button ID="donBtn4" runat="server" Text="donBtn4" />
  <asp:Button ID="btnDone" runat="server" Text="btnDone" />
  <asp:TextBox ID="txtdate" runat="server" />
  <asp:Label ID="Label22" runat="server" />
  <asp:TextBox ID="txtprojNumber" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:TextBox ID="txtprojName" runat="server" />
  <asp:TextBox ID="txtdocPath" runat="server" />
  <asp:Label ID="Label24" runat="server" />
  <asp:TextBox ID="txtDocName" runat="server" />
  <asp:Label ID="Label25" runat="server" />
  <ao:MonoDataGrid ID="grd_Contacts" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_contact_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" />
      <asp:ButtonColumn CommandName="Delete" Text="Remove" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label26" runat="server" />
  <asp:TextBox ID="txtViewBy" runat="server" />
  <asp:Label ID="Label27" runat="server" />
  <asp:TextBox ID="txtViewOn" runat="server" />
  <asp:ImageButton ID="ImgType" runat="server" AlternateText="ImgType" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" onchange="document.getElementById('hdn_contact').value = this.value;" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="Remove link" OnClientClick="__doPostBack('Link','');return false;" />
  <asp:Button ID="btnBothDoc" runat="server" Text="Remove link and file" OnClientClick="__doPostBack('Both','');return false;" />
  <asp:HiddenField ID="Hidden_Project_Name" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnCallFrom" runat="server" />
  <asp:HiddenField ID="hdnDocDel" runat="server" />
  <asp:HiddenField ID="hdnopner" runat="server" />
  <asp:HiddenField ID="hdnProject_id" runat="server" />
  <asp:HiddenField ID="hdnIsDocExists" runat="server" />
  <asp:HiddenField ID="hdnDocPath" runat="server" />
</form>
</body>
</html>
