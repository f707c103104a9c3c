/*
 * Recalculates the billing figures of one row of the gridBR grid after the user edits one of its
 * columns, and writes the results back into that row's text boxes and cells. fp_UpdateRowTotals
 * reads every figure as text, from the row's text boxes and from cells found by column name
 * through RenneLin.mdlGProc helpers. It then takes the single branch named by the changed column.
 * Amounts stay strings between steps and are converted to Decimal or Double for each operation.
 * Two branches query project data through the OleDb connection kept in Session["cnGlobal"], and
 * the RETAINER branch also calls fp_GetClientRetainerUsed on this page.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.OleDb;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using CrystalDecisions.Shared;
using CrystalDecisions.CrystalReports;
using CrystalDecisions.CrystalReports.Engine;


public partial class Billing_br : System.Web.UI.Page
{


    /// <summary>
    /// Recomputes row rowNumber for the edited column colChanged: "Discount", "Retainer",
    /// "PercentComplete" or "AmtNextDue", matched without regard to case. Any other name reads the
    /// row and changes nothing. rowNumber must be a valid index into gridBR.Rows, or the first
    /// lookup throws.
    /// </summary>
    protected void fp_UpdateRowTotals(int rowNumber, string colChanged)
    {


        //   ' Get data for row


        GridViewRow row = gridBR.Rows[rowNumber];
        // The row is passed by ref, so it is fetched again from gridBR before each later
        // gp_GetCellText call rather than reused as the helper left it.
        string strProjectID = RenneLin.mdlGProc.gp_GetCellText(ref row, "ProjectID");




        // '            ' Gather changed occured
        string txtAmtNextDue = ((TextBox)gridBR.Rows[rowNumber].FindControl("txtAmtNextDue")).Text;
        string txtRetainer = ((TextBox)gridBR.Rows[rowNumber].FindControl("txtRetainer")).Text;
        string txtDiscount = ((TextBox)gridBR.Rows[rowNumber].FindControl("txtDiscount")).Text;
        // The percentage goes through gf_ConvertUSNumToGlobalDecimal before use, so its decimal
        // separator matches what the later Conversions.ToDecimal call expects.
        string txtPercentComplete = Conversions.ToString(RenneLin.mdlGProc.gf_ConvertUSNumToGlobalDecimal(((TextBox)gridBR.Rows[rowNumber].FindControl("txtPercentComplete")).Text));


        // '            ' get Cell amounts


        row = gridBR.Rows[rowNumber];
        // Read-only amounts come from cells looked up by column name, so the order of columns in
        // the grid doesn't matter here.
        string strAmtServiceBilled = RenneLin.mdlGProc.gp_GetCellText(ref row, "ServiceAmt");

        row = gridBR.Rows[rowNumber];
        string strAmtExpenseBilled = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExpAmt");


        row = gridBR.Rows[rowNumber];
        string strAmtServiceBilledTax = RenneLin.mdlGProc.gp_GetCellText(ref row, "ServiceTaxAmt");

        row = gridBR.Rows[rowNumber];
        string strAmtExpenseBilledTax = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExpTaxAmt");

        row = gridBR.Rows[rowNumber];
        string strRetainageAmt = RenneLin.mdlGProc.gp_GetCellText(ref row, "RetainageAmt");

        row = gridBR.Rows[rowNumber];
        string strMaxRetainageAmt = RenneLin.mdlGProc.gp_GetCellText(ref row, "MaxRetainageAmt");

        row = gridBR.Rows[rowNumber];
        string strRetainageTillDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "RetainageTillDate");

        row = gridBR.Rows[rowNumber];
        string strAllocationFixedFeeAmt = RenneLin.mdlGProc.gp_GetCellText(ref row, "FixedFeeAmt");

        row = gridBR.Rows[rowNumber];
        string strMainServiceTax = RenneLin.mdlGProc.gp_GetCellText(ref row, "MainServiceTaxAmt");

        row = gridBR.Rows[rowNumber];
        string strMainExpenseTax = RenneLin.mdlGProc.gp_GetCellText(ref row, "MainExpenseTaxAmt");

        row = gridBR.Rows[rowNumber];
        string strTotalLabour = RenneLin.mdlGProc.gp_GetCellText(ref row, "TotalLabour");

        row = gridBR.Rows[rowNumber];
        string strTotalExpense = RenneLin.mdlGProc.gp_GetCellText(ref row, "TotalExpense");

        row = gridBR.Rows[rowNumber];
        string strAmtBillable = RenneLin.mdlGProc.gp_GetCellText(ref row, "AmtBillable");

        row = gridBR.Rows[rowNumber];
        string strExp = RenneLin.mdlGProc.gp_GetCellText(ref row, "Exp");

        row = gridBR.Rows[rowNumber];
        string strMST = RenneLin.mdlGProc.gp_GetCellText(ref row, "MST");

        row = gridBR.Rows[rowNumber];
        string strMET = RenneLin.mdlGProc.gp_GetCellText(ref row, "MET");

        row = gridBR.Rows[rowNumber];
        string strContractAmount = RenneLin.mdlGProc.gp_GetCellText(ref row, "ContractAmount");

        row = gridBR.Rows[rowNumber];
        string strServiceAmtBilledtoDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ServiceAmtBilledtoDate");

        row = gridBR.Rows[rowNumber];
        string strServiceTaxAmtBilledtoDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ServiceTaxAmtBilledtoDate");

        row = gridBR.Rows[rowNumber];
        string strExpAmtBilledtoDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExpAmtBilledtoDate");

        row = gridBR.Rows[rowNumber];
        string strExpTaxAmtBilledToDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExpTaxAmtBilledToDate");


        // *** Extras ***
        row = gridBR.Rows[rowNumber];
        // Extra amounts and their taxes, billed now and to date. Only the PERCENTCOMPLETE branch
        // adds them in.
        string strExtraAmountBilledToDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraAmountBilledToDate");

        row = gridBR.Rows[rowNumber];
        string strExtraTaxAmtBilledToDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraTaxAmtBilledToDate");

        row = gridBR.Rows[rowNumber];
        string strExtraExpAmountBilledToDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraExpAmountBilledToDate");

        row = gridBR.Rows[rowNumber];
        string strExtraExpTaxAmtBilledToDate = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraExpTaxAmtBilledToDate");

        row = gridBR.Rows[rowNumber];
        string strExtraAmount = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraAmount");

        row = gridBR.Rows[rowNumber];
        string strExtraTaxAmount = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraTaxAmount");

        row = gridBR.Rows[rowNumber];
        string strExtraExpAmount = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraExpAmount");

        row = gridBR.Rows[rowNumber];
        string strExtraExpTaxAmount = RenneLin.mdlGProc.gp_GetCellText(ref row, "ExtraExpTaxAmount");

        row = gridBR.Rows[rowNumber];
        // Retainer balances for the project (RetAvail) and for the client (ClientRetAvail). Only
        // the RETAINER branch uses them, together with ClientID.
        string strRetAvail = RenneLin.mdlGProc.gp_GetCellText(ref row, "RetAvail");

        row = gridBR.Rows[rowNumber];
        string strClientRetAvail = RenneLin.mdlGProc.gp_GetCellText(ref row, "ClientRetAvail");

        row = gridBR.Rows[rowNumber];
        string strClientID = RenneLin.mdlGProc.gp_GetCellText(ref row, "ClientID");




        // Non-numeric entries, including a blank box, are replaced with "0" so the arithmetic
        // below can run. Only these three boxes and the contract and billed-to-date figures get
        // this guard. Every other cell value is converted as it is read.
        if (!Information.IsNumeric(txtDiscount))
            txtDiscount = Convert.ToString(0);
        if (!Information.IsNumeric(txtRetainer))
            txtRetainer = Convert.ToString(0);
        if (!Information.IsNumeric(txtAmtNextDue))
            txtAmtNextDue = Convert.ToString(0);

        if (!Information.IsNumeric(strContractAmount))
            strContractAmount = Convert.ToString(0);
        if (!Information.IsNumeric(strServiceAmtBilledtoDate))
            strServiceAmtBilledtoDate = Convert.ToString(0);
        if (!Information.IsNumeric(strServiceTaxAmtBilledtoDate))
            strServiceTaxAmtBilledtoDate = Convert.ToString(0);
        if (!Information.IsNumeric(strExpTaxAmtBilledToDate))
            strExpTaxAmtBilledToDate = Convert.ToString(0);
        if (!Information.IsNumeric(strExpAmtBilledtoDate))
            strExpAmtBilledtoDate = Convert.ToString(0);



        // Only one branch runs per call. Each branch writes back just the fields it recomputes and
        // leaves the rest of the row as it was read.
        switch (colChanged.ToUpper())
        {

            case "DISCOUNT":
                {


                    // Gross amount for the row: service plus expense, each with its tax, plus the
                    // main service and main expense add-on taxes.
                    strAmtServiceBilled = Convert.ToString((Conversions.ToDecimal(strAmtServiceBilled) + Conversions.ToDecimal(strAmtServiceBilledTax) + Conversions.ToDecimal(strAmtExpenseBilled) + Conversions.ToDecimal(strAmtExpenseBilledTax) + Conversions.ToDecimal(strMainServiceTax) + Conversions.ToDecimal(strMainExpenseTax)));

                    // For example, a gross of 1000.00 with a retainer of 100.00 and a discount of
                    // 50.00 gives 850.00 next due. All three boxes are then rewritten as currency
                    // with two decimals.
                    txtAmtNextDue = Convert.ToString((Conversions.ToDecimal(strAmtServiceBilled) - Conversions.ToDecimal(txtRetainer)) - Conversions.ToDecimal(txtDiscount));
                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtAmtNextDue")).Text = Strings.FormatCurrency(txtAmtNextDue, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtRetainer")).Text = Strings.FormatCurrency(txtRetainer, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtDiscount")).Text = Strings.FormatCurrency(txtDiscount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                    // Single quotes in the project ID are doubled before it is placed inside the
                    // quoted SQL literal. An empty result from the scalar query is treated as a 0
                    // percent rate.
                    string SqlStatement = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" + (strProjectID ?? "").Replace("'", "''") + "'";
                    string strRetainageBillPerc = RenneLin.mdlGProc.gf_ExecuteQueryScalar(SqlStatement, (OleDbConnection)Session["cnGlobal"]);

                    if (strRetainageBillPerc == "")
                    {
                        strRetainageBillPerc = "0";
                    }

                    // Retainage is this percentage of the new amount next due. For example, 850.00
                    // at 10 gives 85.00.
                    strRetainageAmt = Convert.ToString((Conversions.ToDecimal(txtAmtNextDue) * Conversions.ToDecimal(strRetainageBillPerc)) / 100);

                    // A maximum of zero means no cap. Otherwise retainage is held to what is left
                    // under the cap. With a maximum of 500 and 450 already retained, 85.00 becomes
                    // 50.00.
                    if ((Conversions.ToDecimal(strMaxRetainageAmt) != 0))
                    {
                        if ((Conversions.ToDecimal(strRetainageAmt) > (Conversions.ToDecimal(strMaxRetainageAmt) - Conversions.ToDecimal(strRetainageTillDate))))
                            strRetainageAmt = Convert.ToString(Conversions.ToDecimal(strMaxRetainageAmt) - Conversions.ToDecimal(strRetainageTillDate));
                    }


                    // A negative result, for example when more than the cap is already retained,
                    // is shown as zero. The zero is built with gs_decChar so it matches the
                    // separator the conversions expect.
                    if ((Conversions.ToDecimal(strRetainageAmt) < 0m))
                        strRetainageAmt = "0" + RenneLin.mdlGProc.gs_decChar + "00";


                    // The grid is copied into a local, passed by ref to find the column index, and
                    // assigned back, so any replacement the helper makes is kept.
                    GridView grid = gridBR;
                    int cellIndex = RenneLin.mdlGProc.gp_GetCellIndex(ref grid, "RetainageAmt");
                    gridBR = grid;
                    gridBR.Rows[rowNumber].Cells[cellIndex].Text = Strings.FormatCurrency(strRetainageAmt, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);



                    break;
                }


            case "RETAINER":
                {


                    // The typed retainer is first held to the amount next due as it stood before
                    // this edit. It is then held to the retainer balances available, and the
                    // totals are rebuilt from the result.
                    if ((Conversions.ToDecimal(txtRetainer) > Conversions.ToDecimal(txtAmtNextDue)))
                        txtRetainer = Convert.ToString(Conversions.ToDecimal(txtAmtNextDue));


                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtRetainer")).Text = Strings.FormatCurrency(txtRetainer, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);



                    // ' We dont want to be able to enter in a retainer amount to be used more than the amount available
                    //    '              '  if its larger then the amount available we need to increment the client retainer's balance instead
                    if ((Conversions.ToDecimal(txtRetainer) > (Conversions.ToDecimal(strRetAvail) + Conversions.ToDecimal(strClientRetAvail))))
                    {
                        // This branch runs when the request exceeds the project and client
                        // balances together. The difference is the client's used retainer minus
                        // the request, computed in Double. A negative difference raises the client
                        // balance in the step below.
                        string strRetDiff = Conversions.ToString(Conversions.ToDouble(fp_GetClientRetainerUsed(strClientID)) - Convert.ToDouble(Conversions.ToDecimal(txtRetainer)));
                        // A difference larger than the client balance would drive that balance
                        // below zero, so it is ignored and treated as 0.
                        if ((Conversions.ToDecimal(strRetDiff) > Conversions.ToDecimal(strClientRetAvail)))
                        {
                            strRetDiff = "0";
                        }


                        // For example, with RetAvail 100.00, ClientRetAvail 50.00, a request of
                        // 200.00 and 180.00 used, the difference is -20.00. The client balance
                        // becomes 70.00 and the retainer 170.00. The adjusted client balance only
                        // feeds this calculation and is not written to the grid.
                        strClientRetAvail = Convert.ToString((Conversions.ToDecimal(strClientRetAvail) - Conversions.ToDecimal(strRetDiff)));
                        txtRetainer = Convert.ToString((Conversions.ToDecimal(strRetAvail) + Conversions.ToDecimal(strClientRetAvail)));

                    }
                    else if ((Conversions.ToDecimal(txtRetainer) > Conversions.ToDecimal(strRetAvail)))
                    {
                        // Here the request fits within both balances together but exceeds the
                        // project balance alone. The client balance is adjusted the same way as
                        // above.
                        string strRetDiff = Conversions.ToString((Conversions.ToDouble(fp_GetClientRetainerUsed(strClientID)) - Convert.ToDouble(Conversions.ToDecimal(txtRetainer))));

                        if ((Conversions.ToDecimal(strRetDiff) > Conversions.ToDecimal(strClientRetAvail)))
                        {
                            strRetDiff = "0";
                        }


                        strClientRetAvail = Convert.ToString((Conversions.ToDecimal(strClientRetAvail) - Conversions.ToDecimal(strRetDiff)));

                        // The retainer is reduced only when the adjusted client balance can't
                        // cover the part above the project balance.
                        if ((Conversions.ToDecimal(strClientRetAvail) < (Conversions.ToDecimal(txtRetainer) - Conversions.ToDecimal(strRetAvail))))
                            txtRetainer = Convert.ToString((Conversions.ToDecimal(strRetAvail) + Conversions.ToDecimal(strClientRetAvail)));
                    }



                    // Same gross and next-due formula as the DISCOUNT branch, using the retainer
                    // as limited above. Unlike that branch, the retainage cell is left unchanged.
                    strAmtServiceBilled = Convert.ToString((Conversions.ToDecimal(strAmtServiceBilled) + Conversions.ToDecimal(strAmtServiceBilledTax) + Conversions.ToDecimal(strAmtExpenseBilled) + Conversions.ToDecimal(strAmtExpenseBilledTax) + Conversions.ToDecimal(strMainServiceTax) + Conversions.ToDecimal(strMainExpenseTax)));
                    txtAmtNextDue = Convert.ToString((Conversions.ToDecimal(strAmtServiceBilled) - Conversions.ToDecimal(txtRetainer)) - Conversions.ToDecimal(txtDiscount));

                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtAmtNextDue")).Text = Strings.FormatCurrency(txtAmtNextDue, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtRetainer")).Text = Strings.FormatCurrency(txtRetainer, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
                    ((TextBox)gridBR.Rows[rowNumber].FindControl("txtDiscount")).Text = Strings.FormatCurrency(txtDiscount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                    break;
                }


            case "PERCENTCOMPLETE":
                {

                    // Compute the remaining amount to bill based on the % complete.
                    //  To gauge the amount of the bill we check the contract total amount to determine the amount it should reach at the 100% mark. we take off
                    // the amount already billed.


                    if (Conversions.ToDouble(strContractAmount) > 0.0)
                    {
                        // Target billing is the percentage of the contract amount, computed in
                        // Double. For example, 50 percent of 10000.00 gives 5000.00. A contract
                        // amount of zero or less skips the branch and writes nothing.
                        string strBillAmt = Conversions.ToString(Convert.ToDouble(Conversions.ToDecimal(txtPercentComplete) / 100) * Conversions.ToDouble(strContractAmount));
                        string SqlStatement = "SELECT ";
                        SqlStatement = SqlStatement + " Sum(TransactionTable.fixedfee) AS SumfixedfeeAmountToDate";
                        SqlStatement = SqlStatement + " From TransactionTable ";
                        // Sums the fixed fee on this project's transactions whose invoice number
                        // isn't '0'. An empty result counts as zero.
                        SqlStatement = SqlStatement + " WHERE (TransactionTable.TransactionInvNum <> '0') AND (TransactionTable.ProjectID= '" + (strProjectID ?? "").Replace("'", "''") + "');";


                        string strFixedFeeBT = RenneLin.mdlGProc.gf_ExecuteQueryScalar(SqlStatement, (OleDbConnection)Session["cnGlobal"]);

                        if (strFixedFeeBT == "")
                        {
                            strFixedFeeBT = "0";
                        }

                        // Amount next due is the target less service, service tax, expense and
                        // expense tax already billed, with the invoiced fixed fee added back.
                        string strNetAmtNextDue = Convert.ToString((Conversions.ToDecimal(strBillAmt) - Conversions.ToDecimal(strServiceAmtBilledtoDate) - Conversions.ToDecimal(strServiceTaxAmtBilledtoDate) + Conversions.ToDecimal(strFixedFeeBT)));
                        strNetAmtNextDue = Convert.ToString((Conversions.ToDecimal(strNetAmtNextDue) - Conversions.ToDecimal(strExpAmtBilledtoDate) - Conversions.ToDecimal(strExpTaxAmtBilledToDate)));
                        // All eight extra figures are added, both the current ones and those
                        // billed to date.
                        strNetAmtNextDue = Convert.ToString(Conversions.ToDecimal(strNetAmtNextDue) + Conversions.ToDecimal(strExtraAmount) + Conversions.ToDecimal(strExtraAmountBilledToDate) + Conversions.ToDecimal(strExtraTaxAmount) + Conversions.ToDecimal(strExtraTaxAmtBilledToDate));
                        strNetAmtNextDue = Convert.ToString(Conversions.ToDecimal(strNetAmtNextDue) + Conversions.ToDecimal(strExtraExpAmount) + Conversions.ToDecimal(strExtraExpAmountBilledToDate) + Conversions.ToDecimal(strExtraExpTaxAmount) + Conversions.ToDecimal(strExtraExpTaxAmtBilledToDate));
                        // The MST percentage is applied to the running total less the current
                        // expense and its tax, and the result is added. For example, with 2000.00
                        // left, no expenses and MST 5, the total becomes 2100.00.
                        strNetAmtNextDue = Convert.ToString(Conversions.ToDecimal(strNetAmtNextDue) + ((Conversions.ToDecimal(strNetAmtNextDue) - Conversions.ToDecimal(strAmtExpenseBilled) - Conversions.ToDecimal(strAmtExpenseBilledTax)) * (Conversions.ToDecimal(strMST) / 100)));
                        strNetAmtNextDue = Convert.ToString(Conversions.ToDecimal(strNetAmtNextDue) + Conversions.ToDecimal(strMainExpenseTax));
                        // Discount and retainer come off last. Continuing the example with a
                        // retainer of 100.00, the result is 2000.00.
                        strNetAmtNextDue = Convert.ToString((Conversions.ToDecimal(strNetAmtNextDue) - Conversions.ToDecimal(txtDiscount) - Conversions.ToDecimal(txtRetainer)));

                        // safty check this number as its returns negative values when wrong 
                        // if positive (correct value) sub the amount next due field text box

                        if (Conversions.ToDecimal(strNetAmtNextDue) >= 0m)
                        {
                            ((TextBox)gridBR.Rows[rowNumber].FindControl("txtAmtNextDue")).Text = Strings.FormatCurrency(strNetAmtNextDue, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                        }

                    }

                    break;
                }


            case "AMTNEXTDUE":
                {


                    // Works backwards from the amount the user typed. The total before retainer
                    // and discount is split into expense, expense add-on tax, service and service
                    // tax.
                    string strAmtTotalDue = Convert.ToString((Conversions.ToDecimal(txtAmtNextDue) + Conversions.ToDecimal(txtRetainer) + Conversions.ToDecimal(txtDiscount)));

                    string strAmtExpenseCost = Convert.ToString(Conversions.ToDecimal(strAmtExpenseBilled) + Conversions.ToDecimal(strAmtExpenseBilledTax));

                    // The expense cost, grossed up by the MET percentage, is taken off the total
                    // first. Its difference from the cost becomes the main expense tax. For
                    // example, 100.00 of expense at MET 10 gives 110.00 and an add-on of 10.00.
                    string strAmtServiceBilledBackOut = Convert.ToString(Conversions.ToDecimal(strAmtExpenseCost) + (Conversions.ToDecimal(strAmtExpenseCost) * (Conversions.ToDecimal(strMET) / 100)));
                    string strExpenseAddOn = Conversions.ToString(Conversions.ToDouble(strAmtServiceBilledBackOut) - Conversions.ToDouble(strAmtExpenseCost));
                    string strAmtServiceExtraWPHCorrection;
                    // The correction ratio is (service + service tax - fixed fee) / (service -
                    // fixed fee), using the row's figures as read. When service minus fixed fee is
                    // under 0.01, a ratio of 1 is used to keep the divisor away from zero.
                    if ((System.Convert.ToDouble((Conversions.ToDecimal(strAmtServiceBilled) - Conversions.ToDecimal(strAllocationFixedFeeAmt))) < 0.01))
                    {
                        //  avoid dividing by zero ... (labor and expenses are zero ,its a fixed fee task)
                        strAmtServiceExtraWPHCorrection = Conversions.ToString(1);
                    }
                    else
                    {
                        strAmtServiceExtraWPHCorrection = Conversions.ToString(Convert.ToDouble((Conversions.ToDecimal(strAmtServiceBilled) + Conversions.ToDecimal(strAmtServiceBilledTax)) - Conversions.ToDecimal(strAllocationFixedFeeAmt)) / Convert.ToDouble((Conversions.ToDecimal(strAmtServiceBilled) - Conversions.ToDecimal(strAllocationFixedFeeAmt))));
                    }

                    // The remainder is divided by 1 + MST/100 and rounded to two places to get net
                    // service. The remainder minus net service is the main service tax. For
                    // example, 1150.00 total, less 110.00 for expenses, at MST 4 gives 1000.00 net
                    // and 40.00 tax.
                    string strAmtRemainder = Convert.ToString((Conversions.ToDecimal(strAmtTotalDue) - Conversions.ToDecimal(strAmtServiceBilledBackOut)));
                    string strServiceNet = Strings.FormatNumber((Conversions.ToDecimal(strAmtRemainder) / (Decimal.One + (Conversions.ToDecimal(strMST) / 100))), 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
                    string strServiceAddOn = Convert.ToString((Conversions.ToDecimal(strAmtRemainder) - Conversions.ToDecimal(strServiceNet)));

                    // Both add-on tax cells are written before the service cells, using the values
                    // just derived.
                    GridView grid = gridBR;
                    int cellIndex = RenneLin.mdlGProc.gp_GetCellIndex(ref grid, "MainExpenseTaxAmt");
                    gridBR = grid;
                    gridBR.Rows[rowNumber].Cells[cellIndex].Text = Strings.FormatCurrency(strExpenseAddOn, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                    grid = gridBR;
                    cellIndex = RenneLin.mdlGProc.gp_GetCellIndex(ref grid, "MainServiceTaxAmt");
                    gridBR = grid;
                    gridBR.Rows[rowNumber].Cells[cellIndex].Text = Strings.FormatCurrency(strServiceAddOn, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
                    // The ratio is computed again from the same original service, service tax and
                    // fixed-fee figures. The strAmtServiceBilled variable is only reassigned after
                    // this point.
                    if ((System.Convert.ToDouble((Conversions.ToDecimal(strAmtServiceBilled) - Conversions.ToDecimal(strAllocationFixedFeeAmt))) < 0.01))
                    {
                        //  avoid dividing by zero ... (labor and expenses are zero ,its a fixed fee task)
                        strAmtServiceExtraWPHCorrection = Conversions.ToString(1);
                    }
                    else
                    {
                        strAmtServiceExtraWPHCorrection = Conversions.ToString(((Convert.ToDouble(Conversions.ToDecimal(strAmtServiceBilled)) + Convert.ToDouble(Conversions.ToDecimal(strAmtServiceBilledTax)) - Convert.ToDouble(Conversions.ToDecimal(strAllocationFixedFeeAmt))) / Convert.ToDouble((Conversions.ToDecimal(strAmtServiceBilled) - Conversions.ToDecimal(strAllocationFixedFeeAmt)))));
                    }

                    // The amount less the fixed fee is divided by the ratio to separate out service
                    // tax, and the fixed fee is added back after the tax split, so the tax is never
                    // charged on it.
                    strAmtServiceBilled = Convert.ToString(((Conversions.ToDecimal(strServiceNet) - Conversions.ToDecimal(strAllocationFixedFeeAmt)) / Conversions.ToDecimal(strAmtServiceExtraWPHCorrection)));
                    // For example, a net service of 1100.00, a fixed fee of 100.00 and a ratio of
                    // 1.1 split 1000.00 into 909.09 of service and 90.91 of tax. Adding the fee
                    // back gives 1009.09 for the service cell.
                    strAmtServiceBilledTax = Convert.ToString((Conversions.ToDecimal(strServiceNet) - Conversions.ToDecimal(strAllocationFixedFeeAmt) - Conversions.ToDecimal(strAmtServiceBilled)));
                    strAmtServiceBilled = Convert.ToString((Conversions.ToDecimal(strAmtServiceBilled) + Conversions.ToDecimal(strAllocationFixedFeeAmt)));

                    grid = gridBR;
                    cellIndex = RenneLin.mdlGProc.gp_GetCellIndex(ref grid, "ServiceAmt");
                    gridBR = grid;
                    gridBR.Rows[rowNumber].Cells[cellIndex].Text = Strings.FormatCurrency(strAmtServiceBilled, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                    grid = gridBR;
                    cellIndex = RenneLin.mdlGProc.gp_GetCellIndex(ref grid, "ServiceTaxAmt");
                    gridBR = grid;
                    gridBR.Rows[rowNumber].Cells[cellIndex].Text = Strings.FormatCurrency(strAmtServiceBilledTax, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);


                    // Retainage is recomputed as in the DISCOUNT branch. Here it is based on the
                    // amount next due as typed, not on a recalculated value.
                    string SqlStatement = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" + (strProjectID ?? "").Replace("'", "''") + "'";
                    string strRetainageBillPerc = RenneLin.mdlGProc.gf_ExecuteQueryScalar(SqlStatement, (OleDbConnection)Session["cnGlobal"]);

                    if (strRetainageBillPerc == "")
                    {
                        strRetainageBillPerc = "0";
                    }

                    strRetainageAmt = Convert.ToString((Conversions.ToDecimal(txtAmtNextDue) * Conversions.ToDecimal(strRetainageBillPerc)) / 100);



                    // A maximum of zero means no cap. Otherwise retainage is limited to what is
                    // left under the cap, and a negative result is shown as zero.
                    if ((Conversions.ToDecimal(strMaxRetainageAmt) != 0))
                    {
                        if ((Conversions.ToDecimal(strRetainageAmt) > (Conversions.ToDecimal(strMaxRetainageAmt) - Conversions.ToDecimal(strRetainageTillDate))))
                            strRetainageAmt = Convert.ToString(Conversions.ToDecimal(strMaxRetainageAmt) - Conversions.ToDecimal(strRetainageTillDate));
                    }


                    if ((Conversions.ToDecimal(strRetainageAmt) < 0m))
                        strRetainageAmt = "0" + RenneLin.mdlGProc.gs_decChar + "00";

                    // Currency formatting rounds to two decimals for display only. The unrounded
                    // values are not kept anywhere.
                    grid = gridBR;
                    cellIndex = RenneLin.mdlGProc.gp_GetCellIndex(ref grid, "RetainageAmt");
                    gridBR = grid;
                    gridBR.Rows[rowNumber].Cells[cellIndex].Text = Strings.FormatCurrency(strRetainageAmt, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);

                    break;
                }


        }

    }
}
