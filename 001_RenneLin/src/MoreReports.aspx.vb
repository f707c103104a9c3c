' Declares the server controls and private state of a web page that derives from Page and requires
' session state. The controls include hidden fields, a tree view, day/month/year drop-down lists
' for date ranges, numbered filter groups (each with range or discrete options, From/To boxes and
' item-selection buttons), a free-text query box with its options, and a data grid. Three private
' fields hold a report directory path, a filter DataSet and a Boolean switch. The constructor adds
' no logic.
#Region "   IMPORTS "
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.Mail
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI.HtmlControls
Imports WS2010.WSGlobalCalendar
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.Controllers
#End Region
Partial Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' HiddenField values travel with each form post, so a value set in the browser can be read on
    ''' the server after a postback. WithEvents lets handlers bind to these controls through Handles
    ''' clauses.
    ''' </summary>
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents morefilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents groupfilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents customquery As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdViewReports As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkViewReport As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Like the other hidden fields, these keep their posted values across postbacks, so the page
    ''' can read them on the server and write them back out.
    ''' </summary>
    Protected WithEvents VScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView
    ''' <summary>
    ''' Each date is split across separate day, month and year lists, so the three selected values
    ''' must be combined before use. Not every combination is a real date: day 31 with month 2
    ''' cannot be turned into one.
    ''' </summary>
    Protected WithEvents ddFromDay1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromMonth1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromYear1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromMonth2 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromDay2 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromYear2 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToYear1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToMonth1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToDay1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToYear2 As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Controls that share a number suffix form one filter group: a range/discrete option pair, a
    ''' panel, From and To text boxes with list images, a discrete-values text box and a
    ''' select-items button.
    ''' </summary>
    Protected WithEvents OptRange4 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents OptDiscrete4 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents pnlOpt4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents TxtFrom4 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbFrom6 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ImgListFrom4 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents TxtTo4 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbTo6 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ImgListTo4 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtDiscrete4 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSelectItems4 As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Each numbered group of this kind has an enabling check box, a pair of radio buttons with "a"
    ''' and "o" suffixes, and a field drop-down.
    ''' </summary>
    Protected WithEvents FilterCheck7 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Opt7a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents Opt7o As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents cmbField7 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents OptRange5 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents OptDiscrete5 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents pnlOpt5 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents TxtFrom5 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ImgListFrom5 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents TxtTo5 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ImgListTo5 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtDiscrete5 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSelectItems5 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents FilterCheck8 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Opt8a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents Opt8o As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents cmbField8 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents OptRange6 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents OptDiscrete6 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents pnlOpt6 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents TxtFrom6 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ImgListFrom6 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents TxtTo6 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ImgListTo6 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtDiscrete6 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSelectItems6 As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' The free-text query box sits with its own option buttons and an append check box.
    ''' </summary>
    Protected WithEvents txtQuery As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents QueryAndOption As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents OptQSo As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkAppend As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Panelmorereports As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' DataGrid renders a bound data source as an HTML table and shows nothing until it is bound.
    ''' </summary>
    Protected WithEvents gridSI As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlgrid As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Nothing assigns this here, so it stays Nothing until it is set.
    ''' </summary>
    Private gs_ReportDir As String
    ''' <summary>
    ''' ASP.NET builds a new page object for each request, so this DataSet starts empty on every
    ''' request. Whatever it holds is lost unless stored somewhere else.
    ''' </summary>
    Private ds_Filters As New DataSet
    ''' <summary>
    ''' A Boolean field defaults to False, so the skip stays off unless it is set.
    ''' </summary>
    Private fb_SkipEmployeeControl As Boolean

    ''' <summary>
    ''' The base Page constructor runs first, then the field initializers such as the new DataSet.
    ''' This empty body behaves the same as the default constructor.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
