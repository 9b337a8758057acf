<%@ WebHandler Class="ArchiOffice.AOAjax" %>
