<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Contact_Log" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>Contact_Log</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
</head>
<body>
<form id="form1" runat="server">
  <div id="div_grid_notes" runat="server"></div>
  <div id="Div_Notes_filter" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="datefrom_notesflter" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="dateTo_Notesfilter" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter" runat="server" AlternateText="clr_filter" />
  <asp:Label ID="Label3" runat="server" />
  <asp:DropDownList ID="dd_byfilter_notes" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label4" runat="server" />
  <asp:DropDownList ID="dd_projectfilter_notes" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label5" runat="server" />
  <asp:DropDownList ID="dd_typefilter_notes" runat="server" AutoPostBack="true" />
  <asp:Label ID="lblDate" runat="server" />
  <asp:TextBox ID="date_notes" runat="server" />
  <asp:Label ID="Label6" runat="server" />
  <asp:TextBox ID="txt_type_notes" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:TextBox ID="txt_project_notes" runat="server" />
  <asp:TextBox ID="txt_Proj_Name_notes" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:TextBox ID="txt_description_notes" runat="server" TextMode="MultiLine" />
  <asp:Button ID="bt_add" runat="server" Text="bt_add" />
  <asp:GridView ID="grid_notes" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="note_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="project_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="create_date" HeaderText="Date" />
      <asp:BoundField DataField="create_time" HeaderText="Time" />
      <asp:BoundField DataField="clc_note_type" HeaderText="Type" />
      <asp:BoundField DataField="created_by" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="clc_user_name" HeaderText="By" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" />
      <asp:BoundField DataField="note_description" HeaderText="Note" />
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_EditNote" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("note_id") %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <div id="div_grid_submittals" runat="server"></div>
  <div id="Div_submittals_filter" runat="server"></div>
  <asp:Label ID="Label13" runat="server" />
  <asp:TextBox ID="dateFrom_filter_sub" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label14" runat="server" />
  <asp:TextBox ID="dateto_filter_sub" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter_submittals" runat="server" AlternateText="clr_filter_submittals" />
  <asp:Label ID="Label15" runat="server" />
  <asp:DropDownList ID="dd_project_filter_sub" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label16" runat="server" />
  <asp:DropDownList ID="dd_Status_filter_sub" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label17" runat="server" />
  <asp:DropDownList ID="dd_type_filter_sub" runat="server" AutoPostBack="true" />
  <asp:GridView ID="grid_Submittals" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="submittal_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="event_date" HeaderText="Date" />
      <asp:BoundField DataField="created_by_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="clc_project_number" HeaderText="Project #" />
      <asp:BoundField DataField="clc_project_name" HeaderText="Project Name" />
      <asp:BoundField DataField="submittal_type_id" HeaderText="Type" />
      <asp:BoundField DataField="csi_nr" HeaderText="CSI #" />
      <asp:BoundField DataField="clc_event_description" HeaderText="Description" />
      <asp:BoundField DataField="status_id" HeaderText="Status" />
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_EditSubmittal" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("submittal_id") %>' /><asp:HiddenField ID="hdnsubmittaluserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="project_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:GridView>
  <div id="div_grid_drawings" runat="server"></div>
  <div id="Div_drawing_filter" runat="server"></div>
  <asp:Label ID="Label18" runat="server" />
  <asp:TextBox ID="datefrom_filter_drawing" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label19" runat="server" />
  <asp:TextBox ID="dateto_filter_drawing" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter_drawing" runat="server" AlternateText="clr_filter_drawing" />
  <asp:Label ID="Label20" runat="server" />
  <asp:DropDownList ID="dd_by_filter_drawing" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label21" runat="server" />
  <asp:DropDownList ID="dd_project_filter_drawing" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label22" runat="server" />
  <asp:DropDownList ID="dd_Status_filter_drawing" runat="server" AutoPostBack="true" />
  <asp:GridView ID="grid_Drawings" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="drawing_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="drawing_nr" HeaderText="Drawing #" />
      <asp:BoundField DataField="clc_project_number" HeaderText="Project #" />
      <asp:BoundField DataField="clc_project_name" HeaderText="Project Name" />
      <asp:BoundField DataField="title" HeaderText="Title" />
      <asp:BoundField DataField="status_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="description" HeaderText="Status" />
      <asp:BoundField DataField="date_issued" HeaderText="Issued" />
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_EditDrawing" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("drawing_id") %>' /><asp:HiddenField ID="hdndrawinguserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="project_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:GridView>
  <div id="div_grid_RFI" runat="server"></div>
  <div id="Div_RFI_filter" runat="server"></div>
  <asp:Label ID="Label23" runat="server" />
  <asp:TextBox ID="datefrom_filter_RFI" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label24" runat="server" />
  <asp:TextBox ID="dateto_filter_RFI" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="clr_filter_RFI" runat="server" AlternateText="clr_filter_RFI" />
  <asp:Label ID="Label25" runat="server" />
  <asp:DropDownList ID="dd_project_filter_RFI" runat="server" AutoPostBack="true" />
  <asp:GridView ID="grid_RFI" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
      <asp:BoundField DataField="rfi_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="event_date" HeaderText="Date" />
      <asp:BoundField DataField="created_by_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
      <asp:BoundField DataField="project_number" HeaderText="Project #" />
      <asp:BoundField DataField="project_name" HeaderText="Project Name" />
      <asp:BoundField DataField="description" HeaderText="Description" />
      <asp:TemplateField><ItemTemplate><asp:ImageButton ID="cmd_EditRFI" runat="server" AlternateText="Edit" /><asp:ImageButton ID="cmd_delete" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Eval("rfi_id") %>' /><asp:HiddenField ID="hdnrfiuserid" runat="server" Value='<%# Eval("created_by_id") %>' /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="project_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" />
    </Columns>
  </asp:GridView>
  <asp:DropDownList ID="ddlAssignProject" runat="server" />
  <asp:Button ID="btnProjectOk" runat="server" Text="btnProjectOk" />
  <asp:Button ID="btnProjectCancel" runat="server" Text="btnProjectCancel" />
  <asp:HiddenField ID="Hidden_Type" runat="server" />
  <asp:HiddenField ID="Hidden_Proj_Name_notes" runat="server" />
  <asp:HiddenField ID="Hidden_project_notes" runat="server" />
  <asp:HiddenField ID="hdn_contact" runat="server" />
  <asp:HiddenField ID="hdnShowSelectedDiv" runat="server" />
  <asp:HiddenField ID="hdnActiveProjectId" runat="server" />
  <asp:HiddenField ID="Hidden_type_notes" runat="server" />
  <asp:HiddenField ID="hdn_project_Id" runat="server" />
  <asp:HiddenField ID="hdnCanCreateNotes" runat="server" />
  <asp:HiddenField ID="hdnCanCreateSub" runat="server" />
  <asp:HiddenField ID="hdnCanCreateDra" runat="server" />
  <asp:HiddenField ID="hdnCanCreateRFi" runat="server" />
</form>
<script type="text/javascript">
  // The note's type and project picked from the lists the page keeps: their ids for the save.
  teTypeAhead('txt_type_notes', function (id) { document.getElementById('Hidden_type_notes').value = id; }, 'Type_ajax_notes');
  teTypeAhead('txt_Proj_Name_notes', function (id) { document.getElementById('Hidden_Proj_Name_notes').value = id; }, 'Projectname_ajax_notes');
</script>
</body>
</html>
