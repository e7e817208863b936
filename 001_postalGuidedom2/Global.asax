<%@ Application Codebehind="src/Global.asax.vb" Inherits="postalGuide_dom2.Global" %>
