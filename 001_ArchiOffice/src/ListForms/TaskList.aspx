<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.TaskList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>TaskList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintTasklist" runat="server" Text="lnkPrintTasklist" />
  <asp:GridView ID="grddTaskList" runat="server" AutoGenerateColumns="true" AllowPaging="true" PageSize="25" AllowSorting="true"><Columns><asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /> <asp:ImageButton ID="cmd_delete" runat="server" CommandName="deleterow" CommandArgument='<%# Eval("project_task_id") %>' AlternateText="Delete" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
</form>
</body>
</html>
