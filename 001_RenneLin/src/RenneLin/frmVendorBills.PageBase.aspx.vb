Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports RenneLin.clsCommon
Imports System.Web.HttpServerUtility
Imports Jayrock.Json
Imports System.Security.Cryptography
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Namespace RenneLin

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region


End Class

End Namespace
