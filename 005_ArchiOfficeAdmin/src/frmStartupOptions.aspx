<%@ Page AutoEventWireup="false" Inherits="ArchiOfficeAdmin.frmStartupOptions" %>
<!DOCTYPE html>
<html>
<head><title>Start-up options</title></head>
<body>
    <a href="frmNewdatabase.aspx?Mode=NEW&amp;DataProviderType=SQL">Create a new data file</a><br />
    <a href="frmNewdatabase.aspx?Mode=OPEN&amp;DataProviderType=SQL">Open an existing data file</a><br />
    <a href="frmNewdatabase.aspx?Mode=OPENSAMPLE&amp;DataProviderType=SQL">Open the sample data file</a>
</body>
</html>
