#Region " Imports "
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Globalization
Imports System.Web.UI.WebControls
Imports RenneLin.TimeLockRegLic
#End Region

Namespace RenneLin
Partial Class ExpenseCodes
   Inherits System.Web.UI.Page
   Implements System.Web.SessionState.IRequiresSessionState

#Region "Global data Declaration"
   ''' <summary>
   ''' Holds the page of Expense rows most recently fetched for gridExp. fp_fillExpenseGrid,
   ''' cmdFind_Click and gridExp_SortCommand reassign it, and fp_NavigateToHome sets it to Nothing.
   ''' Because a new page object is built for every request, it never carries rows from one postback
   ''' to the next.
   ''' </summary>
   Dim dt As New DataTable
   ''' <summary>
   ''' Set only in the first-load branch of Page_Load, from the MAX_RECORDS setting. On a postback a
   ''' new page instance holds the Integer default of 0 here whenever fp_fillExpenseGrid passes it
   ''' on to gf_GetDataTable.
   ''' </summary>
   Dim fs_MaxRecords As Integer
#End Region

#Region " Windows Form Designer generated code "

   'NOTE: The following procedure is required by the Windows Form Designer
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
   End Sub

   'NOTE: The following placeholder declaration is required by the Web Form Designer.
   'Do not delete or move it.
   Private designerPlaceholderDeclaration As System.Object

   ''' <summary>
   ''' Runs before Page_Load and only calls the empty designer routine, so no page state is prepared
   ''' here.
   ''' </summary>
   Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
   End Sub


#End Region

   ''' <summary>
   ''' The two guards run on every request and stop the response before any control is touched. The
   ''' first-load block runs in a fixed order. fp_GetExpenseSecurity must fill the Allow* session
   ''' flags before fp_ImplementExpenseSecurity reads them. fp_GetExpenseCodeCustomLabel must store
   ''' the Other*Type values before fp_ControlAttributes tests them for "Date".
   ''' fp_GetEXPTaxRatesFromGlobalSettings must run before fp_ClickNew, whose reset copies those
   ''' default rates into the tax fields.
   ''' </summary>
   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      ' Session("ID") is expected to hold the SessionID stamped at login. When the two differ, for
      ' example after the session has expired and a new one was started, the expiry message is
      ' written and Response.End ends the request, so nothing below runs.
      If Session("ID") <> Session.SessionID Then
         Page.MaintainScrollPositionOnPostBack = False
         Response.Write(gs_SessionExpireMessageRoot)
         Response.End()
      End If

      ' A False MainSecurity_EC flag ends the request with the permission message in the same way
      ' as the session check above.
      If Session("MainSecurity_EC") = False Then
         Page.MaintainScrollPositionOnPostBack = False
         Response.Write(gs_SecurityPermissionMessageRoot)
         Response.End()
      End If

      ' These three steps run on postbacks too. txtDecPlaces carries the No_Decimals count to the
      ' browser for client-side formatting.
      Me.Page.Title = Session("EC_CustomLabel")
      txtDecPlaces.Value = Session("No_Decimals")
      gp_AddGlobalClientVar(Me)

      ' Everything in this block runs once per visit. Later postbacks rely on the session values
      ' and ViewState it leaves behind.
      If (Not Page.IsPostBack) Then

         fp_GetExpenseSecurity(Session("gs_UserID").ToString)
         fp_ImplementExpenseSecurity()
         gp_MessageAlert(5, Page, True)

         ' The session's MaximumRecords value is passed as the fallback when the MAX_RECORDS
         ' setting is absent.
         Me.fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
         fp_GetExpenseCodeCustomLabel()
         fp_ControlAttributes()
         fp_DisplayCustomLabels()
         ' Resets the sort direction and the search filter so that gridExp_SortCommand and
         ' cmdFind_Click start from a clean state on each fresh visit.
         Session("fs_ExpLastSortOrder") = "ASC"
         Session("fs_ExpWhere") = ""
         ' This must come after fp_ImplementExpenseSecurity. Otherwise Save, Update and Cancel,
         ' which it disables, would be left enabled by the permission flags.
         fp_HideShowControls()

         ' The per-user EXP_GRID_SORTFLD setting holds what gridExp_SortCommand last saved, for
         ' example "ExpCost DESC". That gives "ORDER BY ExpCost DESC" here. With no saved setting
         ' the fallback "ExpID" gives "ORDER BY ExpID".
         Session("fs_ExpOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "EXP_GRID_SORTFLD", "ExpID", True, Session("gs_UserID").ToUpper)

         ' ExpenseStatus 0 makes fp_fillExpenseGrid add "WHERE IsInActive=0". -1 makes it list
         ' every row. The checkbox value set on the next line is replaced at once by the stored
         ' SHOW_ACTIVE_EXPENSE preference, whose fallback "0" leaves it unchecked and so sets
         ' status -1.
         Session("ExpenseStatus") = 0
         chk_Status.Checked = True

         chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_EXPENSE", "0", True, Session("gs_UserID").ToUpper)
         If chk_Status.Checked = False Then
            Session("ExpenseStatus") = -1
         End If
         ' On first load CurrentPageIndex is still 0, so the first page of the list is fetched.
         fp_fillExpenseGrid(gridExp.CurrentPageIndex)
         fp_GetEXPTaxRatesFromGlobalSettings()
         ' Leaves the entry form in blank new-record state, with the default tax rates just read.
         fp_ClickNew()

         ' Placeholder text. The onclick handler added in fp_ControlAttributes empties the box in
         ' the browser when the user clicks into it.
         txtFind.Text = "Search Item.."
      End If
   End Sub

   ''' <summary>
   ''' Stores the three default tax rates, falling back to "0". fp_ProcessSessionVariables copies
   ''' them into each reset record. A failure is swallowed and leaves whatever these session keys
   ''' held before.
   ''' </summary>
   Public Sub fp_GetEXPTaxRatesFromGlobalSettings()
      Try
         Session("EXP_RateTax1") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX1AMT", "0", False, "")
         Session("EXP_RateTax2") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX2AMT", "0", False, "")
         Session("EXP_RateTax3") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX3AMT", "0", False, "")
      Catch Excep As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Starts with every permission granted, then narrows them only when security is on. Worked
   ''' trace: a settings string "|1|0||1|" becomes "|1|0|1|1|" after the empty field is filled. The
   ''' outer pipes are stripped to give "1|0|1|1", and reading every second character gives flags
   ''' 1,0,1,1 for positions 0 to 3. Position 1 is 0, so AllowUpdate_Exp turns False. Positions the
   ''' string never reaches keep their default of 1.
   ''' </summary>
   Private Sub fp_GetExpenseSecurity(ByVal UID As String)
      ' Thirteen positions, indexes 0 to 12. The string "1" assigned to each converts implicitly
      ' to the Byte value 1.
      Dim iAccessArray(12) As Byte
      Dim output As String
      Dim recPos As Short
      Dim ctr As Short

      Session("AllowToUse_Exp") = True
      Session("AllowUpdate_Exp") = True
      Session("AllowDelete_Exp") = True
      Session("AllowAddNew_Exp") = True
      Session("AllowPrint_Exp") = True
      Session("AllowGroupToUse_Exp") = True
      Session("AllowGroupUpdate_Exp") = True
      Session("AllowGroupDelete_Exp") = True
      Session("AllowGroupAddNew_Exp") = True
      Session("AllowAccessToCostRateMarkup_Exp") = True
      Session("giEC_SkipEmployeeControl") = True

      ' Pre-filling with 1 means that any position missing from a short settings string counts as
      ' allowed.
      For ctr = 0 To 12
         iAccessArray(ctr) = "1"
      Next ctr

      If Session("gb_SecurityOn") = True Then

         ' The result is read below as pipe-separated single-character flags, one per access
         ' position.
         output = gf_GetSecuritySettings(21, UID, Session("cnGlobal"), True)

         ' Get the default global setting. Take care of the consecutive "||"
         output = output.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

         ' Mid drops both the first and the last character, on the assumption that a string
         ' opening with a pipe also closes with one.
         If (Left(output, 1) = "|") Then
            output = Mid(output, 2, output.Length - 2)
         End If

         ' Array element byte 0 means user is not allowed to access module
         ' byte 1 means access to update, byte 2 to delete a record, byte 4 print..
         For ctr = 0 To Len(Trim(output)) - 1 Step 2
            ' The first assignment presets the slot to 1. If Substring's character below cannot
            ' convert to a Byte, that conversion throws and is swallowed, so the slot stays
            ' allowed. Once recPos passes 12 both assignments throw and are swallowed, so extra
            ' flags are ignored.
            Try
               iAccessArray(recPos) = "1"
            Catch
            End Try

            Try
               ' Taking one character at even offsets assumes single-character flags separated by
               ' single pipes. A two-digit flag would shift every later position.
               iAccessArray(recPos) = output.Substring(ctr, 1)
            Catch
            End Try

            recPos = recPos + 1
         Next

         ' Position 0 controls entry to the whole module. A Byte can only equal Nothing when it is
         ' 0, so each of these tests amounts to a check for 0.
         If (iAccessArray(0) = Nothing Or iAccessArray(0) = 0) Then
            Session("AllowToUse_Exp") = False
         End If
         ' Denial ends the response here, so none of the later flags matter for a user who cannot
         ' open the module.
         If (Session("AllowToUse_Exp") = False) Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
         End If
         If (iAccessArray(1) = Nothing Or iAccessArray(1) = 0) Then
            Session("AllowUpdate_Exp") = False
         End If
         If (iAccessArray(2) = Nothing Or iAccessArray(2) = 0) Then
            Session("AllowDelete_Exp") = False
         End If
         If (iAccessArray(3) = Nothing Or iAccessArray(3) = 0) Then
            Session("AllowAddNew_Exp") = False
         End If
         If (iAccessArray(4) = Nothing Or iAccessArray(4) = 0) Then
            Session("AllowPrint_Exp") = False
         End If
         If (iAccessArray(5) = Nothing Or iAccessArray(5) = 0) Then
            Session("AllowGroupToUse_Exp") = False
         End If
         If (iAccessArray(6) = Nothing Or iAccessArray(6) = 0) Then
            Session("AllowGroupUpdate_Exp") = False
         End If
         If (iAccessArray(7) = Nothing Or iAccessArray(7) = 0) Then
            Session("AllowGroupDelete_Exp") = False
         End If
         If (iAccessArray(8) = Nothing Or iAccessArray(8) = 0) Then
            Session("AllowGroupAddNew_Exp") = False
         End If
         ' Positions 9 and 12 are filled by the loop but not consulted by this method.
         If (iAccessArray(10) = Nothing Or iAccessArray(10) = 0) Then
            Session("AllowAccessToCostRateMarkup_Exp") = False
         End If
         ' With fewer than five paid users the skip flag stays True whatever position 11 says.
         ' Only at five or more can a 0 there turn it off, which makes the grid queries join
         ' EmployeeControl and show only the expenses assigned to this user.
         If gvi_NumOfPaidUsers < 5 Then
            Session("giEC_SkipEmployeeControl") = True
         Else
            If (iAccessArray(11) = Nothing Or iAccessArray(11) = 0) Then
               Session("giEC_SkipEmployeeControl") = False
            End If
         End If

      End If
   End Sub
   ''' <summary>
   ''' Maps the session permission flags onto the toolbar and edit-panel controls. Save is tied to
   ''' the add-new right, not the update right. Cost and markup entry are tied to the
   ''' cost/rate/markup right.
   ''' </summary>
   Private Sub fp_ImplementExpenseSecurity()
      cmdUpdate.Enabled = Session("AllowUpdate_Exp")
      lnkUpdate.Enabled = Session("AllowUpdate_Exp")
      cmdNew.Enabled = Session("AllowAddNew_Exp")
      lnkNew.Enabled = Session("AllowAddNew_Exp")
      cmdSave.Enabled = Session("AllowAddNew_Exp")
      lnkSave.Enabled = Session("AllowAddNew_Exp")
      cmdGroup.Enabled = Session("AllowGroupToUse_Exp")
      lnkGroup.Enabled = Session("AllowGroupToUse_Exp")
      cmdPrint.Enabled = Session("AllowPrint_Exp")
      lnkPrint.Enabled = Session("AllowPrint_Exp")
      cmdPrintEditPanel.Enabled = Session("AllowPrint_Exp")
      lnkPrintEditPanel.Enabled = Session("AllowPrint_Exp")
      txtExpCost.Enabled = Session("AllowAccessToCostRateMarkup_Exp")
      txtExpMark.Enabled = Session("AllowAccessToCostRateMarkup_Exp")

   End Sub
   ''' <summary>
   ''' Both dropdowns get the same active-account list, labelled "AccountName |. AccountTypeName"
   ''' and ordered by type, then name. The query is run twice, once per list. A blank item is
   ''' inserted at index 0 with text and value "", so an empty stored account ID selects it. Any
   ''' failure is swallowed and leaves the lists as they were.
   ''' </summary>
   Sub fp_FillAccountCombos()
      Dim cmd As String = ""
      Try

         cmd = "SELECT AccountList.AccountID as ID, AccountList.AccountName  + ' |. ' + AccountTypeList.AccountTypeName AS ActName "
         cmd += "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID and IsInActive<>-1) "
         cmd += "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

         DDIncAccntID.DataValueField = "ID"
         DDIncAccntID.DataTextField = "ActName"
         ' 0 and 10 sit in the same argument positions where fp_fillExpenseGrid passes the page
         ' number and the ddRows page size.
         DDIncAccntID.DataSource = gf_GetDataTable(Session("cnGlobal"), cmd, 0, 10, Session("MaximumRecords"), True)
         DDIncAccntID.DataBind()
         DDIncAccntID.Items.Insert(0, "")
         DDIncAccntID.SelectedIndex = 0

         DDExpnseAccntID.DataValueField = "ID"
         DDExpnseAccntID.DataTextField = "ActName"
         DDExpnseAccntID.DataSource = gf_GetDataTable(Session("cnGlobal"), cmd, 0, 10, Session("MaximumRecords"), True)
         DDExpnseAccntID.DataBind()
         DDExpnseAccntID.Items.Insert(0, "")
         DDExpnseAccntID.SelectedIndex = 0

      Catch Excep As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Seeds default captions and types first, then overlays the CustomLabel rows for the Expense
   ''' Code table. Field names are compared in upper case, so "other1" and "OTHER1" both match, and
   ''' unknown names are skipped. A NULL caption keeps the default. The Other types are always
   ''' overwritten, and appending "" turns a NULL type into an empty string.
   ''' </summary>
   Private Sub fp_GetExpenseCodeCustomLabel()
      Dim rsCustomla As OleDbDataReader = Nothing
      Dim cmdCustomla As OleDbCommand = Nothing
      Dim SqlSelect As String = String.Empty
      Dim colname As String

      Session("EC_CustomLabel_1") = "Tax1"
      Session("EC_CustomLabel_2") = "Tax2"
      Session("EC_CustomLabel_3") = "Tax3"
      Session("Other1TypeExpenseCds") = ""
      Session("Other2TypeExpenseCds") = ""
      Session("Other3TypeExpenseCds") = ""
      Session("ExpenseCds_CustomLabel_Other1") = ""
      Session("ExpenseCds_CustomLabel_Other2") = ""
      Session("ExpenseCds_CustomLabel_Other3") = ""

      SqlSelect = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Expense Code'"
      ' Runs on the shared Session("cnGlobal") connection, so that connection must already be open
      ' when this page loads.
      cmdCustomla = New OleDbCommand(SqlSelect, Session("cnGlobal"))

      Try
         rsCustomla = cmdCustomla.ExecuteReader()
         While rsCustomla.Read
            colname = CStr(rsCustomla.Item("cFieldName")).ToUpper
            If colname = "OTHER1" Then
               If Not IsDBNull(rsCustomla.Item("cFieldCaption")) Then
                  Session("ExpenseCds_CustomLabel_Other1") = rsCustomla.Item("cFieldCaption")
               End If
               Session("Other1TypeExpenseCds") = rsCustomla.Item("cFieldType") & ""
            ElseIf colname = "OTHER2" Then
               If Not IsDBNull(rsCustomla.Item("cFieldCaption")) Then
                  Session("ExpenseCds_CustomLabel_Other2") = rsCustomla.Item("cFieldCaption")
               End If
               Session("Other2TypeExpenseCds") = rsCustomla.Item("cFieldType") & ""
            ElseIf colname = "OTHER3" Then
               If Not IsDBNull(rsCustomla.Item("cFieldCaption")) Then
                  Session("ExpenseCds_CustomLabel_Other3") = rsCustomla.Item("cFieldCaption")
               End If
               Session("Other3TypeExpenseCds") = rsCustomla.Item("cFieldType") & ""
            ElseIf colname = "TAX1" Then
               If Not IsDBNull(rsCustomla.Item("cFieldCaption")) Then
                  Session("EC_CustomLabel_1") = rsCustomla.Item("cFieldCaption")
               End If
            ElseIf colname = "TAX2" Then
               If Not IsDBNull(rsCustomla.Item("cFieldCaption")) Then
                  Session("EC_CustomLabel_2") = rsCustomla.Item("cFieldCaption")
               End If
            ElseIf colname = "TAX3" Then
               If Not IsDBNull(rsCustomla.Item("cFieldCaption")) Then
                  Session("EC_CustomLabel_3") = rsCustomla.Item("cFieldCaption")
               End If
            End If
         End While
      Catch Excep As Exception
      Finally
         rsCustomla.Close()
         rsCustomla = Nothing
         cmdCustomla.Dispose()
         cmdCustomla = Nothing
         SqlSelect = Nothing
      End Try
   End Sub
   ''' <summary>
   ''' Adds a colon to each caption shown beside an entry field. An empty Other caption leaves the
   ''' label's markup text in place. The tax captions also rename grid columns 9, 10 and 11, so the
   ''' grid markup must keep the three tax columns at those positions. A caption that is only spaces
   ''' is treated as empty.
   ''' </summary>
   Private Sub fp_DisplayCustomLabels()
      Try
         If (Session("ExpenseCds_CustomLabel_Other1") & "" <> "") Then
            Lbl1Other1.Text = CType(Session("ExpenseCds_CustomLabel_Other1") & ":", String)
         End If

         If (Session("ExpenseCds_CustomLabel_Other2") & "" <> "") Then
            Lbl1Other2.Text = CType(Session("ExpenseCds_CustomLabel_Other2") & ":", String)
         End If

         If (Session("ExpenseCds_CustomLabel_Other3") & "" <> "") Then
            Lbl1Other3.Text = CType(Session("ExpenseCds_CustomLabel_Other3") & ":", String)
         End If

         If Trim(Session("EC_CustomLabel_1") & "") <> "" Then
            lblExpCodeTax1.Text = Session("EC_CustomLabel_1") & ":"
            gridExp.Columns(9).HeaderText = Session("EC_CustomLabel_1")
         End If
         If Trim(Session("EC_CustomLabel_2") & "") <> "" Then
            lblExpCodeTax2.Text = Session("EC_CustomLabel_2") & ":"
            gridExp.Columns(10).HeaderText = Session("EC_CustomLabel_2")
         End If
         If Trim(Session("EC_CustomLabel_3") & "") <> "" Then
            lblExpCodeTax3.Text = Session("EC_CustomLabel_3") & ":"
            gridExp.Columns(11).HeaderText = Session("EC_CustomLabel_3")
         End If

      Catch Excep As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Applies fixed inline CSS widths to the search box and the entry controls.
   ''' </summary>
   Private Sub fp_MacSettings()
      txtFind.Style.Add("width", "120")
      txtExpCode.Style.Add("width", "96")
      txtExpSub.Style.Add("width", "96")
      txtExpDesc.Style.Add("width", "289")
      ddExpenseType.Style.Add("width", "136")
      txtExpCost.Style.Add("width", "88")
      txtExpMark.Style.Add("width", "84")
      txtExpTax1.Style.Add("width", "72")
      txtExpTax2.Style.Add("width", "72")
      txtExpTax3.Style.Add("width", "72")
      txtExpMemo.Style.Add("width", "272")
   End Sub
   ''' <summary>
   ''' Idle state: the cover image hides the entry area, Save, Update and Cancel are disabled, and
   ''' Group follows the group-use permission. It is used on first load and after a successful save.
   ''' </summary>
   Private Sub fp_HideShowControls()
      imgCover.Visible = True
      cmdSave.Enabled = False
      lnkSave.Enabled = False
      cmdUpdate.Enabled = False
      lnkUpdate.Enabled = False
      cmdCancel.Enabled = False
      lnkCancel.Enabled = False
      cmdGroup.Enabled = Session("AllowGroupToUse_Exp")
      lnkGroup.Enabled = Session("AllowGroupToUse_Exp")

   End Sub
   ''' <summary>
   ''' Attaches the browser-side handlers. Cost and the tax rates accept only numeric keystrokes.
   ''' Markup has no keypress filter and is checked only on blur, which is why a leading "$" can
   ''' reach txtExpMark_TextChanged for conversion to a percentage.
   ''' </summary>
   Private Sub fp_ControlAttributes()
      txtExpCost.Attributes.Add("onfocus", "javascript:Focused(this)")
      txtExpCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
      txtExpCost.Attributes.Add("onblur", "javascript:RatesEdited('txtExpCost');")

      txtExpMark.Attributes.Add("onfocus", "javascript:Focused(this)")
      txtExpMark.Attributes.Add("onblur", "javascript:markupValid(this)")

      txtExpTax1.Attributes.Add("onfocus", "javascript:Focused(this)")
      txtExpTax1.Attributes.Add("onblur", "javascript:RatesEdited('txtExpTax1')")
      txtExpTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

      txtExpTax2.Attributes.Add("onfocus", "javascript:Focused(this)")
      txtExpTax2.Attributes.Add("onblur", "javascript:RatesEdited('txtExpTax2')")
      txtExpTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

      txtExpTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
      txtExpTax3.Attributes.Add("onblur", "javascript:RatesEdited('txtExpTax3')")
      txtExpTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

      lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/expense_codes/expense_lists.htm',true)")
      lnkHelpEditPanel.Attributes.Add("href", "javascript:DisplayHelp('/master_information/expense_codes/expense_code.htm',true)")

      txtExpCode.Attributes.Add("onblur", "javascript:CleanString(this)")
      txtExpSub.Attributes.Add("onblur", "javascript:CleanString(this)")
      txtExpDesc.Attributes.Add("onblur", "javascript:CleanString(this)")
      txtExpMemo.Attributes.Add("onblur", "javascript:CleanString(this)")

      txtExpCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
      txtExpSub.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
      txtExpDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
      txtExpMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

      ' Clears the box by the client id 'txtFind', which depends on the control's rendered id
      ' matching its server ID.
      txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")
      txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
      txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

      ' The trailing "return false" stops the image button from posting back, so only the grouping
      ' popup opens.
      cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('Groups/Grouping.aspx?VWBY=Expense','Expense','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
      lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('Groups/Grouping.aspx?VWBY=Expense','Expense','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")

      ' A Date-typed custom field gets a picker using the global date format and separator.
      ' Blocking keydown means the value can only come from the picker, and MaxLength 10 fits
      ' formats such as dd/mm/yyyy.
      If Session("Other1TypeExpenseCds") = "Date" Then
         imgCustom1.Attributes.Add("OnClick", "javascript:displayDatePicker('TxtOther1', false, '" & gs_dateFormat.ToUpper & "', '" & gs_DateSeparator & "');return false;")
         TxtOther1.MaxLength = 10
         TxtOther1.Attributes.Add("onKeyDown", "javascript:return false;")
         imgCustom1.Visible = True
      End If
      If Session("Other2TypeExpenseCds") = "Date" Then
         imgCustom2.Attributes.Add("OnClick", "javascript:displayDatePicker('TxtOther2', false, '" & gs_dateFormat.ToUpper & "', '" & gs_DateSeparator & "');return false;")
         TxtOther2.MaxLength = 10
         TxtOther2.Attributes.Add("onKeyDown", "javascript:return false;")
         imgCustom2.Visible = True
      End If
      If Session("Other3TypeExpenseCds") = "Date" Then
         imgCustom3.Attributes.Add("OnClick", "javascript:displayDatePicker('TxtOther3', false, '" & gs_dateFormat.ToUpper & "', '" & gs_DateSeparator & "');return false;")
         TxtOther3.MaxLength = 10
         TxtOther3.Attributes.Add("onKeyDown", "javascript:return false;")
         imgCustom3.Visible = True
      End If

      ' Both entry panels start hidden, so the page opens on the toolbar and grid list.
      pnlTBNew.Style.Add("display", "none")
      pnlDataEntry.Style.Add("display", "none")
   End Sub
   ''' <summary>
   ''' Counts the visible rows for the grid's virtual item count, then builds the list query and
   ''' fetches one page. The SELECT and WHERE part is kept in fs_ExpSelect, without ORDER BY, so
   ''' that cmdFind_Click and gridExp_SortCommand can splice their own filter and order between the
   ''' two. The full statement goes to fs_ExpsSQL. Every error is swallowed and leaves the grid as
   ''' it was.
   ''' </summary>
   Private Sub fp_fillExpenseGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal IsUpdate As Boolean = False)
      Try
         Dim myComm As OleDbCommand
         Dim SqlSelect As String
         Dim iNumRec As Integer
         Dim strSort As String

         SqlSelect = "SELECT COUNT(*) FROM Expense "
         ' Rows are limited to the expenses listed for this user in EmployeeControl, unless the
         ' skip flag is set, security is off, or the user is SUPERVISOR.
         If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            SqlSelect += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
            SqlSelect += " ON Expense.ExpID = EC.ControlID "
         End If
         myComm = New OleDbCommand(SqlSelect, Session("cnGlobal"))
         ' ExecuteScalar runs twice, once for the DBNull test and once for the value. A NULL
         ' result falls back to a count of 1.
         If IsDBNull(myComm.ExecuteScalar()) = False Then
            ' Set item count
            iNumRec = myComm.ExecuteScalar
         Else
            iNumRec = 1
         End If

         myComm.Dispose()
         myComm = Nothing

         ' With the virtual count and page size set, the pager can show all pages while only one
         ' page of rows is bound. For example, 45 rows at 10 per page gives page indexes 0 to 4.
         gridExp.VirtualItemCount = iNumRec
         gridExp.PageSize = ddRows.SelectedValue
         gridExp.CurrentPageIndex = PageNumber

         ' Make grid visible.
         If iNumRec > 0 Then
            gridExp.Visible = True
         End If

         ' Status 0 appends "WHERE IsInActive=0" after any join. Status -1 leaves the SELECT
         ' without a WHERE, which is why cmdFind_Click builds its filter with "AND" in one case
         ' and "WHERE" in the other.
         If Session("ExpenseStatus") = 0 Then
            SqlSelect = "SELECT * FROM Expense "
            If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
               SqlSelect += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
               SqlSelect += " ON Expense.ExpID = EC.ControlID "
            End If
            SqlSelect += " WHERE IsInActive=0 "
         Else
            SqlSelect = "SELECT * FROM Expense "
            If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
               SqlSelect += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
               SqlSelect += " ON Expense.ExpID = EC.ControlID "
            End If
         End If

         Session("fs_ExpSelect") = SqlSelect
         If Session("fs_ExpOrderBy") <> "" Then
            strSort = Session("fs_ExpOrderBy")
         Else
            ' Used only when no order has been stored, so that the most recently changed rows come
            ' first.
            strSort = " ORDER BY LastUpdated DESC"
         End If
         Session("fs_ExpsSQL") = SqlSelect & strSort & ";"

         ' IsUpdate passes through to BindGrid, so that after an update the grid keeps its
         ' selected row.
         dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_ExpsSQL"), PageNumber, ddRows.SelectedValue, Me.fs_MaxRecords, False)
         If IsUpdate = True Then
            BindGrid(gridExp, dt, True)
         Else
            BindGrid(gridExp, dt, False)
         End If
      Catch
      End Try

   End Sub
   ''' <summary>
   ''' Rebinds the grid to the given table. When IsUpdate is False the selection is cleared to -1,
   ''' so no stale row stays highlighted. When it is True, the SelectedIndex from before the rebind
   ''' is kept. Failures are swallowed.
   ''' </summary>
   Public Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable, Optional ByVal IsUpdate As Boolean = False)
      Try
         grid.DataSource = Nothing
         grid.DataSource = pTable
         grid.DataBind()
         If Not IsUpdate Then
            grid.SelectedIndex = -1
         End If
      Catch
      End Try
   End Sub
   ''' <summary>
   ''' Moves the edit buffer between the form and the session. True copies controls into session
   ''' before a save or update, and False copies session into the controls for display. Checkboxes
   ''' are stored as CInt(Boolean): -1 when checked, 0 when not. Empty cost or markup is stored as
   ''' "0". The custom Other fields and the account dropdowns are not copied back to the form here;
   ''' other methods handle them directly.
   ''' </summary>
   Private Sub fp_SwapSessionVariables(ByVal pSwapFromControls As Boolean)
      Try

         If pSwapFromControls = True Then

            Session("txtExpID") = txtExpID.Text
            Session("txtExpCode") = txtExpCode.Text
            Session("txtExpSub") = txtExpSub.Text
            Session("txtExpDesc") = txtExpDesc.Text
            Session("txtincomeaccountid") = DDIncAccntID.SelectedValue
            Session("txtexpenseaccountid") = DDExpnseAccntID.SelectedValue
            Session("ddexpensetype") = ddExpenseType.SelectedValue
            If txtExpCost.Text <> "" Then
               Session("txtExpCost") = txtExpCost.Text
            Else
               Session("txtExpCost") = "0"
            End If

            If txtExpMark.Text <> "" Then
               Session("txtExpMark") = txtExpMark.Text
            Else
               Session("txtExpMark") = "0"
            End If

            Session("txtExpTax1") = txtExpTax1.Text
            Session("txtExpTax2") = txtExpTax2.Text
            Session("txtExpTax3") = txtExpTax3.Text
            Session("txtExpMemo") = txtExpMemo.Text
            Session("chkExpBillable") = CInt(chkExpBillable.Checked)
            Session("chkExpRem") = CInt(chkExpRem.Checked)
            Session("chkExpProd") = CInt(chkExpProd.Checked)
            Session("chkExpInActive") = CInt(chkExpInActive.Checked)

         Else

            txtExpID.Text = Session("txtExpID")
            txtExpCode.Text = Session("txtExpCode")
            txtExpSub.Text = Session("txtExpSub")
            txtExpDesc.Text = Session("txtExpDesc")

            txtExpCost.Text = Session("txtExpCost") & ""
            txtExpMark.Text = Session("txtExpMark")

            txtExpTax1.Text = Session("txtExpTax1")
            txtExpTax2.Text = Session("txtExpTax2")
            txtExpTax3.Text = Session("txtExpTax3")
            chkExpBillable.Checked = Session("chkExpBillable")
            chkExpRem.Checked = Session("chkExpRem")
            chkExpProd.Checked = Session("chkExpProd")
            chkExpInActive.Checked = Session("chkExpInActive")
            txtExpMemo.Text = Session("txtExpMemo")
            ' An empty stored type selects value "0". A value missing from the list throws, and
            ' the surrounding Catch swallows it. This is the last step, so every other control has
            ' already been set.
            ddExpenseType.SelectedValue = CType(IIf(Session("ddexpensetype").ToString = "", 0, Session("ddexpensetype")), String)

         End If


      Catch
      End Try

   End Sub

   ' ******************************************************************
   ' Populate the "onDelete" modal dialog with the correct message
   ' according to whether we're deleting a group or an item.
   ' ******************************************************************
   Protected Sub gridExp_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridExp.DeleteCommand
      ' Does not delete anything. It opens the confirmation panel and disables the toolbar and
      ' grid until OK or Cancel is clicked. It words the message according to whether the expense
      ' appears in ExpenseLog, and parks the row's ExpID, from cell 1, in Session("txtExpID") for
      ' fp_DeleteCP.
      Dim numEmployees As Integer

      PanelAlert.Visible = True
      pnlTB.Enabled = False
      gridExp.Enabled = False

      ' OleDb binds "?" placeholders by position, so the parameter name given below has no effect
      ' on binding.
      Dim myComm As New OleDbCommand("SELECT COUNT(ExpID) FROM ExpenseLog WHERE ExpID=?;", Session("cnGlobal"))
      myComm.Parameters.AddWithValue("ExpID", e.Item.Cells(1).Text.Trim)
      Try
         If Not IsDBNull(myComm.ExecuteScalar()) Then
            numEmployees = myComm.ExecuteScalar
         End If
      Catch
      Finally
         myComm.Dispose()
      End Try

      ' numEmployees stays 0 when the count fails or returns NULL, so the plain confirmation text
      ' is shown.
      If numEmployees > 0 Then
         lblTextDesc.Text = "The " & Session("EC_CustomLabel") & " is being used in " & Session("ELCustomLabel") & ". Are you sure you want to delete the selected record?"
      Else
         lblTextDesc.Text = "Are you sure you want to delete the selected record?"
      End If

      Session("txtExpID") = e.Item.Cells(1).Text.Trim


   End Sub
   ''' <summary>
   ''' Selecting row 0 after the refill only highlights it. The record is not loaded into the form.
   ''' </summary>
   Protected Sub gridExp_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridExp.PageIndexChanged

      Try

         ' Set current page index to the page the user clicked.
         gridExp.CurrentPageIndex = e.NewPageIndex
         ' Rebind data.

         fp_fillExpenseGrid(e.NewPageIndex)
         gridExp.SelectedIndex = 0

      Catch
      End Try

   End Sub
   ''' <summary>
   ''' Opens the selected row for editing. The row is loaded first, then the account lists are
   ''' filled and pointed at its stored accounts. After that the list is hidden and the entry panel
   ''' shown, with Update instead of Save. Ec_mode has just been set to "Edit", so the test below
   ''' shows the attach-file controls.
   ''' </summary>
   Private Sub gridExp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridExp.SelectedIndexChanged
      Me.ViewState("Ec_mode") = "Edit"

      fp_DisplaySelectedRecord()
      fp_checkForMissingComboItems()
      pnlDataEntry.Style.Add("display", "block")
      pnlDataEntry.Style.Add("top", "55px")

      pnlTBNew.Style.Add("display", "block")
      pnlTBNew.Style.Add("top", "0px")

      If Me.ViewState("Ec_mode") = "Edit" Then
         cmdLinkFile.Visible = True
         lnkAttachFiles.Visible = True
      Else
         cmdLinkFile.Visible = False
         lnkAttachFiles.Visible = False
      End If

      pnlTB.Style.Add("display", "none")
      gridExp.Style.Add("display", "none")
      cmdSave.Visible = False
      lnkSave.Visible = False
      cmdUpdate.Visible = True
      lnkUpdate.Visible = True
      ' The attachment count for this expense, keyed by the entry type and the ExpID in cell 1,
      ' becomes the tooltip of both attach controls.
      Dim pparam1 As Integer, pParam2 As String, pParam3 As Integer
      pparam1 = FileAttachmentEntryType.Expense
      pParam2 = gridExp.SelectedItem.Cells(1).Text.Trim
      pParam3 = 0
      Dim liCount As String = gf_GetLinkFilesCount(CType(pparam1, Short), pParam2, pParam3)
      cmdLinkFile.ToolTip = liCount
      lnkAttachFiles.ToolTip = liCount
   End Sub

   ''' <summary>
   ''' Must run after fp_DisplaySelectedRecord, because it reads the account IDs that
   ''' fp_ProcessSessionVariables stored. The lists are rebound first. A stored ID is handed to
   ''' gf_HandleMissingComboItem. An empty one selects the blank item at index 0.
   ''' </summary>
   Private Sub fp_checkForMissingComboItems()
      Dim HoldID As String

      Try

         fp_FillAccountCombos()

         HoldID = Session("txtincomeaccountid")
         If HoldID <> "" Then
            gf_HandleMissingComboItem(Me.DDIncAccntID, HoldID)
         Else
            DDIncAccntID.SelectedValue = Session("txtincomeaccountid")
         End If
         HoldID = Session("txtexpenseaccountid")
         If HoldID <> "" Then
            gf_HandleMissingComboItem(Me.DDExpnseAccntID, HoldID)
         Else
            DDExpnseAccntID.SelectedValue = Session("txtexpenseaccountid")
         End If

      Catch Excep As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Puts the form into edit state and loads the selected row. Code and Sub are disabled because
   ''' ExpID is built as Code:Sub and is the key the update's WHERE clause uses. The row is read by
   ''' a reset and load through fp_ProcessSessionVariables, then pushed into the controls. If no row
   ''' is selected, reading SelectedItem throws after the buttons have been set, and the Catch ends
   ''' the method.
   ''' </summary>
   Private Sub fp_DisplaySelectedRecord()
      imgCover.Visible = False
      Dim pId As String
      Try
         cmdUpdate.Enabled = Session("AllowUpdate_Exp")
         lnkUpdate.Enabled = Session("AllowUpdate_Exp")
         cmdPrint.Enabled = Session("AllowPrint_Exp")
         lnkPrint.Enabled = Session("AllowPrint_Exp")
         cmdAddNew.Enabled = Session("AllowAddNew_Exp")
         lnkAddNew.Enabled = Session("AllowAddNew_Exp")
         cmdSave.Enabled = False
         lnkSave.Enabled = False
         cmdCancel.Enabled = True
         lnkCancel.Enabled = True
         txtExpSub.Enabled = False
         txtExpCode.Enabled = False
         txtExpDesc.Focus()

         pId = gridExp.SelectedItem.Cells(1).Text
         fp_ProcessSessionVariables(True, True, pId)
         fp_SwapSessionVariables(False)
      Catch Excep As Exception
      End Try

   End Sub

   ''' <summary>
   ''' pDoReset sets every session edit key to new-record defaults, with tax rates taken from the
   ''' EXP_RateTax values, and empties the custom fields. pDoFlood reads the Expense row whose ExpID
   ''' equals pID into those keys and sets ExpMode to "Edit". If no row matches, the reset values
   ''' stay. The custom Other fields go straight into their text boxes.
   ''' </summary>
   Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
      Try

         If pDoReset Then
            Session("txtExpID") = ""
            Session("txtExpCode") = ""
            Session("txtExpSub") = ""
            Session("txtExpDesc") = ""
            Session("txtincomeaccountid") = ""
            Session("txtexpenseaccountid") = ""
            Session("ddexpensetype") = 0
            Session("txtExpCost") = "0"
            Session("txtExpMark") = "0"
            Session("txtExpTax1") = Session("EXP_RateTax1")
            Session("txtExpTax2") = Session("EXP_RateTax2")
            Session("txtExpTax3") = Session("EXP_RateTax3")
            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""
            Session("chkExpBillable") = False
            Session("chkExpRem") = False
            Session("chkExpProd") = False
            Session("chkExpInActive") = False
            Session("txtExpMemo") = ""
            ' The trailing note lists the three mode strings used across this page.
            Session("ExpMode") = "" 'ie: adding/editing/neither : ""/"New"/"Edit"
         End If

         If pDoFlood Then
            Dim rsReader As OleDbDataReader = Nothing
            Dim command As OleDbCommand = Nothing
            Dim cmd As String = String.Empty
            Dim memo As String = String.Empty

            If pID <> "" Then
               cmd = "SELECT * FROM Expense WHERE ExpID = ?;"
               command = New OleDbCommand(cmd, Session("cnGlobal"))
               command.Parameters.AddWithValue("ExpID", pID)
               Try
                  rsReader = command.ExecuteReader()

                  While rsReader.Read
                     Session("ExpMode") = "Edit"
                     Session("ExpSelectedID") = rsReader.Item("ExpID") & ""
                     Session("txtExpID") = rsReader.Item("ExpID") & ""
                     Session("txtExpCode") = rsReader.Item("ExpCode") & ""
                     Session("txtExpSub") = rsReader.Item("ExpSub") & ""
                     Session("txtExpDesc") = rsReader.Item("ExpDescription") & ""
                     Session("txtincomeaccountid") = rsReader.Item("IncomeAccountID") & ""
                     Session("txtexpenseaccountid") = rsReader.Item("ExpenseAccountID") & ""
                     Session("ddexpensetype") = rsReader.Item("ExpType") & ""

                     Session("txtExpCost") = rsReader.Item("ExpCost") & ""
                     Session("txtExpMark") = rsReader.Item("ExpMarkup") & ""
                     Session("txtExpTax1") = rsReader.Item("Tax1_Rate") & ""
                     Session("txtExpTax2") = rsReader.Item("Tax2_Rate") & ""
                     Session("txtExpTax3") = rsReader.Item("Tax3_Rate") & ""
                     TxtOther1.Text = CType(rsReader.Item("Other1") & "", String)
                     TxtOther2.Text = CType(rsReader.Item("Other2") & "", String)
                     TxtOther3.Text = CType(rsReader.Item("Other3") & "", String)

                     memo = rsReader.Item("Exp_Memo") & ""
                     ' The memo goes through CRTF2Text only when it is non-empty. Otherwise the
                     ' key keeps its reset value "".
                     If memo.Length > 0 Then Session("txtExpMemo") = CRTF2Text(memo)

                     ' Boolean & "" stores the text "True" or "False". Assigning that back to a
                     ' CheckBox.Checked in fp_SwapSessionVariables converts it back to a Boolean.
                     ' IsInActive is stored as a Boolean instead.
                     If Not IsDBNull(rsReader.Item("ExpBillable")) Then Session("chkExpBillable") = CType(rsReader.Item("ExpBillable"), Boolean) & ""
                     If Not IsDBNull(rsReader.Item("Reimbursable")) Then Session("chkExpRem") = CType(rsReader.Item("Reimbursable"), Boolean) & ""
                     If Not IsDBNull(rsReader.Item("IsProduct")) Then Session("chkExpProd") = CType(rsReader.Item("IsProduct"), Boolean) & ""
                     If Not IsDBNull(rsReader.Item("IsInActive")) Then Session("chkExpInActive") = CType(rsReader.Item("IsInActive"), Boolean)
                  End While
               Catch
               Finally
                  command.Dispose()
                  command = Nothing
                  cmd = Nothing
                  rsReader.Close()
                  rsReader = Nothing
                  memo = Nothing
               End Try
            End If
         End If
      Catch
      End Try
   End Sub

   Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
      fp_NavigateToHome()
   End Sub

   Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
      fp_NavigateToHome()
   End Sub

   ''' <summary>
   ''' On Error Resume Next lets each step run even if an earlier one fails. Only the edit-buffer
   ''' keys are removed. Permission flags, captions, and sort and search state stay in the session.
   ''' The registered script hands navigation to the client's LogoutNavigator.
   ''' </summary>
   Private Sub fp_NavigateToHome()
      On Error Resume Next

      dt = Nothing 'clear here or in unload control
      fp_KillSessionVariables()
      Page.MaintainScrollPositionOnPostBack = False
      Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Close Window", "<script language=Javascript> LogoutNavigator(false); </script>")

   End Sub

   ''' <summary>
   ''' Removes the 18 edit-buffer keys that fp_ProcessSessionVariables and fp_SwapSessionVariables
   ''' use.
   ''' </summary>
   Private Sub fp_KillSessionVariables()
      Session.Remove("txtExpID")
      Session.Remove("txtExpCode")
      Session.Remove("txtExpSub")
      Session.Remove("txtExpDesc")
      Session.Remove("txtincomeaccountid")
      Session.Remove("txtexpenseaccountid")
      Session.Remove("ddexpensetype")
      Session.Remove("txtExpCost")
      Session.Remove("txtExpMark")
      Session.Remove("txtExpTax1")
      Session.Remove("txtExpTax2")
      Session.Remove("txtExpTax3")
      Session.Remove("chkExpBillable")
      Session.Remove("chkExpRem")
      Session.Remove("chkExpProd")
      Session.Remove("chkExpInActive")
      Session.Remove("txtExpMemo")
      Session.Remove("ExpMode")

   End Sub

   ''' <summary>
   ''' Opens a blank entry form. Ec_mode has just been set to "New", so the test below hides the
   ''' attach-file controls, which need an existing ExpID. lnkNew_Click repeats the same steps.
   ''' </summary>
   Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
      Me.ViewState("Ec_mode") = "New"
      fp_ClickNew()
      pnlDataEntry.Style.Add("display", "block")
      pnlDataEntry.Style.Add("top", "55px")
      pnlTBNew.Style.Add("display", "block")
      pnlTBNew.Style.Add("top", "0px")
      If Me.ViewState("Ec_mode") = "Edit" Then
         cmdLinkFile.Visible = True
         lnkAttachFiles.Visible = True
      Else
         cmdLinkFile.Visible = False
         lnkAttachFiles.Visible = False
      End If
      pnlTB.Style.Add("display", "none")
      gridExp.Style.Add("display", "none")
      cmdUpdate.Visible = False
      lnkUpdate.Visible = False
      cmdSave.Visible = True
      lnkSave.Visible = True
   End Sub
   Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
      Me.ViewState("Ec_mode") = "New"
      fp_ClickNew()
      pnlDataEntry.Style.Add("display", "block")
      pnlDataEntry.Style.Add("top", "55px")
      pnlTBNew.Style.Add("display", "block")
      pnlTBNew.Style.Add("top", "0px")
      If Me.ViewState("Ec_mode") = "Edit" Then
         cmdLinkFile.Visible = True
         lnkAttachFiles.Visible = True
      Else
         cmdLinkFile.Visible = False
         lnkAttachFiles.Visible = False
      End If
      pnlTB.Style.Add("display", "none")
      gridExp.Style.Add("display", "none")
      cmdUpdate.Visible = False
      lnkUpdate.Visible = False
      cmdSave.Visible = True
      lnkSave.Visible = True
   End Sub

   ''' <summary>
   ''' The account lists are bound first, so each starts on its blank item. The reset clears ExpMode
   ''' to "", so "New" must be set after it. The final swap pushes the defaults, including the
   ''' default tax rates, into the controls. The grid selection is cleared, so no row appears to be
   ''' under edit.
   ''' </summary>
   Private Sub fp_ClickNew()

      Try

         imgCover.Visible = False
         txtExpSub.Enabled = True
         txtExpCode.Enabled = True
         txtExpCode.Focus()
         cmdGroup.Enabled = Session("AllowGroupToUse_Exp")
         lnkGroup.Enabled = Session("AllowGroupToUse_Exp")
         cmdSave.Enabled = Session("AllowAddNew_Exp")
         lnkSave.Enabled = Session("AllowAddNew_Exp")
         cmdUpdate.Enabled = False
         lnkUpdate.Enabled = False
         cmdCancel.Enabled = True
         lnkCancel.Enabled = True
         cmdAddNew.Enabled = False
         lnkAddNew.Enabled = False


         fp_FillAccountCombos()

         fp_ProcessSessionVariables(True, False)

         Session("ExpMode") = "New" 'text string, not to be translated)

         fp_SwapSessionVariables(False)

         gridExp.SelectedIndex = -1

      Catch excep As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Returns the toolbar to idle after a delete, then refills the grid and opens its first row
   ''' through SetGridEditMode. When the current page showed a single row, the page index is reset
   ''' to 0 before the refill.
   ''' </summary>
   Public Sub fp_CancelCP()
      Try

         cmdGroup.Enabled = Session("AllowGroupToUse_Exp")
         lnkGroup.Enabled = Session("AllowGroupToUse_Exp")
         cmdSave.Enabled = False
         lnkSave.Enabled = False
         cmdUpdate.Enabled = False
         lnkUpdate.Enabled = False
         cmdNew.Enabled = Session("AllowAddNew_Exp")
         lnkNew.Enabled = Session("AllowAddNew_Exp")
         imgCover.Visible = True

         If gridExp.Items.Count = 1 Then
            gridExp.CurrentPageIndex = 0
         End If

         SetGridEditMode()

      Catch
      End Try
   End Sub
   ''' <summary>
   ''' flag True refetches the list. SetGridEditMode passes no page number, so page 0 is loaded.
   ''' With flag False the rows already bound are reused. Either way the first row is selected and
   ''' loaded into the form, which also enables Update according to the user's permission.
   ''' </summary>
   Private Sub SetGridEditMode(Optional ByVal flag As Boolean = True)
      Try
         If flag Then fp_fillExpenseGrid()
         gridExp.SelectedIndex = 0
         fp_DisplaySelectedRecord()
      Catch excep As Exception
      End Try
   End Sub
   ''' <summary>
   ''' Hides the entry panels and re-enables New. This image-button handler also clears fs_ExpWhere,
   ''' which lnkCancel_Click below does not.
   ''' </summary>
   Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
      Session("fs_ExpWhere") = ""
      cmdNew.Enabled = Session("AllowAddNew_Exp")
      lnkNew.Enabled = Session("AllowAddNew_Exp")
      cmdCancel.Enabled = False
      lnkCancel.Enabled = False

      pnlDataEntry.Style.Add("display", "none")
      pnlTBNew.Style.Add("display", "none")
      pnlTB.Style.Add("display", "display")
      gridExp.Style.Add("display", "dispaly")
   End Sub
   Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
      cmdNew.Enabled = Session("AllowAddNew_Exp")
      lnkNew.Enabled = Session("AllowAddNew_Exp")
      cmdCancel.Enabled = False
      lnkCancel.Enabled = False

      pnlDataEntry.Style.Add("display", "none")
      pnlTBNew.Style.Add("display", "none")
      pnlTB.Style.Add("display", "block")
      gridExp.Style.Add("display", "block")
   End Sub

   Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
      fp_SaveRecord()
   End Sub

   Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
      fp_SaveRecord()

   End Sub

   ''' <summary>
   ''' Checks in this order: required fields, then a duplicate check on the ID built as Code:Sub,
   ''' then the custom fields. Only after that are the controls copied to session and the row
   ''' inserted. Example: code "TRAVEL" with sub "AIR" gives "TRAVEL:AIR", and an empty sub gives
   ''' "TRAVEL:". Each failed check has already queued its own alert, so the method just returns.
   ''' </summary>
   Private Sub fp_SaveRecord()
      Dim MyComm As OleDbDataAdapter
      Dim ds As DataTable
      Dim cb As OleDbCommandBuilder
      Dim cmd As String = String.Empty
      Dim myRow As DataRow

      ' checking for required fields

      If ff_GeneralRequiredFieldsExists() = False Then
         Exit Sub
      End If

      txtExpID.Text = txtExpCode.Text & ":" & txtExpSub.Text

      ' checking for duplicate entry
      If ff_IsDuplicateClientID(txtExpID.Text) = True Then
         Exit Sub
      End If

      ' Checks the custom field entries
      Dim txtBoxes(2) As TextBox
      Dim othertype(2) As String

      txtBoxes(0) = TxtOther1
      txtBoxes(1) = TxtOther2
      txtBoxes(2) = TxtOther3

      othertype(0) = Session("Other1TypeExpenseCds").ToString
      othertype(1) = Session("Other2TypeExpenseCds").ToString
      othertype(2) = Session("Other3TypeExpenseCds").ToString

      If (fp_ValidateExpenseCustomFields(txtBoxes, othertype) = False) Then
         Exit Sub
      End If
      fp_SwapSessionVariables(True)

      ' "WHERE 1 = 2" returns no rows but still gives the DataTable its columns. NewRow then has
      ' every field, and the command builder can derive an INSERT from this SELECT.
      cmd = "SELECT * FROM Expense WHERE 1 = 2 ;"
      MyComm = New OleDbDataAdapter(cmd, CType(Session("cnGlobal"), OleDbConnection))
      ds = New DataTable
      cb = New OleDbCommandBuilder(MyComm)
      Try

         MyComm.Fill(ds)
         myRow = ds.NewRow

         myRow("ExpID") = Session("txtExpID")
         myRow("ExpCode") = Session("txtExpCode")
         myRow("ExpSub") = Session("txtExpSub")
         myRow("ExpDescription") = Session("txtExpDesc")
         myRow("IncomeAccountID") = Session("txtincomeaccountid")
         myRow("ExpenseAccountID") = Session("txtexpenseaccountid")
         myRow("ExpType") = Session("ddexpensetype")
         myRow("ExpCost") = Session("txtExpCost")
         myRow("ExpMarkup") = Session("txtExpMark")
         ' An empty tax rate becomes 0 before gf_ConvertUSNumToGlobalDecimal is applied.
         myRow("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(IIf(Session("txtExpTax1") = "", 0, Session("txtExpTax1")))
         myRow("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(IIf(Session("txtExpTax2") = "", 0, Session("txtExpTax2")))
         myRow("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(IIf(Session("txtExpTax3") = "", 0, Session("txtExpTax3")))
         myRow("ExpBillable") = Session("chkExpBillable")
         myRow("Reimbursable") = Session("chkExpRem")
         myRow("IsProduct") = Session("chkExpProd")
         myRow("IsInActive") = Session("chkExpInActive")
         myRow("Exp_Memo") = Session("txtExpMemo")
         myRow("Other1") = gf_CleanString2(TxtOther1.Text)
         myRow("Other2") = gf_CleanString2(TxtOther2.Text)
         myRow("Other3") = gf_CleanString2(TxtOther3.Text)
         ' The timestamp is stored in UTC, the same as the one fp_RateUpdate writes.
         myRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

         ds.Rows.Add(myRow)
         ' The row is in Added state, so Update sends one INSERT through the builder-generated
         ' command.
         MyComm.Update(ds)
         ' A logging failure is swallowed so that it cannot turn a saved record into an error
         ' alert.
         Try
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "New", txtExpID.Text)
         Catch ex As Exception
         End Try
         Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> window.status='Data Saved  successfully.'; </script>")

         ' The new ID is added to the group tables. Under employee control it also needs an
         ' EmployeeControl row for this user, because the grid queries join on that table and
         ' would otherwise hide the expense its own creator just saved.
         Session("ExpMode") = Nothing

         'update the Groups
         gp_UpdateGroupTables(Session("cnGlobal"), Session("txtExpID").ToString, "Expense", Session("gs_DataProvider"), "")

         ' Updates EmployeeControl Table
         If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            fp_UpdateEmployeeControlTable(Session("txtExpID"), "Expense")
         End If

         ' Returns to idle, refetches the list, and opens a fresh blank form. fp_ClickNew runs
         ' last, so the form ends in new-record state rather than showing the saved values.
         fp_HideShowControls()
         cmdNew.Enabled = Session("AllowAddNew_Exp")
         lnkNew.Enabled = Session("AllowAddNew_Exp")

         fp_fillExpenseGrid()
         fp_SwapSessionVariables(False)
         fp_ClickNew()
      Catch Excep As Exception

         ' The insert, logging, group update and refresh share one Try. An exception after
         ' MyComm.Update has run therefore shows this alert even though the row was already
         ' written.
         Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert(' Error! Ocurred while saving data.' ); </script>")
      Finally
         MyComm.Dispose()
         MyComm = Nothing
         ds.Dispose()
         ds = Nothing
         cb.Dispose()
         cb = Nothing
         cmd = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' Counts rows with the trimmed ID and queues an alert naming the custom label when one exists.
   ''' If the query throws, the Catch swallows it and the function ends without a Return, so it
   ''' yields False and the save goes ahead.
   ''' </summary>
   Private Function ff_IsDuplicateClientID(ByVal NewExptID As String) As Boolean
      Dim comm As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM Expense WHERE ExpID=?", Session("cnGlobal"))
      comm.Parameters.AddWithValue("ExpID", Trim(NewExptID))
      Try
         If comm.ExecuteScalar > 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate ' + '" & Session("EC_CustomLabel") & "' + 'ID. ' + '" & Session("EC_CustomLabel") & "' + 'ID must be a unique value.'); </script>")
            Return True
         Else
            Return False
         End If
      Catch Excep As Exception
      Finally
         comm.Dispose()
         comm = Nothing
      End Try
   End Function
   ''' <summary>
   ''' Code and description must have non-blank text. Sub may be empty, which gives an ID ending in
   ''' a colon.
   ''' </summary>
   Private Function ff_GeneralRequiredFieldsExists() As Boolean

      If Trim(txtExpCode.Text.Trim) = "" Or txtExpDesc.Text.Trim = "" Then
         Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Expense Code and Description are required fields.'); </script>")
         Return False
      End If
      Return True
   End Function

   Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
      fp_RateUpdate()
   End Sub

   Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
      fp_RateUpdate()
   End Sub

   ''' <summary>
   ''' Validates the fields, rebuilds ExpID from Code and Sub, copies the form to session and checks
   ''' the custom fields, then runs one parameterised UPDATE keyed on ExpID. The session copy
   ''' happens before the custom-field check, so the session holds the typed values even when that
   ''' check stops the update.
   ''' </summary>
   Private Sub fp_RateUpdate()
      Dim strSQL As String

      ' Make sure there is an active record to update.

      If (Trim(txtExpCode.Text) = "" Or txtExpDesc.Text = "") Then

         Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Employee " & _
                                   "Code, Expense Description are required field and cannot be left " & _
                                   "blank.'); </script>")

      Else
         txtExpID.Text = txtExpCode.Text & ":" & txtExpSub.Text
         fp_SwapSessionVariables(True)


         ' Checks the custom field entries
         Dim txtBoxes(2) As TextBox
         Dim othertype(2) As String

         txtBoxes(0) = TxtOther1
         txtBoxes(1) = TxtOther2
         txtBoxes(2) = TxtOther3

         othertype(0) = Session("Other1TypeExpenseCds").ToString
         othertype(1) = Session("Other2TypeExpenseCds").ToString
         othertype(2) = Session("Other3TypeExpenseCds").ToString

         If (fp_ValidateExpenseCustomFields(txtBoxes, othertype) = False) Then
            Exit Sub
         End If

         Try
            ' Sixteen "?" placeholders in SET plus one in WHERE are bound strictly in the order
            ' the AddWithValue calls appear below. ExpType and LastUpdated are written into the
            ' text and take no parameter slot, so adding or moving a column means keeping both
            ' lists in the same order.
            strSQL = "UPDATE Expense SET "

            strSQL = strSQL & "ExpDescription = ?, "
            strSQL += "ExpCost = ?, "
            strSQL += "ExpMarkup = ?, "
            strSQL += "Tax1_Rate = ?, "
            strSQL += "Tax2_Rate = ?, "
            strSQL += "Tax3_Rate = ?, "
            strSQL = strSQL & "Exp_Memo = ?, "
            strSQL = strSQL & "ExpBillable = ?, "
            strSQL = strSQL & "Reimbursable = ?, "
            strSQL = strSQL & "IsProduct = ?, "
            strSQL = strSQL & "IsInActive = ?, "
            strSQL = strSQL & "IncomeAccountID = ?, "
            strSQL = strSQL & "ExpenseAccountID = ?, "
            ' The expense type is inlined as an integer from the dropdown value that the swap
            ' stored.
            strSQL = strSQL & "ExpType = " & CInt(Session("ddexpensetype")) & ", "
            strSQL = strSQL & "Other1 = ?, "
            strSQL = strSQL & "Other2 = ?, "
            strSQL = strSQL & "Other3 = ?, "

            ' For the JET provider the timestamp is wrapped as an Access #date# literal. Any other
            ' provider gets a quoted string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
               strSQL = strSQL & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
               strSQL = strSQL & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If

            strSQL = strSQL & " WHERE ExpID = ?;"

            Dim cmdRateUpdate As New OleDbCommand(strSQL, Session("cnGlobal"))
            cmdRateUpdate.Parameters.AddWithValue("ExpDescription", gf_CleanString2(Session("txtExpDesc")) & "")
            ' Each number goes through gf_ConvertNumToUSDecimal and is then parsed under the
            ' invariant culture, so the result has to be in invariant, period-decimal form.
            cmdRateUpdate.Parameters.AddWithValue("ExpCost", Convert.ToDecimal(gf_ConvertNumToUSDecimal(Session("txtExpCost")), CultureInfo.InvariantCulture))
            cmdRateUpdate.Parameters.AddWithValue("ExpMarkup", Convert.ToDecimal(gf_ConvertNumToUSDecimal(Session("txtExpMark")), CultureInfo.InvariantCulture))
            cmdRateUpdate.Parameters.AddWithValue("Tax1_Rate", Convert.ToDecimal(gf_ConvertNumToUSDecimal(Session("txtExpTax1")), CultureInfo.InvariantCulture))
            cmdRateUpdate.Parameters.AddWithValue("Tax2_Rate", Convert.ToDecimal(gf_ConvertNumToUSDecimal(Session("txtExpTax2")), CultureInfo.InvariantCulture))
            cmdRateUpdate.Parameters.AddWithValue("Tax3_Rate", Convert.ToDecimal(gf_ConvertNumToUSDecimal(Session("txtExpTax3")), CultureInfo.InvariantCulture))
            cmdRateUpdate.Parameters.AddWithValue("Exp_Memo", gf_CleanString2(Session("txtExpMemo")) & "")
            ' After the swap at the top of this method these session values hold CInt(Boolean),
            ' that is -1 for checked and 0 for unchecked.
            cmdRateUpdate.Parameters.AddWithValue("ExpBillable", CInt(Session("chkExpBillable")))
            cmdRateUpdate.Parameters.AddWithValue("Reimbursable", CInt(Session("chkExpRem")))
            cmdRateUpdate.Parameters.AddWithValue("IsProduct", CInt(Session("chkExpProd")))
            cmdRateUpdate.Parameters.AddWithValue("IsInActive", CInt(Session("chkExpInActive")))
            cmdRateUpdate.Parameters.AddWithValue("IncomeAccountID", Session("txtincomeaccountid") & "")
            cmdRateUpdate.Parameters.AddWithValue("ExpenseAccountID", Session("txtexpenseaccountid") & "")
            cmdRateUpdate.Parameters.AddWithValue("Other1", gf_CleanString2(TxtOther1.Text) & "")
            cmdRateUpdate.Parameters.AddWithValue("Other2", gf_CleanString2(TxtOther2.Text) & "")
            cmdRateUpdate.Parameters.AddWithValue("Other3", gf_CleanString2(TxtOther3.Text) & "")
            cmdRateUpdate.Parameters.AddWithValue("ExpID", txtExpID.Text)

            cmdRateUpdate.ExecuteNonQuery()

            Try
               WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Modify", txtExpID.Text)
            Catch ex As Exception
            End Try
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> window.status='Data Updated  successfully.'; </script>")
            ' Page 0 is refetched with IsUpdate True, so BindGrid keeps the current SelectedIndex.
            fp_fillExpenseGrid(0, True)
            cmdRateUpdate.Dispose()
            cmdRateUpdate = Nothing
            fp_SwapSessionVariables(False)

         Catch Excep As Exception

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")

         Finally
            strSQL = Nothing
         End Try
      End If
   End Sub

   ''' <summary>
   ''' Deletes the ExpID that gridExp_DeleteCommand parked in session. The delete is logged whatever
   ''' code comes back. Only return code 0 leads to the grid refresh and the "Data Deleted
   ''' Successfully" status, so any other code leaves the list as it was.
   ''' </summary>
   Private Sub fp_DeleteCP()

      Dim iRtnCode As Short
      Dim strUniqueID As String = String.Empty

      Try

         iRtnCode = gf_DeleteRecord(Session("txtExpID"), "ExpID", "Expense", Session("gs_DataProvider"), Session("cnGlobal"))

         WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Delete", Session("txtExpID"))
         If iRtnCode = 0 Then
            'Cancel mode
            fp_CancelCP()
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> window.status= 'Data Deleted Successfully'; </script>")

         End If
      Catch Excep As Exception
      Finally
         iRtnCode = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' Searches the column chosen by the last sort, ExpID by default. It counts the matches first.
   ''' With none, it alerts and rebinds the unfiltered list. Otherwise it binds the filtered rows
   ''' and enables Cancel. Either way it opens the first row without another fetch, and
   ''' Session("fs_ExpWhere") holds the filter for later sorts.
   ''' </summary>
   Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
      Dim FindValue As String = String.Empty
      Dim clause As String = String.Empty

      Try

         gridExp.CurrentPageIndex = 0

         If Session("ExpSortField") = "" Then
            Session("ExpSortField") = "ExpID"
         End If

         ' Yes/no columns are stored as -1/0, so text containing "y" is searched as "-1" and text
         ' containing "n" as "0". The "n" test runs on the text after any replacement, so "Yes"
         ' ends as "-1". FindValue keeps the typed words so they can be put back in the box.
         If Session("ExpSortField") = "ExpBillable" Or Session("ExpSortField") = "Reimbursable" Or Session("ExpSortField") = "IsInActive" Or Session("ExpSortField") = "IsProduct" Then
            If InStr(txtFind.Text.ToLower.Trim, "y") <> 0 Then
               FindValue = txtFind.Text
               txtFind.Text = "-1"
            End If
            If InStr(txtFind.Text.ToLower.Trim, "n") <> 0 Then
               FindValue = txtFind.Text
               txtFind.Text = "0"
            End If
         End If

         ' For ExpType the tests run in order on the progressively replaced text. Text containing
         ' "i" becomes "1", then text containing "n" becomes "2", then text containing "0" becomes
         ' "0". For example, "Inv" becomes "1" and stays "1" because "1" matches neither later
         ' test.
         If Session("ExpSortField") = "ExpType" Then
            If InStr(txtFind.Text.ToLower.Trim, "i") <> 0 Then
               FindValue = txtFind.Text
               txtFind.Text = "1"
            End If
            If InStr(txtFind.Text.ToLower.Trim, "n") <> 0 Then
               FindValue = txtFind.Text
               txtFind.Text = "2"
            End If
            If InStr(txtFind.Text.ToLower.Trim, "0") <> 0 Then
               FindValue = txtFind.Text
               txtFind.Text = "0"
            End If
         End If

         ' Single quotes are doubled because the search text is written into a LIKE literal.
         Dim findText As String = txtFind.Text.Replace("'", "''")

         If txtFind.Text <> "" Then

            ' When active-only is on, fs_ExpSelect already ends in "WHERE IsInActive=0", so the
            ' filter is added with AND. Otherwise it opens the WHERE itself. Example: field
            ' ExpDescription with text "air" gives " AND (ExpDescription Like '%air%') ".
            If chk_Status.Checked = True Then
               Session("fs_ExpWhere") = " AND (" & Session("ExpSortField") & " Like '%" & findText & "%') "
            Else
               Session("fs_ExpWhere") = " WHERE (" & Session("ExpSortField") & " Like '%" & findText & "%') "
            End If
         Else
            Session("fs_ExpWhere") = ""
         End If
         ' The count query has no WHERE of its own. When active-only is on, this clause opens one,
         ' and fs_ExpWhere then repeats the same condition with AND. When it is off, fs_ExpWhere
         ' supplies the WHERE alone.
         If chk_Status.Checked = True Then

            clause = " WHERE (" & Session("ExpSortField") & " Like '%" & findText & "%') "
         Else
            clause = ""
         End If

         Dim sSelect As String = "SELECT COUNT(*)FROM Expense "
         If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            sSelect += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
            sSelect += " ON Expense.ExpID = EC.ControlID "
         End If
         Dim myComm As New OleDbCommand(sSelect & clause & Session("fs_ExpWhere"), Session("cnGlobal"))

         ' Check record count.
         Dim iNumRec As Integer
         'Set iNumrec to record count
         If IsDBNull(myComm.ExecuteScalar()) = False Then
            iNumRec = myComm.ExecuteScalar

            If iNumRec = 0 Then
               myComm.Dispose()
               Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
               ' Rebinds without the filter, using fs_ExpSelect and the current order. The 0 and
               ' 10 passed here do not follow the ddRows page size.
               Session("fs_ExpsSQL") = Session("fs_ExpSelect") & Session("fs_ExpOrderBy") & ";"
               dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_ExpsSQL"), 0, 10, Session("MaximumRecords"), True)
               BindGrid(gridExp, dt, False)
               txtFind.Text = ""
               Session("fs_ExpWhere") = ""
               SetGridEditMode(False)

               Exit Sub
            Else ' bind the data
               ' The filter sits between the stored SELECT and ORDER BY, so it stays in force for
               ' sorts until a blank search or Cancel clears fs_ExpWhere.
               Session("fs_ExpsSQL") = Session("fs_ExpSelect") & Session("fs_ExpWhere") & Session("fs_ExpOrderBy") & ";"
               dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_ExpsSQL"), 0, 10, Session("MaximumRecords"), True)
               BindGrid(gridExp, dt, False)
               If FindValue <> "" Then
                  txtFind.Text = FindValue
               End If
               cmdCancel.Enabled = True
               lnkCancel.Enabled = True
               SetGridEditMode(False)

               myComm.Dispose()
               Exit Sub
            End If
         Else ' iNumrec = null
            ' A NULL count is treated as no match. The filter is dropped and the full list is
            ' refetched.
            If FindValue <> "" Then
               txtFind.Text = FindValue
            End If
            iNumRec = 1
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            Session("fs_ExpWhere") = ""
            SetGridEditMode()

            myComm.Dispose()
            Exit Sub
         End If

         myComm.Dispose()
         myComm = Nothing

      Catch Excep As Exception
      End Try
   End Sub

   ''' <summary>
   ''' Clicking the column sorted last flips its direction, and any other column starts ascending.
   ''' For example, ExpCost gives "ExpCost ASC", and a second click gives "ExpCost DESC". The order
   ''' is saved to EXP_GRID_SORTFLD for Page_Load, and the column also becomes the field
   ''' cmdFind_Click searches. The placeholder text names that field.
   ''' </summary>
   Private Sub gridExp_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridExp.SortCommand
      Try
         Dim strSort As String

         ' Toggle sort order association Key dependency between gridExp.Collumns(Sort) and wisetable field
         If Session("fs_LastSortField") = e.SortExpression.ToString Then
            If Session("fs_ExpLastSortOrder") = "ASC" Then
               strSort = e.SortExpression.ToString & " DESC"
               Session("fs_ExpLastSortOrder") = "DESC"
            Else
               strSort = e.SortExpression.ToString & " ASC"
               Session("fs_ExpLastSortOrder") = "ASC"
            End If
         Else
            strSort = e.SortExpression.ToString & " ASC"
            Session("fs_ExpLastSortOrder") = "ASC"
         End If
         Session("ExpSortField") = e.SortExpression.ToString
         Select Case CStr(Session("ExpSortField"))

            Case "IsProduct"
               'need to have the 'IsProduct' as the sortexpression to get the correct Search "Product.."
               txtFind.Text = "Search Product ..."

            Case "ExpSub"

               txtFind.Text = "Search Sub ..."

            Case "ExpDescription"

               txtFind.Text = "Search Description ..."

            Case "ExpCost"

               txtFind.Text = "Search Cost ..."

            Case "ExpMarkup"

               txtFind.Text = "Search Markup ..."

            Case "ExpBillable"

               txtFind.Text = "Search Billable ..."

            Case "Reimbursable"

               txtFind.Text = "Search Reimbursable ..."

            Case "Tax1_Rate"

               txtFind.Text = "Search Tax1_Rate ..."

            Case "Tax2_Rate"

               txtFind.Text = "Search Tax2_Rate ..."

            Case "Tax3_Rate"

               txtFind.Text = "Search Tax3_Rate ..."

            Case "IsInActive"

               txtFind.Text = "Search InActive ..."

            Case "IncomeAccountID"

               txtFind.Text = "Search Income AccID ..."

            Case "ExpenseAccountID"

               txtFind.Text = "Search Expense AccID ..."

            Case "ExpType"

               txtFind.Text = "Search Expense Type ..."


            ' ExpID, ExpCode and any other unlisted sort field fall through to the code
            ' placeholder.
            Case Else

               txtFind.Text = "Search Code ..."


         End Select

         ' Set the sort order.

         Session("fs_ExpOrderBy") = " ORDER BY " & strSort

         ' Keeps the active search filter and the current page. The fetch uses
         ' Session("MaximumRecords") rather than fs_MaxRecords.
         Session("fs_ExpsSQL") = Session("fs_ExpSelect") & Session("fs_ExpWhere") & Session("fs_ExpOrderBy") & ";"
         dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_ExpsSQL"), gridExp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
         BindGrid(gridExp, dt, False)

         Session("fs_LastSortField") = e.SortExpression.ToString
         gf_WriteSettings(Session("cnGlobal"), "EXP_GRID_SORTFLD", strSort, True, Session("gs_UserID").ToUpper)


         ' The edit buffer is reset and Save and Update are turned off. SetGridEditMode(False)
         ' then opens the first row of the re-sorted rows without a second fetch.
         fp_ProcessSessionVariables(True)
         imgCover.Visible = True
         cmdUpdate.Enabled = False
         lnkUpdate.Enabled = False
         cmdSave.Enabled = False
         lnkSave.Enabled = False
         SetGridEditMode(False)

      Catch
      End Try

   End Sub


   Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
      'Printing Crystal report
      gp_OpenReport("Expense Codes", Session, Page, False, False)

   End Sub

   Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
      'Printing Crystal report
      gp_OpenReport("Expense Codes", Session, Page, False, False)

   End Sub

   ''' <summary>
   ''' Only a markup typed with a leading "$" is converted, from a dollar amount into a percentage
   ''' of cost: 100 / cost * amount, rounded to No_Decimals places. Example: cost 40 and "$10" give
   ''' 100 / 40 * 10 = 25, shown as 25.00 with two decimals. A zero or empty cost, or a bare "$",
   ''' gives 0. Input without "$" is left unchanged.
   ''' </summary>
   Private Sub txtExpMark_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtExpMark.TextChanged
      Dim strMarkUp As String

      If Me.txtExpMark.Text.Trim.StartsWith("$") Then
         strMarkUp = Me.txtExpMark.Text.Trim.Substring(1, Me.txtExpMark.Text.Trim.Length - 1)

         If Me.txtExpCost.Text = "" Then
            Me.txtExpCost.Text = "0"
         End If

         If Me.txtExpCost.Text.Trim = "0" Or Me.txtExpCost.Text.Trim = "0.0000" Then
            Me.txtExpMark.Text = 0
         Else
            If strMarkUp <> "" And Me.txtExpMark.Text.Trim <> "" And Me.txtExpCost.Text.Trim <> "0" Then
               Me.txtExpMark.Text = FormatNumber(100 / (Convert.ToDouble(IIf(Me.txtExpCost.Text.Trim.StartsWith("$"), _
                  Me.txtExpCost.Text.Trim.Substring(1, Me.txtExpCost.Text.Trim.Length - 1), Me.txtExpCost.Text.Trim))) * Convert.ToDouble(strMarkUp), CType(Session("No_Decimals"), Integer))
            Else
               Me.txtExpMark.Text = 0
            End If
         End If

      End If

   End Sub

   ''' <summary>
   ''' Matches AccessibleHeaderText without regard to case and returns the first matching column
   ''' index, or -1 when none matches. It takes a GridView, not the DataGrid used elsewhere on this
   ''' page.
   ''' </summary>
   Private Function findColumnIndex(ByVal gridView As GridView, ByVal accessibleHeaderText As String) As Integer
      For index As Integer = 0 To gridView.Columns.Count - 1
         If String.Compare(gridView.Columns(index).AccessibleHeaderText, accessibleHeaderText, True) = 0 Then
            Return index
         End If
      Next
      Return -1
   End Function

   ''' <summary>
   ''' Relies on fixed cell positions in the grid markup. Cell 12 shows "Yes" for an inactive row,
   ''' which is then greyed out with RGB components 128,128,128 and given a tooltip. Cell 14 turns
   ''' type codes 0, 1 and 2 into names. Cell 18 holds the delete control. Moving a column means
   ''' updating these indexes.
   ''' </summary>
   Protected Sub gridExp_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridExp.ItemDataBound
      Const iCodeStatus = 12
      Const iExpenseType = 14
      Dim strItemType As String
      If e.Item.Cells(iCodeStatus).Text.Trim = "Yes" Then
         e.Item.ToolTip = "Inactive"
         e.Item.ForeColor = Color.FromArgb(&H0, &H80, &H80, &H80)
      End If

      strItemType = e.Item.Cells(iExpenseType).Text

      If strItemType = "0" Then
         e.Item.Cells(iExpenseType).Text = "Other Charge Item"
      ElseIf strItemType = "1" Then
         e.Item.Cells(iExpenseType).Text = "Inventory"
      ElseIf strItemType = "2" Then
         e.Item.Cells(iExpenseType).Text = "Non-Inventory"
      End If

      ' Header, footer and pager rows are excluded, so only data rows have their delete cell tied
      ' to the delete permission.
      If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or _
         e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
         e.Item.Cells(18).Enabled = Session("AllowDelete_Exp")
      End If
   End Sub

   ''' <summary>
   ''' Saves the choice as the per-user SHOW_ACTIVE_EXPENSE setting, "1" for active only and "0" for
   ''' all, which Page_Load reads on the next visit. The list is then refetched from page 0.
   ''' </summary>
   Protected Sub chk_Status_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
      If chk_Status.Checked = True Then
         Session("ExpenseStatus") = 0
         gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EXPENSE", "1", True, UCase(Session("gs_UserID")))
      Else
         Session("ExpenseStatus") = -1
         gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EXPENSE", "0", True, UCase(Session("gs_UserID")))
      End If


      fp_fillExpenseGrid()
   End Sub

   ''' <summary>
   ''' Records that the current user controls an expense, so that the grid joins keep showing it to
   ''' that user. It exits early on an empty ID, unless DoAll is set, or on an empty table name.
   ''' pType "DELETE" does nothing, and only the "Expense" table is handled. All errors are
   ''' swallowed.
   ''' </summary>
   Public Sub fp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)
      If pID.Trim = "" And DoAll = False Then
         Exit Sub
      ElseIf pTable.Trim = "" Then
         Exit Sub
      End If

      Try
         Select Case pType
            Case "DELETE"

            Case Else
               ' Only Insert where coming from the given Table
               Select Case pTable
                  Case "Expense"
                     Dim safeID As String = pID.Replace("'", "''")
                     Dim sqlInsert As String = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & Session("gs_UserID") & "' AND ControlType =3 AND ControlID='" & safeID & "';"

                     ' Check if Expense List already assigned to User just incase the insert query is again issued by mistake.
                     Dim sRetValue As String = gf_ExecuteQueryScalar(sqlInsert, Session("CnGlobal"))
                     ' An existing row means nothing is inserted, and an empty count result is
                     ' treated as zero.
                     If sRetValue = "0" Or sRetValue = "" Then
                        sqlInsert = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                        ' The SQL provider gets the GUID as a braced string and the date as a
                        ' quoted string. Other providers get the Access {guid {...}} and #date#
                        ' literal forms.
                        If UCase$(Session("gs_DataProvider")) = "SQL" Then
                           sqlInsert += " VALUES ('{" & System.Guid.NewGuid().ToString() & "}','" & Session("gs_UserID") & "',3,'" & safeID & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                        Else
                           ' Note time stamp format below is Access database specific
                           sqlInsert += " VALUES ({guid {" & System.Guid.NewGuid().ToString() & "}},'" & Session("gs_UserID") & "',3,'" & safeID & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                        End If
                        gf_ExecuteQuery(Session("CnGlobal"), sqlInsert)
                     End If
               End Select
         End Select
      Catch
      End Try
   End Sub

   ''' <summary>
   ''' The arrays are parallel, so the text box at index i is checked against the type at index i.
   ''' Types are compared in upper case, so a stored "Date" matches "DATE". Empty boxes and unlisted
   ''' types pass. The first bad value is cleared and alerted, and False is returned, which stops
   ''' the save or update. Currency input is parsed under the current culture and rewritten in
   ''' currency format. Unexpected errors are rethrown.
   ''' </summary>
   Private Function fp_ValidateExpenseCustomFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean

      Try
         Dim i As Int16
         Dim type As String
         For i = 0 To txtOther.Length - 1
            If txtOther(i).Text <> "" Then
               type = othertype(i).ToUpper
               Select Case type
                  Case "NUMERIC"
                     If Not IsNumeric(txtOther(i).Text.Trim) Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                        txtOther(i).Text = ""
                        txtOther(i).Focus()
                        Return False
                     End If

                  Case "DATE"
                     If Not IsDate(txtOther(i).Text.Trim) Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                        txtOther(i).Text = ""
                        txtOther(i).Focus()
                        Return False
                     End If

                  Case "CURRENCY"

                     Try
                        txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, NumberStyles.Currency))
                        txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                        txtOther(i).Focus()
                     Catch excep As Exception
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                        txtOther(i).Text = ""
                        Return False
                     End Try

               End Select
            End If
         Next
         Return True
      Catch ex As Exception
         Throw ex
      End Try

   End Function

   ''' <summary>
   ''' Selecting the list item at index 1 always ticks the product box. Any other choice restores
   ''' the box from cell 13 of the selected grid row, where "No" means unchecked, or clears it when
   ''' no row is selected.
   ''' </summary>
   Protected Sub ddExpenseType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddExpenseType.SelectedIndexChanged
      Try
         If ddExpenseType.SelectedIndex = 1 Then
            chkExpProd.Checked = True
         Else
            If gridExp.Items.Count > 0 And gridExp.SelectedIndex <> -1 Then
               chkExpProd.Checked = IIf(gridExp.SelectedItem.Cells(13).Text.Trim = "No", False, True)
            Else
               chkExpProd.Checked = False
            End If
         End If
      Catch
      End Try

   End Sub

   Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLinkFile.Click
      fp_AttachFiles()
   End Sub

   Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
      fp_AttachFiles()
   End Sub

   ''' <summary>
   ''' Needs a selected row, because the attachment window is keyed by that row's ExpID. The ID is
   ''' URL-encoded and then JavaScript-string-encoded before being placed in the window.open call.
   ''' The script is registered only when the page's own ID property is non-empty.
   ''' </summary>
   Private Sub fp_AttachFiles()
      If gridExp.SelectedIndex <> -1 Then
         Dim strHeader As String = ""
         strHeader = "<script language=Javascript> var Wnd=window.open('FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(gridExp.SelectedItem.Cells(1).Text))
         strHeader += "&Type=" & FileAttachmentEntryType.Expense & "'"
         If ID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "MyWin", strHeader & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
         End If
      Else
         Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
      End If

   End Sub

   Protected Sub cmdPrintEditPanel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrintEditPanel.Click
      gp_OpenReport("Expense Codes", Session, Page, False, False)
   End Sub

   Protected Sub lnkPrintEditPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEditPanel.Click
      gp_OpenReport("Expense Codes", Session, Page, False, False)
   End Sub
   ''' <summary>
   ''' Resets the already open entry form to a new record and switches Update to Save. Unlike
   ''' cmdNew_Click, it leaves the panel layout untouched. lnkAddNew_Click repeats the same steps.
   ''' </summary>
   Protected Sub cmdAddNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddNew.Click
      Me.ViewState("Ec_mode") = "New"
      fp_ClickNew()
      cmdUpdate.Visible = False
      lnkUpdate.Visible = False
      cmdSave.Visible = True
      lnkSave.Visible = True
      If Me.ViewState("Ec_mode") = "Edit" Then
         cmdLinkFile.Visible = True
         lnkAttachFiles.Visible = True
      Else
         cmdLinkFile.Visible = False
         lnkAttachFiles.Visible = False
      End If
   End Sub

   Protected Sub lnkAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNew.Click
      Me.ViewState("Ec_mode") = "New"
      fp_ClickNew()
      cmdUpdate.Visible = False
      lnkUpdate.Visible = False
      cmdSave.Visible = True
      lnkSave.Visible = True
      If Me.ViewState("Ec_mode") = "Edit" Then
         cmdLinkFile.Visible = True
         lnkAttachFiles.Visible = True
      Else
         cmdLinkFile.Visible = False
         lnkAttachFiles.Visible = False
      End If
   End Sub
   ''' <summary>
   ''' Runs after fp_DeleteCP, so clearing the selection here overrides the first-row selection that
   ''' fp_DeleteCP's refresh made.
   ''' </summary>
   Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPnlOk.Click
      fp_DeleteCP()
      PanelAlert.Visible = False
      pnlTB.Enabled = True
      gridExp.Enabled = True
      ' Forces user to click into a new record after the deletion
      gridExp.SelectedIndex = -1
   End Sub

   ''' <summary>
   ''' Only closes the confirmation panel. The ExpID parked in session stays there, unused.
   ''' </summary>
   Protected Sub cmdPnlCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPnlCancel.Click
      PanelAlert.Visible = False
      pnlTB.Enabled = True
      gridExp.Enabled = True
   End Sub

   ''' <summary>
   ''' The page index is reset because the old one may not exist at the new size. For example, page
   ''' index 4 of 45 rows at 10 per page has no counterpart at 50 per page.
   ''' </summary>
   Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
      gridExp.CurrentPageIndex = 0
      gridExp.PageSize = ddRows.SelectedValue
      fp_fillExpenseGrid()
   End Sub

   ''' <summary>
   ''' The DataGrid renders as a Table as its first child, with the pager as the last row. Giving
   ''' the pager's first cell a colspan equal to the cell count of row 1, the first row after the
   ''' header, stretches it across every column.
   ''' </summary>
   Protected Sub gridExp_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridExp.PreRender
      'Expand the footer row columns to whole page width so it displays the pager row
      If gridExp.Controls.Count = 0 Then Exit Sub
      Dim tbl As Table = CType(gridExp.Controls(0), Table)
      Dim footerRow As TableRow = tbl.Rows(tbl.Rows.Count - 1)
      footerRow.Cells(0).Attributes.Add("colspan", tbl.Rows(1).Cells.Count.ToString)
      If tbl IsNot Nothing Then
         tbl.Dispose()
         tbl = Nothing
      End If
   End Sub

   Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNext.Click
      fp_MoveNext()
   End Sub

   Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
      fp_MoveNext()
   End Sub

   Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrevious.Click
      fp_MovePrevious()
   End Sub

   Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
      fp_MovePrevious()
   End Sub

   ''' <summary>
   ''' Moves only within the rows bound on the current page. At the last row Next is disabled rather
   ''' than turning the page. Example: with 10 rows and SelectedIndex 9, 9 &lt; 9 fails, so Next
   ''' turns off. With SelectedIndex -1 the first row is opened.
   ''' </summary>
   Private Sub fp_MoveNext()
      cmdPrevious.Enabled = True
      lnkPrevious.Enabled = True
      Dim iCount As Integer = gridExp.Items.Count
      If iCount > 0 And gridExp.SelectedIndex < iCount - 1 Then
         gridExp.SelectedIndex = gridExp.SelectedIndex + 1
         fp_DisplaySelectedRecord()
      Else
         cmdNext.Enabled = False
         lnkNext.Enabled = False
      End If
   End Sub

   ''' <summary>
   ''' At the first row, or with no selection, Previous is disabled instead of moving to the
   ''' previous page.
   ''' </summary>
   Private Sub fp_MovePrevious()
      cmdNext.Enabled = True
      lnkNext.Enabled = True
      Dim iCount As Integer = gridExp.Items.Count
      If iCount > 0 And gridExp.SelectedIndex > 0 Then
         gridExp.SelectedIndex = gridExp.SelectedIndex - 1
         fp_DisplaySelectedRecord()
      Else
         cmdPrevious.Enabled = False
         lnkPrevious.Enabled = False
      End If
   End Sub
End Class
End Namespace
