<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ContactEdit" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>ContactEdit</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // The tab pages of the contact (documents, logs, events, projects, misc, invoices, transactions) open in the frame.
  function openContactDetils(page, inner) {
    if (!page) return;
    document.getElementById("ifContact").src = page + (inner ? "?InnerLink=" + encodeURIComponent(inner) : "");
  }
  // The invoice and transaction tabs are shown for a client (an address with the billing flag).
  function ShowInvoiceAndTransactionTabs(show) {
    var ids = ["invoicesTab", "transactiontab"];
    for (var i = 0; i < ids.length; i++) { var e = document.getElementById(ids[i]); if (e) e.style.display = show ? "" : "none"; }
  }
  // The billing, directory, mailing and sync boxes of the selected address tab save at once (ContactAjax).
  function SaveContactBillingCheckbox(objId, contactId) {
    if (!contactId) return;
    var x = new XMLHttpRequest();
    x.open("POST", "../ElriTec/ContactAjax.ashx?operation=SaveContactBillingCheckbox", true);
    x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    x.send("hiddenContactId=" + encodeURIComponent(contactId) + "&ObjId=" + objId + "&objFlag=" + document.getElementById(objId).checked +
      "&selectedtab=" + encodeURIComponent(document.getElementById("hdnSelectedTab").value));
    if (objId == "chkBilling") ShowInvoiceAndTransactionTabs(document.getElementById(objId).checked);
  }
  // An address tab: "#tN" opens tab N, "#cN" deletes it (the update panel posts back); the tab
  // being left is saved first when its fields were edited.
  function selectAddressTab(arg) {
    if (arg.indexOf("#t") == 0) document.getElementById("hdnPreviousTab").value = document.getElementById("hdnSelectedTab").value;
    __doPostBack("UpdatePanel_contact", arg);
  }
  // The name as the code saves it: first|middle|last, and the display name in the locale's
  // format ({firstname}, {lastname}, {first-initial}, {last-initial}, {middle-initial}).
  function fpSetContactName() {
    var v = function (id) { var e = document.getElementById(id); return e ? e.value.trim() : ""; };
    var first = v("txt_firstname"), middle = v("txt_middleintial"), last = v("txt_lastname");
    document.getElementById("hdnClc_Name_Display").value = first + "|" + middle + "|" + last;
    var name = v("hdnContactFormat");
    if (name == "") name = "{firstname} {lastname}";
    name = name.replace("{firstname}", first).replace("{lastname}", last).replace("{first-initial}", first.charAt(0))
      .replace("{last-initial}", last.charAt(0)).replace("{middle-initial}", middle).trim();
    if (name.charAt(0) == ",") name = name.substring(1); else if (name.charAt(name.length - 1) == ",") name = name.substring(0, name.length - 1);
    document.getElementById("hdnFormatedName").value = name;
  }
  // An edited address field is saved when another tab is opened.
  function fpAddressEdited(e) {
    if (e.target.id && e.target.id.indexOf("txt_") == 0) document.getElementById("hdnConfirmTabChange").value = "true";
    fpSetContactName();
  }
  // A communication's type: its description box shows the type's name while empty.
  function clear_default_text(box) {
    var r = box.parentNode; while (r && r.tagName != "TR") r = r.parentNode;
    var type = r ? r.querySelector("select") : null;
    if (type && type.selectedIndex >= 0 && box.value == type.options[type.selectedIndex].text) box.value = "";
  }
  function ChangeImage(type) {
    var r = type.parentNode; while (r && r.tagName != "TR") r = r.parentNode;
    var image = r ? r.querySelector("input[type=image]") : null, text = type.options[type.selectedIndex].text;
    if (image) image.alt = image.title = text;
  }
  // Move: the first row clicked is kept (sort order^communication id), the second posts back
  // and the two swap places.
  function fpMoveComm(button) {
    var first = document.getElementById("hdnSortOrderFirst");
    if (first.value != "") return true;
    var r = button.parentNode; while (r.tagName != "TR") r = r.parentNode;
    first.value = r.cells[8].innerText.trim() + "^" + r.cells[1].innerText.trim();
    return false;
  }
  // Label and envelope: the chosen template's copy (hdndocPath) is filled with the contact.
  function fpPrintTemplate(list, target) {
    document.getElementById("hdndocPath").value = document.getElementById(list).value;
    __doPostBack(target, "");
  }
  // After an async post-back the update panel holds new boxes and tabs.
  function ReassignList() {
    document.getElementById("hdnSortOrderFirst").value = "";
    InitialSetup();
    fpSetContactName();
  }
  // Next (N) or previous (P) contact of the found set (hdnIDcollection: 'id','id',...).
  var fpContactIds = [], fpContactAt = -1;
  function initilize() {
    var all = document.getElementById("hdnIDcollection").value.replace(/'/g, "").split(/[,|]/), current = document.getElementById("hdncurrentID").value;
    fpContactIds = [];
    for (var i = 0; i < all.length; i++) if (all[i].trim() != "") fpContactIds.push(all[i].trim());
    fpContactAt = fpContactIds.indexOf(current);
  }
  function navigate(direction) {
    var at = direction == "P" ? fpContactAt - 1 : fpContactAt + 1;
    if (at < 0 || at >= fpContactIds.length) at = 0;
    if (fpContactIds.length) location.href = "ContactEdit.aspx?ContactId=" + fpContactIds[at];
  }
</script>
</head>
<body>
<form id="contact_detail" runat="server">
  <div id="divMessage"></div>
<asp:ScriptManager ID="ScriptManager_Contact" runat="server" EnablePartialRendering="true" />
  <asp:HiddenField ID="Hidden_chkDirectory" runat="server" />
  <asp:HiddenField ID="Hidden_flag_sync" runat="server" />
  <asp:HiddenField ID="Hidden_chkSync" runat="server" />
  <asp:HiddenField ID="hdnCanLock" runat="server" />
  <asp:HiddenField ID="hdnContactFormat" runat="server" />
  <asp:HiddenField ID="hdnFormatedName" runat="server" />
  <asp:Button ID="btnUpdateTabDetail" runat="server" Text="Update" style="display:none" />
  <asp:HiddenField ID="hdnIsClient" runat="server" />
  <asp:HiddenField ID="hdnClc_Name_Display" runat="server" />
  <asp:HiddenField ID="hdnSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
  <asp:HiddenField ID="hdndocPath" runat="server" />
  <div id="divtabcontent" runat="server"></div>
  <div id="divContactDetail" runat="server"></div>
  <asp:LinkButton ID="lnkName" runat="server" Text="lnkName" />
  <asp:TextBox ID="txt_name" runat="server" />
  <asp:Label ID="lblCompanyPrimary" runat="server" />
  <asp:TextBox ID="txt_company" runat="server" />
  <asp:Label ID="lblTitle" runat="server" />
  <asp:TextBox ID="txt_title" runat="server" />
  <asp:Label ID="lblType" runat="server" />
  <asp:TextBox ID="txt_type" runat="server" />
  <asp:CheckBox ID="chkActive" runat="server" />
  <asp:CheckBox ID="chkOutlook" runat="server" AutoPostBack="true" />
  <asp:CheckBox ID="chkLock" runat="server" />
  <div id="divCommunication" runat="server"></div>
  <div id="div2" runat="server"></div>
  <asp:HiddenField ID="phone_format" runat="server" />
  <asp:HiddenField ID="phone_format_flag" runat="server" />
  <asp:HiddenField ID="phone_ext" runat="server" />
  <asp:Panel ID="Tabs" runat="server" />
  <asp:LinkButton ID="documenttab" runat="server" Text="documenttab" OnClientClick="openContactDetils('Contact_Documents.aspx'); return false;" />
  <asp:LinkButton ID="logsTab" runat="server" Text="logsTab" OnClientClick="openContactDetils('Contact_Log.aspx'); return false;" />
  <asp:LinkButton ID="eventsTab" runat="server" Text="eventsTab" OnClientClick="openContactDetils('Contact_Event.aspx'); return false;" />
  <asp:LinkButton ID="projectTab" runat="server" Text="projectTab" OnClientClick="openContactDetils('Contact_Projects.aspx'); return false;" />
  <asp:LinkButton ID="miscTab" runat="server" Text="miscTab" OnClientClick="openContactDetils('Contact_Miscellaneous.aspx'); return false;" />
  <asp:LinkButton ID="invoicesTab" runat="server" Text="invoicesTab" OnClientClick="openContactDetils('Contact_Invoice.aspx'); return false;" />
  <asp:LinkButton ID="transactiontab" runat="server" Text="transactiontab" OnClientClick="openContactDetils('Contact_Transaction.aspx'); return false;" />
  <asp:Panel ID="pnlContainer" runat="server" />
  <iframe id="ifContact" runat="server" width="100%" height="400"></iframe>
  <asp:Label ID="lblcurrent" runat="server" />
  <asp:Panel ID="pnlBottom" runat="server" />
  <asp:TextBox ID="txtContactNameFull" runat="server" />
  <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
  <asp:LinkButton ID="lnk_save" runat="server" Text="lnk_save" />
  <asp:LinkButton ID="lnknew" runat="server" Text="lnknew" />
  <asp:LinkButton ID="lnkDuplicate" runat="server" Text="lnkDuplicate" />
  <asp:LinkButton ID="lnkdelete" runat="server" Text="lnkdelete" />
  <asp:LinkButton ID="lnkcmd_mylist" runat="server" Text="lnkcmd_mylist" />
  <asp:LinkButton ID="lnkfind" runat="server" Text="Find" OnClientClick="location.href='../Search/ContactSearch.aspx?Page=Contact'; return false;" />
  <asp:LinkButton ID="lnkrefind" runat="server" Text="Found set" OnClientClick="location.href='ContactList.aspx?Page=Contact&requestFromSearch=true'; return false;" />
  <asp:LinkButton ID="lnkfindall" runat="server" Text="Find all" OnClientClick="location.href='ContactList.aspx?Page=Contact&List=FindAll'; return false;" />
  <asp:UpdatePanel ID="UpdatePanel_contact" runat="server"><ContentTemplate>
    <asp:HiddenField ID="hdnTabAddressIds" runat="server" />
    <asp:HiddenField ID="hdnTabName" runat="server" />
    <asp:HiddenField ID="hdnTabCount" runat="server" />
    <asp:HiddenField ID="hdnSelectedTab" runat="server" />
    <asp:HiddenField ID="hdnCurrentAddressID" runat="server" />
    <asp:HiddenField ID="hdnConfirmTabChange" runat="server" />
    <asp:HiddenField ID="hdnPreviousTab" runat="server" />
    <div id="addressTabsDiv" runat="server"></div>
    <select id="ddtabs" runat="server"></select>
    <input type="text" id="txtTabname" runat="server" />
    <asp:Label ID="lbl_prefix" runat="server" />
    <asp:TextBox ID="txt_salutation" runat="server" />
    <asp:Label ID="lbl_firstname" runat="server" />
    <asp:TextBox ID="txt_firstname" runat="server" />
    <asp:TextBox ID="txt_middleintial" runat="server" />
    <asp:Label ID="lblNameSecondary" runat="server" />
    <asp:TextBox ID="txt_lastname" runat="server" />
    <asp:Label ID="lblCompanySecondary" runat="server" />
    <asp:TextBox ID="txt_companies" runat="server" />
    <asp:Label ID="lblAddress1" runat="server" />
    <asp:TextBox ID="txt_address1" runat="server" />
    <asp:Label ID="lblAddress2" runat="server" />
    <asp:TextBox ID="txt_address2" runat="server" />
    <asp:Label ID="lblCity" runat="server" />
    <asp:TextBox ID="txt_city" runat="server" />
    <asp:Label ID="lblState" runat="server" />
    <asp:TextBox ID="txt_state" runat="server" />
    <asp:Label ID="lblZip" runat="server" />
    <asp:TextBox ID="txt_zip" runat="server" />
    <asp:Label ID="lblCountry" runat="server" />
    <asp:TextBox ID="txt_country" runat="server" />
    <asp:CheckBox ID="chkDirectory" runat="server" />
    <asp:CheckBox ID="chkBilling" runat="server" />
    <asp:CheckBox ID="chkMailing" runat="server" />
    <asp:CheckBox ID="chkSync" runat="server" />
    <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
    <asp:GridView ID="gridContactCommunication" runat="server" AutoGenerateColumns="false" ShowFooter="true">
      <Columns>
        <asp:BoundField DataField="communication_type_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
        <asp:BoundField DataField="communication_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
        <asp:TemplateField>
          <ItemTemplate><asp:ImageButton ID="cmd_CommType" runat="server" AlternateText="Type" OnClientClick="return false;" /><asp:HiddenField ID="hdnitemimage" runat="server" Value='<%# Eval("item_image") %>' /><asp:HiddenField ID="hdnSystemId" runat="server" Value='<%# Eval("system_type_id") %>' /></ItemTemplate>
          <FooterTemplate><asp:DropDownList ID="ddCommunicationFooter" runat="server" /></FooterTemplate>
        </asp:TemplateField>
        <asp:TemplateField HeaderText="Type"><ItemTemplate><asp:DropDownList ID="ddCommunication" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Number / Address"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Ext."><ItemTemplate><asp:TextBox ID="txtExtension" runat="server" Text='<%# Eval("extension") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_DeleteComm" runat="server" AlternateText="Delete" CommandName="deleterow" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_MoveComm" runat="server" AlternateText="Move" CommandName="Moveupdown" OnClientClick="return fpMoveComm(this);" /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="sort_order" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
      </Columns>
    </asp:GridView>
    <asp:ImageButton ID="btnSave" runat="server" AlternateText="btnSave" />
    <div id="divContactCheckBoxes" runat="server"></div>
    <asp:GridView ID="gridContactCheckBoxes" runat="server" AutoGenerateColumns="false" ShowHeader="false">
      <Columns>
        <asp:BoundField DataField="contact_check_box_id" ItemStyle-CssClass="hide" />
        <asp:BoundField DataField="vl_values_id" ItemStyle-CssClass="hide" />
        <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkIs_selected" runat="server" AutoPostBack="true" OnCheckedChanged="chkIs_selected_SelectedIndexChanged" Text='<%# Eval("description") %>' Checked='<%# Convert.ToString(Eval("is_selected")) == "1" %>' /></ItemTemplate></asp:TemplateField>
      </Columns>
    </asp:GridView>
  </ContentTemplate></asp:UpdatePanel>
  <asp:HiddenField ID="Hidden_chkbilling" runat="server" />
  <asp:HiddenField ID="Hidden_chkMailing" runat="server" />
  <asp:Label ID="lblresult" runat="server" />
  <asp:HiddenField ID="hdncurrentID" runat="server" />
  <asp:HiddenField ID="hdnIDcollection" runat="server" />
  <asp:HiddenField ID="hdnLogTab" runat="server" />
  <asp:HiddenField ID="hdnDelContact" runat="server" />
  <asp:HiddenField ID="hdnDelConatctall" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:DropDownList ID="ddLabel" runat="server" /> <a href="#" id="imgLabel" onclick="fpPrintTemplate('ddLabel', 'imgLabel'); return false;">Label</a>
  <asp:DropDownList ID="ddEnvelope" runat="server" /> <a href="#" id="imgEnvelope" onclick="fpPrintTemplate('ddEnvelope', 'imgEnvelope'); return false;">Envelope</a>
  <asp:Label ID="lblFN" runat="server" />
  <input type="text" id="txtFirstName" runat="server" />
  <asp:Label ID="LblMI" runat="server" />
  <input type="text" id="txtMiddleName" runat="server" />
  <asp:Label ID="LblLN" runat="server" />
  <input type="text" id="txtLastName" runat="server" />
  <asp:HiddenField ID="Hidden_flag_billing" runat="server" />
  <asp:HiddenField ID="Hidden_flag_mailing" runat="server" />
  <asp:HiddenField ID="Hidden_flag_directory" runat="server" />
  <a href="#" id="lnkDeleteTab" onclick="fpDeleteAddressTab(); return false;">Delete tab</a>
</form>
<script type="text/javascript">
  // ContactAjax's operations, posted as its handler reads them.
  function fpContactAjax(operation, fields, done) {
    var x = new XMLHttpRequest(), body = [];
    for (var k in fields) body.push(k + "=" + encodeURIComponent(fields[k]));
    x.open("POST", "../ElriTec/ContactAjax.ashx?operation=" + operation, true);
    x.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    x.onload = function () { if (done) done(x.responseText); };
    x.send(body.join("&"));
  }
  function fpContactId() { return document.getElementById("hdncurrentID").value; }
  function fpTabNumber() { return parseInt(document.getElementById("hdnSelectedTab").value.replace("#t", ""), 10) || 1; }
  // The name link fills the name dialog with the stored parts; a part changed there is saved with the display name.
  document.getElementById("lnkName").addEventListener("click", function (e) {
    e.preventDefault();
    fpContactAjax("SaveNewContactName", { hiddenContactId: fpContactId(), IsSave: "false" }, function (text) {
      var parts = text.split("|");
      if (parts[0] != "FillDialog") return;
      document.getElementById("txtFirstName").value = parts[1] || "";
      document.getElementById("txtMiddleName").value = parts[2] || "";
      document.getElementById("txtLastName").value = parts[3] || "";
    });
  });
  ["txtFirstName", "txtMiddleName", "txtLastName"].forEach(function (id) {
    document.getElementById(id).addEventListener("change", function () {
      var v = function (x) { return document.getElementById(x).value.trim(); };
      document.getElementById("txt_firstname").value = v("txtFirstName");
      document.getElementById("txt_middleintial").value = v("txtMiddleName");
      document.getElementById("txt_lastname").value = v("txtLastName");
      fpSetContactName();
      fpContactAjax("SaveNewContactName", { hiddenContactId: fpContactId(), IsSave: "true", CFN: v("txtFirstName"), CMI: v("txtMiddleName"), CLN: v("txtLastName"),
        Clc_Name: document.getElementById("hdnFormatedName").value }, function () { document.getElementById("txt_name").value = document.getElementById("hdnFormatedName").value; });
    });
  });
  // The tab name picker offers the default names not yet used; a name picked or typed renames the shown tab.
  document.addEventListener("focusin", function (e) {
    if (e.target.id != "ddtabs") return;
    fpContactAjax("CheckForDefaultTabNames", { ContactId: fpContactId() }, function (text) {
      var left = text ? JSON.parse(text) : { valuesLeft: "false" }, dd = e.target;
      if (left.valuesLeft != "true") return;
      dd.options.length = 0;
      for (var i = 0; left[i] !== undefined; i++) dd.options.add(new Option(left[i], left[i]));
    });
  });
  document.addEventListener("change", function (e) {
    if (e.target.id == "ddtabs" || e.target.id == "txtTabname") {
      fpContactAjax("RenameAddressTab", { ContactId: fpContactId(), adressid: document.getElementById("hdnCurrentAddressID").value, tab_name: e.target.value }, function () {
        selectAddressTab(document.getElementById("hdnSelectedTab").value || "#t1");
      });
    } else if (/ddCommunication(Footer)?_/.test(e.target.id)) {
      // A communication's type: the row's icon and system type follow it.
      var row = e.target.closest("tr");
      fpContactAjax("GetNewCommunicationType", { Communication_type: e.target.value }, function (text) {
        if (!text) return;
        var type = JSON.parse(text), image = row.querySelector("input[type=image]"), system = row.querySelector("input[id*=hdnSystemId]");
        if (image) image.src = type.URL;
        if (system) system.value = type.System_ID;
      });
    }
  });
  // Address tabs dragged onto one another swap places (the tabs' name#address id pairs in their new order).
  document.addEventListener("dragstart", function (e) { if (/^tab\d+$/.test(e.target.id)) e.dataTransfer.setData("text", e.target.id); });
  document.addEventListener("dragover", function (e) { if (/^tab\d+$/.test(e.target.id)) e.preventDefault(); });
  document.addEventListener("drop", function (e) {
    var from = parseInt((e.dataTransfer.getData("text") || "").replace("tab", ""), 10), to = parseInt(e.target.id.replace("tab", ""), 10);
    if (!from || !to || from == to) return;
    e.preventDefault();
    var pairs = document.getElementById("hdnTabAddressIds").value.split("#"), tabs = [];
    for (var i = 0; i + 1 < pairs.length; i += 2) tabs.push(pairs[i] + "#" + pairs[i + 1]);
    var moved = tabs[from - 1]; tabs[from - 1] = tabs[to - 1]; tabs[to - 1] = moved;
    fpContactAjax("SwapAddressTabs", { ContactId: fpContactId(), Tabs: tabs.join("#") }, function () { selectAddressTab("#t" + to); });
  });
  // Delete tab: a billing address of a client with invoices or payments stays.
  function fpDeleteAddressTab() {
    fpContactAjax("CanDeleteTab", { ContactId: fpContactId(), AddressId: document.getElementById("hdnCurrentAddressID").value }, function (text) {
      if (text && JSON.parse(text).canDelete == "no") { alert("This billing address has invoices or payments and cannot be deleted."); return; }
      if (confirm("Delete this address tab?")) selectAddressTab("#c" + fpTabNumber());
    });
  }
</script>
<script type="text/javascript">
  document.getElementById("contact_detail").addEventListener("input", fpAddressEdited);
  InitialSetup();
  fpSetContactName();
</script>
</body>
</html>
