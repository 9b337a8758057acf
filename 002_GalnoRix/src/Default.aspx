<%@ Page AutoEventWireup="false" Inherits="GalnoRix._Default" %>
