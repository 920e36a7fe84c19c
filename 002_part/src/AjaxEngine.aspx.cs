/*
 * Answers autocomplete and lookup requests. It reads the "param" query value, which holds four
 * pipe-separated parts: control name, return control, search text and caller. It then branches on
 * the control name. Most branches run a LIKE search on a lookup table (users, input senders,
 * subjects, organizations) and write an HTML table whose rows call the client-side
 * UpdateAjaxControl with a pipe-joined value. Other branches return a JSON string, a plain-text
 * user name, a duplicate-letter message, or write a print log entry. The i counter numbers cells
 * across one request.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using Automation;
using DBManager = Automation.CSCode.DBManager;

public class AjaxEngine : Page, IRequiresSessionState
{
/// <summary>
/// Holds the result of the most recent lookup query; each branch overwrites it before reading rows.
/// </summary>
private DataTable dtTmp;
/// <summary>
/// SQL text built per branch; search text reaches it only after single quotes are doubled.
/// </summary>
private string strSql;
/// <summary>
/// Running cell number written into each td id; reset to 0 at the start of Page_Load, so ids start
/// at 1.
/// </summary>
private int i;
    /// <summary>
    /// Encodes values placed in single-quoted title attributes and in visible cell text.
    /// </summary>
    private static string EncodeHtml(string value)
    {
        return HttpUtility.HtmlEncode(value);
    }
    /// <summary>
    /// JavaScript-escapes first so the value fits inside a single-quoted JS literal, then
    /// HTML-encodes because that literal sits inside a double-quoted onclick attribute. The browser
    /// undoes the HTML layer before the script parses, so the two steps must stay in this order.
    /// </summary>
    private static string EncodeJsInHtml(string value)
    {
        return HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(value));
    }
    protected void Page_Load(object sender, EventArgs e)
    {
        // Redirect with true ends the response, so a request without a logged-in user code never
        // reaches the lookups.
        if (UserInfo.Code == null) Response.Redirect("plogin.aspx?ID=20", true);
        // Lookups fire as the user types, so responses are marked uncacheable to keep stale
        // matches from coming back.
        Response.Cache.SetCacheability(HttpCacheability.NoCache);
        string strPara = Page.Request.QueryString["param"];
        // A request needs at least four parts; fewer make the index reads below throw. Example:
        // "inpSender|txtSender|ali|frm" gives control inpSender, return control txtSender, text
        // "ali" and caller frm.
        string [] strParameters = strPara.Split('|');
        string strControlName ;
		string strReturnControl ;
		string strText ;
        string strCaller;
        strControlName = strParameters[0];
        strReturnControl = strParameters[1];
        // Only the search text goes through GetFilteredStr and Trim; the other parts are used as
        // sent.
        strText =   GlUtils.GetFilteredStr(strParameters[2]).Trim() ;
        strCaller = strParameters[3];
		i=0;
        switch (strControlName)
        {
        // With caller "log", a print log entry is written from the session's output object and the
        // response stays empty. Any other caller gets a JSON string.
        case "100":
            if(strCaller == "log") {
               Automation.Output output = UserSession.outputObj;

               GlUtils.RegLog("btnPrint_onclick()","WordContainerOutPrint.aspx","",output.SHOM_SABT, output.TYPE_CODE.ToString(),output.TYPE_DATE,output.TYPE_TIME);
            }
            else{
                string strMatnError = string.Empty;
                // The JSON string is empty unless the session has a MatnError set, in which case
                // it is the fixed message.
                if (UserSession.MatnError != null) strMatnError = "خطا ! : لطفا از برنامه خارج شوید و مجددا وارد شوید";

                System.Web.Script.Serialization.JavaScriptSerializer jsSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                // Serializing a string gives a quoted JSON literal, so an empty message is sent as
                // "".
                string json = jsSerializer.Serialize(strMatnError);
                Response.Clear(); // output جدید از يك خالي كردن 
                Response.ContentType = "application/json";
                Response.Write(json); // ارسال با جيسان به كلاينت
                // Ending here keeps page markup from being appended after the JSON.
                Response.End();
            }
            break;
        case "msgGirande":
        case "outpSigner":
        case "outpSignerAdi":
        case "sabtKonandeh":
        case "typekonande":
        case "inpGirande":
        case "karbar":
        case "karbarAll":
        case "inpGirandeNameDakheli":
            // Active users only (Status = 0), except that karbarAll drops the filter and lists
            // every user.
            string strStatus  =    " AND Status = 0 ";
            if (strControlName == "karbarAll") strStatus    =   string.Empty ;
			// Empty text lists every user with a non-blank name. Otherwise at most 12 users whose
			// full name contains the text are listed. {0} takes the status filter and {1} the
			// ordering expression.
			if (strText == string.Empty)
				strSql = @"select FULL_NAME,Dakheli_Name, CODE from j_karbar where  ltrim(rtrim(FULL_NAME)) <> '' {0} order by {1} ";
			else 
				strSql = @"select top 12  full_name, Dakheli_Name, code from j_karbar " +
					"  where full_name like N'%" + strText.Trim().Replace("'","''") +  @"%' {0} order by {1}";
                // Placeholders are filled only after the query shape is chosen, so both shapes
                // share the same status filter and Farsi ordering.
                strSql = string.Format(strSql,strStatus,GlUtils.FarsiOrder("FULL_NAME"));
                dtTmp = DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15);
                // With no matching rows nothing is written, and the client receives an empty body.
                if (dtTmp.Rows.Count > 0)
                {
					this.Page.Response.Write (@"<table id = 'DivTable' bgcolor='#fbfbfb' width='100%'   style=' font-family:Tahoma;" +
                          "font-size:11px;border: solid 1px #FFFFFF;border-color :Black;'>");
                            foreach (DataRow dr in dtTmp.Rows)
                            {
								i = i +1;
								// Every user branch except inpGirandeNameDakheli returns
								// "FULL_NAME|returnControl|caller|CODE". The exception returns
								// Dakheli_Name plus a trailing "|1" but still shows FULL_NAME.
								// Example: name Ali, Dakheli_Name A1, code 7, return txtTo, caller
								// f gives "A1|txtTo|f|7|1" with "Ali" displayed.
								if (strControlName != "inpGirandeNameDakheli")
									Response.Write("<tr><td id=" + i.ToString() + " title = '"+ EncodeHtml(dr["FULL_NAME"].ToString().Trim() + "|" +
										strReturnControl + "|" + strCaller +"|" + dr["CODE"].ToString()) +
										"' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                " "+
                          " onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(dr["FULL_NAME"].ToString().Trim()+ "|" +
										strReturnControl + "|" + strCaller +"|" + dr["CODE"].ToString()) + "' )" + '"' +" >" +
                          EncodeHtml(dr["FULL_NAME"].ToString().Trim()) + "</font></td></tr>");
								else
									Response.Write("<tr><td id=" + i.ToString() + " title = '"+ EncodeHtml(dr["Dakheli_Name"].ToString().Trim() + "|" +
										strReturnControl + "|" + strCaller +"|" + dr["CODE"].ToString() +
										"|1") +
										"' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                                " " +
                          " onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(dr["Dakheli_Name"].ToString().Trim()+ "|" +
								strReturnControl + "|" + strCaller +"|" + dr["CODE"].ToString() + "|1")+  "' )" + '"' +" >" +
                          EncodeHtml(dr["FULL_NAME"].ToString().Trim()) + "</font></td></tr>");
                            }
                            Response.Write("</table>");
                }
            break;
        // The text is converted with Cnv2Int and the matching user name is looked up. A non-blank
        // name is written as "name|returnControl|caller|text", for example "Ali|txtUser|f|15"; a
        // blank name leaves the body empty.
        case "karbarCode":
              string strName = Automation.j_Karbar.GetUserFulName (Automation.GlUtils.Cnv2Int(strText),UserSession.ConnStr);
                     if(strName.Trim()!= string.Empty)
                     {
                         Response.ContentType = "text/plain";
                         Response.Write(strName + "|" + strReturnControl + "|" + strCaller + "|" + strText);
                     }
                 break;
        case "inpSender"://GetDataTable
            // Up to 50 sender names containing the text, with no DISTINCT or ORDER BY, so repeated
            // names come back as separate rows in database order.
            strSql = @"select  top 50 SENDER_NAME from input where SENDER_NAME like N'%" + strText.Trim().Replace("'","''") + "%'";
            dtTmp = DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15);
                if (dtTmp.Rows.Count > 0)
                {
                     this.Page.Response.Write (@"<table id = 'DivTable' bgcolor='#fbfbfb' width='100%'   style=' font-family:Tahoma;" +
	               "font-size:11px;border: solid 1px #FFFFFF;border-color :Black;'>");
                            foreach (DataRow dr in dtTmp.Rows)
                            {
								i = i +1;
                                // Sender rows carry only "name|returnControl|caller" with no code
                                // part.
                                Response.Write("<tr><td id=" + i.ToString() + " title = '"+ EncodeHtml(dr["SENDER_NAME"].ToString().Trim() + "|" +
									strReturnControl + "|" + strCaller) +
                                  "' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                              " " +
                          " onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(dr["SENDER_NAME"].ToString().Trim()+ "|" +
							strReturnControl + "|" + strCaller) +	"' )" + '"' +" >" +
                          EncodeHtml(dr["SENDER_NAME"].ToString().Trim()) + "</font></td></tr>");
                            }
                            Response.Write("</table>");
                }
            break;
            case "inpSubject"://GetDataTable
                // Empty text lists up to 50 distinct input subjects; a search lists up to 15 that
                // contain the text, both in Farsi order.
                if (strText == string.Empty)
					strSql = string.Format(@"select DISTINCT top 50  MOZOU1 FROM Input  Order By {0} ",GlUtils.FarsiOrder ("MOZOU1"));
                else
                    strSql = string.Format(@"select DISTINCT top 15 MOZOU1 FROM Input where MOZOU1 like N'%{0}%' Order By {1} ",strText.Trim().Replace("'","''"),GlUtils.FarsiOrder ("MOZOU1"));
                dtTmp = DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15);
                if (dtTmp.Rows.Count > 0)
                {
					 this.Page.Response.Write (@"<table id = 'DivTable' bgcolor='#fbfbfb' width='100%'   style=' font-family:Tahoma;" +
                          "font-size:11px;border: solid 1px #FFFFFF;border-color :Black;'>");
                            foreach (DataRow dr in dtTmp.Rows)
                            {
								i = i +1;
                                // Subject rows carry "subject|returnControl|caller", the same
                                // three-part value as sender rows.
                                Response.Write("<tr><td id=" + i.ToString() + " title = '"+ EncodeHtml(dr["MOZOU1"].ToString().Trim() + "|" +
										strReturnControl + "|" + strCaller) +
                                  "' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
           " " +
                          " onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(dr["MOZOU1"].ToString().Trim()+ "|" +
										strReturnControl + "|" + strCaller) + "' )" + '"' +" >" +
                          EncodeHtml(dr["MOZOU1"].ToString().Trim()) + "</font></td></tr>");
                            }
                            Response.Write("</table>");
                }
            break;
             case "outpSubject"://GetDataTable
                 // Same as the input-subject branch, but reads MOZOU from the output table.
                 if (strText == string.Empty)
					 strSql = string.Format(@"select DISTINCT top 50  MOZOU FROM output  Order By {0} ",GlUtils.FarsiOrder ("MOZOU"));
                 else
					strSql = string.Format(@"select DISTINCT top 15 MOZOU FROM output where MOZOU like N'%{0}%' Order By {1} ",strText.Trim().Replace("'","''"),GlUtils.FarsiOrder ("MOZOU"));
                dtTmp = DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15);
                if (dtTmp.Rows.Count > 0)
                {
					 this.Page.Response.Write (@"<table id = 'DivTable' bgcolor='#fbfbfb' width='100%'   style=' font-family:Tahoma;" +
                          "font-size:11px;border: solid 1px #FFFFFF;border-color :Black;'>");
                            foreach (DataRow dr in dtTmp.Rows)
                            {
								i = i +1;
                                Response.Write("<tr><td id=" + i.ToString() + " title = '"+ EncodeHtml(dr["MOZOU"].ToString().Trim() + "|" +
										strReturnControl + "|" + strCaller) +
                                  "' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
           " " +
                          " onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(dr["MOZOU"].ToString().Trim()+ "|" +
										strReturnControl + "|" + strCaller) + "' )" + '"' +" >" +
                          EncodeHtml(dr["MOZOU"].ToString().Trim()) + "</font></td></tr>");
                            }
                            Response.Write("</table>");
                }
            break;
         case "inpSenderOrg":
         case "outpReceiver":
             // Empty text lists every organization with no row limit; a search returns at most 15.
             if (strText == string.Empty)
				 strSql = string.Format(@"select  Sazman, Code  from j_Sazman  Order By {0} ",GlUtils.FarsiOrder ("Sazman"));
			 else
				 strSql = string.Format(@"select top  15 Sazman, Code from j_Sazman where " +
                     "Sazman like N'%{0}%' Order By {1} " ,strText.Trim().Replace("'","''"),GlUtils.FarsiOrder ("Sazman"));
                dtTmp = DBManager.TableHandler.GetDataTable(strSql, UserSession.ConnStr, 15);
                if (dtTmp.Rows.Count > 0)
                {
                     this.Page.Response.Write (@"<table id = 'DivTable' bgcolor='#fbfbfb' width='100%'   style=' font-family:Tahoma;" +
                          "font-size:11px;border: solid 1px #FFFFFF;border-color :Black;'>");
                            foreach (DataRow dr in dtTmp.Rows)
                            {
								i = i +1;
                                // Organization rows carry "Sazman|returnControl|caller|CODE|0",
                                // five parts like the internal-name user rows.
                                Response.Write("<tr><td id=" + i.ToString() + " title = '"+ EncodeHtml(dr["Sazman"].ToString().Trim() + "|" +
                                    strReturnControl + "|" + strCaller +"|" + dr["CODE"].ToString() +"|0") +
                                  "' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                                " " +
                          " onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(dr["Sazman"].ToString().Trim()+ "|" +
									strReturnControl + "|" + strCaller +"|" + dr["CODE"].ToString() +"|0") +  "' )" + '"' +" >" +
                          EncodeHtml(dr["Sazman"].ToString().Trim()) + "</font></td></tr>");
                            }
                            Response.Write("</table>");
                }else
				{
					 // When nothing matches, one row offers the typed text itself with code 0, so
					 // the field can take a free-text organization. Example:
					 // "NewOrg|txtRecv|f|0|0". An empty text on an empty table yields a row with
					 // an empty value.
					 this.Page.Response.Write (@"<table id = 'DivTable' bgcolor='#fbfbfb' width='100%'   style=' font-family:Tahoma;" +
                          "font-size:11px;border: solid 1px #FFFFFF;border-color :Black;'>");
					  Response.Write("<tr><td id=1" + " title = '" + EncodeHtml(strText  + "|" +
                                    strReturnControl + "|" + strCaller +"|0|0") +
                                  "' onfocus= this.style.backgroundColor='#006699';this.style.color='#ffffff'" +
                          "  onblur = this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          "  onmouseover= this.style.backgroundColor='#006699';this.style.color='#ffffff' onmouseout= this.style.backgroundColor='#fbfbfb';this.style.color='#000000'" +
                          " >&nbsp;<font style='cursor:hand'  " +
                          " onclick= " + '"' + "UpdateAjaxControl('"+ EncodeJsInHtml(strText + "|" +
									strReturnControl + "|" + strCaller +"|0|0")+  "' )" + '"' +" >" +
						 EncodeHtml(strText) + "</font></td></tr>");
                            Response.Write("</table>");

                    }
                break;
            case "chkSenderOrgReplication":
                    // This branch reads parts 1 to 3 as the raw registration number to exclude,
                    // the letter number and the letter date. The unfiltered parts are used, not
                    // strText. It looks for another input row with the same letter number and
                    // date.
                    strSql     = @"select (Shom_Sabt+ 'و  فرستنده ' +Sender_name) as Sender  from " +
                        " Input  WHERE  ltrim(rtrim(SHOM_SABT)) <> '" + strParameters[1].Replace("'","''")  + "'" +
                        " AND ltrim(rtrim(SHOM_NAME)) = '" + strParameters[2].Replace("'","''") + "'" +
                        " AND TAR_NAMEH = '" + strParameters[3].Replace("'","''") + "'";
                      // ExecuteScalar yields the first column of the first match. Convert.ToString
                      // turns null or DBNull into "", so no match gives an empty string.
                      string strReplicationResult = Convert.ToString(GlUtils.ExecuteScalar(strSql, UserSession.ConnStr));
                        // Only a found duplicate produces output. The message embeds the existing
                        // registration number and sender, HTML-encoded; otherwise the body stays
                        // empty.
                        if (strReplicationResult != "")
                        {
                            Response.Write    ( "این نامه قبلا باشماره  " +  EncodeHtml(strReplicationResult)  + "  ثبت شده   " );
                        }
                break;
        }
    }
}
