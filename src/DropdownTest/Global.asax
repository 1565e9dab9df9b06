<%@ Application Inherits="DropDownTest.MvcApplication" Language="C#" %>
