/*
 * Decides per-user, per-form permissions from the Tbl_Access_Form table and adds client-side
 * behaviour to ASP.NET pages. Safhe.Dastresy checks a form-specific row first and falls back to
 * the row whose FORMID is 'All' for the same user and system, returning whether the form may be
 * read and setting four button flags. Mask attaches keyboard scripts to TextBox controls,
 * reformats their text through mask and unmask, and writes small script blocks straight into the
 * current HTTP response, so its response-writing methods need HttpContext.Current during a
 * request.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;

namespace Talrarex
{
    public class Safhe
    {
        /// <summary>
        /// Marked [ThreadStatic], so requests on different threads each get their own command and
        /// reader; each Dastresy call replaces them.
        /// </summary>
        [ThreadStatic] private static SqlCommand cmd;
        [ThreadStatic] private static SqlDataReader dr;
        
        /// <summary>
        /// Returns true when the user may open the form. The form's own row wins whenever it
        /// exists; only without it does the 'All' row for the same user and system decide. With
        /// neither row, every flag is false and the result is false.
        /// </summary>
        public static bool Dastresy(string strFormID, string strUserID, string strSystemID, out bool btnNew, out bool btnEdit, out bool btnDel, out bool btnPrint)
        {
            // The "True" defaults matter when no form row exists, because the second stage then
            // compares against these untouched values.
            string TaFrmRead = "True";
            string TaFrmAdd = "True";
            string TaFrmEdit = "True";
            string TaFrmDel = "True";
            string TaFrmPrint = "True";

            string TaSysRead = "True";
            string TaSysAdd = "True";
            string TaSysEdit = "True";
            string TaSysDel = "True";
            string TaSysPrint = "True";

            bool FormRowFound = true;

            // All four flags start true; a form row can only clear them, while a missing form row
            // clears all four before the fallback runs.
            btnNew = true;
            btnEdit = true;
            btnDel = true;
            btnPrint = true;

            bool RowFound = false;

            SqlConnection cn = new SqlConnection(Satina.Ertebat);

            cmd = new SqlCommand("Select * From Tbl_Access_Form  Where FORMID=@FormID And USERID=@UserID AND SYSTEMID = @SystemID", cn);
            cmd.Parameters.AddWithValue("@FormID", strFormID ?? string.Empty);
            cmd.Parameters.AddWithValue("@UserID", strUserID ?? string.Empty);
            cmd.Parameters.AddWithValue("@SystemID", strSystemID ?? string.Empty);

            if (cn.State == ConnectionState.Closed)
                cn.Open();
            dr = cmd.ExecuteReader();
            if (dr.Read())
            {
                RowFound = true;

                // Columns are compared as strings: a SQL bit gives "True" or "False", while DBNull
                // gives an empty string, which matches neither.
                TaFrmRead = dr["READING"].ToString();
                TaFrmAdd = dr["ADDING"].ToString();
                TaFrmEdit = dr["EDITING"].ToString();
                TaFrmDel = dr["DELETEING"].ToString();
                TaFrmPrint = dr["PRINTING"].ToString();

                // A form row with READING "False" returns at once, and the out flags are still all
                // true at that point.
                if (TaFrmRead == "False")
                {
                    if (cn.State == ConnectionState.Open)
                        cn.Close();
                    return false;
                }
                if (TaFrmAdd == "False")
                    btnNew = false;
                if (TaFrmEdit == "False")
                    btnEdit = false;
                if (TaFrmDel == "False")
                    btnDel = false;
                if (TaFrmPrint == "False")
                    btnPrint = false;
            }
            else
            {
                btnNew = false;
                btnEdit = false;
                btnDel = false;
                btnPrint = false;

                FormRowFound = false;
            }


            if (cn.State == ConnectionState.Open)
                cn.Close();

            // With a form row present, the 'All' row is never read. Example: READING "True" and
            // DELETEING "False" return true with only btnDel false. An empty READING passes the
            // check above but returns false here.
            if (RowFound)
                return TaFrmRead == "True";



            // Fallback query: the same user and system, with the literal form id 'All' standing
            // for system-wide rights.
            cmd = new SqlCommand("Select * From Tbl_Access_Form  Where FORMID=N'All' And USERID=@UserID AND SYSTEMID = @SystemID", cn);
            cmd.Parameters.AddWithValue("@UserID", strUserID ?? string.Empty);
            cmd.Parameters.AddWithValue("@SystemID", strSystemID ?? string.Empty);

            if (cn.State == ConnectionState.Closed)
                cn.Open();
            dr = cmd.ExecuteReader();


            if (dr.Read())
            {
                RowFound = true;

                TaSysRead = dr["READING"].ToString();
                TaSysAdd = dr["ADDING"].ToString();
                TaSysEdit = dr["EDITING"].ToString();
                TaSysDel = dr["DELETEING"].ToString();
                TaSysPrint = dr["PRINTING"].ToString();

                if (TaSysRead == "False" && TaFrmRead == "False")
                {

                    if (cn.State == ConnectionState.Open)
                        cn.Close();
                    return false;
                }

                // Reaching here means no form row was found, so all four flags are false and every
                // TaFrm value is still "True". Each flag therefore ends true exactly when its
                // system column is "True".
                if (TaSysAdd == "False" && TaFrmAdd == "False")
                    btnNew = false;
                if (TaSysAdd == "True" && !FormRowFound)
                    btnNew = true;

                if (TaSysEdit == "False" && TaFrmEdit == "False")
                    btnEdit = false;
                if (TaSysEdit == "True" && !FormRowFound)
                    btnEdit = true;

                if (TaSysDel == "False" && TaFrmDel == "False")
                    btnDel = false;
                if (TaSysDel == "True" && !FormRowFound)
                    btnDel = true;

                if (TaSysPrint == "False" && TaFrmPrint == "False")
                    btnPrint = false;
                if (TaSysPrint == "True" && !FormRowFound)
                    btnPrint = true;
            }
            else
            {
                // No row at either level denies the form and all buttons.
                btnNew = false;
                btnEdit = false;
                btnDel = false;
                btnPrint = false;

                if (cn.State == ConnectionState.Open)
                    cn.Close();
                return false;
            }

            if (cn.State == ConnectionState.Open)
                cn.Close();
 
            // RowFound is always true here, so the system READING value decides the result.
            return (RowFound && (TaSysRead == "True"));
        }
    }

    public class Mask
    {

        /// <summary>
        /// Attaches the digit-only key filter and reformats the current Text once on the server;
        /// any format other than "#,###" or "AAA" leaves Text unchanged.
        /// </summary>
        public static void digit_textbox(System.Web.UI.WebControls.TextBox t, string format)
        {
            // Filters keys on the client side. Only digit key codes 48 to 57, Backspace (8) and
            // Enter (13) pass.
            t.Attributes.Add("onkeydown", "if((event.keyCode < 48 || event.keyCode > 57)&&event.keyCode != 8&&event.keyCode != 13) event.returnValue = false;");

            switch (format)
            {
                case ("#,###"):
                    t.Text = mask(t.Text, "#,###"); break;

                case ("AAA"):
                    t.Text = mask(t.Text, "AAA"); break;
            }
        }

        public static void keydown(System.Web.UI.WebControls.TextBox t, String shey)
        {
            // Any key pressed in t is cancelled and instead clicks the element whose id is shey,
            // then moves focus to the element named TextBox1. shey is placed inside a quoted
            // script string as is, so it must be a plain element id.
            t.Attributes.Add("onkeydown", "event.returnValue=false; window.document.getElementById('" + shey + "').click(); window.document.all('TextBox1').focus();");
        }

        public static void keypress(System.Web.UI.WebControls.TextBox t, string key, String shey)
        {
            // Like keydown, but only the key whose code equals key triggers the click, and other
            // keys type normally. JavaScript's == compares the string key with the numeric
            // keyCode, so passing "13" matches Enter.
            t.Attributes.Add("onkeypress", "javascript:if (event.keyCode=='" + key + "'){event.returnValue=false; window.document.getElementById('" + shey + "').click(); window.document.all('TextBox1').focus();}");
        }

        /// <summary>
        /// Strips separators from the text and then rebuilds it in the given format. When fewer
        /// than 4 characters remain after stripping, formatting is skipped and the text is only
        /// passed through Satina.Strreverse twice.
        /// </summary>
        private static string mask(string jomle, string format)
        {
            string d = unmask(Satina.Strreverse(jomle));
            string s = "";
            if (d.Length >= 4)
            {
                switch (format)
                {
                    case ("#,###"):
                        // A comma goes before positions 3, 6, 9, 12, 15, 18, 21 and 23 of d.
                        // Example: d "7654321" builds "765,432,1", which is then handed to
                        // Satina.Strreverse.
                        for (int i = 0; i <= d.Length - 1; i++)
                        {
                            if (i == 3)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 6)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 9)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 12)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 15)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 21)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 23)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            if (i == 18)
                            {
                                s = s + "," + d.Substring(i, 1);
                                continue;
                            }
                            s = s + d.Substring(i, 1);
                        }
                        return Satina.Strreverse(s);

                    case ("AAA"):
                        return Satina.Strreverse(d).ToUpper();

                    case ("aaa"):
                        return Satina.Strreverse(d).ToLower();

                    case ("ymd"):

                        // ymd works on d passed back through Satina.Strreverse and inserts slashes
                        // after four and six characters: "12345678" gives "1234/56/78" and "12345"
                        // gives "1234/5". A length of 4, or more than 8, is returned unchanged.
                        d = Satina.Strreverse(d);

                        if (d.Length == 5)
                            d = d.Substring(0, 4) + "/" + d.Substring(4, 1);
                        else if (d.Length == 6) return d.Substring(0, 4) + "/" + d.Substring(4, 2);
                        else if (d.Length == 7) d = d.Substring(0, 4) + "/" + d.Substring(4, 2) + "/" + d.Substring(6, 1);
                        else if (d.Length == 8) d = d.Substring(0, 4) + "/" + d.Substring(4, 2) + "/" + d.Substring(6, 2);
                        return d;

                    default:
                        return Satina.Strreverse(d);
                }
            }
            return Satina.Strreverse(d);
        }

        /// <summary>
        /// Writes an alert script straight into the response. JavaScriptStringEncode escapes quotes
        /// and backslashes in payam so the text stays inside the string literal.
        /// </summary>
        public static void message(String payam)
        {
            HttpContext.Current.Response.Write("<SCRIPT LANGUAGE=\"JavaScript\">" + Environment.NewLine);
            HttpContext.Current.Response.Write("alert(\"" + HttpUtility.JavaScriptStringEncode(payam) + "\")" + Environment.NewLine);
            HttpContext.Current.Response.Write("</SCRIPT>");
        }

        public static void taeed(String payam, String shey)
        {
            string x = HttpUtility.JavaScriptStringEncode(payam.Replace("\"", "'")).Replace("*/", "*\\/");
            HttpContext.Current.Response.Write("<script language='javascript'>" + Environment.NewLine);
            // Emits script that empties the value of the client object named by shey.
            HttpContext.Current.Response.Write(shey + ".value='';/* if(confirm( '" + x + "' )=true)" + Environment.NewLine);
            HttpContext.Current.Response.Write("'" + shey + "'.value='true';*/ ");
            HttpContext.Current.Response.Write("</script>");
        }

        private static string unmask(string jomle)
        {
            // Removes commas, periods, slashes and backslashes, so "1,234.5" becomes "12345".
            return jomle.Replace(",", "").Replace(".", "").Replace("/", "").Replace(@"\", "");
        }

        public static void window_close(string name)
        {
            HttpContext.Current.Response.Write("<SCRIPT LANGUAGE=\"JavaScript\">" + Environment.NewLine);
            // name is written as a bare script expression, so it must evaluate to a window object
            // on the client, such as "window".
            HttpContext.Current.Response.Write(name + ".close();" + Environment.NewLine);
            HttpContext.Current.Response.Write("</SCRIPT>");
        }

        public static void window_open(string name, string url, int top, int height, int left, int width, int location, int scrollbars, int directories, int menubar, int toolbar, int status, int resizeable)
        {
            HttpContext.Current.Response.Write("<SCRIPT LANGUAGE=\"JavaScript\">" + Environment.NewLine);
            // Each int is written as its number into the feature string, for example scrollbars=1.
            // url and name go into single-quoted literals.
            HttpContext.Current.Response.Write(" window.open('" + url + "','" + name + "','top=" + top + ",left=" + left + ",height=" + height + ",width=" + width + ",scrollbars=" + scrollbars + ",directories=" + directories + ",menubar=" + menubar + ",toolbar=" + toolbar + ",status=" + status + ",resizable=" + resizeable + ",location=" + location + "')" + Environment.NewLine);
            HttpContext.Current.Response.Write("</SCRIPT>");
        }
    }
}
