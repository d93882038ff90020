<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.Contact_Miscellaneous" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Contact_Miscellaneous</title>
<script type="text/javascript" src="../Scripts/aocommon.js"></script>
<style>.hide { display: none; }</style>
<script type="text/javascript">
  // A line's picture: the file picked is uploaded for that row (ChangePic), or the row's picture is removed (DeletePic).
  function ChangePhoto(rowIndex) {
    var file = document.getElementById('fileUploaddocument');
    file.onchange = function () { __doPostBack('ChangePic', rowIndex); };
    file.click();
  }
  function DeletePhoto(rowIndex) {
    if (confirm('Delete this picture?')) __doPostBack('DeletePic', rowIndex);
  }
  // Assigned to: a user picked from the users' list (its id kept for the save); an emptied box assigns no one.
  window.addEventListener('load', function () {
    teTypeAhead('txt_Terms', function (id) { document.getElementById('Hidden_Terms').value = id; }, 'Contact_Terms');
    teTypeAhead('txt_AssignedTo', 'hdnAssignedToID', 'user_table&buildQuery=true&textFld=clc_user_name&valueFld=user_id');
    document.getElementById('txt_AssignedTo').addEventListener('change', function () { if (this.value == '') document.getElementById('hdnAssignedToID').value = ''; });
  });
</script>
</head>
<body>
<form id="form1" runat="server">
  <asp:Panel ID="pnlTB" runat="server" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
  <div id="DivMisc" runat="server"></div>
  <asp:Label ID="lblComments" runat="server" />
  <asp:TextBox ID="txt_Comments" runat="server" TextMode="MultiLine" />
  <asp:Label ID="lblKeywords" runat="server" />
  <asp:TextBox ID="txt_Keywords" runat="server" />
  <asp:Label ID="lblReferred" runat="server" />
  <asp:TextBox ID="txt_Referred" runat="server" />
  <asp:Label ID="lblAcct" runat="server" />
  <asp:TextBox ID="txt_Acct" runat="server" />
  <asp:Label ID="lblAssignedTo" runat="server" />
  <asp:TextBox ID="txt_AssignedTo" runat="server" />
  <asp:Label ID="lblTerms" runat="server" />
  <asp:TextBox ID="txt_Terms" runat="server" />
  <asp:Label ID="lbl_Days" runat="server" />
  <asp:Panel ID="pnlLogo" runat="server" />
  <asp:Image ID="LogoPic" runat="server" />
  <asp:ImageButton ID="ImgAddMain" runat="server" AlternateText="ImgAddMain" />
  <asp:ImageButton ID="ImgDeleteMain" runat="server" AlternateText="ImgDeleteMain" />
  <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
  <asp:TextBox ID="txt_Title" runat="server" />
  <asp:TextBox ID="txt_Description" runat="server" />
  <asp:ImageButton ID="bnnSave" runat="server" AlternateText="bnnSave" />
  <asp:Image ID="ImgLineItemPic" runat="server" />
  <asp:ImageButton ID="ImgAddLineItem" runat="server" AlternateText="ImgAddLineItem" />
  <asp:Label ID="Label1" runat="server" />
  <asp:TextBox ID="txt_SecurityNotes" runat="server" />
  <div id="DivTitle" runat="server"></div>
  <asp:GridView ID="gridContactMiscellaneous" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
      <asp:BoundField DataField="contacts_misc_id" ItemStyle-CssClass="hide" HeaderStyle-CssClass="hide" FooterStyle-CssClass="hide" />
      <asp:TemplateField HeaderText="Field">
        <ItemTemplate><asp:TextBox ID="txt_Title" runat="server" Text='<%# Eval("field_name") %>' /></ItemTemplate>
        <FooterTemplate><asp:TextBox ID="txt_TitleFooter" runat="server" /><asp:TextBox ID="txt_DescriptionFooter" runat="server" /><asp:TextBox ID="txt_SecurityNotesFooter" runat="server" /><asp:Image ID="LogoPicFooter" runat="server" /><asp:ImageButton ID="btnInsert" runat="server" AlternateText="Add" CommandName="Insert" /></FooterTemplate>
      </asp:TemplateField>
      <asp:TemplateField HeaderText="Value"><ItemTemplate><asp:TextBox ID="txt_Description" runat="server" Text='<%# Eval("field_value") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField HeaderText="Secure notes"><ItemTemplate><asp:TextBox ID="txt_SecurityNotes" runat="server" Text='<%# Eval("notes_secure") %>' /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField><ItemTemplate><asp:Image ID="LogoPicLineItem" runat="server" /><asp:ImageButton ID="btnNewUpdate" runat="server" AlternateText="Picture" /><asp:ImageButton ID="btnDelete" runat="server" AlternateText="Delete picture" /><asp:ImageButton ID="btnUpdateRow" runat="server" AlternateText="Save" CommandName="UpdateRow" CommandArgument='<%# Container.DataItemIndex %>' /><asp:ImageButton ID="btnDeleteRow" runat="server" AlternateText="Delete" CommandName="deleterow" CommandArgument='<%# Container.DataItemIndex %>' /></ItemTemplate></asp:TemplateField>
    </Columns>
  </asp:GridView>
  <asp:HiddenField ID="Hidden_Terms" runat="server" />
  <asp:FileUpload ID="fileUploaddocument" runat="server" />
  <asp:Button ID="btnCancel" runat="server" Text="btnCancel" />
  <asp:HiddenField ID="hdn_imgpath" runat="server" />
  <asp:HiddenField ID="hdnAssignedToID" runat="server" />
  <asp:HiddenField ID="hdnBufferState" runat="server" />
</form>
</body>
</html>
