<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia._Default" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>_Default</title></head>
<body>
<form id="form1" runat="server">

</form>
</body>
</html>
