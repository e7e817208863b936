<%@ Application Codebehind="src/Global.asax.vb" Inherits="postalGuide_DataList.Global" %>
