<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ReportsCustomInvoices" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ReportsCustomInvoices</title>
<script type="text/javascript">
  // A changed "Added" box marks its row, so Save adds or removes only the rows the user changed.
  function fpSetRowChangedState(chk) { var row = chk.parentNode.parentNode; var h = row.querySelector('input[type=hidden]'); if (h) { h.value = 'RowChanged'; } return true; }
</script>
</head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" OnClientClick="__doPostBack('lnkSave', ''); return false;" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
  <asp:Label ID="lblCustomReports" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="Add a file" OnClientClick="document.getElementById('pnlAddFile').style.display = 'block'; return false;" />
  <div id="pnlReportPanel" runat="server"></div>
  <asp:DataGrid ID="gridInvoices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="pref_document_template_id" Visible="false" />
      <asp:BoundColumn DataField="file_title" Visible="false" />
      <asp:BoundColumn DataField="file_description" Visible="false" />
      <asp:BoundColumn DataField="file_name" Visible="false" />
      <asp:ButtonColumn CommandName="Select" Text="Select" />
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:TemplateColumn HeaderText="Added">
        <ItemTemplate><asp:CheckBox ID="chkIsAdded" runat="server" Checked='<%# Convert.ToString(Eval("IsAdded")) == "1" %>' /></ItemTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Invoice">
        <ItemTemplate>
          <asp:TextBox ID="txtname" runat="server" ReadOnly="true" Text='<%# Eval("file_name") %>' />
          <asp:HiddenField ID="hdnRowChanged" runat="server" />
        </ItemTemplate>
      </asp:TemplateColumn>
      <asp:BoundColumn DataField="IsAdded" Visible="false" />
      <asp:BoundColumn DataField="IsInFolder" Visible="false" />
    </Columns>
  </asp:DataGrid>
  <asp:Panel ID="pnlControls" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txtTitle" runat="server" />
  <asp:Label ID="lblCustomReports3" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" />
  <asp:HiddenField ID="hiddenSearchTable" runat="server" />
  <asp:Label ID="lblCustomReports2" runat="server" />
  <asp:Panel ID="pnlAddFile" runat="server">
    <asp:FileUpload ID="fuFile" runat="server" />
    <asp:Button ID="cmdAddFile" runat="server" Text="Add File" />
    <asp:Button ID="cmdCancelFile" runat="server" Text="Cancel" OnClientClick="document.getElementById('pnlAddFile').style.display = 'none'; return false;" />
  </asp:Panel>
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
