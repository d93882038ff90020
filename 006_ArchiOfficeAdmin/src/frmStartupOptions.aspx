<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="ArchiOfficeAdmin.frmStartupOptions" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Company File Options</title>
<script type="text/javascript" src="Scripts/aocommon.js"></script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:Panel ID="Panel3" runat="server">
            <asp:Label ID="lblCaption" runat="server" Text="Company File Options" Font-Bold="true" />
            <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
        </asp:Panel>
        <asp:Panel ID="pnlLogin" runat="server">
            <asp:Panel ID="Panel1" runat="server" GroupingText="What would you like to do?">
                <asp:RadioButtonList ID="radCompanyFileOptions" runat="server" AutoPostBack="true">
                    <asp:ListItem Value="0" Text="Open an existing company data file" />
                    <asp:ListItem Value="1" Text="Create a new company data file" Selected="True" />
                    <asp:ListItem Value="2" Text="Open the sample company data file" />
                </asp:RadioButtonList>
            </asp:Panel>
            <asp:Panel ID="Panel2" runat="server" GroupingText="Database type">
                <asp:RadioButton ID="radStandard" runat="server" GroupName="DBType" Text="Standard" />
                <asp:RadioButton ID="radSQL" runat="server" GroupName="DBType" Text="SQL Server" Checked="true" />
                <asp:RadioButton ID="radMSDE" runat="server" GroupName="DBType" Text="SQL Server Express" />
            </asp:Panel>
            <asp:Label ID="txtMessage" runat="server" ForeColor="Maroon" />
            <asp:Label ID="lblStatus" runat="server" />
            <br />
            <asp:ImageButton ID="cmdOK" runat="server" AlternateText="OK" />
            <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        </asp:Panel>
        <hr />
        <asp:Label ID="lblVersion" runat="server" />
        <asp:Label ID="lblCompany" runat="server" />
        <asp:HyperLink ID="Hyperlink1" runat="server" />
    </form>
</body>
</html>
