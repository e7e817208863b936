<%@ Application Codebehind="src/Global.asax.vb" Inherits="postalGuide_DataGrid_dom3.Global" %>
