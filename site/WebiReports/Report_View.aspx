<%@ Page Language="C#" Inherits="Report_View" %>
