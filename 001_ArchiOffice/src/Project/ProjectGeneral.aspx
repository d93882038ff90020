<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ArchiOffice.ProjectGeneral" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Project general</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
  <script>
    function refreshPage(what) { __doPostBack(what, ''); }
    // A milestone's status box: Pending and Achieved in turn (typing is blocked).
    function Eventstatus(id) {
      var box = document.getElementById(id);
      box.value = box.value == 'Achieved' ? 'Pending' : 'Achieved';
      return false;
    }
    function PhotoExists(msg) { alert(msg); }
    // A photo's delete: the photo (id^path) is removed from the list, and its file too when asked.
    function BtnCallType(doc) {
      if (!confirm('Delete this photo?')) return;
      document.getElementById('hdnDocumentId').value = doc;
      __doPostBack(confirm('Delete the photo file from the project folder as well?\n(Cancel: remove it from the list only.)') ? 'Both' : 'Link', '');
    }
    // One default contact: the box ticked clears the others.
    function SelectOnlyOneCheckboxInGrid(id) {
      var boxes = document.querySelectorAll('input[type=checkbox][id*=chkisdefault]');
      for (var i = 0; i < boxes.length; i++) if (boxes[i].id != id) boxes[i].checked = false;
      return true;
    }
    // Active/Inactive: the members clicked in the list (their ids, joined by ^).
    document.addEventListener('click', function (e) {
      var row = e.target.closest('#grid_active tr');
      if (!row || row.rowIndex == 0) return;
      row.classList.toggle('picked');
      row.style.backgroundColor = row.classList.contains('picked') ? '#c8d8f0' : '';
      var picked = document.querySelectorAll('#grid_active tr.picked'), ids = [];
      for (var i = 0; i < picked.length; i++) ids.push(picked[i].cells[0].textContent.trim());
      document.getElementById('hdnActiveInactive').value = ids.join('^');
    });
  </script>
