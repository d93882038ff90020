<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.SubmittalsList" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>SubmittalsList</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:TextBox ID="txtFind" runat="server" />
  <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_return" runat="server" Text="lnk_return" />
  <a id="submittalsListFindLink" runat="server" href="../Search/SubmittalsSearch.aspx">submittalsListFindLink</a>
  <a id="submittalsListReFindLink" runat="server" href="../Search/SubmittalsSearch.aspx?Refind=true">submittalsListReFindLink</a>
  <asp:LinkButton ID="lnkbtnFindAll" runat="server" Text="lnkbtnFindAll" />
  <asp:LinkButton ID="lnkPrintSubmittallist" runat="server" Text="lnkPrintSubmittallist" />
  <asp:GridView ID="GridSubmittalsList" runat="server" AutoGenerateColumns="true" AllowPaging="true" PageSize="15" AllowSorting="true"><Columns><asp:TemplateField><ItemTemplate><asp:HiddenField ID="hdnSubmuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:HiddenField ID="hdnsubmittalid" runat="server" Value='<%# Eval("submittal_id") %>' /><asp:Image ID="selectedsubmittal" runat="server" AlternateText="Open" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
</form>
</body>
</html>
