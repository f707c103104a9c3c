<%@ Page Language="C#" AutoEventWireup="false" Inherits="ServerEngines_ActEngine" %>
