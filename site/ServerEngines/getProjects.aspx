<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ServerEngines_getProjects" %>
