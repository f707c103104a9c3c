Namespace RenneLin
Partial Public Class ExpenseCodes

   '''<summary>
   '''Title control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Title As Global.System.Web.UI.HtmlControls.HtmlTitle

   '''<summary>
   '''Head1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

   '''<summary>
   '''txtFind control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''cmdFind control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkHelp control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdPrint control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkPrint control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdNew control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkNew control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdClose control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkClose control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''Label11 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''ddRows control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''chk_Status control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents chk_Status As Global.System.Web.UI.WebControls.CheckBox

   '''<summary>
   '''pnlTB control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel

   '''<summary>
   '''gridExp control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents gridExp As Global.System.Web.UI.WebControls.DataGrid

   '''<summary>
   '''cmdNext control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdNext As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkNext control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkNext As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdPrevious control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdPrevious As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkPrevious control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkPrevious As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''Label4 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpCost control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpCost As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''Label3 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpSub control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpSub As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''Label5 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpDesc control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpDesc As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''Label9 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''ddExpenseType control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents ddExpenseType As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''Label2 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''DDIncAccntID control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents DDIncAccntID As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''Label8 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''DDExpnseAccntID control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents DDExpnseAccntID As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''Lbl1Other1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Lbl1Other1 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''TxtOther1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''imgCustom1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents imgCustom1 As Global.System.Web.UI.WebControls.Image

   '''<summary>
   '''Lbl1Other2 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Lbl1Other2 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''TxtOther2 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''imgCustom2 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents imgCustom2 As Global.System.Web.UI.WebControls.Image

   '''<summary>
   '''Lbl1Other3 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Lbl1Other3 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''TxtOther3 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''imgCustom3 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents imgCustom3 As Global.System.Web.UI.WebControls.Image

   '''<summary>
   '''lblMemo control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpMemo control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpMemo As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''Label6 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpCode control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpCode As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''Label7 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpMark control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpMark As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''lblExpCodeTax1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblExpCodeTax1 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpTax1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpTax1 As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''lblExpCodeTax2 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblExpCodeTax2 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpTax2 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpTax2 As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''lblExpCodeTax3 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblExpCodeTax3 As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''txtExpTax3 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpTax3 As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''chkExpProd control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents chkExpProd As Global.System.Web.UI.WebControls.CheckBox

   '''<summary>
   '''chkExpInActive control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents chkExpInActive As Global.System.Web.UI.WebControls.CheckBox

   '''<summary>
   '''chkExpRem control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents chkExpRem As Global.System.Web.UI.WebControls.CheckBox

   '''<summary>
   '''chkExpBillable control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents chkExpBillable As Global.System.Web.UI.WebControls.CheckBox

   '''<summary>
   '''txtExpID control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtExpID As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''pnlDataEntry control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents pnlDataEntry As Global.System.Web.UI.WebControls.Panel

   '''<summary>
   '''lnkHelpEditPanel control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkHelpEditPanel As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdPrintEditPanel control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdPrintEditPanel As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkPrintEditPanel control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkPrintEditPanel As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdLinkFile control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdLinkFile As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkAttachFiles control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdGroup control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdGroup As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkGroup control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkGroup As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdUpdate control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkUpdate control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdSave control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkSave control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdAddNew control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdAddNew As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkAddNew control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkAddNew As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''cmdCancel control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton

   '''<summary>
   '''lnkCancel control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton

   '''<summary>
   '''pnlTBNew control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents pnlTBNew As Global.System.Web.UI.WebControls.Panel

   '''<summary>
   '''lblTextDesc control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblTextDesc As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''cmdPnlOk control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdPnlOk As Global.System.Web.UI.WebControls.Button

   '''<summary>
   '''cmdPnlCancel control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmdPnlCancel As Global.System.Web.UI.WebControls.Button

   '''<summary>
   '''PanelAlert control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents PanelAlert As Global.System.Web.UI.WebControls.Panel

   '''<summary>
   '''txtDecPlaces control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField

   '''<summary>
   '''imgCover control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents imgCover As Global.System.Web.UI.WebControls.Image

   '''<summary>
   '''Form1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

   '''<summary>
   '''Profile property.
   '''</summary>
   '''<remarks>
   '''Auto-generated property.
   '''</remarks>
   Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
      Get
         Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
      End Get
   End Property

   '''<summary>
   '''ApplicationInstance property.
   '''</summary>
   '''<remarks>
   '''Auto-generated property.
   '''</remarks>
   Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
      Get
         Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
      End Get
   End Property
End Class
End Namespace
