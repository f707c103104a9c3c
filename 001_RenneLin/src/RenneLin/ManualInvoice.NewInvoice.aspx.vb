' Sets up a new manual invoice on this page. It works out the project and client retainer
' balances, builds the client address block and rebuilds the invoice and billing-schedule lists.
' fp_NewMInvoice drives a reset: it clears the session-cached tables, refills the drop-downs,
' blanks the fields and the parallel per-line lists, gets a new invoice number and applies session
' permission flags. It then calls fp_ProcessTEELforN to release time and expense rows tagged with
' this session's GUID. Every query runs on the shared Session("cnGlobal") connection, and
' fp_ShowAvailableRetainer needs Session("MInvdtProject") loaded and txtProjectID filled first.
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page


#Region "Private Methods"
    ''' <summary>
    ''' Project retainer available is the sum of TransactionPayAmtApplied on rows with invoice
    ''' number '0' for the project, minus the sum of PRA for that project. For example, 500 paid and
    ''' 200 applied shows 300 as currency. The client figure uses payments posted to the '{CLIENT
    ''' RETAINER}' project for the client, minus the sum of CRA. Any exception is swallowed, so both
    ''' boxes keep their earlier text.
    ''' </summary>
    Private Sub fp_ShowAvailableRetainer()
        Dim cmdRet As New OleDb.OleDbCommand

        Try
            'GET PROJECT RETAINER AND APPLIED RETAINER
            If txtProjectID.Text.Trim = "" Then Exit Sub
            Dim sProjectID As String = txtProjectID.Text.Trim
            Dim foundRows() As DataRow

            ' Single quotes are doubled so an ID like O'Brien still matches the filter. If no
            ' cached project row matches, foundRows(0) throws and the Catch leaves the boxes
            ' unchanged.
            foundRows = CType(Session("MInvdtProject"), DataTable).Select("ProjectID=" & "'" & Replace(sProjectID, "'", "''") & "'")
            Dim sClientID As String = foundRows(0)("ClientID")
            Dim lPayAmt As Double
            Dim lLiabAmt As Double
            Dim lClientPayAmt As Double
            Dim lClientLiabAmt As Double


            With cmdRet
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text

                'GET PAYMENTS AMT 
                Dim strSQL As String = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                strSQL = strSQL & " From TransactionTable "
                strSQL = strSQL & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                strSQL = strSQL & " HAVING (((TransactionTable.ProjectID)= ?));"
                .CommandText = strSQL
                ' OleDb binds '?' placeholders by position, so this one ProjectID parameter also
                ' serves the liabilities query below, which runs before the parameters are
                ' cleared.
                .Parameters.AddWithValue("@ProjectID", sProjectID)
                ' When the project has no qualifying rows, the grouped query returns no row at
                ' all. ExecuteScalar then gives Nothing rather than DBNull, and assigning Nothing
                ' to a Double still yields 0.
                If Not IsDBNull(.ExecuteScalar) Then
                    lPayAmt = .ExecuteScalar
                Else
                    lPayAmt = 0
                End If

                'GET LIABILITIES AMT
                strSQL = "SELECT Sum(TransactionTable.PRA) "
                strSQL = strSQL & "AS RetAmtApplied From TransactionTable "
                strSQL = strSQL & "WHERE "
                strSQL = strSQL & " (((TransactionTable.ProjectID)= ?));"
                .CommandText = strSQL
                ' This query has no GROUP BY, so SUM over no rows comes back as DBNull, which is
                ' why the 0 fallback is needed.
                If Not IsDBNull(.ExecuteScalar) Then
                    lLiabAmt = .ExecuteScalar
                Else
                    lLiabAmt = 0
                End If

                'GET CLIENT PAYMENTS AMT 
                strSQL = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                strSQL = strSQL & "FROM TransactionTable "
                strSQL = strSQL & "WHERE (TransactionTable.TransactionInvNum = '0') "
                strSQL = strSQL & "AND (TransactionTable.ClientID = ?) "
                strSQL = strSQL & "AND (ProjectID = '{CLIENT RETAINER}');"
                .CommandText = strSQL
                ' The two client queries bind the client ID instead of the project ID, so the
                ' project parameter must go first. The last query reuses this same client
                ' parameter.
                .Parameters.Clear()
                .Parameters.AddWithValue("@ClientID", sClientID)

                If Not IsDBNull(.ExecuteScalar) Then
                    lClientPayAmt = .ExecuteScalar
                Else
                    lClientPayAmt = 0
                End If

                'GET CLIENT LIABILITIES AMT
                strSQL = "SELECT Sum(TransactionTable.CRA) "
                strSQL = strSQL & "AS RetAmtApplied From TransactionTable "
                strSQL = strSQL & "WHERE "
                strSQL = strSQL & " (((TransactionTable.ClientID)= ?));"
                .CommandText = strSQL
                If Not IsDBNull(.ExecuteScalar) Then
                    lClientLiabAmt = .ExecuteScalar
                Else
                    lClientLiabAmt = 0
                End If


            End With

            Dim sRetainer As Double = foundRows(0)("ProjectConRetainer")

            ' Format example: 1250.5 paid minus 250 applied gives 1000.5, shown in the session
            ' culture's currency format.
            txtRetAva.Text = FormatCurrency(lPayAmt - lLiabAmt)

            txtClientRetainer.Text = FormatCurrency(CStr(lClientPayAmt - lClientLiabAmt))

        Catch ex As Exception
        Finally
            cmdRet.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the invoice lines from the chosen estimate (the selected value is trimmed first) and
    ''' then updates which load-from panel is visible.
    ''' </summary>
    Protected Sub ddEstimate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEstimate.SelectedIndexChanged


        fp_CreateInvFromEstimate(ddEstimate.SelectedValue.Trim)
        fp_SetPannelLoadFromVisible()
    End Sub
    ''' <summary>
    ''' Label captions come from session-held custom names, so the screen shows the user's
    ''' configured terms, with " ID:" or " Retainer" appended.
    ''' </summary>
    Private Sub fp_MICustomLabels()
        lblProjectID.Text = Session("gs_Project_CusLabels_0").ToString & " ID:"
        lblBudget.Text = CType(Session("Budget_CustomLabel"), String)
        lblEstimate.Text = CType(Session("Estimate_CustomLabel"), String)
        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Retainer"
        Label15.Text = Session("Client_CustomLabel").ToString & " Retainer"

    End Sub
    ''' <summary>
    ''' Clears all per-invoice state, including the parallel line lists. When TEEditFlag is True,
    ''' the time/expense edit flag, the processed counters and the details-clicked flags are kept as
    ''' they are. li_RetAvail is reset to 0 in either case.
    ''' </summary>
    Private Sub fp_ResetGlobalVariables(Optional ByVal TEEditFlag As Boolean = False)

        fg_TermID = Guid.Empty
        fg_CurID = Guid.Empty
        fi_RowNum = 0
        fi_LastRowNum = 0
        fs_MIDescription.Clear()
        InvoiceAmounts.Clear()
        fs_MITotalAmt.Clear()
        InvoiceTaxRates.Clear()
        fs_PercentComplete.Clear()
        InvoiceTaxAmounts.Clear()
        InvoiceTotals.Clear()
        fd_MIPercentCompleteToTal.Clear()
        fb_ExpFlag.Clear()
        fb_Memo.Clear()
        fs_ItemID.Clear()
        fs_ItemType.Clear()
        fd_Units.Clear()
        fd_Rate.Clear()
        fs_CurrTaxAmt = Nothing
        fs_CurrTotal = Nothing
        fi_CurrentPRA = 0
        fi_CurrentCRA = 0
        fs_CurrClientID = Nothing
        fg_CurrTransID = Nothing
        fs_CurrCliConID = Nothing
        fb_IsInvByEstimate = False
        fb_IsInvByBudget = False
        If TEEditFlag = False Then
            fb_IsTEELEdited = False
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fb_TEDetailsClicked = False
            fb_ELDetailsClicked = False
        End If
        li_RetAvail = 0
    End Sub
    ''' <summary>
    ''' Appends one slot to every parallel per-line list, so index i means the same invoice row in
    ''' all of them. Defaults are empty strings, zero amounts and rates, and 1 unit. Any list added
    ''' here must also be cleared in fp_ResetGlobalVariables, or the counts drift apart.
    ''' </summary>
    Private Sub fp_AddListEntry()

        fs_MIDescription.Add("")
        InvoiceAmounts.Add("")
        fs_MITotalAmt.Add("")
        fs_PercentComplete.Add("")
        InvoiceTaxRates.Add(0)
        InvoiceTaxAmounts.Add(0)
        InvoiceTotals.Add(0)
        fd_MIPercentCompleteToTal.Add(0)
        fb_ExpFlag.Add(False)
        fb_Memo.Add("")
        fs_ItemID.Add("")
        fs_ItemType.Add("")
        fd_Units.Add(1)
        fd_Rate.Add(0)

    End Sub
    ''' <summary>
    ''' Writes a multi-line name and address into lblClient. It reads the client contact record when
    ''' CliConID is non-blank and the client's main record otherwise. Both ByRef arguments are only
    ''' read.
    ''' </summary>
    Private Sub fp_GetClientInfo(ByRef ClientID As String, ByRef CliConID As String)

        Dim lsClientInfo As String = ""
        Dim strClientName As String = ""
        Dim objDataReader As OleDb.OleDbDataReader = Nothing
        Dim myCommand As New OleDb.OleDbCommand


        Try

            myCommand.CommandType = CommandType.Text
            myCommand.Connection = Session("cnGlobal")
            Dim strSQL As String

            If Trim(CliConID) = "" Then

                strSQL = "SELECT Client.ClientMainSalt as cSalt, Client.ClientFName as cFName, "
                strSQL = strSQL & "Client.ClientMI as cMI, Client.ClientLName as cLName, "
                strSQL = strSQL & "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
                strSQL = strSQL & "Client.ClientCity, Client.ClientState, Client.ClientZip "
                strSQL = strSQL & "FROM Client "
                strSQL = strSQL & "WHERE ((Client.ClientID)=?);"
                ' Appending "" turns a Nothing ID into an empty string, so the parameter always
                ' gets a string value.
                myCommand.Parameters.AddWithValue("@ClientID", ClientID & "")
            Else
                strSQL = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
                strSQL = strSQL & "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
                strSQL = strSQL & "ClientContact.CliConCompany AS ClientCompany, ClientContact.CliConStreet AS ClientStreet, ClientContact.CliConStreet2 AS ClientStreet2, "
                strSQL = strSQL & "ClientContact.CliConCity AS ClientCity, ClientContact.CliConState AS ClientState, ClientContact.CliConZip AS ClientZip "
                strSQL = strSQL & "FROM ClientContact "
                strSQL = strSQL & "WHERE (((ClientContact.ClientID)=?) AND "
                strSQL = strSQL & "((ClientContact.CliConID)=?));"
                myCommand.Parameters.AddWithValue("@ClientID", ClientID & "")
                myCommand.Parameters.AddWithValue("@CliConID", CliConID & "")
            End If
            myCommand.CommandText = strSQL


            objDataReader = myCommand.ExecuteReader()

            ' Each row read rewrites lblClient. When no row matches, the label keeps whatever text
            ' it had before.
            While objDataReader.Read()

                Dim sName As String

                ' Blank name parts are skipped. Salutation "Dr", first "Ann", initial "B" and last
                ' "Lee" become "Dr Ann B. Lee" followed by a line feed.
                sName = objDataReader("CSalt") & ""
                If sName.Trim <> "" Then strClientName = sName & " "

                sName = objDataReader("cFName") & ""
                If sName.Trim <> "" Then strClientName = strClientName & sName & " "

                sName = objDataReader("cMI") & ""
                If sName.Trim <> "" Then strClientName = strClientName & sName & ". "

                sName = objDataReader("cLName") & ""
                If sName.Trim <> "" Then strClientName = strClientName & sName

                strClientName = strClientName & ""

                If strClientName.Trim <> "" Then strClientName = Trim(strClientName) & vbLf

                Dim sTemp As String

                sTemp = objDataReader("ClientCompany") & ""
                If sTemp.Trim <> "" Then lsClientInfo = sTemp & vbLf

                sTemp = objDataReader("ClientStreet") & ""
                If sTemp <> "" Then lsClientInfo = lsClientInfo & objDataReader("ClientStreet") & "" & vbLf

                sTemp = objDataReader("ClientStreet2") & ""
                If sTemp.Trim <> "" Then lsClientInfo = lsClientInfo & sTemp & vbLf

                ' City, state and zip are always appended, even when blank, in the form "City,
                ' State Zip", so an empty address still leaves the ", " separator.
                lsClientInfo = lsClientInfo & objDataReader("ClientCity") & ", "
                lsClientInfo = lsClientInfo & objDataReader("ClientState") & " "
                lsClientInfo = lsClientInfo & objDataReader("ClientZip") & ""

                lsClientInfo = strClientName & lsClientInfo


                lblClient.Text = lsClientInfo
            End While

        Catch ex As Exception
            ' Any failure while reading or querying leaves the client block empty rather than
            ' partly filled.
            lblClient.Text = ""

        Finally
            If objDataReader IsNot Nothing Then objDataReader.Close()

        End Try

    End Sub

