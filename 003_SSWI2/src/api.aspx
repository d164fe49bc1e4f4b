<%@ Page Language="C#" Inherits="SSWI2.API" %>
