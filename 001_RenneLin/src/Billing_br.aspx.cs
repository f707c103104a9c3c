/*
 * Builds billing-review entries for active projects that are recurring, flagged for selection or
 * marked to always appear, and appends each one to a set of parallel fs_ arrays. The slot index
 * for each entry is taken from the current row count of f_dtBillingReview. For each new project it
 * totals the invoice and payment history, uses the billing frequency and the latest invoice date
 * to decide whether a charge is due and how many periods to bill, and may replace the amount with
 * the next unbilled billing-schedule line. It then applies the contract cap and the main service
 * and expense tax percentages, and passes the slot index to the retainage, tax-ceiling and
 * add-data helpers in that order. Finally it gives joint-invoice projects that share a client a
 * common group number in the grid. Every query runs on the connection held in Session["cnGlobal"].
 */
using System;
using System.Data.OleDb;
using System.Data;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Web.UI;
using System.Linq;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Web;
using CrystalDecisions.Shared;

public partial class Billing_br
{

	/// <summary>
	/// strFilter is appended directly after a trailing "AND", so callers must pass a complete,
	/// non-empty SQL condition. The method returns nothing; its results are the fs_ arrays for each
	/// added slot and the G column of joint rows in f_dtBillingReview.
	/// </summary>
	private void fp_AddRecurringProjects(string strFilter)
	{
		OleDbDataAdapter da = null;
		// i is the slot index shared by every fs_ array for the project being built. It is reused
		// later as the outer counter of the grouping pass.
		Int16 i;
		// DayDiff and MonthDiff are declared outside the project loop and change only when a
		// latest invoice date is found, so a project with a null date sees whatever values the
		// loop last left in them.
		Int16 MonthDiff = 0;
		Int16 DayDiff = 0;
		Int16 YearDiff;
		// Default value put in fs_BSDCounter for each new slot until a billing-schedule line
		// supplies its own counter.
		Guid blankguid = new Guid();

		OleDbCommand oCommand = new OleDbCommand();
		DataSet dsTemp = new DataSet();
		// Set by the frequency check when the project is not yet due. The finally block resets it,
		// and so does each pass through a project after the skip decision.
		Boolean bSkip = false;

		try
		{
			string strSQL;
			string strDue;
			string recurr;
			string pid = "";
			int iSelectionType = 0;
			string f = txtIDFrom.Text + "";
			string t = txtIDTo.Text + "";
			string f2 = txtIDFrom.Text + "";
			string t2 = txtIDTo.Text + "";
			string f3 = txtIDFrom.Text + "";
			string t3 = txtIDTo.Text + "";

			// The command, the adapter and the helper calls all use the same session connection.
			// For that reason each data reader is closed before the next statement runs on it.
			oCommand.Connection = (OleDbConnection)Session["cnGlobal"];
			oCommand.CommandType = CommandType.Text;

			//Add Active recurring projects
			strSQL = "SELECT Project.* ";
			strSQL = strSQL + "FROM Project ";
			// Row-level security applies only when fb_SkipEmployeeControl is false, security is
			// switched on in the session, and the user is not SUPERVISOR. In that case only
			// projects matched through the EmployeeControl join are returned.
			if (!fb_SkipEmployeeControl && Conversions.ToBoolean(Session["gb_SecurityOn"]) == true && (Session["gs_UserID"].ToString().ToUpper() != "SUPERVISOR"))
			{
				strSQL = strSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" + Session["gs_UserID"].ToString().Replace("'", "''") + "') EC ";
				strSQL = strSQL + "ON Project.ProjectID = EC.ControlID ";
			}
			// A project qualifies if it has one of the three recurring contract types, has
			// SelectionFlag -1, or has a non-zero AlwaysInBR. In every case it must also be
			// Active; the closing AND joins this to the caller's filter.
			strSQL = strSQL + "WHERE  (ProjectConType = 'Recurring' " +
					"OR ProjectConType = 'Recurring With Cap' " +
					"OR ProjectConType = 'Recurring + Expense'" +
					"" +
					" OR SelectionFlag = -1 " +
					"OR AlwaysInBR <> 0) AND (ProjectStatus = 'Active') AND ";
			strSQL = strSQL + strFilter;
			da = new OleDbDataAdapter(strSQL, (OleDbConnection)Session["cnGlobal"]);

			if (dsTemp.Tables["Temp"] != null)
			{
				dsTemp.Tables["Temp"].Clear();
			}
			// Temp holds the candidate projects. The same adapter is reused further down with new
			// command text to fill the Reccurring table.
			da.Fill(dsTemp, "Temp");

			for (int ctr = 0, loopTo = dsTemp.Tables["Temp"].Rows.Count - 1; ctr <= loopTo; ctr++)
			{
				var row = dsTemp.Tables["Temp"].Rows[ctr];
				pid = row["ProjectID"] + "";
				// A project whose ID is already in fs_ProjID is skipped, so calling the method
				// again, or after other loaders, does not duplicate entries.
				if (Array.IndexOf(fs_ProjID, pid) < 0)
				{
					// The new slot goes at index i, the current row count of f_dtBillingReview.
					// Every array is therefore grown to i+1 so that index i exists.
					i = Convert.ToInt16(f_dtBillingReview.Rows.Count);
					// CopyArray keeps the existing elements and copies them into the larger array,
					// as VB ReDim Preserve does. This keeps entries from earlier slots aligned
					// across all the parallel arrays.
					fs_Grp = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Grp, new string[(i + 1)]);
					fs_ProjID = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ProjID, new string[(i + 1)]);
					fs_Description = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Description, new string[(i + 1)]);
					fs_ConType = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ConType, new string[(i + 1)]);
					fs_ConAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ConAmt, new string[(i + 1)]);
					fs_InvNum = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_InvNum, new string[(i + 1)]);
					fs_DueDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_DueDate, new string[(i + 1)]);
					fs_VenServiceAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_VenServiceAmt, new string[(i + 1)]);
					fs_VenServiceTaxAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_VenServiceTaxAmt, new string[(i + 1)]);
					fs_VenExpAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_VenExpAmt, new string[(i + 1)]);
					fs_VenExpTaxAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_VenExpTaxAmt, new string[(i + 1)]);
					fs_HasRules = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_HasRules, new string[(i + 1)]);
					fs_WUD = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_WUD, new string[(i + 1)]);
					fs_ActualServiceAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ActualServiceAmt, new string[(i + 1)]);
					fs_Memo2 = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Memo2, new string[(i + 1)]);
					fs_PONum = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_PONum, new string[(i + 1)]);
					fs_TermID = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_TermID, new string[(i + 1)]);
					fs_CurID = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_CurID, new string[(i + 1)]);
					fs_AmtBilled = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_AmtBilled, new string[(i + 1)]);
					fs_AmtPaid = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_AmtPaid, new string[(i + 1)]);
					fs_AmtOwed = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_AmtOwed, new string[(i + 1)]);
					fs_Hrs = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Hrs, new string[(i + 1)]);
					fs_AmtBillable = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_AmtBillable, new string[(i + 1)]);
					fs_Exp = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Exp, new string[(i + 1)]);
					//  Added for Retainer Order of Processing
					fs_Retainer = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Retainer, new string[(i + 1)]);
					fs_Discount = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Discount, new string[(i + 1)]);
					fs_AmtNextDue = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_AmtNextDue, new string[(i + 1)]);
					//End of Added for Order of Processing
					fs_Bill = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Bill, new string[(i + 1)]);
					fs_Joint = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Joint, new string[(i + 1)]);
					fs_ClientID = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ClientID, new string[(i + 1)]);
					fs_ProjMgr = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ProjMgr, new string[(i + 1)]);
					fs_Row = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Row, new string[(i + 1)]);
					fs_BillSched = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_BillSched, new string[(i + 1)]);
					fs_BSDCounter = (Guid[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_BSDCounter, new Guid[(i + 1)]);
					fs_Memo = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_Memo, new string[(i + 1)]);
					fs_RetPaid = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_RetPaid, new string[(i + 1)]);
					fs_RetApply = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_RetApply, new string[(i + 1)]);
					fs_RetAvail = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_RetAvail, new string[(i + 1)]);
					fs_ClientRetAvail = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ClientRetAvail, new string[(i + 1)]);
					fs_ExtraAmount = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraAmount, new string[(i + 1)]);
					fs_ExtraAmountBilledToDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraAmountBilledToDate, new string[(i + 1)]);
					fs_ServiceAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ServiceAmt, new string[(i + 1)]);
					fs_ExpAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExpAmt, new string[(i + 1)]);
					fs_ServiceTaxAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ServiceTaxAmt, new string[(i + 1)]);
					fs_ExpTaxAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExpTaxAmt, new string[(i + 1)]);
					fs_ProjJointFlag = (bool[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ProjJointFlag, new bool[(i + 1)]);
					fs_InvDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_InvDate, new string[(i + 1)]);
					fs_CliConID = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_CliConID, new string[(i + 1)]);
					fs_MainServiceTax = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_MainServiceTax, new string[(i + 1)]);
					fs_MainExpenseTax = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_MainExpenseTax, new string[(i + 1)]);
					fs_MainServiceTaxAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_MainServiceTaxAmt, new string[(i + 1)]);
					fs_MainExpenseTaxAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_MainExpenseTaxAmt, new string[(i + 1)]);
					fs_PercentComplete = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_PercentComplete, new string[(i + 1)]);
					fs_RetainageAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_RetainageAmt, new string[(i + 1)]);
					fs_retainageTillDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_retainageTillDate, new string[(i + 1)]);
					fs_MaxRetainageAmt = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_MaxRetainageAmt, new string[(i + 1)]);
					fs_fixedFee = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_fixedFee, new string[(i + 1)]);
					fs_fixedFeeToDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_fixedFeeToDate, new string[(i + 1)]);
					fs_ProjectFixedFee = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ProjectFixedFee, new string[(i + 1)]);

					fs_ExcludeServiceLineTaxes = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExcludeServiceLineTaxes, new string[(i + 1)]);
					fs_ExcludeExpenseLineTaxes = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExcludeExpenseLineTaxes, new string[(i + 1)]);
					fs_ExpensesPartOfContract = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExpensesPartOfContract, new string[(i + 1)]);
					fs_SkipCustomInvoiceUpdate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_SkipCustomInvoiceUpdate, new string[(i + 1)]);
					fs_RetainagePayAmtToDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_RetainagePayAmtToDate, new string[(i + 1)]);

					fs_ExtraTaxAmount = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraTaxAmount, new string[(i + 1)]);
					fs_ExtraExpAmount = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraExpAmount, new string[(i + 1)]);
					fs_ExtraExpTaxAmount = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraExpTaxAmount, new string[(i + 1)]);
					fs_ExtraTaxAmtBilledToDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraTaxAmtBilledToDate, new string[(i + 1)]);
					fs_ExtraExpAmountBilledToDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraExpAmountBilledToDate, new string[(i + 1)]);
					fs_ExtraExpTaxAmtBilledToDate = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(fs_ExtraExpTaxAmtBilledToDate, new string[(i + 1)]);

					// Every slot field is given its default before the project data is read. Later
					// steps can then convert the amount strings with ToDecimal without meeting an
					// empty value, apart from the fields that default to "".
					fs_Grp[i] = "";
					fs_ProjID[i] = "";
					fs_Description[i] = "";
					fs_ConType[i] = "";
					fs_ConAmt[i] = "";
					// A null DueDate leaves the slot's due date empty. Otherwise the value is
					// formatted with the VB "Short Date" style of the current culture.
					if (Information.IsDBNull(row["DueDate"]))
					{
						fs_DueDate[i] = "";
					}
					else
					{
						fs_DueDate[i] = Strings.Format(row["DueDate"], "Short Date");
					}
					fs_VenServiceAmt[i] = "0";
					fs_VenServiceTaxAmt[i] = "0";
					fs_VenExpAmt[i] = "0";
					fs_VenExpTaxAmt[i] = "0";
					fs_HasRules[i] = "-1";
					fs_WUD[i] = "1";
					fs_ActualServiceAmt[i] = "0";
					fs_Memo2[i] = "";
					fs_PONum[i] = "";
					fs_TermID[i] = "";
					fs_CurID[i] = "";
					fs_AmtBilled[i] = "0";
					fs_AmtPaid[i] = "0";
					fs_AmtOwed[i] = "0";
					fs_Hrs[i] = "";
					fs_AmtBillable[i] = "";
					fs_Exp[i] = "";
					fs_Discount[i] = "0";
					fs_Retainer[i] = "0";
					fs_AmtNextDue[i] = "";
					fs_Bill[i] = "0";
					fs_Joint[i] = "";
					fs_ClientID[i] = "";
					fs_ProjMgr[i] = "";
					fs_Row[i] = "";
					fs_BillSched[i] = "0";
					fs_BSDCounter[i] = blankguid;
					fs_Memo[i] = "";
					fs_RetPaid[i] = "0";
					fs_RetApply[i] = "0";
					fs_RetAvail[i] = "0";
					fs_ClientRetAvail[i] = "0";
					fs_ExtraAmount[i] = "0";
					fs_ExtraAmountBilledToDate[i] = "0";
					fs_ServiceAmt[i] = "0";
					fs_ExpAmt[i] = "0";
					fs_ServiceTaxAmt[i] = "0";
					fs_ExpTaxAmt[i] = "0";
					fs_ProjJointFlag[i] = false;
					// The proposed invoice date is today's date in short-date form, not the
					// project's due date.
					fs_InvDate[i] = Strings.FormatDateTime(DateAndTime.Now, DateFormat.ShortDate);
					fs_CliConID[i] = "";
					fs_RetainageAmt[i] = "0";
					fs_retainageTillDate[i] = "0";
					fs_MaxRetainageAmt[i] = "0";
					fs_fixedFee[i] = "0";
					fs_fixedFeeToDate[i] = "0";
					fs_ProjectFixedFee[i] = "0";
					fs_ExcludeServiceLineTaxes[i] = "0";
					fs_ExcludeExpenseLineTaxes[i] = "0";
					fs_ExpensesPartOfContract[i] = "0";
					fs_SkipCustomInvoiceUpdate[i] = "0";
					fs_RetainagePayAmtToDate[i] = "0";
					fs_ExtraTaxAmount[i] = "0";
					fs_ExtraExpAmount[i] = "0";
					fs_ExtraExpTaxAmount[i] = "0";
					fs_ExtraTaxAmtBilledToDate[i] = "0";
					fs_ExtraExpAmountBilledToDate[i] = "0";
					fs_ExtraExpTaxAmtBilledToDate[i] = "0";

					// A blank billing frequency is treated as Monthly for the frequency check
					// below.
					recurr = row["ProjectBillSchedFreq"] + "";
					if (recurr == "")
					{
						recurr = "Monthly";
					}
					// A selection type of -1 lets the project through even when the frequency
					// check says it is not yet due (see the skip branch further down).
					if (!Information.IsDBNull(row["SelectionFlag"]))
					{
						iSelectionType = Convert.ToInt32(row["SelectionFlag"] + "");
					}
					else
					{
						iSelectionType = 0;
					}
					fs_ProjID[i] = pid;
					fs_ProjJointFlag[i] = Conversions.ToBoolean(row["Joint_Invoice"]);
					fs_Description[i] = row["ProjectName"] + "";
					fs_ConType[i] = row["ProjectConType"] + "";
					fs_PONum[i] = row["ProjectPONum"] + "";
					if (!Information.IsDBNull(row["TermID"]))
					{
						fs_TermID[i] = Convert.ToString(row["TermID"]);
					}
					if (!Information.IsDBNull(row["CurrencyID"]))
					{
						fs_CurID[i] = Convert.ToString(row["CurrencyID"]);
					}

					fs_PercentComplete[i] = row["PercentComplete"] + "";
					if (fs_PercentComplete[i] == "")
					{
						fs_PercentComplete[i] = "0";
					}
					// If ProjectConAmt is null, fs_ConAmt stays "", and the cap step for
					// "Recurring With Cap" then converts that empty string.
					if (!Information.IsDBNull(row["ProjectConAmt"]))
					{
						fs_ConAmt[i] = Conversions.ToDouble(row["ProjectConAmt"] + "").ToString();
					}
					fs_MainServiceTax[i] = row["MainServiceTax"] + "";
					if (fs_MainServiceTax[i] == "")
					{
						fs_MainServiceTax[i] = "0";
					}
					fs_MainExpenseTax[i] = row["MainExpenseTax"] + "";
					if (fs_MainExpenseTax[i] == "")
					{
						fs_MainExpenseTax[i] = "0";
					}
					fs_Hrs[i] = "0";
					fs_AmtBillable[i] = "0";
					fs_Exp[i] = "0";
					// The recurring amount is the starting next-due figure. Later steps may
					// multiply it by the number of elapsed periods, replace it from the billing
					// schedule, cap it or add tax to it.
					if (!Information.IsDBNull(row["ProjectBillSchedRecurrAmt"]))
					{
						fs_AmtNextDue[i] = Conversions.ToDouble(row["ProjectBillSchedRecurrAmt"] + "").ToString();
						if (fs_AmtNextDue[i] == "")
						{
							fs_AmtNextDue[i] = "0";
						}
					}
					else
					{
						fs_AmtNextDue[i] = "0";
					}
					fs_ClientID[i] = row["ClientID"] + "";
					fs_CliConID[i] = row["CliConID"] + "";
					fs_ProjMgr[i] = row["EmployeeID"] + "";
					fs_Row[i] = i.ToString();

					// A DBNull FixedFee is stored as "0"; any other value is stored as its string
					// form.
					fs_ProjectFixedFee[i] = Information.IsDBNull(row["FixedFee"]) ? "0" : Conversions.ToString(row["FixedFee"]);
					// Totals of invoiced amounts, payments, the service, expense, tax and extra
					// amounts, and retainage for this project. Rows with invoice number '0' and
					// late-fee invoices are left out.
					strDue = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.TransactionInvBillAmt)";
					strDue = strDue + " AS SumOfTransactionInvBillAmt, Sum(TransactionPayAmtApplied) AS AmtPaid, ";
					strDue = strDue + " SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, ";
					strDue = strDue + " SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, ";
					strDue = strDue + " SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, ";
					strDue = strDue + " SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, ";
					strDue = strDue + " SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, ";
					strDue = strDue + " Sum(TransactionTable.PRA) AS SumOfInvRetainerAmtApplied,";
					strDue = strDue + " Sum(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate,";
					strDue = strDue + " Sum(TransactionTable.RetainageAmount) AS SumRetainageAmountToDate,";
					strDue = strDue + " Sum(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate,";
					strDue = strDue + " Sum(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate,";
					strDue = strDue + " Sum(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate,";
					strDue = strDue + " Sum (TransactionTable.ExpAmt) As ExpAmtBilledToDate ";
					strDue = strDue + " From TransactionTable ";
					strDue = strDue + " WHERE TransactionTable.TransactionInvNum <> '0' ";
					strDue = strDue + " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0)";
					strDue = strDue + " GROUP BY TransactionTable.ProjectID";
					// Single quotes in the project ID are doubled so the literal stays well formed
					// inside the HAVING clause.
					strDue = strDue + " HAVING (((TransactionTable.ProjectID)= '" + pid.Replace("'", "''") + "'));";

					oCommand.CommandText = strDue;
					OleDbDataReader rDataReader;
					rDataReader = oCommand.ExecuteReader();
					// The query groups by ProjectID and filters to one ID, so the loop reads at
					// most one row. With no history, the slot keeps its "0" defaults, including
					// AmtOwed.
					while (rDataReader.Read())
					{
						if (!Information.IsDBNull(rDataReader["SumOfTransactionInvBillAmt"]))
						{
							fs_AmtBilled[i] = Conversions.ToString(rDataReader["sumoftransactionInvBillAmt"]) + "";
						}
						if (!Information.IsDBNull(rDataReader["ServiceAmtBilledtoDate"]))
						{
							fs_ServiceAmtBilledtoDate[i] = Conversions.ToString(rDataReader["ServiceAmtBilledtoDate"]) + "";
						}
						if (!Information.IsDBNull(rDataReader["ServiceTaxAmtBilledtoDate"]))
						{
							fs_ServiceTaxAmtBilledtoDate[i] = Conversions.ToString(rDataReader["ServiceTaxAmtBilledtoDate"]) + "";
						}
						if (!Information.IsDBNull(rDataReader["ExpTaxAmtBilledToDate"]))
						{
							fs_ExpTaxAmtBilledToDate[i] = Conversions.ToString(rDataReader["ExpTaxAmtBilledToDate"]) + "";
						}
						// When there is no expense tax total, the value is forced to "0" so later
						// decimal conversions of this slot succeed.
						if (string.IsNullOrEmpty(fs_ExpTaxAmtBilledToDate[i]))
						{
							fs_ExpTaxAmtBilledToDate[i] = "0";
						}
						//ExtraAmountBilledToDate
						if (!Information.IsDBNull(rDataReader["ExtraAmountBilledToDate"]))
						{
							fs_ExtraAmountBilledToDate[i] = Conversions.ToString(rDataReader["ExtraAmountBilledToDate"]) + "";
						}
						//ExtraTaxAmtBilledToDate
						if (!Information.IsDBNull(rDataReader["ExtraTaxAmtBilledToDate"]))
						{
							fs_ExtraTaxAmtBilledToDate[i] = Conversions.ToString(rDataReader["ExtraTaxAmtBilledToDate"]) + "";
						}
						//ExtraExpAmountBilledToDate
						if (!Information.IsDBNull(rDataReader["ExtraExpAmountBilledToDate"]))
						{
							fs_ExtraExpAmountBilledToDate[i] = Conversions.ToString(rDataReader["ExtraExpAmountBilledToDate"]) + "";
						}
						//ExtraExpTaxAmtBilledToDate
						if (!Information.IsDBNull(rDataReader["ExtraExpTaxAmtBilledToDate"]))
						{
							fs_ExtraExpTaxAmtBilledToDate[i] = Conversions.ToString(rDataReader["ExtraExpTaxAmtBilledToDate"]) + "";
						}
						if (!Information.IsDBNull(rDataReader["MSTBilledToDate"]))
						{
							fs_MSTBilledToDate[i] = Conversions.ToString(rDataReader["MSTBilledToDate"]) + "";
						}
						if (!Information.IsDBNull(rDataReader["METBilledToDate"]))
						{
							fs_METBilledToDate[i] = Conversions.ToString(rDataReader["METBilledToDate"]) + "";
						}
						if (!Information.IsDBNull(rDataReader["AmtPaid"]))
						{
							fs_AmtPaid[i] = rDataReader["AmtPaid"] + "";
						}
						if ((Information.IsDBNull(rDataReader["sumofInvRetainerAmtApplied"])) == false)
						{
							fs_RetApply[i] = rDataReader["sumofInvRetainerAmtApplied"] + "";
						}
						if ((Information.IsDBNull(rDataReader["SumRetainageAmountToDate"])) == false)
						{
							fs_retainageTillDate[i] = rDataReader["SumRetainageAmountToDate"] + "";
						}
						else
						{
							fs_retainageTillDate[i] = "0";
						}

						if (!Information.IsDBNull(rDataReader["ExpAmtBilledToDate"]))
						{
							fs_ExpAmtBilledtoDate[i] = Conversions.ToString(rDataReader["ExpAmtBilledToDate"]);
						}

						if (string.IsNullOrEmpty(fs_ExpAmtBilledtoDate[i]))
						{
							fs_ExpAmtBilledtoDate[i] = "0";
						}
						// Amount owed is billed minus paid. For example, 1200 billed and 800 paid
						// gives 400.
						fs_AmtOwed[i] = (Conversions.ToDecimal(fs_AmtBilled[i]) - Conversions.ToDecimal(fs_AmtPaid[i])).ToString();
					}
					rDataReader.Close();

					// Payments recorded on rows whose invoice number is '0' are summed as retainer
					// paid for the project.
					strDue = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid From TransactionTable ";
					strDue = strDue + " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID";
					strDue = strDue + " HAVING (((TransactionTable.ProjectID)= '" + pid.Replace("'", "''") + "'));";
					oCommand.CommandText = strDue;
					rDataReader = oCommand.ExecuteReader();
					fs_RetPaid[i] = "0";
					while (rDataReader.Read())
					{
						fs_RetPaid[i] = rDataReader["RetPaid"] + "";
					}
					rDataReader.Close();
					// A row whose RetPaid sum is null yields "", which is turned back into "0"
					// before the subtraction.
					if (fs_RetPaid[i] == "")
					{
						fs_RetPaid[i] = "0";
					}
					// Project retainer available is retainer paid minus retainer applied on
					// invoices. For example, 1000 paid and 250 applied leaves 750.
					fs_RetAvail[i] = (Conversions.ToDecimal(fs_RetPaid[i]) - Conversions.ToDecimal(fs_RetApply[i])).ToString();
					//  Get client available retainer amount
					fs_ClientRetAvail[i] = (gf_GetClientRetainerPaid(fs_ClientID[i]) - gf_GetClientRetainerApplied(fs_ClientID[i])).ToString();
					//  Get Latest date of invoices or invoice receipts applied
					strDue = "SELECT Max(TransactionTable.InvoiceDate) AS TDate, TransactionTable.ProjectID";
					strDue = strDue + " From TransactionTable Where ((((TransactionTable.TransactionInvBillAmt) > 0))";
					strDue = strDue + " OR (TransactionTable.InvRetainerAmtApplied > 0))";
					strDue = strDue + " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) ";
					strDue = strDue + " GROUP BY TransactionTable.ProjectID HAVING (((TransactionTable.ProjectID)='" + pid.Replace("'", "''") + "'));";
					if (dsTemp.Tables["Reccurring"] != null)
					{
						dsTemp.Tables["Reccurring"].Clear();
					}
					da.SelectCommand.CommandText = strDue;
					da.Fill(dsTemp, "Reccurring");
					// The due check runs only when AlwaysInBR equals 0. Projects always shown in
					// review skip it and are never marked as not due here.
					if (Operators.ConditionalCompareObjectEqual(dsTemp.Tables["Temp"].Rows[ctr]["AlwaysInBR"], "0", false))
					{
						int rCtr;

						// A project with no qualifying invoice gets no row here, so the loop does
						// not run and the project is treated as due.
						for (rCtr = 0; rCtr <= dsTemp.Tables["Reccurring"].Rows.Count - 1; rCtr++)
						{
							var row2 = dsTemp.Tables["Reccurring"].Rows[rCtr];

							if (!Information.IsDBNull(row2["TDate"]))
							{
								// DateDiff in VB counts calendar boundaries crossed, not full
								// periods. For example, Jan 31 to Feb 1 gives a MonthDiff of 1 but
								// a DayDiff of 1.
								DayDiff = Convert.ToInt16(DateAndTime.DateDiff(DateInterval.Day, Conversions.ToDate(row2["TDate"]), DateAndTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1));
								MonthDiff = Convert.ToInt16(DateAndTime.DateDiff(DateInterval.Month, Conversions.ToDate(row2["TDate"]), DateAndTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1));
								YearDiff = Convert.ToInt16(DateAndTime.DateDiff(DateInterval.Year, Conversions.ToDate(row2["TDate"]), DateAndTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1));
							}
							// Each frequency has a minimum gap below which the project is skipped.
							// Between that gap and a second threshold, one period's amount is
							// kept; beyond the second threshold, the amount is multiplied by the
							// number of whole periods elapsed.
							switch (recurr)
							{
								case "Weekly":
									{
										if (DayDiff < 7)
										{
											bSkip = true;
										}
										else if (DayDiff > 14)
										{
											// Example: DayDiff 22 gives integer 22/7 = 3, so a
											// weekly amount of 100 becomes 300. A DayDiff from 7
											// to 14 keeps the single 100.
											fs_AmtNextDue[i] = (Conversion.Int(DayDiff / 7) * Convert.ToDouble(Conversions.ToDecimal(fs_AmtNextDue[i]))).ToString();
										}
									}
									break;
								case "Biweekly":
									{
										if (DayDiff < 14)
										{
											bSkip = true;
										}
										else if (DayDiff > 28)
										{
											// Example: DayDiff 45 gives 45/14 = 3 with integer
											// division, so three biweekly amounts are billed.
											fs_AmtNextDue[i] = (Conversion.Int(DayDiff / 14) * Convert.ToDouble(Conversions.ToDecimal(fs_AmtNextDue[i]))).ToString();
										}
									}
									break;
								case "Semimonthly":
									{
										if (DayDiff < 15)
										{
											bSkip = true;
										}
										else if (MonthDiff >= 1)
										{
											// Semimonthly doubles the month count. For example, a
											// DayDiff of 40 with a MonthDiff of 1 bills 2 × the
											// amount. A DayDiff of 15 or more with a MonthDiff of
											// 0 keeps a single amount.
											fs_AmtNextDue[i] = ((decimal)(Conversion.Int(MonthDiff * 2)) * Conversions.ToDecimal(fs_AmtNextDue[i])).ToString();
										}
									}
									break;
								case "Monthly":
									{
										if (MonthDiff < 1)
										{
											bSkip = true;
										}
										else if (MonthDiff >= 2)
										{
											// Example: MonthDiff 3 bills 3 × the amount. A
											// MonthDiff of exactly 1 keeps the single amount.
											fs_AmtNextDue[i] = ((decimal)(Conversion.Int(MonthDiff)) * Conversions.ToDecimal(fs_AmtNextDue[i])).ToString();
										}
									}
									break;
								case "Bimonthly":
									{
										if (MonthDiff < 2)
										{
											bSkip = true;
										}
										else if (MonthDiff >= 4)
										{
											// Example: MonthDiff 5 gives 5/2 = 2 with integer
											// division, so two bimonthly amounts are billed.
											fs_AmtNextDue[i] = (Conversion.Int(MonthDiff / 2) * Convert.ToDouble(Conversions.ToDecimal(fs_AmtNextDue[i]))).ToString();
										}
									}
									break;
								case "Quarterly":
									{
										if (MonthDiff < 3)
										{
											bSkip = true;
										}
										else if (MonthDiff >= 6)
										{
											// Example: MonthDiff 7 gives 7/3 = 2, so two quarterly
											// amounts; 3 to 5 months keeps one.
											fs_AmtNextDue[i] = (Conversion.Int(MonthDiff / 3) * Convert.ToDouble(Conversions.ToDecimal(fs_AmtNextDue[i]))).ToString();
										}
									}
									break;
								case "Semi-Annually":
									{
										if (MonthDiff < 6)
										{
											bSkip = true;
										}
										else if (MonthDiff >= 12)
										{
											fs_AmtNextDue[i] = (Conversion.Int(MonthDiff / 6) * Convert.ToDouble(Conversions.ToDecimal(fs_AmtNextDue[i]))).ToString();
										}
									}
									break;
								case "Annually":
									{
										if (MonthDiff < 12)
										{
											bSkip = true;
										}
										else if (MonthDiff >= 24)
										{
											// Example: MonthDiff 30 gives 30/12 = 2 annual
											// amounts; 12 to 23 months keeps one.
											fs_AmtNextDue[i] = (Conversion.Int(MonthDiff / 12) * Convert.ToDouble(Conversions.ToDecimal(fs_AmtNextDue[i]))).ToString();
										}
									}
									break;
								default:
									{
										// Any frequency not listed above, such as a misspelled
										// value, marks the project as not due.
										bSkip = true;
									}
									break;
							}
							if (bSkip)
							{
								// Stops at the first row that marks the project as not due; with
								// the grouped query there is only one row anyway.
								break;
							}
						}
					}

					// For a due project, the billing-schedule lookup may override the next-due and
					// retainer values. Any exception inside it is swallowed, leaving the values
					// computed so far in place.
					if (!bSkip)
					{
						// Continue to get billing schedule details and override amtnextdue if billing schedule
						// present for this project
						try
						{
							// The schedule lookup runs only for contract types other than the
							// three recurring ones, meaning projects that qualified through
							// SelectionFlag or AlwaysInBR.
							if (!(fs_ConType[i] == "Recurring" | fs_ConType[i] == "Recurring With Cap" | fs_ConType[i] == "Recurring + Expense"))
							{
								strSQL = "SELECT BSDCounter, BSDAmount, BSDInclExp, BSDRetainerAppliedAmt,BSShowNotesonInv, BSDNotes, calc_BSDNetBill ";
								strSQL = strSQL + "FROM BillingScheduleDetail ";
								strSQL = strSQL + "WHERE (ProjectID = '" + fs_ProjID[i].Replace("'", "''") + "') ";
								strSQL = strSQL + "AND (TransactionID IS NULL) ";
								strSQL = strSQL + "ORDER BY BSDBillNum;";

								DataTable rstTemp = new DataTable();
								OleDbConnection cnTemp;
								cnTemp = (OleDbConnection)Session["cnGlobal"];
								// Only the first unbilled schedule line by BSDBillNum is used (the
								// row with no TransactionID).
								rstTemp = RenneLin.mdlGProc.gf_GetDataTable(ref cnTemp, strSQL, Convert.ToInt32(1), Convert.ToInt32(10), Convert.ToInt32(Session["MaximumRecords"]), true);
								if ((rstTemp != null) && rstTemp.Rows.Count > 0)
								{
									fs_HasRules[i] = "-1";
									fs_BillSched[i] = Convert.ToString(true);
									decimal retAmt;
									decimal netBill;
									retAmt = Convert.ToDecimal(Interaction.IIf(rstTemp.Rows[0]["BSDRetainerAppliedAmt"] + "" == "", "0", rstTemp.Rows[0]["BSDRetainerAppliedAmt"] + ""));
									netBill = Convert.ToDecimal(Interaction.IIf(rstTemp.Rows[0]["calc_BSDNetBill"] + "" == "", "0", rstTemp.Rows[0]["calc_BSDNetBill"] + ""));
									// Retainer applied is limited to the project balance plus the
									// client balance, and any shortfall is billed. For example, a
									// line retainer of 500 against 300 available gives a retainer
									// of 300 and next due of netBill + 200.
									if ((retAmt > (Convert.ToDecimal(fs_RetAvail[i]) + Convert.ToDecimal(fs_ClientRetAvail[i]))))
									{
										fs_Retainer[i] = (Convert.ToDecimal(fs_RetAvail[i]) + Convert.ToDecimal(fs_ClientRetAvail[i])).ToString();
										fs_AmtNextDue[i] = (netBill + (retAmt - Convert.ToDecimal(fs_Retainer[i]))).ToString();
									}
									else
									{
										fs_Retainer[i] = retAmt.ToString();
										fs_AmtNextDue[i] = netBill.ToString();
									}
									fs_BSDCounter[i] = (Guid)(rstTemp.Rows[0]["BSDCounter"] ?? blankguid);
									if (!Information.IsDBNull(rstTemp.Rows[0]["BSShowNotesonInv"]))
									{
										// The line's notes become the memo only when
										// BSShowNotesonInv equals -1.
										if (Operators.ConditionalCompareObjectEqual(rstTemp.Rows[0]["BSShowNotesonInv"], -1, false))
											fs_Memo[i] = rstTemp.Rows[0]["BSDNotes"] + "";
									}
								}
							}
						}
						catch (Exception exc)
						{
						}
					}
					else if (iSelectionType != -1)
					{
						// A project that is not due and lacks selection type -1 is dropped. Its
						// arrays stay grown, but fp_AddData is not called for it.
						bSkip = false;
						continue;
					}
					// When not due but selected with -1, the flag is cleared and the project falls
					// through to the cap and tax steps without the schedule override.
					bSkip = false;
					// The cap trims next due so that billed plus next due does not exceed the
					// contract amount. For example, a cap of 10000 with 9500 billed and 1000 due
					// becomes 500.
					if (fs_ConType[i] == "Recurring With Cap" && (Conversions.ToDecimal(fs_AmtNextDue[i]) + Conversions.ToDecimal(fs_AmtBilled[i])) > Conversions.ToDecimal(fs_ConAmt[i]))
					{
						fs_AmtNextDue[i] = (Conversions.ToDecimal(fs_ConAmt[i]) - Conversions.ToDecimal(fs_AmtBilled[i])).ToString();
					}

					//'Calculate Tax Amount
					fs_ServiceAmt[i] = fs_AmtNextDue[i];
					// The service tax base is the next-due amount plus fs_ServiceTaxAmt, which is
					// still at its "0" default in this method.
					decimal totalNextDueServiceAmount = Conversions.ToDecimal(fs_ServiceAmt[i]) + Conversions.ToDecimal(fs_ServiceTaxAmt[i]);
					// fs_ExpAmt and fs_ExpTaxAmt are still "0" here, so the expense tax computed
					// from this base is zero for these slots.
					decimal totalNextDueExpenseAmount = Conversions.ToDecimal(fs_ExpAmt[i]) + Conversions.ToDecimal(fs_ExpTaxAmt[i]);
					//'apply the Main tax to the invoices according to the client security

					string serviceTax = ((Conversions.ToDouble(fs_MainServiceTax[i]) / 100) * Convert.ToDouble(totalNextDueServiceAmount)).ToString();
					// The tax is the main tax percentage of its base. For example, 8.25 percent on
					// a service base of 1000 gives 82.5.
					string expenseTax = ((Conversions.ToDouble(fs_MainExpenseTax[i]) / 100) * Convert.ToDouble(totalNextDueExpenseAmount)).ToString();

					//' if amounts are < 1 cent, make amounts 0 to get rid of 0.01 amounts
					if (Math.Abs(Conversions.ToDouble(serviceTax)) < 0.01)
					{
						// Any computed tax of less than one cent in either direction is treated as
						// zero.
						serviceTax = "0";
					}
					if (Math.Abs(Conversions.ToDouble(expenseTax)) < 0.01)
					{
						expenseTax = "0";
					}

					// '2382 - round the result before user see
					serviceTax = double.Parse(Strings.FormatCurrency(serviceTax, 2), NumberStyles.Currency).ToString();
					expenseTax = double.Parse(Strings.FormatCurrency(expenseTax, 2), NumberStyles.Currency).ToString();
					// Both tax strings were rounded to two decimal places by formatting as
					// currency and parsing back with the currency style; for example, 82.4567
					// becomes 82.46. The rounded taxes are then added to next due.
					fs_AmtNextDue[i] = (Conversions.ToDecimal(fs_AmtNextDue[i]) + Conversions.ToDecimal(serviceTax) + Conversions.ToDecimal(expenseTax)).ToString();

					// The rounded main service and expense tax amounts are stored for the slot
					// after being added into fs_AmtNextDue above.
					fs_MainServiceTaxAmt[i] = double.Parse(Strings.FormatCurrency(serviceTax, 2), NumberStyles.Currency).ToString();
					fs_MainExpenseTaxAmt[i] = double.Parse(Strings.FormatCurrency(expenseTax, 2), NumberStyles.Currency).ToString();

					strSQL = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" + fs_ProjID[i].Replace("'", "''") + "'";
					// The project's MaxRetainageAmt is read fresh by ID and stored as the scalar
					// result string.
					fs_MaxRetainageAmt[i] = RenneLin.mdlGProc.gf_ExecuteQueryScalar(strSQL, (OleDbConnection)Session["cnGlobal"]);

					// All slot values, including the tax amounts and next due, are filled in
					// before index i is handed to the retainage and tax-ceiling helpers. The tax
					// fields and next due are passed by reference so the ceiling helper can change
					// them in place.
					fp_calculateRetainage(i);
					subApplyTaxCeiling(ref fs_MainServiceTaxAmt[i], ref fs_MainExpenseTaxAmt[i], ref fs_AmtNextDue[i]);

					// The project is added only after every step above has finished for slot i.
					fp_AddData(i, true);
				}
			}

			//  Re-Design the grouping logic to take care of reshuffling
			//  of the clients when there are multiple joint projects
			//  of the same plan

			Int16 grpCtr = 1;
			Int16 j;
			Int16 xCtr;
			// Grouping needs at least two rows. It walks indexes 0 to fi_Rows-1 of the fs_ arrays,
			// so fi_Rows must not exceed their length.
			if (fi_Rows > 1)
			{
				for (i = 0; i <= Convert.ToInt16(fi_Rows - 1); i++)
				{
					// The first ungrouped row starts a new group number and pulls every later row
					// with the same ClientID into it. For example, clients A, B, A become groups
					// 1, 2, 1.
					if (fs_Grp[i] == "")
					{
						fs_Grp[i] = grpCtr.ToString();
						for (xCtr = Convert.ToInt16(fi_Rows - 1); xCtr >= Convert.ToInt16(i + 1); xCtr += -1)
						{
							if (fs_ClientID[xCtr] == fs_ClientID[i])
							{
								fs_Grp[xCtr] = grpCtr.ToString();
							}
						}
						grpCtr = Convert.ToInt16(grpCtr + 1);
					}
				}
				// Group numbers are cleared for projects that are not joint invoices. Only joint
				// projects get their number written to the grid's G column.
				for (j = 0; j <= Convert.ToInt16(fi_Rows - 1); j++)
				{
					if (!fs_ProjJointFlag[j])
					{
						fs_Grp[j] = "";
					}
					else
					{
						f_dtBillingReview.Rows[j].BeginEdit();
						f_dtBillingReview.Rows[j]["G"] = fs_Grp[j];
						f_dtBillingReview.Rows[j].EndEdit();
					}
				}
			}
			// Returns after grouping. Any exception earlier goes to the empty catch instead, which
			// stops processing of the remaining projects without reporting.
			return;
		}
		catch (Exception exc)
		{
		}
		finally
		{
			// The finally block runs on both the return and the exception paths. It disposes the
			// dataset, the adapter and the command but leaves the shared session connection open.
			dsTemp.Dispose();
			da.Dispose();
			oCommand.Dispose();
			bSkip = false;
		}
	}
}
