<%@ Application Codebehind="Global.asax.cs" Inherits="FP.MvcApplication" Language="C#" %>
