<%@ Application Codebehind="src/Global.asax.vb" Inherits="postalGuide_DataGrid_XPath2.Global" %>
