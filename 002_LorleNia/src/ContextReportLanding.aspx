<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ContextReportLanding" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContextReportLanding</title></head>
<body>
<form id="form1" runat="server">

</form>
</body>
</html>
