<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.ReportCenter" %>