</head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
  <div id="divMessage"></div>
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <ao:MonoDataGrid ID="gridInfoprjMilestone" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
    <Columns>
      <asp:BoundColumn DataField="sort_order" HeaderText="" />
      <asp:TemplateColumn HeaderText="Milestone"><ItemTemplate><asp:TextBox ID="txtname" runat="server" Text='<%# Eval("name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Status"><ItemTemplate><asp:TextBox ID="txtEventStatus" runat="server" Text='<%# Eval("clc_eventstatus") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Date"><ItemTemplate><asp:TextBox ID="txtdate" runat="server" Text='<%# Eval("event_date") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="event_id" HeaderText="" />
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:ImageButton ID="cmd_EditMilestone" runat="server" AlternateText="Edit" /> <asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="cmd_Delete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlMisc" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSaveMisc" runat="server" Text="lnkSaveMisc" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtNotes" runat="server" />
  <asp:Panel ID="Panel2" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <ao:MonoDataGrid ID="GridCustomfield" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
    <Columns>
      <asp:TemplateColumn HeaderText="Field"><ItemTemplate><asp:Label ID="lblid" runat="server" Text='<%# Eval("pref_project_custom_field_id") %>' Style="display:none" /><%# Eval("field_name") %></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Value"><ItemTemplate><asp:TextBox ID="txtfieldvalue" runat="server" Text='<%# Eval("field_value") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlData" runat="server" />
  <asp:Panel ID="pnlData1" runat="server" />
  <asp:Label ID="lblDiscShort" runat="server" />
  <asp:TextBox ID="txtDiscShort" runat="server" />
  <asp:Label ID="lblDiscLong" runat="server" />
  <asp:TextBox ID="txtDiscLong" runat="server" />
  <asp:Panel ID="pnlGridTeam" runat="server" />
  <asp:Panel ID="pnlteamTop" runat="server" />
  <ao:MonoDataGrid ID="gridTeam" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_member_id" HeaderText="" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="Member" />
      <asp:BoundColumn DataField="member_role" HeaderText="Role" />
      <asp:TemplateColumn HeaderText="Use for proposals"><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use_for_proposal")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" /> <asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="Panel3" runat="server" />
  <div id="Panel7" runat="server"></div>
  <asp:LinkButton ID="lnkChangeFolder" runat="server" Text="lnkChangeFolder" />
  <ao:MonoDataGrid ID="gridProjectPhoto" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="document_id" HeaderText="" />
      <asp:BoundColumn DataField="file_name" HeaderText="Photo" />
      <asp:BoundColumn DataField="file_unc_path" HeaderText="" />
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:Image ID="lnkEditDoc" runat="server" AlternateText="Edit" /> <asp:Image ID="cmd_deleteDoc" runat="server" AlternateText="Delete" /> <asp:LinkButton ID="lnkDownload" runat="server" CommandName="Download" Text="Download" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlData2" runat="server" />
  <asp:ImageButton ID="imgbtnSaveData" runat="server" AlternateText="imgbtnSaveData" />
  <asp:Label ID="lblDateStart" runat="server" />
  <asp:TextBox ID="txtDateStarted" runat="server" />
  <asp:Label ID="lblComplete" runat="server" />
  <asp:TextBox ID="txtComplete" runat="server" />
  <asp:Label ID="lblConstrCost" runat="server" />
  <asp:TextBox ID="txtConstrCost" runat="server" />
  <asp:Label ID="lblUnits" runat="server" />
  <asp:Label ID="lblSiteArea" runat="server" />
  <asp:TextBox ID="txtSiteArea" runat="server" />
  <asp:TextBox ID="txtSiteAreaUnits" runat="server" />
  <asp:Label ID="lblBuildArea" runat="server" />
  <asp:TextBox ID="txtBuildArea" runat="server" />
  <asp:TextBox ID="txtBuildAreaUnits" runat="server" />
  <asp:Label ID="lblMisc" runat="server" />
  <asp:TextBox ID="txtMisc" runat="server" />
  <asp:Panel ID="panelPublication" runat="server" />
  <asp:Panel ID="Panel5" runat="server" />
  <asp:LinkButton ID="lnkbtnNewPublication" runat="server" Text="New publication" OnClientClick="window.open('ProjectPublicationDetailView.aspx','newwin','height=600,width=900');return false;" />
  <ao:MonoDataGrid ID="gridPublications" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_publication_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Publication"><ItemTemplate><asp:TextBox ID="txtPublicationName" runat="server" Text='<%# Eval("publication_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Year"><ItemTemplate><asp:TextBox ID="txtPublicationYear" runat="server" Text='<%# Eval("publication_year") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Use"><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:ImageButton ID="cmd_Edit" runat="server" AlternateText="Edit" /> <asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="cmd_Delete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlGridAwards" runat="server" />
  <asp:LinkButton ID="lnkbtnAwards" runat="server" Text="New award" OnClientClick="window.open('ProjectAwardDetailView.aspx','newwin','height=600,width=900');return false;" />
  <ao:MonoDataGrid ID="gridAward" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_award_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Award"><ItemTemplate><asp:TextBox ID="txtAwardName" runat="server" Text='<%# Eval("name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Year"><ItemTemplate><asp:TextBox ID="txtAwardYear" runat="server" Text='<%# Eval("award_year") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Use"><ItemTemplate><asp:CheckBox ID="chkFlagUse" runat="server" Checked='<%# Convert.ToString(Eval("flag_use")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:ImageButton ID="cmd_Edit" runat="server" AlternateText="Edit" /> <asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="cmd_Delete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:LinkButton ID="lnkProjectPhotos" runat="server" Text="lnkProjectPhotos" />
  <asp:TextBox ID="txtFolder" runat="server" />
  <asp:Panel ID="pnlQuickview" runat="server" />
  <asp:Label ID="lblProjNo" runat="server" />
  <asp:TextBox ID="txtProjNo" runat="server" />
  <asp:Label ID="lblProjName" runat="server" />
  <asp:TextBox ID="txtProjName" runat="server" />
  <asp:LinkButton ID="lnkBillingClient" runat="server" Text="lnkBillingClient" />
  <asp:TextBox ID="txtBillingClient" runat="server" />
  <asp:Label ID="lblTotalCostToDate" runat="server" />
  <asp:TextBox ID="txtTotalCostToDate" runat="server" />
  <asp:Label ID="lblNetBillPlusMarkup" runat="server" />
  <asp:TextBox ID="txtNetBillPlusMarkup" runat="server" />
  <asp:Label ID="viewType" runat="server" />
  <asp:RadioButton ID="radioAccured" runat="server" GroupName="perf" AutoPostBack="true" Text="Accured" />
  <asp:RadioButton ID="radioCash" runat="server" GroupName="perf" AutoPostBack="true" Text="Cash" />
  <asp:Label ID="lblTotalAccuredProfit" runat="server" />
  <span id="lblcurrentform" runat="server"></span>
  <asp:Panel ID="pnlMain" runat="server" />
  <asp:Panel ID="pnlInfo" runat="server" />
  <asp:Panel ID="pnlInfoprjcontacts" runat="server" />
  <asp:Panel ID="pncontactsTop" runat="server" />
  <asp:LinkButton ID="linkbtnAddContacts" runat="server" Text="linkbtnAddContacts" />
  <ao:MonoDataGrid ID="gridInfoprjcontacts" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
    <Columns>
      <asp:BoundColumn DataField="project_contact_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Contact"><ItemTemplate><asp:LinkButton ID="linkbtnContact_Name" runat="server" Text='<%# Eval("contact_name") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="sort_order" HeaderText="" />
      <asp:TemplateColumn HeaderText="Role"><ItemTemplate><asp:TextBox ID="txtContactMemberRole" runat="server" Text='<%# Eval("contact_role") %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="contact_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Default"><ItemTemplate><asp:CheckBox ID="chkisdefault" runat="server" Checked='<%# Convert.ToString(Eval("is_default")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:CheckBox ID="chkFlagActive" runat="server" Checked='<%# Convert.ToString(Eval("is_active")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
      <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="cmd_Delete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlInfoprjmilestones" runat="server" />
  <asp:Panel ID="pnlmilestoneTop" runat="server" />
  <asp:LinkButton ID="lnkbtnAddMilestones" runat="server" Text="lnkbtnAddMilestones" />
  <asp:TextBox ID="txtTotalAccuredProfit" runat="server" />
  <asp:Label ID="lblProfitability" runat="server" />
  <asp:TextBox ID="txtProfitability" runat="server" />
  <asp:Button ID="btnRefresh" runat="server" Text="btnRefresh" />
  <asp:GridView ID="gridBasicServices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="phase_name" HeaderText="Phase" />
      <asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" />
      <asp:BoundField DataField="TotalHours" HeaderText="Hours" />
      <asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" />
      <asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" />
          <asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridBasicServicesN_RowBound"><Columns><asp:BoundField DataField="phase_name" HeaderText="Phase" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridBasicServicesN_RowBound"><Columns><asp:BoundField DataField="phase_name" HeaderText="Phase" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridBasicServices3" runat="server" AutoGenerateColumns="false" ShowHeader="false"><Columns><asp:BoundField DataField="phase_name" HeaderText="Phase" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:GridView ID="gridAdditionalServices" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundField DataField="Job_Code" HeaderText="Job code" />
      <asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" />
      <asp:BoundField DataField="TotalHours" HeaderText="Hours" />
      <asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" />
      <asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" />
          <asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices1" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridAddlServicesN_RowBound"><Columns><asp:BoundField DataField="Job_Code" HeaderText="Job code" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices2" runat="server" AutoGenerateColumns="false" ShowHeader="false" OnRowDataBound="gridAddlServicesN_RowBound"><Columns><asp:BoundField DataField="Job_Code" HeaderText="Job code" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /><asp:TemplateField><ItemTemplate><asp:GridView ID="gridAdditionalServices3" runat="server" AutoGenerateColumns="false" ShowHeader="false"><Columns><asp:BoundField DataField="Job_Code" HeaderText="Job code" /><asp:BoundField DataField="BudgetedHours" HeaderText="Budgeted" /><asp:BoundField DataField="TotalHours" HeaderText="Hours" /><asp:BoundField DataField="clc_qv_cost" HeaderText="Cost" /><asp:BoundField DataField="clc_qv_billed" HeaderText="Billed" /></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField></Columns></asp:GridView></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:Label ID="lblBCostToDate" runat="server" />
  <asp:Label ID="lblBBilledToDate" runat="server" />
  <asp:Label ID="lblBTotalBilled" runat="server" />
  <asp:Label ID="lblATotTotalHours" runat="server" />
  <asp:Label ID="lblATotBudHours" runat="server" />
  <asp:Label ID="lblATotOverBudHours" runat="server" />
  <asp:Panel ID="pnlCharts" runat="server" />
  <asp:Panel ID="panelChartsContainer" runat="server" />
  <asp:Panel ID="pnlSF330" runat="server" />
  <asp:Panel ID="pnlFunctionCodes" runat="server" />
  <asp:Panel ID="pnlDiscTop" runat="server" />
  <asp:LinkButton ID="linkbtnAddFunctioncodes" runat="server" Text="linkbtnAddFunctioncodes" />
  <asp:ImageButton ID="btnAddFunctionCodes" runat="server" AlternateText="btnAddFunctionCodes" />
  <ao:MonoDataGrid ID="gridFunctionCodes" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="project_function_code_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Code"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="HiddenDescription" runat="server" Value='<%# Eval("vl_values_id") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterDescription" runat="server" /><asp:HiddenField ID="HiddenFooterDescription" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="cmd_Delete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlProfileCodes" runat="server" />
  <asp:Panel ID="pnlExperienceTop" runat="server" />
  <asp:LinkButton ID="lnkAddProfileCodes" runat="server" Text="lnkAddProfileCodes" />
  <asp:ImageButton ID="btnAddProfileCodes" runat="server" AlternateText="btnAddProfileCodes" />
  <asp:HiddenField ID="HiddenSelectedItem" runat="server" />
  <asp:HiddenField ID="HiddenPrev_prj_contact_id" runat="server" />
  <asp:HiddenField ID="HiddenContactMemberRole" runat="server" />
  <asp:HiddenField ID="HiddenEventStatus" runat="server" />
  <asp:HiddenField ID="hdnproject_id" runat="server" />
  <ao:MonoDataGrid ID="gridProfileCodes" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundColumn DataField="project_profile_code_id" HeaderText="" />
      <asp:TemplateColumn HeaderText="Code"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("description") %>' /><asp:HiddenField ID="HiddenDescription" runat="server" Value='<%# Eval("vl_values_id") %>' /></ItemTemplate><FooterTemplate><asp:TextBox ID="txtFooterDescription" runat="server" /><asp:HiddenField ID="HiddenFooterDescription" runat="server" /></FooterTemplate></asp:TemplateColumn>
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:ImageButton ID="cmd_Delete" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Label ID="Label12" runat="server" />
  <asp:DropDownList ID="ddlMilestones" runat="server" />
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="txtMilestones" runat="server" />
  <asp:Button ID="btnAddAllMilestone" runat="server" Text="btnAddAllMilestone" />
  <asp:Button ID="btnAddMilestones" runat="server" Text="btnAddMilestones" />
  <asp:Button ID="btnCancelMilestone" runat="server" Text="btnCancelMilestone" />
  <asp:TreeView ID="tvProjectStructure" runat="server" />
  <asp:Button ID="btnOk" runat="server" Text="btnOk" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <ao:MonoDataGrid ID="grid_active" runat="server" AutoGenerateColumns="false">
    <Columns>
      <asp:BoundColumn DataField="project_contact_id" HeaderText="" />
      <asp:BoundColumn DataField="contact_name" HeaderText="Contact" />
      <asp:BoundColumn DataField="is_active" HeaderText="Active" />
    </Columns>
  </ao:MonoDataGrid>
  <asp:ImageButton ID="imgInfoActive" runat="server" AlternateText="imgInfoActive" />
  <asp:Button ID="btnActive" runat="server" Text="btnActive" />
  <asp:Button ID="btniInactive" runat="server" Text="btniInactive" />
  <asp:Button ID="btnActiveCancel" runat="server" Text="btnActiveCancel" />
  <asp:Image ID="Image2" runat="server" />
  <asp:Button ID="btnOkInfo" runat="server" Text="btnOkInfo" />
  <asp:Image ID="Image1" runat="server" />
  <asp:Button ID="btnCancelDoc" runat="server" Text="btnCancelDoc" />
  <asp:Button ID="btnLinkDoc" runat="server" Text="btnLinkDoc" />
  <asp:Button ID="btnBothDoc" runat="server" Text="btnBothDoc" />
  <asp:HiddenField ID="hdnPanelToShow" runat="server" />
  <asp:HiddenField ID="hdnPnlName" runat="server" />
  <asp:HiddenField ID="hdnddlMilestoneName" runat="server" />
  <asp:HiddenField ID="hdntxtMilestoneName" runat="server" />
  <asp:HiddenField ID="hdnMilestoneId" runat="server" />
  <asp:HiddenField ID="hdnGeneralQV" runat="server" />
  <asp:HiddenField ID="hdnGeneralCharts" runat="server" />
  <asp:HiddenField ID="hdnChekDialogState" runat="server" />
  <asp:HiddenField ID="hdnActiveInactive" runat="server" />
  <asp:HiddenField ID="hdnDocumentId" runat="server" />
  <asp:HiddenField ID="hdnNodePath" runat="server" />
  <asp:HiddenField ID="hdnContactSortOrderFirst" runat="server" />
  <asp:HiddenField ID="hdnContactSortOrderSecond" runat="server" />
  <asp:HiddenField ID="hdnAOMode" runat="server" />
  <asp:FileUpload ID="uploadPhoto" runat="server" />
  <div id="projectPages">
    <a href="ProjectBugdets.aspx">Budgets</a> <a href="ProjectBugdetPhase.aspx">Phase budgets</a> <a href="ProjectPhaseTable.aspx">Phase table</a>
    <a href="ProjectPerformance.aspx">Performance</a> <a href="Project_Charts.aspx">Charts</a>
    <a href="ProjectMilestones.aspx">Milestones</a> <a href="ProjectPhotoDetailView.aspx">Photos</a>
  </div>
</form>
</body>
</html>
