/*
 * Code-behind for a billing page that works out retainer amounts and fills the date-range boxes
 * for a report filter. Retainer figures come from two places: the rows of the gridBR grid, and
 * sums over TransactionTable run on the OleDb connection kept in Session["CnGlobal"]. Amounts are
 * carried as strings and turned into decimals with the VisualBasic Conversions helpers. The period
 * chosen in cmbPeriod is turned into a start and end date, which are written back into txtDateFrom
 * and txtDateTo as day, month and year.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Web.Security;
using CrystalDecisions.CrystalReports.Engine;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
public partial class Billing_br : System.Web.UI.Page {
    /// <summary>
    /// Returns, as a string, the total by which the retainer typed into each of the client's rows
    /// goes over that row's RetAvail cell. Rows where the typed amount is at or below RetAvail add
    /// nothing. For example, rows (typed 300, avail 200) and (typed 50, avail 80) give "100". If no
    /// row matches the client, the result is "0".
    /// </summary>
    protected string fp_GetClientRetainerUsed(string pClientID) {
        string fp_GetClientRetainerUsedRet = default;
        string vComputeRetainerAmt = "0";
        int vCtr = 0;
        int vRow;
        GridViewRow vGridRow;
        string vClientID;
        string vRetAmt;
        string vClientTotalRetAmt;
        string vRetainer;
        var _with1 = this;

        // vCtr stays 0, so every row of the grid is scanned. A client may have several rows, and
        // each one is checked.
        for (vRow = vCtr; vRow <= _with1.gridBR.Rows.Count - 1; vRow++) {
            vGridRow = _with1.gridBR.Rows[vRow];
            vClientID = RenneLin.mdlGProc.gp_GetCellText(ref vGridRow, "ClientID");
            if ((vClientID ?? "") == (pClientID ?? "")) {
                vGridRow = gridBR.Rows[vRow];
                vRetAmt = RenneLin.mdlGProc.gp_GetCellText(ref vGridRow, "RetAvail");
                vGridRow = gridBR.Rows[vRow];
                vClientTotalRetAmt = RenneLin.mdlGProc.gp_GetCellText(ref vGridRow, "ClientRetAvail");
                vRetainer = ((TextBox)(gridBR.Rows[vRow].FindControl("txtRetainer"))).Text;
                // Both texts must convert to decimal. A blank or non-numeric retainer box makes
                // the conversion throw.
                if (Conversions.ToDecimal(vRetainer) > Conversions.ToDecimal(vRetAmt)) {
                    vComputeRetainerAmt = Conversions.ToString(Conversions.ToDecimal(vComputeRetainerAmt) + (Conversions.ToDecimal(vRetainer) - Conversions.ToDecimal(vRetAmt)));
                }
            }
        }

        fp_GetClientRetainerUsedRet = vComputeRetainerAmt;
        return fp_GetClientRetainerUsedRet;
    }

    /// <summary>
    /// Changing the view-by choice refills the from/to lookup text and then clears both ID boxes,
    /// so an ID range picked under the old view is not kept.
    /// </summary>
    protected void cmbViewBy_SelectedIndexChanged(object sender, EventArgs e) {
        {
            var _with2 = this;
            fp_FillFromToAjaxText();
            _with2.txtIDFrom.Text = "";
            _with2.txtIDTo.Text = "";
        }
    }

    /// <summary>
    /// Sums TransactionPayAmtApplied over the project's rows whose TransactionInvNum is '0', which
    /// are payments not tied to an invoice.
    /// </summary>
    public decimal gf_GetProjectRetainerPaid(string pProjectID) {
        decimal gf_GetProjectRetainerPaidRet = default;
        string vRetPaid;
        string vComputeRetainerPaid = "SELECT " + " Sum(TransactionPayAmtApplied) AS RetPaid ";
        vComputeRetainerPaid += " From TransactionTable ";
        // Single quotes in the project ID are doubled so the ID stays inside the SQL string
        // literal. Because of GROUP BY with HAVING on one project, the query yields at most one
        // row.
        vComputeRetainerPaid += " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID" + " HAVING " + "(((TransactionTable.ProjectID)= '" + (pProjectID ?? "").Replace("'", "''") + "'));";
        vRetPaid = RenneLin.mdlGProc.gf_ExecuteQueryScalar(vComputeRetainerPaid, (OleDbConnection)Session["CnGlobal"]);
        // A null or empty scalar, for instance when the project has no matching rows, is read as
        // zero.
        if ((vRetPaid ?? "") == ("" ?? "")) {
            vRetPaid = "0";
        }

        gf_GetProjectRetainerPaidRet = Conversions.ToDecimal(vRetPaid);
        return gf_GetProjectRetainerPaidRet;
    }

    /// <summary>
    /// Sums the PRA column over all of the project's transactions. Unlike the paid total, it has no
    /// invoice-number filter, and a null or empty result becomes 0.
    /// </summary>
    public decimal gf_GetProjectRetainerApplied(string pProjectID) {
        decimal gf_GetProjectRetainerAppliedRet = default;
        string vRetailrerAmtApplied;
        string vComputeRetainerApplied = "SELECT Sum(TransactionTable.PRA) " + "AS RetAmtApplied From TransactionTable " + "WHERE " + " (((TransactionTable.ProjectID)= '" + (pProjectID ?? "").Replace("'", "''") + "'));";
        vRetailrerAmtApplied = RenneLin.mdlGProc.gf_ExecuteQueryScalar(vComputeRetainerApplied, (OleDbConnection)Session["CnGlobal"]);
        if ((vRetailrerAmtApplied ?? "") == ("" ?? "")) {
            vRetailrerAmtApplied = "0";
        }

        gf_GetProjectRetainerAppliedRet = Conversions.ToDecimal(vRetailrerAmtApplied);
        return gf_GetProjectRetainerAppliedRet;
    }

    /// <summary>
    /// Sets txtDateFrom and txtDateTo from the cmbPeriod choice. Most periods find the first day of
    /// a month by going back (day of month - 1) days, then find its last day by adding one month
    /// and taking away one day.
    /// </summary>
    private void fp_FillDateTextBox() {
        {
            var _with3 = this;
            string vPeriod;
            DateTime vRunDate;
            DateTime vLogBackTo = default;
            DateTime vEndDate = default;
            vPeriod = _with3.cmbPeriod.SelectedValue.ToString().ToUpper();
            // "ALL" writes the boxes directly: 1/1/1980 to 1 January of next year, but never
            // earlier than 2020. The later write-back at the end is skipped for this case.
            if ((vPeriod ?? "") == "ALL") {
                _with3.txtDateFrom.Text = RenneLin.mdlGProc.gf_ConvertDateToString("1", "1", "1980");
                _with3.txtDateTo.Text = RenneLin.mdlGProc.gf_ConvertDateToString("1", "1", Conversions.ToString(Math.Max(2020, DateTime.Today.Year + 1)));
            } else if ((vPeriod ?? "") == "THIS MONTH") {
                vRunDate = DateAndTime.Now;
                vLogBackTo = Conversions.ToDate(vRunDate.ToString());
                vRunDate = DateAndTime.Now;
                vEndDate = Conversions.ToDate(vRunDate.ToString());
                int vDay = 0;
                // vDay is the day of the month minus one. For 17 March it is 16, so the start
                // moves to 1 March, the end becomes 1 April, and then 31 March.
                vDay = (int)Math.Round(Conversion.Val(Conversions.ToString(DateAndTime.DatePart(DateInterval.Day, vLogBackTo, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1d);
                vLogBackTo = DateAndTime.DateAdd(DateInterval.Day, checked((double)(-1 * vDay)), vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Month, +1, vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Day, -1, vEndDate);
            } else if ((vPeriod ?? "") == "LAST MONTH") {
                // The same month-bounds steps run on a date one month back. On 17 March this gives
                // 1 to 28 (or 29) February.
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                vLogBackTo = Conversions.ToDate(vRunDate.ToString());
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                vEndDate = Conversions.ToDate(vRunDate.ToString());
                int vDay = 0;
                vDay = (int)Math.Round(Conversion.Val(Conversions.ToString(DateAndTime.DatePart(DateInterval.Day, vLogBackTo, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1d);
                vLogBackTo = DateAndTime.DateAdd(DateInterval.Day, checked((double)(-1 * vDay)), vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Month, +1, vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Day, -1, vEndDate);
            } else if ((vPeriod ?? "") == "AS OF LAST MONTH") {
                // Log Back To
                vLogBackTo = Conversions.ToDate(RenneLin.mdlGProc.gf_ConvertDateToString("1", "1", "1980"));
                // Start Date
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                // The end is last month's final day, and the start is 1 January 1980.
                vEndDate = Conversions.ToDate(vRunDate.ToString());
                int vDay = 0;
                // Here the first-day step runs on vEndDate alone; it is only used to reach last
                // month's final day.
                vDay = (int)Math.Round(Conversion.Val(Conversions.ToString(DateAndTime.DatePart(DateInterval.Day, vEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1d);
                vEndDate = DateAndTime.DateAdd(DateInterval.Day, checked((double)(-1 * vDay)), vEndDate);
                vEndDate = DateAndTime.DateAdd(DateInterval.Month, +1, vEndDate);
                vEndDate = DateAndTime.DateAdd(DateInterval.Day, -1, vEndDate);
            } else if ((vPeriod ?? "") == "THIS YEAR TO DATE") {
                // Going back (DayOfYear - 1) days from today lands on 1 January. The end is
                // today's date without its time.
                int vDayOffset = 0;
                vRunDate = DateAndTime.Today;
                vLogBackTo = DateAndTime.DateAdd(DateInterval.Day, checked((double)(vDayOffset - vRunDate.DayOfYear + 1)), DateAndTime.Today);
                vRunDate = DateAndTime.Now;
                vEndDate = Conversions.ToDate(vRunDate.ToShortDateString());
            } else if ((vPeriod ?? "") == "LAST 2 MONTHS") {
                // This is last month's range first, with the start then moved back one more month.
                // On 17 March this gives 1 January to the end of February.
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                vLogBackTo = Conversions.ToDate(vRunDate.ToString());
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                vEndDate = Conversions.ToDate(vRunDate.ToString());
                int vDay = 0;
                vDay = (int)Math.Round(Conversion.Val(Conversions.ToString(DateAndTime.DatePart(DateInterval.Day, vLogBackTo, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1d);
                vLogBackTo = DateAndTime.DateAdd(DateInterval.Day, checked((double)(-1 * vDay)), vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Month, +1, vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Day, -1, vEndDate);
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, vLogBackTo);
                vLogBackTo = Conversions.ToDate(vRunDate.ToString());
            } else if ((vPeriod ?? "") == "LAST 3 MONTHS") {
                // The same as the two-month case, but the start goes back two months. On 17 March
                // this gives 1 December to the end of February.
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                vLogBackTo = Conversions.ToDate(vRunDate.ToString());
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -1, DateAndTime.Now);
                vEndDate = Conversions.ToDate(vRunDate.ToString());
                int vDay = 0;
                vDay = (int)Math.Round(Conversion.Val(Conversions.ToString(DateAndTime.DatePart(DateInterval.Day, vLogBackTo, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1d);
                vLogBackTo = DateAndTime.DateAdd(DateInterval.Day, checked((double)(-1 * vDay)), vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Month, +1, vLogBackTo);
                vEndDate = DateAndTime.DateAdd(DateInterval.Day, -1, vEndDate);
                vRunDate = DateAndTime.DateAdd(DateInterval.Month, -2, vLogBackTo);
                vLogBackTo = Conversions.ToDate(vRunDate.ToString());
            } else if ((vPeriod ?? "") == "CUSTOM") {
                // The typed dates are parsed and then written back below in the format
                // gf_ConvertDateToString produces. Text that does not parse as a date makes the
                // conversion throw.
                vLogBackTo = Conversions.ToDate(_with3.txtDateFrom.Text);
                vEndDate = Conversions.ToDate(_with3.txtDateTo.Text);
            }
            // Any period other than ALL writes its range here. A value that matched no branch
            // leaves both dates at their defaults, 1/1/0001, and those are the dates written.
            if ((_with3.cmbPeriod.SelectedValue.ToString().ToUpper() ?? "") != "ALL") {
                _with3.txtDateFrom.Text = RenneLin.mdlGProc.gf_ConvertDateToString(Conversions.ToString(vLogBackTo.Day), Conversions.ToString(vLogBackTo.Month), Conversions.ToString(vLogBackTo.Year));
                _with3.txtDateTo.Text = RenneLin.mdlGProc.gf_ConvertDateToString(Conversions.ToString(vEndDate.Day), Conversions.ToString(vEndDate.Month), Conversions.ToString(vEndDate.Year));
            }
        }
    }
}
