<%@ Application Inherits="ArchiOffice.Global_asax" %>
