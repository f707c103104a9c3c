<%@ Page Language="C#" AutoEventWireup="false" Inherits="GetSummary" %>
