<%@ Application Codebehind="src/Global.asax.vb" Inherits="netMenu2003.Global" %>
