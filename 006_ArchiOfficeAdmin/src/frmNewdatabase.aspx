<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOfficeAdmin.frmNewdatabase" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Company Data File</title>
<script type="text/javascript" src="Scripts/aocommon.js"></script>
    <script type="text/javascript">
        function ShowLoadingImage(msg) {
            document.getElementById('txtMessage').innerHTML = msg;
            document.getElementById('ImageProgressBars').style.display = '';
        }
        function fp_Redirect() {
            window.location.href = '../Default.aspx';
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:Panel ID="Panel1" runat="server">
            <asp:Label ID="lblCaption" runat="server" Font-Bold="true" />
            <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="?" />
        </asp:Panel>
        <asp:Panel ID="pnlLogin" runat="server">
            <asp:Panel ID="pnlDatabaseName" runat="server">
                <asp:Label ID="lblCompanyName" runat="server" Text="Company Name" AssociatedControlID="txtCompanyName" />
                <asp:TextBox ID="txtCompanyName" runat="server" /><br />
                <asp:Label ID="lblDBName" runat="server" Text="Database Name" AssociatedControlID="txtDatabaseName" />
                <asp:TextBox ID="txtDatabaseName" runat="server" />
            </asp:Panel>
            <asp:Panel ID="pnlSQLServer" runat="server">
                <asp:Label ID="lblServerName" runat="server" Text="SQL Server Name" AssociatedControlID="txtSQLServerName" />
                <asp:TextBox ID="txtSQLServerName" runat="server" /><br />
                <asp:Label ID="lblSQLUserID" runat="server" Text="User ID" AssociatedControlID="txtSQLUserID" />
                <asp:TextBox ID="txtSQLUserID" runat="server" /><br />
                <asp:Label ID="lblSQLPassword" runat="server" Text="Password" AssociatedControlID="txtSQLPassword" />
                <asp:TextBox ID="txtSQLPassword" runat="server" TextMode="Password" /><br />
                <asp:Label ID="lblChooseAuthMethod" runat="server" Text="Authentication" />
                <asp:RadioButtonList ID="chkAuthenticationMode" runat="server" AutoPostBack="true">
                    <asp:ListItem Value="0" Text="SQL Server Authentication" />
                    <asp:ListItem Value="1" Text="Windows Authentication" />
                </asp:RadioButtonList>
            </asp:Panel>
            <asp:Panel ID="pnlReportsLocation" runat="server">
                <asp:Label ID="lblReportsLocation" runat="server" Text="Reports Location" AssociatedControlID="txtReportsLocation" />
                <asp:TextBox ID="txtReportsLocation" runat="server" />
                <asp:Image ID="cmdBrowseReports" runat="server" AlternateText="Browse" /><br />
                <asp:Label ID="lblInvoicesLocation" runat="server" Text="Invoices Location" AssociatedControlID="txtInvoicesLocation" />
                <asp:TextBox ID="txtInvoicesLocation" runat="server" />
                <asp:Image ID="cmdBrowseInvoices" runat="server" AlternateText="Browse" />
            </asp:Panel>
            <asp:Panel ID="pnlLogFile" runat="server">
                <asp:CheckBox ID="chkLogPath" runat="server" />
                <asp:Label ID="lblLogPath" runat="server" Text="Log Path" AssociatedControlID="txtLogPath" />
                <asp:TextBox ID="txtLogPath" runat="server" />
                <asp:Image ID="cmdBrowseLogPath" runat="server" AlternateText="Browse" /><br />
                <asp:CheckBox ID="chkMigratePreviousFilterSettings" runat="server" Text="Migrate previous filter settings" />
            </asp:Panel>
            <asp:Label ID="lblTips" runat="server" /><br />
            <asp:Label ID="txtMessage" runat="server" ForeColor="Maroon" /><br />
            <asp:Image ID="ImageProgressBars" runat="server" AlternateText="Please wait..." style="display:none" /><br />
            <asp:Button ID="cmdOK" runat="server" Text="OK" />
            <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
        </asp:Panel>
        <hr />
        <asp:Label ID="lblVersion" runat="server" />
        <asp:Label ID="lblCompany" runat="server" />
        <asp:HyperLink ID="Hyperlink1" runat="server" />
    </form>
</body>
</html>
