/*
 * Serves a report page: each load points the viewer at the application's image folder and reads
 * the "reportname" query value; for "DabAmar" it lists users from J_KARBAR by name, counts each
 * user's rows in Input and Output, fills a typed table, loads an .mrt template and binds it to the
 * viewer. Every query uses the connection string in Session["ConnStr"].
 */
using Automation;
using Automation.CSCode.DBManager;
using System;
using System.Data;
using System.IO;
using System.Web;
using System.Web.UI.WebControls;


public class ReportPanel : System.Web.UI.Page
{
    protected Stimulsoft.Report.Web.StiWebViewer StiWebViewer1;

    protected void Page_Load(object sender, EventArgs e)
    {
        // Only the first request is logged, not postbacks.
        if (!IsPostBack)
            GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(Request.Path), "", "", "", "", "");
        String ReportName = null;
        if (this.Page != null)
        {
            string ImgPath = this.Page.Request.ApplicationPath + "/Image/";
            // For ApplicationPath "/" the path is "//Image/" and becomes "/Image/"; for "/App" it
            // stays "/App/Image/".
            ImgPath = ImgPath.Replace("//Image", "/Image");
            StiWebViewer1.ImagesPath = ImgPath;

            ReportName = this.Page.Request.QueryString.Get("reportname");
        }

        // A missing, empty or unmatched name leaves the viewer with no report.
        if(ReportName != null && ReportName.Length > 0)
        {
            switch(ReportName)
            {
                case "DabAmar":
                DataSet1.AmarDabDataTable dst = new DataSet1.AmarDabDataTable();
                String Query = "SELECT  CODE, FULL_NAME   FROM J_KARBAR order by FULL_NAME";
                Automation.CSCode.DBManager.TableHandler th = new Automation.CSCode.DBManager.TableHandler(Session["ConnStr"].ToString(), "DabAmar", Query);
                // Each user row runs two further count queries.
                foreach (System.Data.DataRowView dr in th.UndeletedView)
                    dst.AddAmarDabRow(
                        dr["FULL_NAME"].ToString(), 
                        GetInpCnt(GlUtils.Cnv2Int(dr["CODE"])), 
                        GetIOutCnt(GlUtils.Cnv2Int(dr["CODE"]))
                        );
               

                Stimulsoft.Report.StiReport newReport = new Stimulsoft.Report.StiReport();
                // MapPath("") resolves the current page's folder, so the template is found
                // relative to it.
                newReport.Load(System.Web.HttpContext.Current.Server.MapPath("") + @"\Reports_MRT\AmarDab.mrt");
                newReport.RegData(dst);
                StiWebViewer1.Report = newReport;
                break;

            }
        }
    }

    /// <summary>
    /// Counts Output rows whose Sabt_Code equals Code.
    /// </summary>
    int GetIOutCnt(int Code)
    {
        String Qeury = "select count (*) from  Output WHERE " + " Sabt_Code" + " = " + Code.ToString();
        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(Qeury, Session["ConnStr"].ToString()));
    }

    int GetInpCnt(int Code)
    {
        // Counts Input rows whose User_Code equals Code.
        String Qeury = "select count (*) from  Input WHERE " + " User_Code" + " = " + Code.ToString();
        return GlUtils.Cnv2Int(GlUtils.ExecuteScalar(Qeury, Session["ConnStr"].ToString()));
    }
    protected void Button1_Click(object sender, EventArgs e)
    { }
}
