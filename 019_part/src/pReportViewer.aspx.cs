/*
 * Builds a tabular report at run time from a DataTable and title that earlier pages stored in the
 * user's session, and shows it in a Stimulsoft web viewer. Page_Load logs the first visit, then
 * lays out three bands on the report's first page: a title band, a header band with one captioned
 * cell per column, and a data band with one expression cell per column. Every column gets an equal
 * share of the page width. The finished report is compiled and handed to the viewer.
 */
using System;
using System.Data;
using Stimulsoft.Report;

public class pReportViewer : System.Web.UI.Page, System.Web.SessionState.IRequiresSessionState {
	protected System.Web.Profile.DefaultProfile Profile {
		get {
			return (System.Web.Profile.DefaultProfile) Context.Profile;
		}
	}
	protected ASP.global_asax ApplicationInstance {
		get {
			return (ASP.global_asax) Context.ApplicationInstance;
		}
	}
	/// <summary>
	/// Web viewer control that receives the finished report in the last step of Page_Load.
	/// </summary>
	protected Stimulsoft.Report.Web.StiWebViewer StiWebViewer1;
	protected System.Web.UI.HtmlControls.HtmlForm form1;
	protected void Page_Load(object sender, EventArgs e) {
		// Entrance is logged only on the first request, so the viewer's own postbacks don't add
		// log entries.
		if(!IsPostBack)
			{
			Automation.GlUtils.RegLog("Entrance", System.IO.Path.GetFileName(this.Request.Path), "", "", "", "", "");
		}

		#region create report
		// Reads the table and title prepared earlier in the session; the cast returns null if none
		// was stored, and a message is then shown instead of the report.
		DataTable tmpDataTable = (DataTable)UserSession.tmpDataTable;
		if(tmpDataTable == null)
		{
			Response.Write("هیچگونه اطلاعاتی استخراج نشد");
			return;
		}
		StiReport report = new StiReport();
		Stimulsoft.Report.Components.StiPage page1 = report.Pages[0];

		//Load data into dictionary
		report.RegData(tmpDataTable);

		//Synchronize dictionary in the report
		report.Dictionary.Synchronize();
						
		//Create report title
		Stimulsoft.Report.Components.StiHeaderBand headerband = new Stimulsoft.Report.Components.StiHeaderBand();
		headerband.Height = 0.85;
		headerband.Name = "TitleBand";
		page1.Components.Add(headerband);
		Stimulsoft.Report.Components.StiText titleText = new Stimulsoft.Report.Components.StiText(new Stimulsoft.Base.Drawing.RectangleD(0, 0, page1.Width, 0.85));
		titleText.Text = UserSession.tmpReportTitle;
		titleText.HorAlignment = Stimulsoft.Base.Drawing.StiTextHorAlignment.Center;
		titleText.Name = "TitleHeader";
		titleText.Font = new System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Bold);
		headerband.Components.Add(titleText);

		//Create HeaderBand
		Stimulsoft.Report.Components.StiHeaderBand columnHeaderBand = new Stimulsoft.Report.Components.StiHeaderBand();
		columnHeaderBand.Height = 0.5;
		columnHeaderBand.Name = "HeaderBand";
		page1.Components.Add(columnHeaderBand);

		//Create data band
		Stimulsoft.Report.Components.StiDataBand databand = new Stimulsoft.Report.Components.StiDataBand();
		// The data band is bound by the table's name, and the same name prefixes every cell
		// expression built in the loop below, so the two must agree.
		databand.DataSourceName = tmpDataTable.TableName;
		databand.Height = 0.5;
		databand.Name = "DataBand";
		page1.Components.Add(databand);

		//Create headers and add per column
		double x = 0;
		// Columns split the page evenly; a page width of 19 with 4 columns gives cells 4.75 wide.
		double columnWidth = page1.Width / tmpDataTable.Columns.Count;
		int i = 1;
		foreach(DataColumn column in tmpDataTable.Columns)
		{
			//Create header on first band
			Stimulsoft.Report.Components.StiText headerText = new Stimulsoft.Report.Components.StiText(new Stimulsoft.Base.Drawing.RectangleD(x, 0, columnWidth, 0.5));
			// Headers show the column's Caption, while the data cells refer to it by ColumnName.
			headerText.Text.Value = column.Caption;
			headerText.HorAlignment = Stimulsoft.Base.Drawing.StiTextHorAlignment.Center;
			// The counter i gives each header and data cell a distinct component name, such as
			// HeaderText1 and DataText1.
			headerText.Name = "HeaderText" + i.ToString();
			headerText.Brush = new Stimulsoft.Base.Drawing.StiSolidBrush(System.Drawing.Color.Orange);
			headerText.Border.Side = Stimulsoft.Base.Drawing.StiBorderSides.All;
			columnHeaderBand.Components.Add(headerText);
			//Create cell with data
			Stimulsoft.Report.Components.StiText dataText = new Stimulsoft.Report.Components.StiText(new Stimulsoft.Base.Drawing.RectangleD(x, 0, columnWidth, 0.5));
			// The braces make this an expression that reads the column's value for each data row;
			// ReplaceSymbols puts the column name into the form used in the report's expressions.
			dataText.Text = "{" + tmpDataTable.TableName + "." + Stimulsoft.Report.CodeDom.StiCodeDomSerializator.ReplaceSymbols(column.ColumnName) + "}";
			dataText.Name = "DataText" + i.ToString();
			dataText.Border.Side = Stimulsoft.Base.Drawing.StiBorderSides.All;
			dataText.HorAlignment = Stimulsoft.Base.Drawing.StiTextHorAlignment.Right;
			databand.Components.Add(dataText);
			// Moving x right by one width puts header and data cells for the same column at the
			// same offset: 0, 4.75, 9.5 and so on.
			x += columnWidth;
			i++;
		}
		// The report is compiled before it is handed to the viewer, so its expressions can be
		// evaluated when it is shown.
		report.Compile();
		StiWebViewer1.Report = report;

		#endregion
	}
}
