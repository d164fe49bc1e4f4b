<%@ Application Language="C#" Inherits="SSWI2.Global" %>
