<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ContactSearch" %>
<%@ Register TagPrefix="uc" TagName="DateTimeRangeSelector" Src="~/DateTimeRangeSelector.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContactSearch</title>
<%-- The main application's type-ahead (its lists come from its AOAjax.ashx, at the site's root). --%>
<script type="text/javascript" src="../../Scripts/aocommon.js"></script>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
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
      <asp:Label ID="lblname" runat="server" Text="Contact Name" />
      <asp:TextBox ID="txtcontact_name" runat="server" />
      <asp:Label ID="lblcompany" runat="server" Text="Company Name" />
      <asp:TextBox ID="txtcompany_name" runat="server" />
      <asp:Label ID="lbltitle" runat="server" Text="Job Title" />
      <asp:TextBox ID="txtjob_title" runat="server" />
      <asp:Label ID="lbltype" runat="server" Text="Contact Type" />
      <asp:TextBox ID="txtcontact_type" runat="server" />
      <asp:Label ID="lblacct" runat="server" Text="Account Number" />
      <asp:TextBox ID="txtaccount_number" runat="server" />
      <asp:Label ID="lblterms" runat="server" Text="Terms" />
      <asp:TextBox ID="txtterms" runat="server" />
      <asp:CheckBox ID="chkclc_flag_active" runat="server" Text="Active" />
      <asp:CheckBox ID="chkflag_for_search_ft" runat="server" Text="For Search" />
      <asp:CheckBox ID="chkflag_lock" runat="server" Text="Lock" />
      <asp:Label ID="lblcustomlist" runat="server" Text="Custom List" />
      <asp:TextBox ID="txtcontactdescription_fm" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Address_panel" runat="server">
      <asp:Label ID="lbladdname" runat="server" Text="Salutation" />
      <asp:TextBox ID="txtsalutation_ft" runat="server" />
      <asp:TextBox ID="txtfirst_name_ft" runat="server" />
      <asp:TextBox ID="txtmiddle_initial_ft" runat="server" />
      <asp:TextBox ID="txtlast_name_ft" runat="server" />
      <asp:Label ID="lbladdcompany" runat="server" Text="Company Name" />
      <asp:TextBox ID="txtcompany_name_ft" runat="server" />
      <asp:Label ID="lbladd1" runat="server" Text="Address1" />
      <asp:TextBox ID="txtaddress1_ft" runat="server" />
      <asp:Label ID="lbladd2" runat="server" Text="Address2" />
      <asp:TextBox ID="txtaddress2_ft" runat="server" />
      <asp:Label ID="lblcity" runat="server" Text="City" />
      <asp:TextBox ID="txtcity_ft" runat="server" />
      <asp:Label ID="lblstate" runat="server" Text="State" />
      <asp:TextBox ID="txtstate_ft" runat="server" />
      <asp:Label ID="lblzip" runat="server" Text="Zip" />
      <asp:TextBox ID="txtzip_ft" runat="server" />
      <asp:Label ID="lblcountry" runat="server" Text="Country" />
      <asp:TextBox ID="txtcountry_ft" runat="server" />
      <asp:CheckBox ID="chkdirectory_flag_ft" runat="server" Text="Directory Flag" />
      <asp:CheckBox ID="chkbilling_flag_ft" runat="server" Text="Billing Flag" />
      <asp:CheckBox ID="chkmailing_flag_ft" runat="server" Text="Mailing Flag" />
      <asp:CheckBox ID="chksync_flag_ft" runat="server" Text="Sync Flag" />
    </asp:Panel>
    <asp:Panel ID="comm_Panel" runat="server">
      <asp:TextBox ID="txtcommunication_type_id_ft" runat="server" />
      <asp:TextBox ID="txtdescription_ft" runat="server" />
      <asp:TextBox ID="txtextension_ft" runat="server" />
      <asp:Label ID="lblmisc" runat="server" />
      <asp:Label ID="lblcomments" runat="server" Text="Misc Comments" />
      <asp:TextBox ID="txtmisc_comments" runat="server" />
      <asp:Label ID="lblkeywords" runat="server" Text="Misc Keywords" />
      <asp:TextBox ID="txtmisc_keywords" runat="server" />
      <asp:Label ID="lblsecure" runat="server" Text="Notes Secure" />
      <asp:TextBox ID="txtnotes_secure_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="created_Panel" runat="server">
      <asp:Label ID="lblcreated" runat="server" Text="Created By" />
      <asp:TextBox ID="txtclc_user_name_fm" runat="server" />
      <asp:Label ID="lblmodified" runat="server" Text="Modified By" />
      <asp:TextBox ID="modcontact_clc_user_name_fm" runat="server" />
      <asp:Label ID="Label1" runat="server" Text="Create Date" />
      <uc:DateTimeRangeSelector ID="drscreate_date_ft" runat="server" />
      <asp:Label ID="Label2" runat="server" Text="Modify Date" />
      <uc:DateTimeRangeSelector ID="drsmodify_date_ft" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Project_details" runat="server">
      <asp:Label ID="lblproj" runat="server" Text="Project Number" />
      <asp:TextBox ID="txtProject_number_fm" runat="server" />
      <asp:TextBox ID="txtProject_name_fm" runat="server" />
      <asp:Label ID="lbltypeprj0" runat="server" Text="Project Type" />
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
<script type="text/javascript">
  // Communication type: the box offers the types by name; the search is made on the picked type's id.
  teTypeAhead('txtcommunication_type_id_ft', function (id) { document.getElementById('hndcomtype').value = id; }, 'pref_communication_types&buildQuery=true&textFld=description&valueFld=communication_type_id');
</script>
</body>
</html>
