<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.DrawingList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>DrawingList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="drawingListFindLink" runat="server" href="../Search/DrawingSearch.aspx">drawingListFindLink</a>
  <a id="drawingListReFindLink" runat="server" href="../Search/DrawingSearch.aspx?Refind=true">drawingListReFindLink</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintDrawinglist" runat="server" Text="lnkPrintDrawinglist" />
  <asp:GridView ID="grddring" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="15" AllowSorting="true"><Columns><asp:BoundField DataField="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField><asp:TemplateField><ItemTemplate><asp:HiddenField ID="hdndrwid" runat="server" Value='<%# Eval("drawing_id") %>' /><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:ImageButton ID="cmd_copyitem" runat="server" AlternateText="Open" /></ItemTemplate></asp:TemplateField><asp:BoundField DataField="drawing_nr" HeaderText="Drawing #" SortExpression="drawing_nr" /><asp:BoundField DataField="title" HeaderText="Title" SortExpression="title" /><asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" /><asp:BoundField DataField="project_name" HeaderText="Project" SortExpression="project_name" /><asp:BoundField DataField="date_issued" HeaderText="Issued" SortExpression="date_issued" /><asp:BoundField DataField="clc_user_Name" HeaderText="By" SortExpression="clc_user_Name" /></Columns></asp:GridView>
</form>
</body>
</html>
