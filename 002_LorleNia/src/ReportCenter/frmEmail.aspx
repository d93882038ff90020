<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.frmEmail" %>
<!DOCTYPE html>
<html>
<head runat="server" id="Head1"><title>frmEmail</title>
<script type="text/javascript">
  function CheckBeforeSend() { document.getElementById('divProgress').style.display = 'block'; }
  function CheckAfterSend(win) { win.close(); }
  // The attachments unticked (their ids, joined by *): a box ticked again leaves the list.
  function StoreState(id) {
    var ids = document.getElementById('DynamicCheckBoxState').value.split('*').filter(function (x) { return x != '' && x != id; });
    if (!document.getElementById(id).checked) ids.push(id);
    document.getElementById('DynamicCheckBoxState').value = ids.join('*');
  }
</script>
</head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
  <asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
  <asp:LinkButton ID="lnkAttach" runat="server" Text="Attach" OnClientClick="document.getElementById('fuFile').click(); return false;" />
  <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
  <asp:LinkButton ID="lnkHelp" runat="server" />
  <asp:Panel ID="Panel1" runat="server" />
  <asp:Label ID="lblTo" runat="server" Text="To" />
  <asp:TextBox ID="txtTo" runat="server" />
  <asp:Label ID="lblCC" runat="server" Text="CC" />
  <asp:TextBox ID="txtCC" runat="server" />
  <asp:Label ID="lblBCC" runat="server" Text="BCC" />
  <asp:TextBox ID="txtBCC" runat="server" />
  <asp:Label ID="lblSubject" runat="server" Text="Subject" />
  <asp:TextBox ID="txtSubject" runat="server" />
  <asp:Label ID="lblAttachment" runat="server" Text="Attachment" />
  <asp:TextBox ID="txtAttachment" runat="server" />
  <asp:Panel ID="pnlUserAttachments" runat="server" Height="20px" />
  <asp:HiddenField ID="AttachmentTempName" runat="server" />
  <asp:HiddenField ID="DynamicCheckBoxState" runat="server" />
  <asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" style="position:relative; top:0px; height:200px; width:600px" onchange="document.getElementById('hdnChangeInMailMsg').value = 'true';" />
  <asp:HiddenField ID="hdnChangeInMailMsg" runat="server" Value="false" />
  <input type="hidden" id="hid_f" name="hid_f" value="1" />
  <asp:FileUpload ID="fuFile" runat="server" />
  <asp:Button ID="cmdAddFile" runat="server" Text="Add File" />
  <asp:Button ID="cmdCancelFile" runat="server" Text="Cancel" OnClientClick="return false;" />
  <div id="divProgress" runat="server" style="display:none">Sending...</div>
</form>
</body>
</html>
