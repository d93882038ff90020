<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOfficeAdmin.FolderList" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Select a Folder</title>
    <script type="text/javascript">
        function updateWin(path, textBoxId) {
            if (window.opener && !window.opener.closed) {
                var box = window.opener.document.getElementById(textBoxId);
                if (box) box.value = path;
            }
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:LinkButton ID="LinkButton1" runat="server" Text="Close" OnClientClick="window.close(); return false;" />
        <asp:TreeView ID="tv" runat="server" ShowLines="true" />
    </form>
</body>
</html>
