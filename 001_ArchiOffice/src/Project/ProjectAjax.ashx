<%@ WebHandler Class="ArchiOffice.ProjectAjax" %>
