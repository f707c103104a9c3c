' Shows and stores the company name, license key and registration key. On first load it reads the
' company name from the Company table. Validate and Save both run ff_ValidateKeys, which returns
' "OK" or an error message. Save continues only on "OK": it copies product values into session,
' writes the company row and replaces the product's BQLicense row and the registration setting. It
' then redirects to Session("ReturnURL"), which the Close handlers also use without saving.
Partial Public Class frmLicense
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        If Page.IsPostBack = False Then
            ' Runs before fp_GetData, which queries the connection held in Session("cnGlobal").
            ControlHoursChecker.gp_cnGlobal(True)
            fp_ControlAttributes()
            fp_GetData()
        End If
    End Sub

    Protected Sub cmdValidate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdValidate.Click
        Call fp_ValidateClick()
    End Sub
    Protected Sub lnkValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkValidate.Click
        Call fp_ValidateClick()
    End Sub
    ''' <summary>
    ''' The image button and the link button both route here, so messages are built in one place.
    ''' </summary>
    Protected Sub fp_ValidateClick()
        Dim ls_Msg As String
        ls_Msg = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim, txtRegKey.Text.Trim)
        If ls_Msg <> "OK" Then
            lblMessage.Text = ls_Msg
        Else
            ' The totals come from gvi_NumOfPaidUsers and gs_ProdFlavor, read only after
            ' validation returned "OK".
            lblMessage.Text = "License and Registration Keys are Valid." & _
             "<BR>Total Licenses = " & gvi_NumOfPaidUsers & _
             "<BR> Product Type = " & gs_ProdFlavor
        End If
    End Sub
    ''' <summary>
    ''' Checks run in order and stop at the first failure: blank fields, then the license key (any
    ''' nonzero result from gf_CheckLicensing is invalid), then the registration key. For example, a
    ''' good license key with a wrong registration key yields "Invalid Registration Key".
    ''' </summary>
    Protected Function ff_ValidateKeys(ByVal pCompanyName As String, ByVal pLicKey As String, ByVal pRegKey As String) As String
        Dim ls_Msg As String

        ' Values are trimmed here, so entries made only of spaces count as blank.
        If pCompanyName.Trim = "" Or pLicKey.Trim = "" Or pRegKey.Trim = "" Then
            ls_Msg = "Company Name, License and Registration Keys cannot be blank"
        Else
            Dim li_Ret As Integer
            li_Ret = gf_CheckLicensing(Session("CnGlobal"), pCompanyName, "WS2010", "BillQuick Web Suite 2010", "2010V110", pLicKey)
            If li_Ret <> 0 Then
                ls_Msg = "Invalid License Key"
            Else
                Dim bOK As Boolean = False
                bOK = gf_IsRegKeyOK(pRegKey, pCompanyName, "WS2010E", "2010V110")
                If Not bOK Then
                    ls_Msg = "Invalid Registration Key"
                Else
                    ls_Msg = "OK"
                End If
            End If
        End If
        Return ls_Msg
    End Function
    Protected Sub fp_Save()
        Dim ls_Msg As String
        Dim ls_TransDate As String = String.Empty

        ' Validation is repeated so nothing is written when the keys fail.
        ls_Msg = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim, txtRegKey.Text.Trim)
        If ls_Msg <> "OK" Then
            lblMessage.Text = ls_Msg
            Exit Sub
        End If

        Session("gvi_NumOfPaidWebUsers") = gvi_NumOfPaidUsers
        Session("gs_ProdFlavor") = gs_ProdFlavor
        Session("ProdCode") = gs_ProdCode
        Session("gs_ProdName") = gs_ProdName

        ' Access (JET) needs dates wrapped in #, while other providers take a quoted string. The
        ' same UTC timestamp is used for both the Company and BQLicense rows.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            'Database is Access
            ls_TransDate = "#" & ControlHoursChecker.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
        Else
            'Database is SQL
            ls_TransDate = "'" & ControlHoursChecker.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
        End If

        Dim ls_SQL As String
        ls_SQL = "SELECT Count(*) FROM Company;"
        ' A count above zero selects UPDATE. It has no WHERE clause, so every Company row receives
        ' the name.
        If CInt(ControlHoursChecker.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))) > 0 Then
            'Update Mode
            ls_SQL = "UPDATE Company "
            ls_SQL = ls_SQL & "SET CoName = ?" & _
                ", LastUpdated=" & ls_TransDate & ";"
        Else
            'Insert Mode
            ls_SQL = "INSERT INTO Company(CoName,LastUpdated) " & _
                "VALUES (?," & _
                ls_TransDate & ")" & ";"
        End If
        Try
            ' An exception from the company write is caught with no action, so the license steps
            ' below still run.
            Dim oCompanyCmd As New OleDb.OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' OLE DB placeholders are positional; the "?" name is not used, so only the order
            ' matters.
            oCompanyCmd.Parameters.AddWithValue("?", txtCompName.Text.Trim)
            oCompanyCmd.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        'Now lets do BQLicense
        ls_SQL = "DELETE FROM BQLicense "
        ' Deleting before inserting leaves one BQLicense row per product code. Session("ProdCode")
        ' holds gs_ProdCode from above, matching the insert.
        ls_SQL += "WHERE ProductCode = '" & Session("ProdCode") & "';"
        ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL)

        ls_SQL = "INSERT INTO BQLicense ("
        ls_SQL = ls_SQL & "ProductCode, LicKey, NumofUsers,LastUpdated) VALUES("
        ls_SQL = ls_SQL & "'" & gs_ProdCode & "',?,'" & gvi_NumOfPaidUsers & "'," & ls_TransDate & ");"
        Dim oLicenseCmd As New OleDb.OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        oLicenseCmd.Parameters.AddWithValue("?", txtLicKey.Text.Trim)
        oLicenseCmd.ExecuteNonQuery()

        ls_SQL = "DELETE FROM BQSTable "
        ls_SQL = ls_SQL & "WHERE ParamName = 'WS2010_REGKEY';"
        ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL)
        ' The old registration setting is deleted by name first, then written again through
        ' gf_WriteSettings.
        ControlHoursChecker.gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "WS2010_REGKEY", txtRegKey.Text.Trim, False, "")

        Response.Redirect(Session("ReturnURL"))
    End Sub
    Protected Sub fp_GetData()
        Dim oCmd As OleDb.OleDbCommand = Nothing
        Dim oReader As OleDb.OleDbDataReader = Nothing

        Dim sSQLCmd As String

        sSQLCmd = "SELECT * FROM Company ;"

        Try

            oCmd = New OleDb.OleDbCommand(sSQLCmd, Session("cnGlobal"))
            oReader = oCmd.ExecuteReader()

            ' Only the first Company row is used; Exit While leaves after it.
            While oReader.Read
                ' Appending "" turns a DBNull column into an empty string.
                Session("CurrentDBCompanyName") = oReader.Item("CoName") & ""
                txtCompName.Text = oReader.Item("CoName") & ""
                Exit While
            End While

        Catch e As Exception

        Finally
            ' The reader is closed in Finally even when the query failed.
            If Not oReader Is Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
            End If
        End Try
    End Sub
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Call fp_Save()
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_Save()
    End Sub
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Passing True ends the current response after the redirect.
        Response.Redirect(Session("ReturnURL"), True)
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Response.Redirect(Session("ReturnURL"), True)
    End Sub
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/introduction/licensing_and_registration.htm',true);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/introduction/licensing_and_registration.htm',true)")
        ' The label prefix comes from session; for example, "Client" gives "Client Name:".
        lblCompName.Text = Session("CompanyCustomLabel") & " Name:"
    End Sub
End Class
