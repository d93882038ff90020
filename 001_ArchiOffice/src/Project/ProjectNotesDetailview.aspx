<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.ProjectNotesDetailview_aspx" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectNotesDetailview_aspx</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="NotesDetailFrm" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <a id="lnkfind" runat="server" href="../Search/NotesSearch.aspx">lnkfind</a>
  <a id="lnkrefind" runat="server" href="../ListForms/NotesList.aspx">lnkrefind</a>
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:LinkButton ID="lnkPrintNote" runat="server" Text="lnkPrintNote" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtfilterNoteFrom" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtfilterNoteTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="ddlfilterCreatedBy" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label11" runat="server" />
  <asp:DropDownList ID="ddlfilterType" runat="server" AutoPostBack="true" />
  <ao:MonoDataGrid ID="gridNotes" runat="server" AutoGenerateColumns="true" />
  <asp:TextBox ID="txtfilterNoteComment" runat="server" />
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtCreatedDate" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txtCreateTime" runat="server" />
  <asp:LinkButton ID="lnlkAssingProject" runat="server" Text="lnlkAssingProject" />
  <asp:LinkButton ID="lnkbtnviewproject" runat="server" Text="lnkbtnviewproject" />
  <asp:TextBox ID="txtclcprojectnamefull" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:DropDownList ID="ddlNoteType" runat="server" />
  <asp:Label ID="Label20" runat="server" />
  <asp:TextBox ID="txtComments" runat="server" />
  <asp:Label ID="Label1" runat="server" />
  <ao:MonoDataGrid ID="gridContact" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="note_contact_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="lnkDelete" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="company_name" HeaderText="Company" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label4" runat="server" />
  <ao:MonoDataGrid ID="gridDocs" runat="server" AutoGenerateColumns="true" />
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" OnClientClick="document.getElementById('hdn_contact').value = document.getElementById('ddlprojectContact').value; var dd = document.getElementById('ddlprojectContact'); document.getElementById('hdnContactName').value = dd.selectedIndex >= 0 ? dd.options[dd.selectedIndex].text : '';" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnAssignNotesContact" runat="server" />
  <asp:HiddenField ID="hdnAssignNotesDocument" runat="server" />
  <asp:HiddenField ID="hdnDelNotes" runat="server" />
  <asp:HiddenField ID="hdnDelNotesall" runat="server" />
  <asp:HiddenField ID="hdnContactName" runat="server" />
  <asp:HiddenField ID="hdnStoreDocPath" runat="server" />
  <asp:HiddenField ID="hdnEditSecurity" runat="server" />
  <asp:HiddenField ID="hdnModule" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
</form>
</body>
</html>
