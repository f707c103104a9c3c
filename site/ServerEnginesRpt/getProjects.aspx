<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ServerEnginesRpt_getProjects" %>
