<%@ Page Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.RepeatEvent" %>
<!DOCTYPE html>
<%-- The repeat dialog of an event, opened by the event's Repeat link (EventDetails). --%>
<html>
<head runat="server"><title>Repeat event</title></head>
<body>
<form id="form1" runat="server">
  <asp:DropDownList ID="ddPattern" runat="server">
    <asp:ListItem Value="Daily" Text="Daily" />
    <asp:ListItem Value="Weekly" Text="Weekly" Selected="True" />
  </asp:DropDownList>
  Every <asp:TextBox ID="txtFrequency" runat="server" Text="1" />
  <asp:RadioButton ID="rdoEndAfter" runat="server" GroupName="Range" Text="End after" Checked="true" />
  <asp:TextBox ID="txtOccurrences" runat="server" Text="10" /> occurrences
  <asp:RadioButton ID="rdoEndBy" runat="server" GroupName="Range" Text="End by" />
  <asp:TextBox ID="txtEndBy" runat="server" />
  <asp:Label ID="lblMessage" runat="server" />
  <asp:LinkButton ID="lnkOk" runat="server" Text="OK" />
</form>
</body>
</html>
