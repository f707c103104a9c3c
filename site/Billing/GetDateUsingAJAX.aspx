<%@ Page Language="C#" AutoEventWireup="false" Inherits="Billing_GetDateUsingAJAX" %>
