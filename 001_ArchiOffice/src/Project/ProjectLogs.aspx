<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.ProjectLogs" %>
<%@ Register TagPrefix="ao" Namespace="ArchiOffice" Assembly="ArchiOffice" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Project logs</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script><style>.hide { display: none; }</style></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <asp:Panel ID="pnlMain" runat="server" />
  <div id="lblcurrentform" runat="server"></div>
  <asp:Panel ID="pnlNotes" runat="server" />
  <div id="Div_Notes_filter" runat="server"></div>
  <asp:Label ID="lblFrom" runat="server" />
  <asp:TextBox ID="txtLogFrom" runat="server" />
  <asp:Label ID="lblTo" runat="server" />
  <asp:TextBox ID="txtLogTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="cmdCleardates" runat="server" AlternateText="cmdCleardates" />
  <asp:DropDownList ID="ddlCreatedBy" runat="server" />
  <asp:DropDownList ID="ddlLogType" runat="server" AutoPostBack="true" />
  <asp:Label ID="Label6" runat="server" />
  <asp:Label ID="Label7" runat="server" />
  <asp:Label ID="Label9" runat="server" />
  <asp:Label ID="Label10" runat="server" />
  <asp:Label ID="Label11" runat="server" />
  <asp:TextBox ID="txt_date_Entry" runat="server" />
  <asp:TextBox ID="txt_Start" runat="server" />
  <asp:TextBox ID="txtType" runat="server" />
  <asp:TextBox ID="txt_Contact_Name" runat="server" />
  <asp:TextBox ID="txtDescription" runat="server" />
  <asp:Button ID="bt_add" runat="server" Text="bt_add" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label12" runat="server" />
  <ao:MonoDataGrid ID="grid" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="note_id" HeaderText=""><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="create_date" HeaderText="Date" SortExpression="create_date" />
      <asp:BoundColumn DataField="create_Time" HeaderText="Time" SortExpression="create_Time" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
      <asp:BoundColumn DataField="description" HeaderText="Type" SortExpression="description" />
      <asp:BoundColumn DataField="note_comment" HeaderText="Note" SortExpression="note_comment" />
      <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdnuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:Image ID="btnEditNote" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlSubmitals" runat="server" />
  <div id="Div_Submittal_filter" runat="server"></div>
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txtFilterSubmittalFrom" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:TextBox ID="txtFilterSubmittalTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="imgFilterSubmittalDate" runat="server" AlternateText="imgFilterSubmittalDate" />
  <asp:DropDownList ID="ddlFilterSubmittalStatus" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlFilterSubmittalType" runat="server" AutoPostBack="true" />
  <ao:MonoDataGrid ID="gridsubmitals" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="submittal_id" HeaderText=""><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="submittal_nr" HeaderText="#" SortExpression="submittal_nr" />
      <asp:BoundColumn DataField="Type" HeaderText="Type" SortExpression="Type" />
      <asp:BoundColumn DataField="status" HeaderText="Status" SortExpression="status" />
      <asp:BoundColumn DataField="event_date" HeaderText="Date" SortExpression="event_date" />
      <asp:BoundColumn DataField="clc_event_description" HeaderText="Description" SortExpression="clc_event_description" />
      <asp:BoundColumn DataField="csi_nr" HeaderText="CSI" SortExpression="csi_nr" />
      <asp:BoundColumn DataField="status_date" HeaderText="Status date" SortExpression="status_date" />
      <asp:BoundColumn DataField="received_date" HeaderText="Received" SortExpression="received_date" />
      <asp:BoundColumn DataField="description" HeaderText="" SortExpression="description" />
      <asp:BoundColumn DataField="clc_eventstatus" HeaderText="" SortExpression="clc_eventstatus" />
      <asp:BoundColumn DataField="created_by_id" HeaderText=""><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:TemplateColumn><ItemTemplate><asp:Image ID="cmd_EditSubmittal" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlDrawing" runat="server" />
  <div id="Div_Drawing_filter" runat="server"></div>
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtFilterDrawingFrom" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtFilterDrawingTo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="imgFilterDrawingDates" runat="server" AlternateText="imgFilterDrawingDates" />
  <asp:DropDownList ID="ddlDrawingStatus" runat="server" AutoPostBack="true" />
  <asp:DropDownList ID="ddlDrwingBy" runat="server" AutoPostBack="true" />
  <asp:Label ID="lbldrawingno" runat="server" />
  <asp:Label ID="lbltitle" runat="server" />
  <asp:Label ID="lbllatestrev" runat="server" />
  <asp:Label ID="lblstatus" runat="server" />
  <asp:Label ID="lbldate_issued" runat="server" />
  <asp:TextBox ID="txtdrawing_no" runat="server" />
  <asp:TextBox ID="txttitle" runat="server" />
  <asp:TextBox ID="txtlatestrev" runat="server" />
  <asp:TextBox ID="txtstatus" runat="server" />
  <asp:TextBox ID="txtdate_issued" runat="server" />
  <asp:Button ID="btnAddDrawing" runat="server" Text="btnAddDrawing" />
  <ao:MonoDataGrid ID="gridDrawing" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="drawing_id" HeaderText=""><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="drawing_nr" HeaderText="#" SortExpression="drawing_nr" />
      <asp:BoundColumn DataField="title" HeaderText="Title" SortExpression="title" />
      <asp:BoundColumn DataField="latest_revision" HeaderText="Revision" SortExpression="latest_revision" />
      <asp:BoundColumn DataField="description" HeaderText="Status" SortExpression="description" />
      <asp:BoundColumn DataField="date_issued" HeaderText="Issued" SortExpression="date_issued" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
      <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdndrawinguserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:Image ID="cmd_EditDrawing" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:Panel ID="pnlRFI" runat="server" />
  <div id="Div_RFI_filter" runat="server"></div>
  <asp:Label ID="Label5" runat="server" />
  <asp:TextBox ID="txtFilterRFIFrom" runat="server" />
  <asp:Label ID="Label8" runat="server" />
  <asp:TextBox ID="txtFilterRFITo" runat="server" AutoPostBack="true" />
  <asp:ImageButton ID="imgFilterRfiDate" runat="server" AlternateText="imgFilterRfiDate" />
  <ao:MonoDataGrid ID="gridRFI" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:BoundColumn DataField="rfi_id" HeaderText=""><ItemStyle CssClass="hide" /><HeaderStyle CssClass="hide" /></asp:BoundColumn>
      <asp:BoundColumn DataField="date_received" HeaderText="Received" SortExpression="date_received" />
      <asp:BoundColumn DataField="clc_due_date" HeaderText="Due" SortExpression="clc_due_date" />
      <asp:BoundColumn DataField="date_returned" HeaderText="Returned" SortExpression="date_returned" />
      <asp:BoundColumn DataField="clc_user_name" HeaderText="By" SortExpression="clc_user_name" />
      <asp:BoundColumn DataField="description" HeaderText="Description" SortExpression="description" />
      <asp:TemplateColumn><ItemTemplate><asp:HiddenField ID="hdnRFIuserid" runat="server" Value='<%# Eval("created_by_id") %>' /><asp:Image ID="cmd_EditRfi" runat="server" AlternateText="Open" /><asp:ImageButton ID="cmd_deleteSlip" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </ao:MonoDataGrid>
  <asp:HiddenField ID="hdnPanelToShow" runat="server" />
  <asp:HiddenField ID="HiddenType" runat="server" />
  <asp:HiddenField ID="Hidden_Contact_Name" runat="server" />
  <asp:HiddenField ID="HiddenNoteID" runat="server" />
  <asp:HiddenField ID="HiddenSubmittalID" runat="server" />
  <asp:HiddenField ID="HiddenDrawingID" runat="server" />
  <asp:HiddenField ID="HiddenRFIID" runat="server" />
  <asp:HiddenField ID="Hiddenstatus" runat="server" />
  <asp:HiddenField ID="hdn_Retain_ButtonFont" runat="server" />
  <asp:HiddenField ID="hd1" runat="server" />
  <asp:Button ID="btndopostback" runat="server" Text="btndopostback" />
  <asp:HiddenField ID="hdnNew" runat="server" />
  <asp:HiddenField ID="hdnProjectIDForSBMTL" runat="server" />
  <a href="#" onclick="window.open('ProjectNotesDetailview.aspx?Page=Project&LogPage=Project','newwin','height=660,width=1108');return false;">New note</a>
  <a href="#" onclick="window.open('ProjectSubmittalDetailview.aspx?Page=Project&LogPage=Project&Project_ID=' + document.getElementById('hdnProjectIDForSBMTL').value,'newwin','height=666,width=1108');return false;">New submittal</a>
  <a href="#" onclick="window.open('ProjectRFIDetailView.aspx?Page=Project&LogPage=Project&Project_ID=' + document.getElementById('hdnProjectIDForSBMTL').value,'newwin','height=660,width=1108');return false;">New RFI</a>
  <script>
    // A detail window that closes names its log (Notes, Submittal, Drawing, RFI): the page's load rebinds that grid.
    function refreshPage(what) { __doPostBack(what || 'btndopostback', ''); }
    // The time box is empty or a time of day (9:30, 9:30 AM, 21:30).
    function IsValidTime(id) {
      var box = document.getElementById(id), v = box.value.trim();
      if (v == '' || /^([01]?\d|2[0-3]):[0-5]\d(\s*[AaPp][Mm])?$/.test(v)) return true;
      alert('Please enter a valid time, for example 9:30 AM.');
      box.focus();
      return false;
    }
  </script>
</form>
<script type="text/javascript">
  // A note's type and a drawing's status picked from the lists the page keeps: their ids for the save.
  teTypeAhead('txtType', function (id) { document.getElementById('HiddenType').value = id; }, 'Note_Description_ajax');
  teTypeAhead('txtstatus', function (id) { document.getElementById('Hiddenstatus').value = id; }, 'DrawingStatus_ajax');
</script>
</body>
</html>
