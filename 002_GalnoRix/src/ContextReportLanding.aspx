<%@ Page AutoEventWireup="false" Inherits="GalnoRix.ContextReportLanding" %>
