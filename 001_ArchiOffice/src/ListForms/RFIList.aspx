<%@ Page Language="C#" AutoEventWireup="false" Inherits="ElriTec.RFIList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>RFIList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="rfiListFindLink" runat="server" href="../Search/RFISearch.aspx">rfiListFindLink</a>
  <a id="rfiListReFindLink" runat="server" href="../Search/RFISearch.aspx?Refind=true">rfiListReFindLink</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintRFIlist" runat="server" Text="lnkPrintRFIlist" />
  <asp:GridView ID="grid_RFIList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="15" AllowSorting="true"><Columns><asp:BoundField DataField="project_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundField><asp:TemplateField><ItemTemplate><asp:HiddenField ID="hdnRFIuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:HiddenField ID="invoiceid" runat="server" Value='<%# Eval("rfi_id") %>' /><asp:Image ID="selectedrfi" runat="server" AlternateText="Open" /></ItemTemplate></asp:TemplateField><asp:BoundField DataField="clc_due_date" HeaderText="Due" SortExpression="clc_due_date" /><asp:BoundField DataField="project_number" HeaderText="Project #" SortExpression="project_number" /><asp:BoundField DataField="project_name" HeaderText="Project" SortExpression="project_name" /><asp:BoundField DataField="description" HeaderText="Description" SortExpression="description" /></Columns></asp:GridView>
</form>
</body>
</html>
