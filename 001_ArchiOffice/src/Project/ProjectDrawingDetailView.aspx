<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectDrawingDetailView" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ProjectDrawingDetailView</title></head>
<body>
<form id="Form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:LinkButton ID="LnkDel" runat="server" Text="LnkDel" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" OnClientClick="location.href='../ListForms/DrawingList.aspx'; return false;" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="lnkfind" OnClientClick="location.href='../Search/DrawingSearch.aspx'; return false;" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txtFilterFrom" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txtFilterTo" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label10" runat="server" />
  <asp:DropDownList ID="ddlfilterCreatedBy" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlfilterStatus" runat="server" AutoPostBack="true" />
  <ao:MonoDataGrid ID="gridDrawing" runat="server" AutoGenerateColumns="true" />
  <asp:Label ID="Label11" runat="server" />
  <asp:Button ID="donBtn" runat="server" Text="donBtn" />
  <asp:DropDownList ID="ddlprojectContact" runat="server" />
  <asp:Button ID="btnContactSearch" runat="server" Text="btnContactSearch" />
  <asp:Button ID="btnAddAllContact" runat="server" Text="btnAddAllContact" />
  <asp:Button ID="btnAddContact" runat="server" Text="btnAddContact" />
  <asp:HiddenField ID="hdn_drawingID" runat="server" />
  <asp:HiddenField ID="hdndel" runat="server" />
  <asp:HiddenField ID="hdndelall" runat="server" />
  <asp:HiddenField ID="hdnModule" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <iframe id="frameDetail" name="frameDetail"></iframe>
  <script>
    // The record itself is edited in the detail page, with this page's query string; the page's code
    // asks for it again (RefreshbottomGrid) after a load, a filter or a delete.
    function RefreshbottomGrid(projectId) { document.getElementById('frameDetail').src = 'ProjectDrawingDetail.aspx' + location.search; }
    RefreshbottomGrid();
  </script>
</form>
</body>
</html>
