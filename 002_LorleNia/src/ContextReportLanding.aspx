<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorleNia.ContextReportLanding" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>ContextReportLanding</title>
<script type="text/javascript">
  // Opens the invoice statement the invoice preview registers: "address*window name*features*width".
  function CallMultipileReports(spec, settings, count) { var p = spec.split('*'); window.open(p[0], p[1], p[2] + ',' + p[3]); }
</script>
</head>
<body>
<form id="form1" runat="server">

</form>
</body>
</html>
