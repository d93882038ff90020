<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ContactDefaults" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContactDefaults</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style>
<script type="text/javascript">
  // Numbers only (the list of numeric values).
  function NumericOnly(e) { return e.key.length > 1 || /[0-9.]/.test(e.key); }
  // Move a communication or address type: the first row's Move picks it (sort order^id), the second row's Move swaps the two.
  document.addEventListener('click', function (e) {
    var link = e.target.closest('#gridCommunication a, #gridAddress a');
    if (!link || link.textContent != 'Move') return;
    var comm = link.closest('table').id == 'gridCommunication', row = link.closest('tr');
    if (document.getElementById(comm ? 'hdnCommTypesSortOrderFirst' : 'hdnAddressTypesSortOrderFirst').value != '') return;
    var pick = row.cells[comm ? 11 : 2].textContent.trim() + '^' + row.cells[0].textContent.trim();
    if (comm) document.getElementById('hdnCommTypesSortOrderFirst').value = pick;
    else document.getElementById('hdnAddressTypesSortOrderFirst').value = pick;
    e.preventDefault();
    alert('Now click Move on the row to swap with.');
  }, true);
</script></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManagerStartup" runat="server" />
  <asp:Label ID="l1" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:DropDownList ID="DDList" runat="server" AutoPostBack="true"><asp:ListItem Value="2">Contact Types</asp:ListItem><asp:ListItem Value="8">Salutations</asp:ListItem><asp:ListItem Value="18">Communication Types</asp:ListItem><asp:ListItem Value="19">Address Types</asp:ListItem><asp:ListItem Value="20">Check Boxes</asp:ListItem><asp:ListItem Value="6">Payment Terms</asp:ListItem></asp:DropDownList>
  <asp:ImageButton ID="btnUpdate" runat="server" AlternateText="btnUpdate" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <ao:MonoDataGrid ID="gridDefault" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
    </Columns>
  </ao:MonoDataGrid>
  <ao:MonoDataGrid ID="gridCommunication" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="communication_type_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:ImageButton ID="imgcom" runat="server" AlternateText="type" /><asp:HiddenField ID="hndImageType" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="item_image"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="addflag"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Add"><ItemTemplate><asp:CheckBox ID="chkAddFlag" runat="server" Checked='<%# Eval("addflag").ToString() == "1" || Eval("addflag").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="system_type_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDel" runat="server" CommandName="Delete"><asp:Image ID="lnkDelete" runat="server" AlternateText="Delete" /></asp:LinkButton></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:BoundColumn DataField="inUse"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:TemplateColumn>
      <asp:BoundColumn DataField="sort_order"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:ButtonColumn CommandName="Moveupdown" Text="Move" />
    </Columns>
  </ao:MonoDataGrid>
  <ao:MonoDataGrid ID="gridAddress" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="vl_values_id"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="hdnRowChanged" runat="server" /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterDescription" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="sort_order"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:ButtonColumn CommandName="Delete" Text="Delete" />
      <asp:BoundColumn DataField="addflag"><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:ButtonColumn CommandName="Moveupdown" Text="Move" />
      <asp:TemplateColumn HeaderText="Add"><ItemTemplate><asp:CheckBox ID="chkAddFlag" runat="server" Checked='<%# Eval("addflag").ToString() == "1" || Eval("addflag").ToString() == "True" %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <asp:ImageButton ID="btnAddRecord" runat="server" AlternateText="btnAddRecord" />
  <asp:HiddenField ID="hdImageId" runat="server" />
  <asp:HiddenField ID="hdClickedCommunicationId" runat="server" />
  <asp:HiddenField ID="hdnAddressTypesSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnAddressTypesSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnCommTypesSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnCommTypesSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
