<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOfficeAdmin.frmOtherSettings" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Document Paths</title>
<script type="text/javascript" src="Scripts/aocommon.js"></script>
    <script type="text/javascript">
        function fp_Redirect(isNew, msg) {
            if (msg) alert(msg);
            window.location.href = '../Default.aspx';
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:Panel ID="Panel1" runat="server">
            <asp:Label ID="lblCaption" runat="server" Text="Document Paths" Font-Bold="true" />
            <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="?" />
        </asp:Panel>
        <asp:Panel ID="pnlOtherSettings" runat="server">
            <asp:Label ID="txtMessage" runat="server" ForeColor="Maroon" />
            <asp:Panel ID="pnlPrefDocPaths" runat="server">
                <asp:Label ID="lblDocTemplates" runat="server" Text="Document Templates Location" AssociatedControlID="txtTemplateLocation" />
                <asp:TextBox ID="txtTemplateLocation" runat="server" Columns="60" />
                <asp:Image ID="cmdBrowseTemplateLocation" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblProjContactDocLoc" runat="server" Text="Project and Contact Documents Location" AssociatedControlID="txtProjContactLocation" />
                <asp:TextBox ID="txtProjContactLocation" runat="server" Columns="60" />
                <asp:Image ID="cmdBrowseDocLocationPath" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblLegacyInvoicesLoc" runat="server" Text="Legacy Invoices Location" AssociatedControlID="txtLegacyInvoicesLoc" />
                <asp:TextBox ID="txtLegacyInvoicesLoc" runat="server" Columns="60" />
                <asp:Image ID="cmdBrowseLegacyInvoicesLocPath" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblPathTip" runat="server" Text="Enter the paths as UNC paths (\\server\share\folder) that every user can reach." /><br />
                <asp:CheckBox ID="chkUpdateProjDocPath" runat="server" Text="Update the paths of existing project documents" />
            </asp:Panel>
            <asp:Panel ID="pnlPrefInvPath" runat="server" Visible="false">
                <asp:Label ID="lblInvoicePath" runat="server" Text="Invoices Location" AssociatedControlID="txtPrefInvPath" />
                <asp:TextBox ID="txtPrefInvPath" runat="server" Columns="60" />
                <asp:Image ID="cmdBrowsePrefInvPath" runat="server" AlternateText="Browse" />
            </asp:Panel>
            <asp:Button ID="cmdSave" runat="server" Text="Save" />
            <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
        </asp:Panel>
        <hr />
        <asp:Label ID="lblVersion" runat="server" />
        <asp:Label ID="lblCompany" runat="server" />
        <asp:HyperLink ID="Hyperlink1" runat="server" />
    </form>
</body>
</html>
