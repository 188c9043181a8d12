<%@ Application Codebehind="Global.asax.cs" Inherits="fp.MvcApplication" Language="C#" %>
