<%@ Application Codebehind="Global.asax.cs" Inherits="CC.MvcApplication" Language="C#" %>
