<%@ WebHandler Class="GalnoRix.ReportAjax" %>
