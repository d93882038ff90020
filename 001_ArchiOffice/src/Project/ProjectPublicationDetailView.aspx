<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectPublicationDetailView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectPublicationDetailView</title></head>
<body>
<form id="ProjectTeam" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <ao:MonoDataGrid ID="gridPublications" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_publication_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Publication"><ItemTemplate><asp:TextBox ID="txtPublicationName" runat="server" Text='<%# Eval("publication_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Year"><ItemTemplate><asp:TextBox ID="txtPublicationYear" runat="server" Text='<%# Eval("publication_year") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Use"><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:LinkButton ID="cmd_Delete" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:Label ID="Label5" runat="server" />
  <asp:CheckBox ID="chkUse" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txt_Page" runat="server" />
  <asp:TextBox ID="txt_Title" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txt_Author" runat="server" />
  <asp:LinkButton ID="lnkURL" runat="server" Text="lnkURL" />
  <asp:TextBox ID="txt_Url" runat="server" />
  <asp:Label ID="lbldes" runat="server" />
  <asp:TextBox ID="txt_Des" runat="server" />
  <asp:TextBox ID="txt_PubName" runat="server" />
  <asp:TextBox ID="txt_Year" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:HiddenField ID="hdn_ProjectPublicationID" runat="server" />
  <asp:HiddenField ID="hdnchkUse" runat="server" />
</form>
</body>
</html>
