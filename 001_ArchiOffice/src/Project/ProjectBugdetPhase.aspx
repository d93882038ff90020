<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectBugdetPhase" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectBugdetPhase</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="true" />
  <asp:SqlDataSource ID="SqlDataSource1" runat="server" />
</form>
</body>
</html>
