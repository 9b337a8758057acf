<%@ Page AutoEventWireup="false" %>
<html><head><title>ReportsCustomInvoices</title></head><body></body></html>
