/*
 * Computes a transaction's billing totals and writes them back, works out the next invoice number
 * pattern, and saves project completion percentages, all on the OleDbConnection held in
 * Session["cnGlobal"]. fp_CalcInvTotals reads the project's other invoiced transactions and the
 * Payment table, sorts each row into invoice or payment figures, adds time and expense queries,
 * and stores the results in the matching row of the caller's table through f_daTransaction.
 * subUpdateLastInvNum turns invoice number strings into numbers, takes the largest, and rebuilds
 * the braced pattern in gs_LastInvNum. Each method catches and drops its own exceptions, so
 * callers get no error signal.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Web.UI;
using System.Web.UI.WebControls;


using CrystalDecisions.Shared;
using CrystalDecisions.CrystalReports.Engine;
using System.Web.UI.HtmlControls;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

public partial class Billing_br : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
	/// <summary>
	/// Reads the project's other invoiced transactions and classifies each row. Rows without a
	/// PayID are invoices: they add to the billed total and compete to be the latest invoice. Rows
	/// with a PayID are payment applications: they add retainer and payment amounts by payment
	/// method. The ref parameters are read but never reassigned.
	/// </summary>
	private void fp_CalcInvTotals(ref Guid transaction, ref string project, ref DataTable rsTrans2)
	{

		OleDbDataAdapter da = default(OleDbDataAdapter);
		Guid lastPayID = default(Guid);
		string lastPayDate = null;
		double queryResult = 0;
		DataSet ds = new DataSet();
		OleDbCommand cm = new OleDbCommand();
		// Used only as the Access FORMAT pattern in the non-SQL branch; commas become periods, so
		// "#,##0.00" becomes "#.##0.00".
		string dataFormat = Conversions.ToString(Session["NumberFormat"]).Replace(",", ".");

		try
		{
			double amtBilledToDate = 0;
			double amtPaidToDate = 0;
			double amtCredToDate = 0;
			double amtWROffToDate = 0;
			double amtOwedToDate = 0;
			double calcHoursWorked = 0;
			double calcLastBillAmt = 0;
			double calcLastBillPayAmt = 0;
			string calcLastBillDate = Conversions.ToString(0);
			double calcRetAmtApplied = 0;
			double amtUnbilled = 0;
			string calcLastInvNum = Conversions.ToString(0);

			OleDbCommand withBlock = cm;
			withBlock.CommandType = CommandType.Text;
			withBlock.Connection = (OleDbConnection)Session["cnGlobal"];

			int i = default;
			// Starts as a method that counts as paid, in case the first payment row finds no
			// Payment match.
			string payMethod = "5";

			calcLastInvNum = Conversions.ToString(0);
			// These early dates act as a floor, so the first real invoice or payment date compares
			// as later.
			string latestPaidDate = "1/1/1800";
			string latestInvDate = "1/1/1800";
			// Stays empty unless an invoice row is found; the write at the end checks for this.
			calcLastBillDate = "";

			string mySQL = "SELECT PayID, PayMethod, PayDate FROM Payment;";

			da = new OleDbDataAdapter(mySQL, (OleDbConnection)Session["cnGlobal"]);
			// The whole Payment table is loaded once and searched in memory per PayID, not queried
			// per row.
			da.Fill(ds, "Payment");

			mySQL = "SELECT * FROM TransactionTable";
			mySQL = mySQL + " WHERE ProjectID = ? And ";
			// Leaves out the transaction being calculated (its GUID is wrapped in braces here) and
			// rows whose TransactionInvNum is '0'.
			mySQL = mySQL + "(TransactionID <> '{" + transaction.ToString() + "}') And TransactionInvNum <> '0';";

			cm.CommandText = mySQL;
			cm.Parameters.AddWithValue("@ProjectID", project ?? "");
			da.SelectCommand = cm;
			da.Fill(ds, "Trans");
			// Clearing the parameters lets the later queries on cm run without the ProjectID
			// parameter.
			cm.Parameters.Clear();

			var dbTrans = ds.Tables["Trans"];

			DataRow[] dbRows = null;

			for (i = 0; i <= ds.Tables["Trans"].Rows.Count - 1; i++)
			{
				// A null PayID gives "", which sends the row down the invoice branch.
				string xPayID = (Information.IsDBNull(dbTrans.Rows[i]["PayID"])) ? "" : ((Guid)dbTrans.Rows[i]["PayID"]).ToString();

				if (xPayID == "" | xPayID == "0")
				{
					// Concatenating with "" turns DBNull into "", which is then read as 0.
					string invBillAmt = Conversions.ToString(Operators.ConcatenateObject(dbTrans.Rows[i]["TransactionInvBillAmt"], ""));
					if (invBillAmt == "")
					{
						invBillAmt = "0";
					}
					amtBilledToDate = amtBilledToDate + Conversions.ToDouble(invBillAmt);
					// A row becomes the latest invoice if its date is later, or if its date text
					// equals the current one and its uppercased invoice number sorts at or after
					// the current one by string order. For example, on the same day "A9" sorts
					// after "A10".
					bool isLatestInv = Conversions.ToDate(latestInvDate) < (DateTime)ds.Tables["Trans"].Rows[i]["InvoiceDate"] | ((latestInvDate == Conversions.ToString(ds.Tables["Trans"].Rows[i]["InvoiceDate"])) && Operators.CompareString(Strings.UCase(calcLastInvNum), Strings.UCase(Conversions.ToString(ds.Tables["Trans"].Rows[i]["TransactionInvNum"])), false) <= 0);

					if (isLatestInv)
					{
						calcLastInvNum = Conversions.ToString(dbTrans.Rows[i]["TransactionInvNum"]);
						latestInvDate = Conversions.ToString(dbTrans.Rows[i]["InvoiceDate"]);
						string lastInvBillAmt = Conversions.ToString(Operators.ConcatenateObject(dbTrans.Rows[i]["TransactionInvBillAmt"], ""));
						if (lastInvBillAmt == "")
						{
							lastInvBillAmt = "0";
						}
						calcLastBillAmt = Conversions.ToDouble(lastInvBillAmt);

						calcLastBillDate = latestInvDate;
					}
				}
				else
				{
					string retainerApplied = Conversions.ToString(Operators.ConcatenateObject(dbTrans.Rows[i]["InvRetainerAmtApplied"], ""));
					if (retainerApplied == "")
					{
						retainerApplied = "0";
					}
					// Retainer amounts are summed over payment rows only, never over invoice rows.
					calcRetAmtApplied = calcRetAmtApplied + Conversions.ToDouble(retainerApplied);

					// The Payment lookup runs only when the PayID changes from the previous row,
					// so consecutive rows for one payment reuse payMethod and lastPayDate.
					if (!lastPayID.Equals(dbTrans.Rows[i]["PayID"]))
					{
						lastPayID = (Guid)dbTrans.Rows[i]["PayID"];
						dbRows = ds.Tables["Payment"].Select("PayID = '" + lastPayID.ToString() + "'");

						// When no Payment row matches, payMethod and lastPayDate keep the values from the
						// previous payment, and payMethod starts at "5".
						if (dbRows.Length > 0)
						{
							payMethod = Conversions.ToString(Operators.ConcatenateObject(dbRows[0]["PayMethod"], ""));
							if (payMethod == "")
							{
								payMethod = "5";
							}

							lastPayDate = Conversions.ToString(dbRows[0]["PayDate"]);
						}
					}
					// Ties go to the later row: a payment dated on or after the latest seen so far
					// replaces it, and calcLastBillPayAmt takes that row's applied amount.
					if (DateTime.Compare(Conversions.ToDate(latestPaidDate), Conversions.ToDate(lastPayDate)) <= 0)
					{
						latestPaidDate = lastPayDate;

						lastPayID = (Guid)dbTrans.Rows[i]["PayID"];
						calcLastBillPayAmt = Conversions.ToDouble(dbTrans.Rows[i]["TransactionPayAmtApplied"]);
					}

					string payApplied = Conversions.ToString(Operators.ConcatenateObject(dbTrans.Rows[i]["TransactionPayAmtApplied"], ""));
					if (payApplied == "")
					{
						payApplied = "0";
					}

					// Methods 1, 2, 5, 7, 8, 9, A and 6 count as paid, 3 as credit and 4 as
					// write-off. Any other code adds to no total; for example, 100 applied with
					// method "3" adds 100 to amtCredToDate.
					if ((Operators.CompareString(payMethod, "1", false) == 0) | (Operators.CompareString(payMethod, "2", false) == 0) | (Operators.CompareString(payMethod, "5", false) == 0) |
						(Operators.CompareString(payMethod, "7", false) == 0) | (Operators.CompareString(payMethod, "8", false) == 0) | (Operators.CompareString(payMethod, "9", false) == 0) | (Operators.CompareString(payMethod, "A", false) == 0))
					{
						amtPaidToDate = amtPaidToDate + Conversions.ToDouble(payApplied);
					}
					else if (Operators.CompareString(payMethod, "3", false) == 0)
					{
						amtCredToDate = amtCredToDate + Conversions.ToDouble(payApplied);
					}
					else if (Operators.CompareString(payMethod, "4", false) == 0)
					{
						amtWROffToDate = amtWROffToDate + Conversions.ToDouble(payApplied);
					}
					else if (Operators.CompareString(payMethod, "6", false) == 0)
					{
						amtPaidToDate = amtPaidToDate + Conversions.ToDouble(payApplied);
					}
				}
			}
			dbTrans = null;
			// Example: billed 1000, paid 600, credited 50 and written off 25 leaves 325 owed.
			amtOwedToDate = amtBilledToDate - (amtPaidToDate + amtCredToDate + amtWROffToDate);

			// Sums hours for this transaction's time entries whose TEBillStatus is 'P'.
			mySQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours ";
			mySQL += "From Timeentry ";
			mySQL = mySQL + "WHERE (((TimeEntry.TransactionID)= '" + transaction.ToString() + "') AND ";
			mySQL += "((TimeEntry.TEBillStatus)='P'));";

			//    set total hours worked
			cm.CommandText = mySQL;
			if (!Information.IsDBNull(cm.ExecuteScalar()))
			{
				// The summed hours keep their fractional part, so 7.5 hours stays 7.5 when it
				// reaches calcHoursWorked.
				queryResult = Conversions.ToDouble(cm.ExecuteScalar());
			}

			calcHoursWorked = 0;
			if (!Information.IsDBNull(queryResult))
			{
				calcHoursWorked = queryResult;
			}
			else
			{
				calcHoursWorked = 0;
			}

			// With SQL Server, each line's WUD*hours*rate is cast and rounded to two decimals
			// before summing; for example, 1 × 1.5 × 80.333 = 120.4995 becomes 120.50. Other
			// providers format each line with dataFormat instead.
			if (Operators.ConditionalCompareObjectEqual(Strings.UCase(Conversions.ToString(Session["gs_DataProvider"])), "SQL", false))
			{
				mySQL = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS Decimal(14,4)),2)) AS AmtBillabletoDate ";
			}
			else
			{
				mySQL = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" + dataFormat + "')) AS AmtBillabletoDate ";
			}
			mySQL += "FROM TimeEntry ";
			mySQL = mySQL + "WHERE (((TimeEntry.TransactionID)= '" + transaction.ToString() + "') AND ";
			mySQL += "((TimeEntry.TEBillStatus)='P'));";

			cm.CommandText = mySQL;
			if (!System.Convert.IsDBNull(cm.ExecuteScalar()))
			{
				// The billable amount is rounded to two decimals, so cents are kept:
				// 123.45 stays 123.45.
				queryResult = Math.Round(Conversions.ToDouble(cm.ExecuteScalar()), 2, MidpointRounding.AwayFromZero);
				amtUnbilled = queryResult;
			}
			else
			{
				amtUnbilled = 0;
			}

			// Charges on expense entries marked 'P' are added to the unbilled time amount.
			mySQL = "SELECT SUM(ELChgAmt) AS AmtBillabletoDate ";
			mySQL += "From ExpenseLog ";
			mySQL = mySQL + "WHERE (((ExpenseLog.TransactionID)= '" + transaction.ToString() + "') AND ";
			mySQL += "((ExpenseLog.ElBilled)='P'));";

			// cm.CommandText is set to the expense query before the scalar read.
			cm.CommandText = mySQL;
			if (!System.Convert.IsDBNull(cm.ExecuteScalar()))
			{
				queryResult = Conversions.ToDouble(cm.ExecuteScalar());
				amtUnbilled = amtUnbilled + queryResult;
			}

			// The results go only into the caller's row whose TransactionID matches; with no
			// match, nothing is written or saved.
			dbRows = rsTrans2.Select("TransactionID = '" + transaction.ToString() + "'");
			if (dbRows.Length > 0)
			{

				// Update Transaction table with critical columns.
				dbRows[0]["calcAmtBilledtoDate"] = amtBilledToDate;
				dbRows[0]["calcAmtPaidtoDate"] = amtPaidToDate;
				dbRows[0]["calcAmtCreditedtoDate"] = amtCredToDate;
				dbRows[0]["calcAmtWriteOfftoDate"] = amtWROffToDate;

				// The first Update pushes the four to-date totals through f_daTransaction; the
				// second pushes the remaining columns set after it.
				f_daTransaction.Update(rsTrans2);

				dbRows[0]["calcAmtOwedToDate"] = amtOwedToDate;
				dbRows[0]["calcHoursWorked"] = calcHoursWorked;
				dbRows[0]["calcLastBillAmt"] = calcLastBillAmt;
				dbRows[0]["calcLastBillPayAmt"] = calcLastBillPayAmt;

				// Without any invoice row, calcLastBillDate is left as it was in the row.
				if (Operators.CompareString(calcLastBillDate, "", false) != 0)
				{
					dbRows[0]["calcLastBillDate"] = Conversions.ToDate(calcLastBillDate);
				}
				dbRows[0]["calcTotRetAmtApplied"] = calcRetAmtApplied;
				dbRows[0]["calcLastBillInvNum"] = calcLastInvNum;

				f_daTransaction.Update(rsTrans2);
			}
		}
		catch (Exception ex)
		{
			// Any failure is dropped silently, so the row may be left unsaved, or saved with only
			// the first four totals if the first Update already ran.
			ProjectData.SetProjectError(ex);
			Exception exc = ex;
			ProjectData.ClearProjectError();
		}
		finally
		{
			ds.Dispose();
			da.Dispose();

			da = null;

		}


	}

	/// <summary>
	/// Needs at least one entry, since the maximum starts from element 0. All-digit numbers convert
	/// directly. Mixed numbers keep the run of digits found by scanning outward from the middle,
	/// and any that fail to convert count as 0.
	/// </summary>
	private void subUpdateLastInvNum(string[] strInv)
	{
		long[] myLongArray = new long[strInv.GetUpperBound(0) + 1];
		int i;
		bool chkNum = false;
		int iPos, jPos, kPos, lPos = 0;
		int iPos1 = default;
		int jPos1 = default;
		Exception exc;

		try
		{
			int loopTo = strInv.GetUpperBound(0);
			for (i = 0; i <= loopTo; i++)
			{
				chkNum = false;
				// check to see if the invoice number has letters
				int loopTo1 = strInv[i].Length - 1;
				for (iPos = 0; iPos <= loopTo1; iPos++)
				{
					jPos = Strings.Asc(strInv[i].Substring(iPos, 1));
					// Character codes 48 to 57 are '0' to '9'; any other character marks the
					// number as mixed.
					if (jPos < 48 | jPos > 57)
					{
						chkNum = true;
						break;
					}
				}
				// if the invoice number contains only numbers we can skip the remaining steps
				if (chkNum == false)
				{
					// convert the invoice number to numeric and update the array;
					myLongArray[i] = Convert.ToInt64(strInv[i].Trim());
				}
				else
				{
					// compute the mid-point in the invoice number;
					iPos1 = checked((int)System.Math.Round((strInv[i].Length - 1) / 2d));
					// parse the beginning of the invoice number for the right-most letter;
					jPos1 = -1;
					// Example "AB1234CD": the midpoint rounds to 4. The left scan stops at 'B'
					// (index 1) and the right scan at 'C' (index 6), so the digits taken start at
					// 2 with length 4, giving "1234".
					for (jPos = iPos1; jPos >= 0; jPos += -1)
					{
						kPos = Strings.Asc(strInv[i].Substring(jPos, 1));
						if (kPos < 48 | kPos > 57)
						{
							// record the location and exit this loop;
							jPos1 = jPos;
							break;
						}
					}

					// parse the end of the invoice number for the left-most letter;
					lPos = 0;
					int loopTo2 = strInv[i].Length - 1;
					for (jPos = iPos1; jPos <= loopTo2; jPos++)
					{
						kPos = Strings.Asc(strInv[i].Substring(jPos, 1));
						if (kPos < 48 | kPos > 57)
						{
							// record the location and exit this loop;
							lPos = jPos;
							break;
						}
					}
					// jPos1 stays -1 when no letter is found left of the mid-point, so the
					// digits start at the beginning of the number.
					jPos1 = checked(jPos1 + 1);
					// When the right scan finds its letter at or before the digits' start, the
					// digits run to the end. For "INV123", the midpoint is 2 ('V'), both scans
					// stop there, the start becomes 3, and lPos becomes 6, giving "123".
					if (lPos < jPos1)
					{
						lPos = strInv[i].Length;
					}

					if (lPos < jPos1)
					{
						myLongArray[i] = 0;
					}
					else
					{
						// extract the selected numbers, convert to numeric and update the array;
						try
						{
							myLongArray[i] = Convert.ToInt64(strInv[i].Substring(jPos1, checked(lPos - jPos1)));
						}
						catch (Exception ex)
						{
							// Text that will not convert becomes 0. For "12AB", both scans stop at
							// 'A', the slice is "B", and the entry becomes 0.
							ProjectData.SetProjectError(ex);
							exc = ex;
							myLongArray[i] = 0;
							// if an error occurs change the number to zero;
							ProjectData.ClearProjectError();
						}
					}
				}
			}

			// Increment the LastInvNum field correctly

			long theMax = myLongArray[0];

			int loopTo3 = myLongArray.GetUpperBound(0);
			for (jPos = 0; jPos <= loopTo3; jPos++)
			{
				if (theMax < myLongArray[jPos])
				{
					theMax = myLongArray[jPos];
				}
			}

			string myPrefix = null;
			short myPlaceholders;
			string myline = null;
			string mysuffix = null;

			int iNext = default;

			// gs_LastInvNum holds prefix{digits}suffix; for example, "INV-{0042}-X" splits into
			// "INV-", "0042" and "-X".
			int iCurr = RenneLin.mdlGProc.gs_LastInvNum.IndexOf("{");
			if (iCurr >= 0)
			{
				iNext = RenneLin.mdlGProc.gs_LastInvNum.IndexOf("}", iCurr);
				if ((iNext > 0) & (iNext > iCurr))
				{
					myPrefix = RenneLin.mdlGProc.gs_LastInvNum.Substring(0, iCurr);
					myline = RenneLin.mdlGProc.gs_LastInvNum.Substring(iCurr + 1, iNext - iCurr - 1);
					mysuffix = RenneLin.mdlGProc.gs_LastInvNum.Substring(iNext + 1);
				}
			}
			// A larger maximum replaces the braced number, left-padded with zeros to the old
			// width: 57 against "0042" gives "{0057}". Otherwise the pattern is rebuilt unchanged.
			if (theMax > Conversions.ToLong(myline))
			{
				string myholders = "";
				myPlaceholders = System.Convert.ToInt16(myline.Length - System.Convert.ToString(theMax).Length);
				// If the new number is wider than the old one, the count is zero or negative and
				// no zeros are added: 12345 against "0042" gives "{12345}".
				int loopTo4 = (short)(myPlaceholders - 1);
				for (iPos1 = 0; iPos1 <= loopTo4; iPos1++)
				{
					myholders = myholders + "0";
				}

				myline = myPrefix + "{" + myholders + theMax.ToString() + "}" + mysuffix;
			}
			else
			{
				myline = myPrefix + "{" + myline + "}" + mysuffix;
			}

			// The rebuilt pattern is stored under the "INV" key.
			RenneLin.mdlGProc.gp_UpdateInvoiceNum(Session, "INV", myline);

		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			ProjectData.ClearProjectError();
		}
		finally
		{
		}

	}

	//=======================================================================
	//= Update the Project table with the project percentages.
	//=
	private void UpdateProjectPercentages()
	{
		// Walks the parallel arrays fs_ProjID and fs_PercentComplete from index 0, running one
		// UPDATE per entry. It stops at the first blank project ID or after index 2000, so at most
		// 2001 rows are updated.
		try
		{

			short i = 0;
			OleDbCommand cn = new OleDbCommand();

			OleDbCommand withBlock = cn;
			withBlock.Connection = (OleDbConnection)Session["cnGlobal"];
			withBlock.CommandType = CommandType.Text;

			do
			{
				// A blank or whitespace-only ID marks the end of the list.
				if (Operators.CompareString(Strings.Trim(fs_ProjID[i]), "", false) == 0)
				{
					break;
				}
				string mySQL;
				// The percentage and the ProjectID are both passed as parameters.
				mySQL = "UPDATE PROJECT SET PercentComplete = ? WHERE ";
				mySQL = mySQL + "ProjectID = ?;";

				OleDbCommand withBlock1 = cn;
				withBlock1.CommandText = mySQL;
				// OleDb parameters are positional, so they are cleared each pass and added in the
				// order of the ? marks: percentage first, then ProjectID.
				withBlock1.Parameters.Clear();
				// A non-numeric percentage throws here, and the catch then skips every remaining
				// entry.
				withBlock1.Parameters.AddWithValue("@PercentComplete", Convert.ToDouble(fs_PercentComplete[i]));
				withBlock1.Parameters.AddWithValue("@ProjectID", fs_ProjID[i]);
				withBlock1.ExecuteNonQuery();

				i = checked((short)unchecked(i + 1));
			} while (!(i > 2000));
		}
		catch (Exception ex)
		{
			// Updates already executed before a failure stay in the database; the exception is
			// dropped.
			ProjectData.SetProjectError(ex);
			Exception exc = ex;
			ProjectData.ClearProjectError();
		}
	}
}