#Region "New, Save Invoice"

    ''' <summary>
    ''' The session caches are set to Nothing before the populate calls run. fp_FillInvCombo only
    ''' queries the database when its cache is Nothing, so this forces fresh lists.
    ''' </summary>
    Private Sub fp_NewMInvoice()

        Try
            'reset all Session variables
            Session("MInvdtBudget") = Nothing
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtItems") = Nothing
            Session("MInvdtBS") = Nothing
            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()
            txtProjectID.Text = ""
            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ddPrevInvoice.SelectedValue = ""
            fb_IsInvByBudget = False
            fb_IsInvByEstimate = False
            txtInv.Text = ""
            fp_SetDateToToday(ddMonth, ddday, ddYear)
            fp_SetDateToToday(ddTEMonthFrom, ddTEDayFrom, ddTEYearFrom)
            fp_SetDateToToday(ddTEMonthTo, ddTEDayTo, ddTEYearTo)

            txtProjectID.Text = ""
            lblClient.Text = ""
            ddPrevInvoice.SelectedValue = ""
            lblTotal.Text = FormatCurrency("0")
            lblsubtotal.Text = FormatCurrency("0")
            lblTaxTot.Text = FormatCurrency("0")

            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""  'retaineramount applied to invoice
            txtRetAva.Text = ""
            txtClientRetainer.Text = ""
            txtServiceAmt.Text = ""
            txtExpAmt.Text = ""
            lblBalDue.Text = ""
            txtMemo.Text = ""
            txtMST.Text = ""
            txtMET.Text = ""
            ' The shared grid table is emptied in place, the grid is redrawn with no rows, and the
            ' table is stored back into the session.
            myTable = Session("MInvmyTable")
            myTable.Clear()


            Call fp_ResetGlobalVariables()

            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1

            Session("MInvmyTable") = myTable

            ' fp_ResetGlobalVariables leaves these values as Nothing, so they are set to "0"
            ' afterwards so later totals start from zero.
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0
            GetNewInvNumberMI()


            ' Editing, billing and detail buttons follow the user's session permission flags,
            ' while the refresh buttons are always enabled.
            txtInv.Enabled = Session("AllowUpdate_BR")
            cmdProcess.Enabled = Session("AllowToBill_BR")
            lnkProcess.Enabled = Session("AllowToBill_BR")
            grdManualInv.Enabled = Session("AllowUpdate_BR")
            cmdTD.Enabled = Session("ViewTD_BR")
            lnkTD.Enabled = Session("ViewTD_BR")
            cmdExpDetails.Enabled = Session("ViewExpDetails_BR")
            lnkExpDetails.Enabled = Session("ViewExpDetails_BR")

            cmdRefreshTE.Enabled = True
            lnkRefreshTE.Enabled = True
            cmdRefresh.Enabled = True
            lnkRefresh.Enabled = True

            fp_ProcessTEELforN()
            ' The ProjectJournal delete runs once per set flag: the flag is cleared right after
            ' the query, so the next new invoice skips it unless something sets it again.
            If fb_DeleteJournalEntries Then
                'delete previous entries in projjrnl
                Dim strSQL As String = "DELETE FROM ProjectJournal WHERE LinkID Like 'ManInv{}'"
                ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL)
                fb_DeleteJournalEntries = False
            End If
        Catch ex As Exception

        Finally

        End Try

        ' These lines sit outside the Try, so Memorize is hidden even when an earlier step threw.
        cmdMemorize.Visible = False
        lnkMemorize.Visible = False

    End Sub

    ''' <summary>
    ''' Releases time entries and expense log rows marked 'L' or 'N' and tagged with this session's
    ''' BRID, setting them back to 'N' and clearing BRID. Each table is touched only when its
    ''' details view was opened or its processed counter is -1.
    ''' </summary>
    Private Sub fp_ProcessTEELforN()

        Dim strSQL As String = ""

        If fb_TEDetailsClicked Or fi_CurrTEProcessed = -1 Then
            strSQL = "UPDATE TimeEntry SET TEBillStatus = 'N', "
            strSQL = strSQL & "BRID= NULL "
            strSQL = strSQL & "WHERE ((TEBillStatus = 'L')"
            strSQL = strSQL & " OR (TEBillStatus= 'N')) "
            ' Jet needs the {guid {...}} literal form. Other providers compare BRID against the
            ' braced GUID as a quoted string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}};"
            Else
                strSQL = strSQL & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}';"
            End If
            ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL)
        End If

        If fb_ELDetailsClicked Or fi_CurrExpProcessed = -1 Then
            strSQL = ""

            strSQL = "UPDATE ExpenseLog SET ELBilled = 'N', "
            strSQL = strSQL & "BRID= NULL "
            strSQL = strSQL & "WHERE ((ELBilled = 'L')"
            strSQL = strSQL & " OR (ELBilled= 'N')) "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}};"
            Else
                strSQL = strSQL & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}';"
            End If

            ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL)
        End If
    End Sub

    ''' <summary>
    ''' The integers become unpadded strings, so 5 March gives "3" and "5". The list items must use
    ''' those exact values, or setting SelectedValue throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As WebControls.DropDownList, ByVal ddDD As WebControls.DropDownList, ByVal ddYY As WebControls.DropDownList)

        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year

    End Sub

    ''' <summary>
    ''' Manual, non-late-fee invoices (TransactionManInv -1 or 1) are read once and cached in
    ''' Session("MInvdtInvoice"). The list is limited to the employee's controlled projects when
    ''' security is on, employee control is not skipped, and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_FillInvCombo()

        Dim datareader As OleDb.OleDbDataReader = Nothing
        Dim myCommand As New OleDb.OleDbCommand
        Dim strSQL As String

        If Session("MInvdtInvoice") Is Nothing Then
            strSQL = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "

            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & "FROM TransactionTable "
                strSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType=1 AND EmployeeControl.EmployeeID = ?) EC "
                myCommand.Parameters.AddWithValue("@EmployeeID", Session("gs_UserID").ToString)
                strSQL = strSQL & "ON TransactionTable.ProjectID = EC.ControlID "
            Else
                strSQL = strSQL & "FROM TransactionTable "
            End If

            strSQL = strSQL & "WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0) "
            strSQL = strSQL & "ORDER BY TransactionInvNum;"
            Try
                With myCommand
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = strSQL

                End With
                datareader = myCommand.ExecuteReader


                dtInvoice.Clear()
                ' Load pulls every reader row into dtInvoice, whose columns must line up with the
                ' five values in the dummy row added below.
                dtInvoice.Load(datareader)

                ' add a dummy row
                dtInvoice.Rows.Add(Guid.NewGuid, "", Nothing, "", Nothing)

                Session("MInvdtInvoice") = dtInvoice

            Catch ex As Exception

            End Try
        End If

        ' A failed query leaves the cache empty, so the drop-down is cleared instead of being
        ' bound.
        If Session("MInvdtInvoice") Is Nothing Then
            ddPrevInvoice.Items.Clear()
            Exit Sub
        End If

        Dim dv As DataView = CType(Session("MInvdtInvoice"), DataTable).DefaultView
        ' The filter keeps the current project's invoices plus the dummy row whose ProjectID is
        ' empty. That blank entry is what lets SelectedValue = "" succeed below.
        dv.RowFilter = "ProjectId='" & Replace(txtProjectID.Text, "'", "''") & "' OR ProjectID =''"

        With ddPrevInvoice
            .DataSource = Nothing
            .DataSource = dv
            .DataTextField = "TransactionInvNum"
            .DataValueField = "TransactionInvNum"
            .DataBind()
        End With

        ddPrevInvoice.SelectedValue = ""

    End Sub

    ''' <summary>
    ''' Lists the project's billing-schedule lines that are still open (status null, 'N' or 'L') in
    ''' bill-number order, binds them to ddBillingSchedule and caches them in Session("MInvdtBS").
    ''' Errors are swallowed and leave the combo as it was.
    ''' </summary>
    Private Sub FillBillingScheduleCombo(ByVal ProjectID As String)

        Dim strSQL As String

        Try
            strSQL = "SELECT BSDCounter, ProjectID, BSDBillNum, BSDPercent, BSDAmount, BSDDate, TransactionID, BSDStatus, TransNumOld, BSDRetainerAppliedAmt, BSDInclExp, "
            strSQL = strSQL & "BSDInclExtra, BSDRetainerAppliedPerc, BSDBillSchedAmtPerc, calc_BSDNetBill, BSShowNotesonInv, BSDNotes, LastUpdated FROM BillingScheduleDetail "
            strSQL = strSQL & "WHERE ((BillingScheduleDetail.BSDStatus Is Null) OR (BillingScheduleDetail.BSDStatus ='N') OR (BillingScheduleDetail.BSDStatus ='L')) AND "
            strSQL = strSQL & "ProjectID = '" & Replace(ProjectID, "'", "''") & "' ORDER BY BSDBillNum"

            dtBS.Clear()
            dtBS = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 0, 0, True)

            ' A row with a null bill number is inserted at index 0, so the list opens on an empty
            ' choice.
            Dim drNewrow As DataRow = dtBS.NewRow()
            drNewrow("BSDBillNum") = DBNull.Value
            dtBS.Rows.InsertAt(drNewrow, 0)

            With ddBillingSchedule
                .DataSource = dtBS
                .DataTextField = "BSDBillNum"
                .DataValueField = "BSDBillNum"
                .DataBind()
            End With

            Session("MInvdtBS") = dtBS
        Catch ex As Exception

        End Try

    End Sub

#End Region
#End Region

End Class
End Namespace
