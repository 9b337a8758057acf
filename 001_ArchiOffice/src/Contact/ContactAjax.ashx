<%@ WebHandler Class="ArchiOffice.ContactAjax" %>
