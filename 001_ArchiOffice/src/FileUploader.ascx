<%@ Control AutoEventWireup="false" Inherits="ArchiOffice.FileUploader" %>
<asp:FileUpload ID="gcFileUpload" runat="server" />
