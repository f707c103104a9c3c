/*
 * Loads billing-schedule rows that have not been invoiced into per-row arrays kept in page fields.
 * It then tags posted time and expense entries with the current session's GUID, works out the next
 * unused invoice number for a project, and responds to edits in the gridBR rows. All database work
 * goes through the OleDb connection stored in Session["cnGlobal"]. Each SQL statement is worded
 * for the SQL provider or for a Jet provider, depending on Session["gs_DataProvider"]. The grid
 * handlers work out the row index from the sender's client ID and pass it to fp_UpdateRowTotals.
 * Closing saves display settings, calls fp_SetLtoN and then runs a client-side navigation script.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.OleDb;
using Jayrock.Json;
using Jayrock.Json.Conversion;
using CrystalDecisions.Web;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using RenneLin;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.IO.Packaging;
using System.Xml.XPath;

namespace Billing
{
    public partial class Billing_br : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
    {

		/// <summary>
		/// strFilter is a WHERE fragment on Project columns. It is pasted into the schedule query
		/// and, when the view-by choice is not the first project label, into each ExpenseLog and
		/// TimeEntry update as a ProjectID subquery. The date range comes from txtDateFrom and
		/// txtDateTo.
		/// </summary>
		private void fp_GetProjSettings(string strFilter)

		{
			OleDbCommand cmdProjSettings = new OleDbCommand();
			DataSet rstProjSettings = new DataSet();
			OleDbDataAdapter adpData = default(OleDbDataAdapter);
			short ii = 0;
			short i = 0;
			DataTable rstBillSchedule;
			string dblRetainer = null;
			string dblAmount = null;
            System.Guid zeroGUID = new Guid("00000000-0000-0000-0000-000000000000");

			try {
				cmdProjSettings.CommandType = CommandType.Text;
				// Every ExecuteNonQuery below runs on this shared session connection, so the
				// connection must already be open when this method is called.
				cmdProjSettings.Connection = (OleDbConnection)Session["cnGlobal"]; 
				
				// Both text box dates pass through mdlGProc.MakeUSDATE, and the resulting strings
				// are written straight into each BETWEEN clause that follows.
				string FromDate = mdlGProc.MakeUSDATE(Conversions.ToDate(txtDateFrom.Text));
				string ToDate = mdlGProc.MakeUSDATE(Conversions.ToDate(txtDateTo.Text));
				
				//	all data from BillingScheduleDetail that hasn't be invoiced yet 
				string strSql = "SELECT BillingScheduleDetail.* ";
				strSql += " FROM Project INNER JOIN BillingScheduleDetail ON";
				strSql += " Project.ProjectID = BillingScheduleDetail.ProjectID";
				strSql += " WHERE (BillingScheduleDetail.BSDStatus Is Null) OR";
				strSql += " (BillingScheduleDetail.BSDStatus ='N') OR";
				strSql += " (BillingScheduleDetail.BSDStatus ='L') AND";
				strSql = strSql + " (" + strFilter + ")";
				strSql += " ORDER BY BillingScheduleDetail.BSDBillNum;";


				
				adpData = new OleDbDataAdapter(strSql, (OleDbConnection)Session["cnGlobal"]);
				adpData.Fill(rstProjSettings, "BillSched");
				// Each field array is released and then reallocated to the new row count. This
				// keeps values from an earlier load out of the arrays even when the new result set
				// is shorter.
				fi_BillSchedCount = 0;
				fi_BillSchedCount = (short) rstProjSettings.Tables["BillSched"].Rows.Count;
				fs_BillSchedProjects = null;
				fs_bsRetainer = null;
				fs_BillSchedAmount = null;
				fs_BSDCounterReal = null;
				fi_BSDInclExp = null;
				fi_BSDInclExtra = null;
				fs_BSDNotes = null;
				// The arrays hold one more slot than there are rows. Only indexes 0 through
				// count-1 are filled, in BSDBillNum order.
				fs_BillSchedProjects = new string[fi_BillSchedCount + 1];
				fs_bsRetainer = new string[fi_BillSchedCount + 1];
				fs_BillSchedAmount = new string[fi_BillSchedCount + 1];
				fs_BSDCounterReal = new System.Guid[fi_BillSchedCount + 1];
				fi_BSDInclExp = new short[fi_BillSchedCount + 1];
				fi_BSDInclExtra = new short[fi_BillSchedCount + 1];
				fs_BSDNotes = new string[fi_BillSchedCount + 1];
				i = -1;
				int loopTo = (short) (rstProjSettings.Tables["BillSched"].Rows.Count - 1);
				for (ii = (short) (i + 1); ii <= loopTo; ii++) {
					rstBillSchedule = rstProjSettings.Tables["BillSched"];
					fs_BillSchedProjects[ii] = Conversions.ToString(rstBillSchedule.Rows[ii]["ProjectID"]);
					// Appending "" turns DBNull into an empty string, so a missing amount or
					// retainer counts as "0". For example, BSDAmount 1500 with a retainer of 200
					// stores "200" in fs_bsRetainer and "1300" in fs_BillSchedAmount.
					dblAmount = Conversions.ToString(Interaction.IIf(rstBillSchedule.Rows[ii]["BSDAmount"] + "" == "", "0", rstBillSchedule.Rows[ii]["BSDAmount"]));
					dblRetainer = Conversions.ToString(Interaction.IIf(rstBillSchedule.Rows[ii]["BSDRetainerAppliedAmt"] + "" == "", "0", rstBillSchedule.Rows[ii]["BSDRetainerAppliedAmt"]));
					dblAmount = Conversions.ToString(Conversions.ToDouble(dblAmount) - Conversions.ToDouble(dblRetainer));
					fs_bsRetainer[ii] = dblRetainer;
					fs_BillSchedAmount[ii] = dblAmount;
					//Added for outstanding retainer reconciliation
                    fs_BSDCounterReal[ii] = rstBillSchedule.Rows[ii]["BSDCounter"] == null ? zeroGUID : ((Guid)(rstBillSchedule.Rows[ii]["BSDCounter"]));
					// The include-expense and include-extra flags stay at the array default of 0
					// when the column is DBNull.
					if (!Information.IsDBNull(rstBillSchedule.Rows[ii]["BSDInclExp"])) {
						fi_BSDInclExp[ii] = Conversions.ToShort(rstBillSchedule.Rows[ii]["BSDInclExp"]);
					}
					if (!Information.IsDBNull(rstBillSchedule.Rows[ii]["BSDInclExtra"])) {
						fi_BSDInclExtra[ii] = Conversions.ToShort(rstBillSchedule.Rows[ii]["BSDInclExtra"]);
					}
					// Notes are copied only when BSShowNotesonInv is set and true. Otherwise the
					// slot stays null.
					if (!Information.IsDBNull(rstBillSchedule.Rows[ii]["BSShowNotesonInv"]) && Conversions.ToBoolean(rstBillSchedule.Rows[ii]["BSShowNotesonInv"])) {
						fs_BSDNotes[ii] = Conversions.ToString(rstBillSchedule.Rows[ii]["BSDNotes"] + "");
					}
					
					rstBillSchedule = null;
				}
				
				// This first ExpenseLog pass marks unbilled posted entries in the date range
				// (status N, null or empty, with no BRID) as 'L' and stamps them with this
				// session's GUID.
				strSql = "UPDATE ExpenseLog SET ELBilled = 'L' , BRID = ";
				// For the SQL provider the GUID goes in as a quoted string and dates as quoted
				// strings. Any other provider gets the Jet {guid {...}} literal and #-delimited
				// dates.
				if (Strings.UCase(Conversions.ToString(Session["gs_DataProvider"])).Equals("SQL"))
				{
					strSql = strSql + " '{" + Session["BR_SessionGUID"].ToString()  + "}' WHERE (ELDate BETWEEN '" + FromDate + "' AND '" + ToDate + "')";
				}
				else
				{
					strSql = strSql + " {guid {" + Session["BR_SessionGUID"].ToString() + "}} WHERE (ELDate BETWEEN #" + FromDate + "# AND #" + ToDate + "#)";
				}

				strSql += " AND ((ElBilled = 'N') OR (ElBilled is Null) OR (ElBilled = '')) AND ((BRID is NULL)) ";
				strSql = strSql + " AND (ELPosted <> 0) ";

				string strMethod = cmbViewBy.Text;
				
				// When the view-by choice equals the first project label, projects are limited
				// either by the ProjectID list in ls_ProjectFromReminder or, if that list is
				// blank, by the txtIDFrom to txtIDTo range with single quotes doubled. Otherwise
				// strFilter applies only when it is non-empty.
				if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(strMethod, Session["gs_Project_CusLabels_0"], false)))
				{
					if (string.Compare(ls_ProjectFromReminder.Trim(), string.Empty) != 0)
					{
						strSql = strSql + "AND (ProjectID IN(" + ls_ProjectFromReminder + "))";
					}
					else
					{
						strSql = strSql + "AND (ProjectID BETWEEN '" + txtIDFrom.Text.Trim().Replace("'", "''") + "' AND '" + txtIDTo.Text.Trim().Replace("'", "''") + "') ";
					}
				}
				else if (Conversions.ToBoolean(Interaction.IIf(Operators.CompareString(strFilter, "", false) != 0, true, false)))
				{
					strSql = strSql + " AND (ProjectID IN( SELECT ProjectID FROM Project Where " + strFilter + "))";
				}
				
				strSql = strSql + ";";
				
				cmdProjSettings.CommandText = strSql;
				cmdProjSettings.ExecuteNonQuery();

				// The second ExpenseLog pass leaves the status alone. It only attaches this
				// session's GUID to posted 'P' entries that have no TransactionID and no BRID yet.
				strSql = "UPDATE ExpenseLog SET BRID = ";
				if (Strings.UCase(Conversions.ToString(Session["gs_DataProvider"])).Equals("SQL"))
				{
					strSql = strSql + " '" + Session["BR_SessionGUID"].ToString() + "' WHERE (ELDate BETWEEN '" + FromDate + "' AND '" + ToDate + "')";
				}
				else
				{
					strSql = strSql + " {guid {" + Session["BR_SessionGUID"].ToString() + "}} WHERE (ELDate BETWEEN #" + FromDate + "# AND #" + ToDate + "#)";
				}

				strSql = strSql + " AND (ElBilled='P' AND TransactionID IS NULL) AND (BRID is NULL) ";
				strSql = strSql + " AND (ELPosted <> 0)";
                strMethod = cmbViewBy.Text;

                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(strMethod, Session["gs_Project_CusLabels_0"], false)))
                {
                    if (string.Compare(ls_ProjectFromReminder.Trim(), string.Empty) != 0)
                    {
                        strSql = strSql + "AND (ProjectID IN(" + ls_ProjectFromReminder + "))";
                    }
                    else
                    {
                        strSql = strSql + "AND (ProjectID BETWEEN '" + txtIDFrom.Text.Trim().Replace("'", "''") + "' AND '" + txtIDTo.Text.Trim().Replace("'", "''") + "') ";
                    }
                }
                else if (Conversions.ToBoolean(Interaction.IIf(Operators.CompareString(strFilter, "", false) != 0, true, false)))
                {
                    strSql = strSql + " AND (ProjectID IN( SELECT ProjectID FROM Project Where " + strFilter + "))";
                }
				
				strSql = strSql + ";";
				
				cmdProjSettings.CommandText = strSql;
				cmdProjSettings.ExecuteNonQuery();

				// The same pair of passes is repeated for TimeEntry: unbilled posted entries
				// become 'L' with this session's GUID, then 'P' entries without a TransactionID
				// are given the GUID.
				strSql = "UPDATE TimeEntry SET TEBillStatus = 'L', BRID = ";
				if (Strings.UCase(Conversions.ToString(Session["gs_DataProvider"])).Equals("SQL"))
				{
					strSql = strSql + " '" + Session["BR_SessionGUID"].ToString() + "' WHERE (TEDate BETWEEN '" + FromDate + "' AND '" + ToDate + "')";
				}
				else
				{
					strSql = strSql + " {guid {" + Session["BR_SessionGUID"].ToString() + "}} WHERE (TEDate BETWEEN #" + FromDate + "# AND #" + ToDate + "#)";
				}

				strSql = strSql + " AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = '')) AND ((BRID is NULL))";
				strSql = strSql + " AND (TEPosted <> 0) ";
                strMethod = cmbViewBy.Text;

                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(strMethod, Session["gs_Project_CusLabels_0"], false)))
                {
                    if (string.Compare(ls_ProjectFromReminder.Trim(), string.Empty) != 0)
                    {
                        strSql = strSql + "AND (ProjectID IN(" + ls_ProjectFromReminder + "))";
                    }
                    else
                    {
                        strSql = strSql + "AND (ProjectID BETWEEN '" + txtIDFrom.Text.Trim().Replace("'", "''") + "' AND '" + txtIDTo.Text.Trim().Replace("'", "''") + "') ";
                    }
                }
                else if (Conversions.ToBoolean(Interaction.IIf(Operators.CompareString(strFilter, "", false) != 0, true, false)))
                {
                    strSql = strSql + " AND (ProjectID IN( SELECT ProjectID FROM Project Where " + strFilter + "))";
                }
				
				strSql = strSql + ";";
				
				cmdProjSettings.CommandText = strSql;
				cmdProjSettings.ExecuteNonQuery();

				strSql = "UPDATE TimeEntry SET BRID = ";
				if (Strings.UCase(Conversions.ToString(Session["gs_DataProvider"])).Equals("SQL"))
				{
					strSql = strSql + " '" + Session["BR_SessionGUID"].ToString() + "' WHERE (TEDate BETWEEN '" + FromDate + "' AND '" + ToDate + "')";
				}
				else
				{
					strSql = strSql + " {guid {" + Session["BR_SessionGUID"].ToString() + "}} WHERE (TEDate BETWEEN #" + FromDate + "# AND #" + ToDate + "#)";
				}

				strSql = strSql + " AND (TEBillStatus='P' AND TransactionID IS NULL) AND ((BRID is NULL))";
				strSql = strSql + " AND (TEPosted <> 0) ";
                strMethod = cmbViewBy.Text;
	
				if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(strMethod, Session["gs_Project_CusLabels_0"], false)))
				{
					if (string.Compare(ls_ProjectFromReminder.Trim() , string.Empty) != 0)
					{
						strSql = strSql + "AND (ProjectID IN(" + ls_ProjectFromReminder + "))";
					}
					else
					{
						strSql = strSql + "AND (ProjectID BETWEEN '" + txtIDFrom.Text.Trim().Replace("'", "''") + "' AND '" + txtIDTo.Text.Trim().Replace("'", "''") + "') ";
					}
				}
                else if (Conversions.ToBoolean(Interaction.IIf(Operators.CompareString(strFilter, "", false) != 0, true, false)))
                {
                    strSql = strSql + " AND (ProjectID IN( SELECT ProjectID FROM Project Where " + strFilter + "))";
                }
				
				strSql = strSql + ";";
				
				cmdProjSettings.CommandText = strSql;
				cmdProjSettings.ExecuteNonQuery();

				// these are already entered, so this house keeping only need to continue to be kept up
				strSql = "UPDATE TimeEntry SET TimeEntry.WUD = 1 ";
				strSql += "WHERE (TimeEntry.WUD IS NULL) ";
				strSql += "AND (TimeEntry.TEBillStatus='L')";
				if (Strings.UCase(Conversions.ToString(Session["gs_DataProvider"])).Equals("JET"))
				{
					strSql = strSql + " AND (TimeEntry.BRID= {guid {" + Session["BR_SessionGUID"].ToString() + "}});";
				}
				else
				{
					strSql = strSql + " AND (TimeEntry.BRID= '{" + Session["BR_SessionGUID"].ToString() + "}');";
				}

				cmdProjSettings.CommandText = strSql;
				cmdProjSettings.ExecuteNonQuery();
			} catch (Exception ex) {
				// Any failure is recorded and cleared on the VB ProjectData error state, and the
				// method returns without signalling the caller. Updates that already ran are left
				// in place.
				ProjectData.SetProjectError(ex);
				Exception e = ex;
				ProjectData.ClearProjectError();
			} finally {
				rstProjSettings.Dispose();
				if (adpData != null) adpData.Dispose();
				cmdProjSettings.Dispose();
			}
		}
		
		/// <summary>
		/// Returns the next invoice number with its counter still wrapped in braces, such as
		/// "INV-{0100}-A". With no project ID it returns plain "1000". If the mask has no brace
		/// pair or an error occurs, it returns the default "{1000}".
		/// </summary>
		private string fp_GetNextInvNo(string strProjID = "")

		{
			string strInvNum = null;
			string strInvoiceNum = "{1000}";
			string strMask = null;
			DataRow rstReceivables;

			if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(strProjID, "", false) == 0) {
				strInvNum = "1000";
			} else {
                string strSQL = "Select UseCustomInvNum, InvPrefix, InvNum, InvPostFix from Project where ProjectID = '" + strProjID.Replace("'", "''") + "'";
                OleDbConnection tmpCnGlobal = (OleDbConnection)Session["cnGlobal"];
                rstReceivables = mdlGProc.gf_GetDataTable(ref tmpCnGlobal, strSQL, 1, 10, Conversions.ToInteger(Session["MaximumRecords"]), true).Rows[0];
				
				if (rstReceivables != null) {
					// The mask is built as prefix{InvNum}postfix. Doubled braces are collapsed so
					// that a stored number that already has braces is not wrapped twice. A mask
					// that ends up empty ("{}") becomes ProjectID-{1000}.
					strMask = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(rstReceivables["InvPrefix"], "{"), rstReceivables["InvNum"]), "}"), rstReceivables["InvPostfix"]));
					strMask = strMask.Replace("{{", "{");
					strMask = strMask.Replace("}}", "}");
					if (string.Compare(strMask, "{}", false) == 0) {
						strMask = strProjID + "-" + "{1000}";
					}
				}
				
				try {
					// Only the first brace pair is used. The text before it is the prefix, the
					// text inside is the counter, and the text after it is the postfix.
					int intOpenBracket = strMask.IndexOf("{");
					if (intOpenBracket >= 0) {
						int intCloseBracket = strMask.IndexOf("}", intOpenBracket);
						
						if (intCloseBracket > 0 && intCloseBracket > intOpenBracket) {
							string str1 = strMask.Substring(0, intOpenBracket);
							string strCounter = strMask.Substring(intOpenBracket + 1, intCloseBracket - intOpenBracket - 1);

							strCounter = Strings.Replace(strCounter, "{", "", 1, -1, CompareMethod.Binary);
							strCounter = Strings.Replace(strCounter, "}", "", 1, -1, CompareMethod.Binary);

							string str2 = strMask.Substring(intCloseBracket + 1);
							
							// A UseCustomInvNum value of -1 (VB True) replaces the parsed parts
							// with the raw InvPrefix, InvNum and InvPostfix columns.
							if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(rstReceivables["UseCustomInvNum"], -1, false))) {
								str1 = Conversions.ToString(Operators.ConcatenateObject(rstReceivables["InvPrefix"], ""));
								strCounter = Conversions.ToString(rstReceivables["InvNum"]);
								str2 = Conversions.ToString(Operators.ConcatenateObject(rstReceivables["InvPostfix"], ""));
							}
							
							// The counter's original length sets the zero padding. For example,
							// counter "0099" has length 4, so the next value 100 is padded to
							// "0100".
							int intCounterLen = strCounter.Length;
							long lngCounter;
							string strPadding;
							int iPad1;
							short i;
							string strInvCheck1;
							string strInvCheck2;
							string checkResult;
							bool blnIsInvoiceNumFound = false;
							
							// Each pass adds one to the counter and checks TransactionTable for
							// both the unpadded and the padded form. The loop keeps going until
							// neither form exists, then records the padded counter in braces. A
							// counter that is not numeric throws here, and the default result is
							// kept.
							do {
								lngCounter = Convert.ToInt64(strCounter) + 1;
								strCounter = lngCounter.ToString();
								strPadding = "";
								iPad1 = intCounterLen - strCounter.Length;
								for (i = 0; i <= iPad1 - 1; i++) {
									strPadding += "0";
								}
								
								strInvCheck1 = str1 + strCounter + str2;
								strInvCheck2 = str1 + strPadding + strCounter + str2;
								
								blnIsInvoiceNumFound = false;
								
								blnIsInvoiceNumFound = false;
								if (!(blnIsInvoiceNumFound)) {
									checkResult = mdlGProc.gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" + strInvCheck1.Replace("'", "''") + "' OR TransactionInvNum ='" + strInvCheck2.Replace("'", "''") + "';", (OleDbConnection)Session["cnGlobal"]);
									if (Operators.CompareString(checkResult, "", false) == 0) {
										strInvoiceNum = str1 + "{" + strPadding + strCounter + "}" + str2;
									} else {
										blnIsInvoiceNumFound = true;
									}
								}
								
							} while (blnIsInvoiceNumFound);
						}
					}
				} catch (Exception ex) {
					ProjectData.SetProjectError(ex);
					Exception e = ex;
					ProjectData.ClearProjectError();
				} finally {
				}
				
				strInvNum = strInvoiceNum;
			}
			return strInvNum;
		}

        //Control Events
        protected void txtRetainer_TextChanged(object sender, EventArgs e)
        {
            // The row index is taken from the client ID. For example, "gridBR_ctl05_txtRetainer"
            // reduces to "05", which is 5, and subtracting 2 gives gridBR row 3, because the code
            // treats ctl02 as the first data row.
            string tmpSRow = Conversions.ToString(NewLateBinding.LateGet(sender, null, "clientid", new object[] { }, null, null, null));
            tmpSRow = tmpSRow.Replace("gridBR_ctl", "");
            tmpSRow = tmpSRow.Replace("_txtRetainer", "");
            int rowIndex = Conversions.ToInteger(tmpSRow);
            rowIndex -= 2;

            fp_UpdateRowTotals(rowIndex, "Retainer");
        }
        /// <summary>
        /// Same client-ID-to-row mapping as the retainer handler, followed by a recalculation keyed
        /// to AmtNextDue.
        /// </summary>
        protected void txtAmtNextDue_TextChanged(object sender, EventArgs e)
        {
            string tmpSRow = Conversions.ToString(NewLateBinding.LateGet(sender, null, "clientid", new object[] { }, null, null, null));
            tmpSRow = tmpSRow.Replace("gridBR_ctl", "");
            tmpSRow = tmpSRow.Replace("_txtAmtNextDue", "");
            int rowIndex = Conversions.ToInteger(tmpSRow);
            rowIndex -= 2;

            fp_UpdateRowTotals(rowIndex, "AmtNextDue");

        }
        protected void txtPercentComplete_TextChanged(object sender, EventArgs e)
        {
            string tmpSRow = Conversions.ToString(NewLateBinding.LateGet(sender, null, "clientid", new object[] { }, null, null, null));
            tmpSRow = tmpSRow.Replace("gridBR_ctl", "");
            tmpSRow = tmpSRow.Replace("_txtPercentComplete", "");
            int rowIndex = Conversions.ToInteger(tmpSRow);
            rowIndex -= 2;

            // An empty percentage is rejected. The last accepted value for this box, kept in
            // ViewState under its client ID, is restored. If there is none, the box is set to "0"
            // and that value is stored.
            if (Operators.CompareString(((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).Text, "", false) == 0)
            {
                Alert.Show("Percent complete value is required. Please enter the necessary data.");
                ((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).Focus();

                if (Conversions.ToBoolean(Operators.NotObject(Operators.CompareObjectEqual(ViewState[((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).ClientID], null, false))))
                {
                    ((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).Text = Conversions.ToString(ViewState[((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).ClientID]);
                }
                else
                {
                    ((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).Text = "0";
                    ViewState[((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).ClientID] = "0";
                }
            }
            else
            {
                // A non-empty entry becomes the value that is restored the next time the box is
                // left blank.
                ViewState[((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).ClientID] = ((TextBox)gridBR.Rows[rowIndex].FindControl("txtPercentComplete")).Text;
            }
            // The flag is set in both branches. Totals are then recalculated for PercentComplete
            // first and AmtNextDue second.
            ViewState["fb_PercentageChanged"] = true;
            fp_UpdateRowTotals(rowIndex, "PercentComplete");
            fp_UpdateRowTotals(rowIndex, "AmtNextDue");
        }

        /// <summary>
        /// Same row mapping, followed by a recalculation keyed to Discount.
        /// </summary>
        protected void txtDiscount_TextChanged(object sender, EventArgs e)
        {
            string tmpSRow = Conversions.ToString(NewLateBinding.LateGet(sender, null, "clientid", new object[] { }, null, null, null));
            tmpSRow = tmpSRow.Replace("gridBR_ctl", "");
            tmpSRow = tmpSRow.Replace("_txtDiscount", "");
            int rowIndex = Conversions.ToInteger(tmpSRow);
            rowIndex -= 2;

            fp_UpdateRowTotals(rowIndex, "Discount");
        }

        protected void txtInvDate_TextChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// The image button and the link both lead to the same close sequence.
        /// </summary>
        protected void cmdClose_Click(object sender, System.Web.UI.ImageClickEventArgs e) {
            fp_Close();
        }
        protected void lnkClose_Click(object sender, EventArgs e)
        {
            fp_Close();
        }

        /// <summary>
        /// The steps run in order: save display settings, call fp_SetLtoN, clear the ResetTEEL
        /// session flag, turn off scroll-position restore, and finally register a script block that
        /// calls LogoutNavigator in the browser.
        /// </summary>
        protected void fp_Close()
        {
            fp_SaveDisplaySettings();
            
            //'Lets the BL know that the user is no longer working on this data.
            fp_SetLtoN();

            Session["ResetTEEL"] = false;
            MaintainScrollPositionOnPostBack = false;
            this.Page.ClientScript.RegisterClientScriptBlock(typeof(Billing_br), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>");
        }
    }
}
