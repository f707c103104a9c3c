<%@ Page AutoEventWireup="false" Language="C#" Inherits="Report_View" %>
