<%@ Page AutoEventWireup="false" Inherits="ArchiOffice.Preference" %>
<html>
<head><title>Preferences</title></head>
<body>
<ul>
  <li>System: <a href="DefaultSystem.aspx">Defaults</a> | <a href="SystemFormats.aspx">Formats</a></li>
  <li>Billing: <a href="BillingDefaults.aspx">Defaults</a> | <a href="BillingAccounting.aspx">Accounting</a></li>
  <li>Documents: <a href="DocumentsTemplate.aspx">Template</a></li>
  <li>Projects: <a href="ProjectTasks.aspx?ID=1">Tasks (billable)</a> | <a href="ProjectTasks.aspx?ID=0">Tasks (RFP)</a> | <a href="ProjectTeams.aspx">Teams</a> | <a href="ProjectSubmittals.aspx">Submittals</a> | <a href="ProjectPhasesJobCodes.aspx?ID=1">Phases (billable)</a> | <a href="ProjectPhasesJobCodes.aspx?ID=0">Phases (RFP)</a></li>
  <li>Users: <a href="UsersDetails.aspx">Details</a> | <a href="UsersHR.aspx">HR</a> | <a href="UsersSecurity.aspx">Security</a> | <a href="UsersReports.aspx">Reports</a> | <a href="UsersOtherOptions.aspx">Other</a> | <a href="UsersTimeExpense.aspx">Time</a> | <a href="UsersDefaults.aspx">Defaults</a> | <a href="UsersDashboards.aspx">Dashboards</a></li>
  <li>Work groups: <a href="WorkGroupSecurity.aspx">Security</a> | <a href="WorkGroupReports.aspx">Reports</a></li>
</ul>
</body>
</html>
