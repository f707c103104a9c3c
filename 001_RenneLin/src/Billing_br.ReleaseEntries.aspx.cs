/*
 * Reverts a billing run held in session. Time entries and expense rows tagged with the run's BRID
 * and marked 'L' go back to 'N', then every row in either table loses its BRID link. Four UPDATE
 * statements run in order on the session's shared OleDb connection through
 * mdlGProc.gf_ExecuteQuery, each with a GUID literal written in the syntax of the provider named
 * in session.
 */
using System;
using System.Data.OleDb;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.VisualBasic;
using RenneLin;

public partial class Billing_br : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState
{
    protected void fp_SetLtoN()
    {
        string l_sSQL = "";
        OleDbConnection l_cnGlobal;
        try
        {
            // Parsing and reformatting normalizes the session value, so a braced, upper-case GUID
            // becomes lower-case hyphenated text without braces, and the SQL below adds the braces
            // back. A null or non-GUID value throws here and nothing is updated.
            string l_sBRID = Guid.Parse(Session["BR_SessionGUID"].ToString()).ToString();
            l_sSQL = "UPDATE TimeEntry SET TEBillStatus = 'N' ";
            l_sSQL = l_sSQL + "WHERE (TEBillStatus = 'L')";
            var switchExpr = Strings.UCase(Convert.ToString(Session["gs_DataProvider"]));
            switch (switchExpr)
            {
                case "JET":
                    // JET needs its {guid {...}} literal to compare a GUID column; other providers
                    // get the braced GUID as a quoted string.
                    l_sSQL = l_sSQL + " AND BRID = {guid {" + l_sBRID + "}};";
                    break;
                default:
                    l_sSQL = l_sSQL + " AND BRID = '{" + l_sBRID + "}';";
                    break;
            }
            l_cnGlobal = (OleDbConnection)Session["cnGlobal"];
            mdlGProc.gf_ExecuteQuery(ref l_cnGlobal, l_sSQL);
            l_sSQL = "UPDATE ExpenseLog SET ELBilled = 'N' ";
            l_sSQL = l_sSQL + "WHERE (ELBilled = 'L')";
            var switchExpr1 = Strings.UCase(Convert.ToString(Session["gs_DataProvider"]));
            switch (switchExpr1)
            {
                case "JET":
                    l_sSQL = l_sSQL + " AND BRID = {guid {" + l_sBRID + "}};";
                    break;
                default:
                    l_sSQL = l_sSQL + " AND BRID = '{" + l_sBRID + "}';";
                    break;
            }
            l_cnGlobal = (OleDbConnection)Session["cnGlobal"];
            mdlGProc.gf_ExecuteQuery(ref l_cnGlobal, l_sSQL);
            // The status resets must run before BRID is cleared, because they select rows by BRID
            // and would match nothing afterward.
            l_sSQL = "UPDATE TimeEntry SET BRID = NULL ";
            var switchExpr2 = Strings.UCase(Convert.ToString(Session["gs_DataProvider"]));
            switch (switchExpr2)
            {
                case "JET":
                    l_sSQL = l_sSQL + " WHERE BRID = {guid {" + l_sBRID + "}};";
                    break;
                default:
                    l_sSQL = l_sSQL + " WHERE BRID = '{" + l_sBRID + "}';";
                    break;
            }
            l_cnGlobal = (OleDbConnection)Session["cnGlobal"];
            mdlGProc.gf_ExecuteQuery(ref l_cnGlobal, l_sSQL);
            l_sSQL = "UPDATE ExpenseLog SET BRID = NULL ";
            var switchExpr3 = Strings.UCase(Convert.ToString(Session["gs_DataProvider"]));
            switch (switchExpr3)
            {
                case "JET":
                    l_sSQL = l_sSQL + " WHERE BRID = {guid {" + l_sBRID + "}};";
                    break;
                default:
                    l_sSQL = l_sSQL + " WHERE BRID = '{" + l_sBRID + "}';";
                    break;
            }
            l_cnGlobal = (OleDbConnection)Session["cnGlobal"];
            mdlGProc.gf_ExecuteQuery(ref l_cnGlobal, l_sSQL);
        }
        catch (Exception ex)
        {
        }
    }
}
