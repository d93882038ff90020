<%@ Control Language="C#" AutoEventWireup="false" Inherits="ArchiOffice.FileUploader" %>
<asp:FileUpload ID="gcFileUpload" runat="server" />
