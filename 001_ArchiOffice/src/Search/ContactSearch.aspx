<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ContactSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContactSearch</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<script type="text/javascript">
  // Communication type: the box offers the types by name; the search is made on the picked type's id.
  window.addEventListener('load', function () {
    teTypeAhead('txtcommunication_type_id_ft', 'hndcomtype', 'pref_communication_types&buildQuery=true&textFld=description&valueFld=communication_type_id');
    document.getElementById('txtcommunication_type_id_ft').addEventListener('change', function () { if (this.value == '') document.getElementById('hndcomtype').value = ''; });
  });
</script>
</head>
<body>
<form id="form1" runat="server">
  <asp:LinkButton ID="lnkPrint" runat="server" />
  <asp:Panel ID="PanelTop" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Button ID="Button1" runat="server" />
  <asp:Button ID="Button2" runat="server" />
  <asp:Panel ID="pnlmain" runat="server">
    <asp:Panel ID="panelContactSearch" runat="server">
    </asp:Panel>
    <asp:Panel ID="contact_panel" runat="server">
      <asp:Label ID="lblname" runat="server" />
      <asp:TextBox ID="txtcontact_name" runat="server" />
      <asp:Label ID="lblcompany" runat="server" />
      <asp:TextBox ID="txtcompany_name" runat="server" />
      <asp:Label ID="lbltitle" runat="server" />
      <asp:TextBox ID="txtjob_title" runat="server" />
      <asp:Label ID="lbltype" runat="server" />
      <asp:TextBox ID="txtcontact_type" runat="server" />
      <asp:Label ID="lblacct" runat="server" />
      <asp:TextBox ID="txtaccount_number" runat="server" />
      <asp:Label ID="lblterms" runat="server" />
      <asp:TextBox ID="txtterms" runat="server" />
      <asp:CheckBox ID="chkclc_flag_active" runat="server" />
      <asp:CheckBox ID="chkflag_for_search_ft" runat="server" />
      <asp:CheckBox ID="chkflag_lock" runat="server" />
      <asp:Label ID="lblcustomlist" runat="server" />
      <asp:TextBox ID="txtcontactdescription_fm" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Address_panel" runat="server">
      <asp:Label ID="lbladdname" runat="server" />
      <asp:TextBox ID="txtsalutation_ft" runat="server" />
      <asp:TextBox ID="txtfirst_name_ft" runat="server" />
      <asp:TextBox ID="txtmiddle_initial_ft" runat="server" />
      <asp:TextBox ID="txtlast_name_ft" runat="server" />
      <asp:Label ID="lbladdcompany" runat="server" />
      <asp:TextBox ID="txtcompany_name_ft" runat="server" />
      <asp:Label ID="lbladd1" runat="server" />
      <asp:TextBox ID="txtaddress1_ft" runat="server" />
      <asp:Label ID="lbladd2" runat="server" />
      <asp:TextBox ID="txtaddress2_ft" runat="server" />
      <asp:Label ID="lblcity" runat="server" />
      <asp:TextBox ID="txtcity_ft" runat="server" />
      <asp:Label ID="lblstate" runat="server" />
      <asp:TextBox ID="txtstate_ft" runat="server" />
      <asp:Label ID="lblzip" runat="server" />
      <asp:TextBox ID="txtzip_ft" runat="server" />
      <asp:Label ID="lblcountry" runat="server" />
      <asp:TextBox ID="txtcountry_ft" runat="server" />
      <asp:CheckBox ID="chkdirectory_flag_ft" runat="server" />
      <asp:CheckBox ID="chkbilling_flag_ft" runat="server" />
      <asp:CheckBox ID="chkmailing_flag_ft" runat="server" />
      <asp:CheckBox ID="chksync_flag_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="comm_Panel" runat="server">
      <asp:TextBox ID="txtcommunication_type_id_ft" runat="server" />
      <asp:TextBox ID="txtdescription_ft" runat="server" />
      <asp:TextBox ID="txtextension_ft" runat="server" />
      <asp:Label ID="lblmisc" runat="server" />
      <asp:Label ID="lblcomments" runat="server" />
      <asp:TextBox ID="txtmisc_comments" runat="server" />
      <asp:Label ID="lblkeywords" runat="server" />
      <asp:TextBox ID="txtmisc_keywords" runat="server" />
      <asp:Label ID="lblsecure" runat="server" />
      <asp:TextBox ID="txtnotes_secure_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="created_Panel" runat="server">
      <asp:Label ID="lblcreated" runat="server" />
      <asp:TextBox ID="txtclc_user_name_fm" runat="server" />
      <asp:Label ID="lblmodified" runat="server" />
      <asp:TextBox ID="modcontact_clc_user_name_fm" runat="server" />
      <asp:Label ID="Label1" runat="server" />
      <uc:DateTimeRangeSelector ID="drscreate_date_ft" runat="server" />
      <asp:Label ID="Label2" runat="server" />
      <uc:DateTimeRangeSelector ID="drsmodify_date_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Project_details" runat="server">
      <asp:Label ID="lblproj" runat="server" />
      <asp:TextBox ID="txtProject_number_fm" runat="server" />
      <asp:TextBox ID="txtProject_name_fm" runat="server" />
      <asp:Label ID="lbltypeprj0" runat="server" />
      <asp:TextBox ID="txtproject_type_id_fm" runat="server" />
    </asp:Panel>
  </asp:Panel>
  <asp:Panel ID="panel1" runat="server">
    <asp:Button ID="btnextend" runat="server" Text="Extend" />
    <asp:Button ID="btnreduce" runat="server" Text="Reduce" />
    <asp:Button ID="btnsearch" runat="server" Text="Search" />
  </asp:Panel>
  <asp:HiddenField ID="hndcomtype" runat="server" />
</form>
</body>
</html>
