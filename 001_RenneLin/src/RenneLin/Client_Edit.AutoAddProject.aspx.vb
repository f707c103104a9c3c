' Creates a project record for a client and can mark all of a client's projects inactive, using
' the OleDb connection kept in Session("cnGlobal"). The add routine loads the chosen source
' project if one was picked and reads the Project table schema. It then probes for a free
' ProjectID, fills one new row by copying the source or by writing defaults, and inserts it
' through a command-builder adapter. Both routines read class-level form fields and controls such
' as f_strProjCode, f_strProjPhase and cmbClientStatus. Browser alerts are queued with
' ClientScript, and database errors are rethrown to the caller.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.IO.File
Imports System.Web.HttpContext
Imports System.Web
Imports CrystalDecisions.Shared


Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page


#Region " Auto Add Selected Project / Phase Information If Client Information Provided "

    ''' <summary>
    ''' Adds one project row for the client being saved. If a source project was chosen and found,
    ''' its columns are copied. Otherwise the row is filled with defaults. A taken ID gets a new
    ''' phase suffix before the insert. Any failure after the row is started is passed to the caller.
    ''' </summary>
    Private Sub fp_AutoAddNewProject()
        '********************************************************************************************
        '  DESC:   Auto-Add the Project Information selected from the Project dropdown list
        '********************************************************************************************

        '** Declare variables
        Dim intLoop As Int16
        ' Holds two tables: SRCProject, the copied source row, and DESTProject, the empty schema
        ' that receives the new row. It is disposed in Finally.
        Dim DestDS As New DataSet
        Dim blnProjectSelected As Boolean = False
        Dim intItemNo As Int16 = 0
        Dim strProjID As String
        ' Stays 0 unless the ID probe finds a clash; -1 triggers the explanatory alert after the
        ' insert.
        Dim intIDChanged As Int16
        Dim intRtn As Int16
        Dim strSql As String
        Dim objDestDA As OleDb.OleDbDataAdapter
        Dim objDestCB As OleDb.OleDbCommandBuilder
 

        '****** Get the Global Project Interest Rate and assign to session.
        Dim intProjectIRate As Int16 = CShort(ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_INTEREST_RATE", "0", False, ""))
        ' A nonzero setting is stored as an Int16 and zero as the string "0". The default-values
        ' branch later writes either one to the ProjectIRate column. CShort throws if the setting
        ' is not numeric or falls outside the Int16 range.
        If intProjectIRate <> 0 Then
            Session("ProjectIRate") = intProjectIRate
        Else
            Session("ProjectIRate") = "0"
        End If
        '****** Get the Global Project Interest Rate Days and assign to session.
        Dim intProjectIRateDays As Int16 = CShort(ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_INTEREST_DAYS", "0", False, ""))
        ' Handled the same way as the rate; the default branch writes this value to
        ' ProjectIRateDays.
        If intProjectIRateDays <> 0 Then
            Session("ProjectIRateDays") = intProjectIRateDays
        Else
            Session("ProjectIRateDays") = "0"
        End If
        '****** END Get the Global Project Rate Days and assign to session.

        '******** Get the phase/project selected on this screen
        If Not f_strcmbProj.Trim = "" Then

            '** Get the project code information from the datastore
            strSql = "SELECT * FROM Project WHERE ProjectID=?;"

            '** Fill the dataset with project information
            Dim SRCCommand As New OleDb.OleDbCommand(strSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' OleDb binds "?" markers by position, so this single value fills the only marker.
            ' Trimming lets a padded dropdown value still match.
            SRCCommand.Parameters.AddWithValue("?", Trim(f_strcmbProj))
            Dim SRCDA As New OleDb.OleDbDataAdapter(SRCCommand)
            SRCDA.Fill(DestDS, "SRCProject")
            ' The copy branch runs only when the dropdown is non-blank and the ID exists. A code
            ' with no matching row falls through to the default values.
            If DestDS.Tables("SRCProject").Rows.Count > 0 Then blnProjectSelected = True
        End If

        '** Get a blank destination data table
        strSql = "SELECT * FROM Project WHERE ProjectID = '';"
        ' No ProjectID equals the empty string, so this query is used only for its shape.
        ' FillSchema gives DESTProject its columns and keys with no rows, and the command builder
        ' derives the INSERT used by Update from the same SELECT.
        objDestDA = New OleDb.OleDbDataAdapter(New OleDb.OleDbCommand(strSql, CType(Session("cnGlobal"), OleDb.OleDbConnection)))
        objDestCB = New OleDb.OleDbCommandBuilder(objDestDA)
        objDestDA.FillSchema(DestDS, SchemaType.Source, "DESTProject")
        ' Set after FillSchema, so it affects only later operations through this adapter.
        objDestDA.MissingSchemaAction = MissingSchemaAction.Add

        '** Get a unique key for the new transaction
        Session("ProjPhase") = f_strProjPhase
        ' Probes code:phase until no row matches. Each clash appends a growing counter to the
        ' phase saved in Session before the loop. For example, code ABC with phase 01 tries
        ' ABC:01, then ABC:011, then ABC:012.
        Do
            '** Bump the phase number by one
            strProjID = f_strProjCode & ":" & f_strProjPhase
            Dim objSqlCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT Count(ProjectID) FROM Project WHERE projectID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            objSqlCommand.Parameters.AddWithValue("?", Trim(strProjID))
            ' ExecuteScalar returns the count as an object, which is converted to Int16 here; the
            ' loop ends once it is zero.
            intRtn = objSqlCommand.ExecuteScalar
            objSqlCommand.Dispose()
            objSqlCommand = Nothing
            If intRtn > 0 Then
                Dim strMsg As String = "Project ID Already Exists. Web Suite will Automatically create a new ID for You."
                ' RegisterClientScriptBlock skips a second block with the same type and key, so
                ' repeated clashes emit this alert only once.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('" + strMsg + "'); </script>")
                intIDChanged = -1
                intItemNo = intItemNo + 1
                ' The counter is appended to the saved original phase, not to the last attempt, so
                ' suffixes do not pile up. A ten-character phase 0123456789 with counter 1 gives
                ' eleven characters, and the next line keeps the rightmost ten: 1234567891.
                f_strProjPhase = Session("ProjPhase") & CStr(intItemNo)
                If Len(f_strProjPhase) > 10 Then f_strProjPhase = Right(f_strProjPhase, 10)
            End If
        Loop Until intRtn <= 0
        strProjID = f_strProjCode & ":" & f_strProjPhase

        '***** Get a destination data row
        Try
            ' The row takes DESTProject's schema. Columns never assigned below stay DBNull or take
            ' their schema default.
            Dim NewDR As DataRow = DestDS.Tables("DESTProject").NewRow

            NewDR("ProjectCode") = f_strProjCode
            ' An empty phase leaves ProjectPhase unset, but the ID still carries the colon, for
            ' example ABC:.
            If f_strProjPhase <> "" Then NewDR("ProjectPhase") = f_strProjPhase
            NewDR("ProjectID") = strProjID
            ' ProjectIsPhase is also in the copy exclusion list, so the source value cannot
            ' override this 0.
            NewDR("ProjectIsPhase") = 0


            If blnProjectSelected = True Then
                With DestDS.Tables("SRCProject")
                    '***** Copy information from the Source datatable (SRCProject) to the destination datatable (DESTProject)
                    For intLoop = 0 To .Columns.Count - 1
                        ' Excluded columns keep the values set above or stay unset. These are the
                        ' identity fields, every column whose name starts with CALC, cost, memo
                        ' and the phase details, so no running totals are carried over.
                        If UCase(.Columns(intLoop).ColumnName) <> "PROJECTCODE" And
                            UCase(.Columns(intLoop).ColumnName) <> "PARENTPROJECTID" And
                            UCase(.Columns(intLoop).ColumnName) <> "PROJECTPHASE" And
                            UCase(.Columns(intLoop).ColumnName) <> "PROJECTID" And
                            UCase(Left(.Columns(intLoop).ColumnName, 4)) <> "CALC" And
                            UCase(.Columns(intLoop).ColumnName) <> "CLICONID" And
                            UCase(.Columns(intLoop).ColumnName) <> "PHASEDESCRIPTION" And
                            UCase(.Columns(intLoop).ColumnName) <> "PHASEPERCENT" And
                            UCase(.Columns(intLoop).ColumnName) <> "PROJECTCOST" And
                            UCase(.Columns(intLoop).ColumnName) <> "PROJECTISPHASE" And
                            UCase(.Columns(intLoop).ColumnName) <> "PROJECTMEMO" Then

                            Select Case UCase(.Columns(intLoop).ColumnName)
                                Case "CLIENTID"
                                    ' This branch takes the client ID from the txtCliID textbox,
                                    ' while the default branch uses f_strCliID.
                                    NewDR(intLoop) = txtCliID.Text
                                Case "PROJECTNAME"
                                    ' A blank company name falls back to the custom label plus a
                                    ' suffix, for example the label Project gives Project by Auto
                                    ' Add.
                                    If f_strCliCo <> "" Then
                                        NewDR(intLoop) = f_strCliCo
                                    Else
                                        NewDR(intLoop) = Session("gs_Project_CusLabels_0") & " by Auto Add"
                                    End If
                                Case "PROJECTSTREET"
                                    ' Each address part uses the client's value when it is
                                    ' non-blank and otherwise keeps the source project's value;
                                    ' city, state and zip follow the same pattern.
                                    If f_strCliSt <> "" Then
                                        NewDR(intLoop) = f_strCliSt
                                    Else
                                        NewDR(intLoop) = .Rows(0).Item(intLoop)
                                    End If
                                Case "PROJECTCITY"
                                    If f_strCliCity <> "" Then
                                        NewDR(intLoop) = f_strCliCity
                                    Else
                                        NewDR(intLoop) = .Rows(0).Item(intLoop)
                                    End If
                                Case "PROJECTSTATE"
                                    If f_strCliState <> "" Then
                                        NewDR(intLoop) = f_strCliState
                                    Else
                                        NewDR(intLoop) = .Rows(0).Item(intLoop)
                                    End If
                                Case "PROJECTZIP"
                                    If f_strCliZip <> "" Then
                                        NewDR(intLoop) = f_strCliZip
                                    Else
                                        NewDR(intLoop) = .Rows(0).Item(intLoop)
                                    End If
                                Case "PERCENTCOMPLETE"
                                    NewDR(intLoop) = 0
                                Case "PROJECTSTARTDATE"
                                    ' The short-date string is converted to the column's type when
                                    ' the row is stored.
                                    NewDR(intLoop) = FormatDateTime(Now, DateFormat.ShortDate)
                                Case "MESSAGEONINVOICE"
                                    NewDR(intLoop) = .Rows(0).Item(intLoop)
                                ' Amounts are reset to 0, so the new project starts with no
                                ' totals.
                                Case "PROJECTSERVAMT", "PROJECTEXPAMT"
                                    NewDR(intLoop) = 0
                                Case "AUTOAPPROVETE", "AUTOAPPROVEEL"
                                    ' These columns are copied even when DBNull. The Case Else
                                    ' below skips DBNull, leaving the schema default in place.
                                    NewDR(intLoop) = .Rows(0).Item(intLoop)
                                Case Else
                                    If Not IsDBNull(.Rows(0).Item(intLoop)) Then NewDR(intLoop) = .Rows(0).Item(intLoop)
                            End Select
                        End If
                    Next
                    ' Set after the loop, so it overrides any LastUpdated copied from the source;
                    ' the time is UTC.
                    NewDR("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                End With

            Else

                ' Default branch: every column is set explicitly, starting from the client's ID
                ' and manager.
                NewDR("ClientID") = f_strCliID
                NewDR("EmployeeID") = f_strCliMgr


                If f_strCliCo <> "" Then
                    NewDR("ProjectName") = f_strCliCo
                Else
                    NewDR("ProjectName") = Session("gs_Project_CusLabels_0") & " by Auto Add"
                End If
                NewDR("ProjectStatus") = "Active"
                NewDR("ProjectConType") = "Hourly"
                ' Each address value passes through gf_ValidateConstraints with "String" before it
                ' is stored.
                NewDR("ProjectStreet") = ControlHoursChecker.gf_ValidateConstraints((f_strCliSt), "String")
                NewDR("ProjectStreet2") = ControlHoursChecker.gf_ValidateConstraints((txtStreet2.Text.Trim), "String")
                NewDR("ProjectCity") = ControlHoursChecker.gf_ValidateConstraints((f_strCliCity), "String")
                NewDR("ProjectState") = ControlHoursChecker.gf_ValidateConstraints((f_strCliState), "String")
                NewDR("ProjectZip") = ControlHoursChecker.gf_ValidateConstraints((f_strCliZip), "String")
                NewDR("ProjectCountry") = ControlHoursChecker.gf_ValidateConstraints((f_strCliCountry), "String")
                NewDR("PercentComplete") = 0
                NewDR("ProjectInvoiceType") = DBNull.Value
                NewDR("ProjectInvoiceFile") = DBNull.Value
                NewDR("ProjectStatementType") = DBNull.Value
                NewDR("ProjectStatementFile") = DBNull.Value
                NewDR("ProjectMIType") = DBNull.Value
                NewDR("ProjectMIFile") = DBNull.Value
                NewDR("ProjectCost") = 0
                NewDR("ProjectMemo") = DBNull.Value
                NewDR("BudgetID") = DBNull.Value
                NewDR("ProjectConType") = "Hourly"
                NewDR("ProjectConAmt") = 0
                NewDR("ProjectConRetainer") = 0
                NewDR("ProjectIRate") = 0
                NewDR("ProjectIRateDays") = 0
                NewDR("UseCustomInvNum") = 0
                NewDR("ExpPartofContract") = 0
                NewDR("METNoItemTax") = 0
                NewDR("MSTNoItemTax") = 0
                NewDR("RetainagePercent") = 0
                NewDR("MaxRetainageAmt") = 0
                NewDR("FixedFee") = 0
                NewDR("BillSchedID") = DBNull.Value
                NewDR("ProjectStartDate") = Date.Today
                NewDR("ProjectStatus") = "Active"
                NewDR("FSID") = DBNull.Value
                ' Overwrites the Date.Today value written above. When a column is assigned twice,
                ' only the last write is saved, and the same holds for ProjectCost, ProjectStatus
                ' and ProjectConType.
                NewDR("ProjectStartDate") = FormatDateTime(Now, DateFormat.ShortDate)
                NewDR("MainExpenseTax") = MainExpenseTax.Text
                NewDR("MainServiceTax") = MainServiceTax.Text
                ' These are the Session values written at the start of the method: an Int16 when
                ' nonzero, otherwise the string "0".
                NewDR("ProjectIRate") = Session("ProjectIRate")
                NewDR("ProjectIRateDays") = Session("ProjectIRateDays")
                ' CShort of a Boolean gives -1 for True and 0 for False, so a checked box stores
                ' -1.
                NewDR("Joint_Invoice") = CShort(chkJointInvoice.Checked)
                NewDR("Email_Invoice") = CShort(chkEmailInvoice.Checked)
                NewDR("ACRateSwitch") = 0
                NewDR("Use_ACfromBudgetOnly") = 0
                NewDR("Use_EmpfromBudgetOnly") = 0
                NewDR("Use_ECfromBudgetOnly") = 0

                ' The setting is read as a Boolean and then converted, so "1" becomes True and
                ' then -1, while "0" becomes 0. Both skip flags receive the same value.
                Dim lTurnOnSkipEval As Int16 = CShort(CBool(ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, "")))
                NewDR("SkipTEEval") = lTurnOnSkipEval
                NewDR("SkipELEval") = lTurnOnSkipEval
                NewDR("UseProjectMemoOnInv") = 0
                NewDR("AlwaysInBR") = 0
                NewDR("NoTax") = CShort(chkTaxExempted.Checked)
                ' These overwrite the zeros written to MSTNoItemTax and METNoItemTax earlier in
                ' this branch, so the checkboxes decide the saved values.
                NewDR("MSTNoItemTax") = CShort(ChckMstToExcludeSrvctax.Checked)
                NewDR("METNoItemTax") = CShort(ChckMetToExcludeExpnstax.Checked)
                NewDR("ProjectConSettlementPercent") = 0
                'default values for new projects 
                NewDR("calc_TotLaborCostWOExtra") = 0
                NewDR("calc_TotLaborCostExtra") = 0
                NewDR("calc_TotalLaborCostAmt") = 0
                NewDR("calc_TotalLaborBillAmtWOExtra") = 0
                NewDR("calc_TotalExtraLaborBillAmt") = 0
                NewDR("calc_TotalLaborBillAmt") = 0
                NewDR("calc_TotNonReimbExpCost") = 0
                NewDR("calc_TotReimbExpCost") = 0
                NewDR("calc_TotalExpCostAmt") = 0
                NewDR("ProjectCost") = 0
                NewDR("calc_TotalExpBillAmt") = 0
                NewDR("calc_TotalAmtBillable") = 0
                NewDR("calc_TotalAmtBilled") = 0
                NewDR("calc_TotalAmtPaid") = 0
                NewDR("calc_TotalAmtOwed") = 0
                NewDR("calc_RetainerPaid") = 0
                NewDR("calc_Total_bHours") = 0
                NewDR("calc_Total_aHours") = 0
                NewDR("SendInvToContact") = 0
                NewDR("ProjectServAmt") = 0
                NewDR("ProjectExpAmt") = 0
                NewDR("StopatCtrlHrs") = 0
                NewDR("StopatCtrlExp") = 0
                NewDR("IsPeachtreeProject") = 0 'default value PEACHTREE
                'Auto Approve
                Dim lAutoApproveTE As Int16 = CShort(ControlHoursChecker.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, ""))
                Dim lAutoApproveEL As Int16 = CShort(ControlHoursChecker.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
                NewDR("AutoApproveTE") = lAutoApproveTE
                NewDR("AutoApproveEL") = lAutoApproveEL
                NewDR("StopatLimit") = 0
                NewDR("SeparatePhaseInvoice") = 0
                NewDR("ProjectBillSchedFreq") = 0
                NewDR("ProjectBillSchedRecurrAmt") = 0
                NewDR("PreventTEEL") = 0
                NewDR("ContractLaborAmount") = 0
                NewDR("ContractExpAmount") = 0
                NewDR("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ' Term and currency come from Session keys rather than page controls.
                NewDR("TermID") = Session("Clie_TermID")
                NewDR("CurrencyID") = Session("Clie_CurrencyID")
                ' A blank message is never written, so the column keeps its schema default.
                If txtMsgOnInvoice.Text.Trim() <> "" Then
                    NewDR("MessageOnInvoice") = txtMsgOnInvoice.Text.Trim
                End If
                NewDR("ProjectControlOff") = 0
            End If

            '***** Final Save of data row
            DestDS.Tables("DESTProject").Rows.Add(NewDR)
            ' Update sends the one Added row through the builder's INSERT. Only at this point does
            ' the project exist in the database.
            objDestDA.Update(DestDS.Tables("DESTProject"))
            ' Runs only after a successful insert and passes the trimmed final ID.
            ControlHoursChecker.gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), Trim(strProjID), "Project", CStr(Session("gs_DataProvider")), "")

            '*********** ***********
            If intIDChanged = -1 Then
                ' ****** Let the user know that the new Project ID was assigned by BQ.
                Dim strMsg As String
                ' The Session labels and the ID are JavaScript-string-encoded because they are
                ' placed inside a single-quoted alert. The VB literal \n reaches the script as an
                ' escape that JavaScript shows as a line break.
                strMsg = "While automatically adding a new  " & HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("gs_Project_CusLabels_0"))) & " for the " & HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("Client_CustomLabel"))) & ", BillQuick detected\n"
                strMsg = strMsg & " that the Project ID you provided already exists. BillQuick has assigned a new\n"
                strMsg = strMsg + (" " & HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("gs_Project_CusLabels_0"))) & " ID " & HttpUtility.JavaScriptStringEncode(strProjID) & " to avoid duplicate IDs.")
                ' Uses a different key from the clash alert, so both messages can appear on the
                ' same response.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "New ID Message", "<script language=Javascript> alert('" + strMsg + "'); </script>")
            End If
            '*************

        Catch dbException As Exception
            ' Any error during build or save is passed to the caller. Finally still runs.
            Throw
        Finally
            ' Runs on success and on failure. objDestCB is created before the Try, so it is set
            ' here even if building the row fails.
            DestDS.Dispose()
            DestDS = Nothing
            intIDChanged = Nothing
            strSql = Nothing
            intItemNo = 0
            strProjID = Nothing
            intRtn = Nothing
            objDestCB.Dispose()
            objDestCB = Nothing
        End Try

    End Sub

#End Region

#Region " fp_UpdateInactiveClientProjects "

    ''' <summary>
    ''' Sets every project of the client to InActive, but only when the status list says InActive
    ''' and hdnField is exactly "true". Errors are passed to the caller.
    ''' </summary>
    Private Sub fp_UpdateInactiveClientProjects(ByVal hdnField As String)

        '****************************************************************************************************
        'Description    :   UPDATE THE PROJECT STATUS to INACTIVE whenever the status in Client record equals InActive
        '****************************************************************************************************

        Dim strSql As String = String.Empty
        ' The same command variable is reused for the count query and the update.
        Dim strSqlCommand As OleDb.OleDbCommand = Nothing
        Dim intrec As Int16

        Try
            'Find out if any  projects assoc with this client that are active
            If cmbClientStatus.SelectedValue = "InActive" Then

                '******** whenever the project status is Active then user needs to be prompted whether he wants
                '******** to change the status of this project to InActive before saving the project info.

                strSql = "SELECT Count(ProjectID) FROM Project WHERE  ( ClientID = ?);"
                strSqlCommand = New OleDb.OleDbCommand(strSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                ' The client comes from Session("cClientID"), not from a field on the form.
                strSqlCommand.Parameters.AddWithValue("?", Convert.ToString(Session("cClientID")))
                ' Counts all of the client's projects, whatever their current status.
                intrec = CShort(strSqlCommand.ExecuteScalar)

                ' The update needs both a count above zero and hdnField equal to "true". The
                ' comparison is case-sensitive, so "True" does not match.
                If intrec > 0 Then
                    '******* If the user response is true updat the status of this project to INACTIVE
                    If hdnField = "true" Then

                        ' Sets every project of the client, including ones that are already
                        ' inactive.
                        strSql = "UPDATE Project SET ProjectStatus ='InActive' WHERE ( ClientID = ?);"
                        strSqlCommand = New OleDb.OleDbCommand(strSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                        strSqlCommand.Parameters.AddWithValue("?", Convert.ToString(Session("cClientID")))
                        strSqlCommand.ExecuteNonQuery()

                    End If

                End If
            End If
        Catch dbException As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Sub

#End Region

End Class
End Namespace
