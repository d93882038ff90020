<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.NotesList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>NotesList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="notesListFindLink" runat="server" href="../Search/NotesSearch.aspx">notesListFindLink</a>
  <a id="notesListReFindLink" runat="server" href="../Search/NotesSearch.aspx?Refind=true">notesListReFindLink</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintNotelist" runat="server" Text="lnkPrintNotelist" />
  <asp:GridView ID="GrdNotesList" runat="server" AutoGenerateColumns="true" AllowPaging="true" PageSize="15" AllowSorting="true"><Columns><asp:TemplateField><ItemTemplate><asp:HiddenField ID="hdnnoteid" runat="server" Value='<%# Eval("note_id") %>' /><asp:HiddenField ID="hdnProjectID" runat="server" Value='<%# Eval("project_id") %>' /><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:ImageButton ID="btnEditNote" runat="server" AlternateText="Open" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
</form>
</body>
</html>
