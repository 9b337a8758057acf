<%@ Page AutoEventWireup="false" %>
<html><head><title>ReportsCustomReports</title></head><body></body></html>
