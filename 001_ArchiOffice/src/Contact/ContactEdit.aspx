<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ContactEdit" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>ContactEdit</title>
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
  // An address tab: "#tN" opens tab N, "#cN" deletes it (the update panel posts back).
  function selectAddressTab(arg) { __doPostBack("UpdatePanel_contact", arg); }
</script>
</head>
<body>
<form id="contact_detail" runat="server">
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
        <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_MoveComm" runat="server" AlternateText="Move" CommandName="Moveupdown" /></ItemTemplate></asp:TemplateField>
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
  <asp:DropDownList ID="ddLabel" runat="server" />
  <asp:DropDownList ID="ddEnvelope" runat="server" />
  <asp:Label ID="lblFN" runat="server" />
  <input type="text" id="txtFirstName" runat="server" />
  <asp:Label ID="LblMI" runat="server" />
  <input type="text" id="txtMiddleName" runat="server" />
  <asp:Label ID="LblLN" runat="server" />
  <input type="text" id="txtLastName" runat="server" />
  <asp:HiddenField ID="Hidden_flag_billing" runat="server" />
  <asp:HiddenField ID="Hidden_flag_mailing" runat="server" />
  <asp:HiddenField ID="Hidden_flag_directory" runat="server" />
</form>
</body>
</html>
