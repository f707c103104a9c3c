Imports System.Data.OleDb
Imports System.IO.File
Imports System.DateTime
Imports System.Web.UI.WebControls.ListItem

''' <summary>
''' Page class that only exposes typed accessors for the request's profile and application instance;
''' it defines no page logic of its own.
''' </summary>
Public Class HelpSearch
    Inherits System.Web.UI.Page

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

End Class
