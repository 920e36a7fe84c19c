// Stand-in for Stimulsoft Reports.Web, written for this project from its callers (pReportViewer,
// ReportPanel): a report is pages of bands holding texts; header bands show their texts once, a
// data band once per row of its registered data source, "{Source.Column}" filled from the row.
// A report file (.mrt) is read in the plainest form: <Report> of <HeaderBand>/<DataBand
// DataSourceName=".."> elements holding <Text> elements. StiWebViewer renders it as HTML tables.
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI;
using System.Xml.Linq;
using Stimulsoft.Report.Components;

namespace Stimulsoft.Base.Drawing
{
    public struct RectangleD
    {
        public RectangleD(double x, double y, double width, double height) { X = x; Y = y; Width = width; Height = height; }
        public double X { get; }
        public double Y { get; }
        public double Width { get; }
        public double Height { get; }
    }

    public enum StiTextHorAlignment { Left, Center, Right, Width }

    public enum StiBorderSides { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8, All = 15 }

    public class StiBrush { }

    public class StiSolidBrush : StiBrush
    {
        public StiSolidBrush(System.Drawing.Color color) { Color = color; }
        public System.Drawing.Color Color { get; }
    }

    public class StiBorder
    {
        public StiBorderSides Side { get; set; }
    }
}

namespace Stimulsoft.Report.CodeDom
{
    public static class StiCodeDomSerializator
    {
        /// <summary>A name as an identifier: each character that can't stand in one becomes '_'.</summary>
        public static string ReplaceSymbols(string name)
        {
            return Regex.Replace(name, "[^\\p{L}\\p{Nd}_]", "_");
        }
    }
}

namespace Stimulsoft.Report.Components
{
    using Stimulsoft.Base.Drawing;

    /// <summary>A text's expression: plain text with "{Source.Column}" parts.</summary>
    public class StiExpression
    {
        public string Value { get; set; }
        public static implicit operator StiExpression(string value) { return new StiExpression { Value = value }; }
        public override string ToString() { return Value; }
    }

    public class StiComponent
    {
        public string Name { get; set; }
        public double Height { get; set; }
    }

    public class StiComponentsCollection : List<StiComponent> { }

    public class StiContainer : StiComponent
    {
        public StiComponentsCollection Components { get; } = new StiComponentsCollection();
    }

    public class StiPage : StiContainer
    {
        public double Width { get; set; } = 19;
    }

    public class StiHeaderBand : StiContainer { }

    public class StiDataBand : StiContainer
    {
        public string DataSourceName { get; set; }
    }

    public class StiText : StiComponent
    {
        public StiText() { }
        public StiText(RectangleD rectangle) { Height = rectangle.Height; }
        public StiExpression Text { get; set; } = new StiExpression();
        public StiTextHorAlignment HorAlignment { get; set; }
        public System.Drawing.Font Font { get; set; }
        public StiBrush Brush { get; set; }
        public StiBorder Border { get; } = new StiBorder();
    }
}

namespace Stimulsoft.Report
{
    public class StiPagesCollection : List<StiPage> { }

    /// <summary>The report's data: the registered tables by name.</summary>
    public class StiDictionary
    {
        internal readonly Dictionary<string, DataTable> Sources = new Dictionary<string, DataTable>();

        /// <summary>Makes the registered data the report's data sources (here they are so at once).</summary>
        public void Synchronize() { }
    }

    public class StiReport
    {
        public StiReport()
        {
            Pages.Add(new StiPage { Name = "Page1" });
        }

        public StiPagesCollection Pages { get; } = new StiPagesCollection();
        public StiDictionary Dictionary { get; } = new StiDictionary();

        public void RegData(DataTable table)
        {
            Dictionary.Sources[table.TableName] = table;
        }

        public void RegData(DataSet data)
        {
            foreach (DataTable table in data.Tables) RegData(table);
        }

        /// <summary>Readies the texts' expressions; here they are filled when the report is rendered.</summary>
        public void Compile() { }

        /// <summary>Reads a report file's bands and texts onto the first page.</summary>
        public void Load(string path)
        {
            StiPage page = Pages[0];
            page.Components.Clear();
            foreach (XElement band in XDocument.Parse(File.ReadAllText(path)).Root.Elements())
            {
                StiContainer container = band.Name.LocalName == "DataBand"
                    ? new StiDataBand { DataSourceName = (string)band.Attribute("DataSourceName") }
                    : (StiContainer)new StiHeaderBand();
                foreach (XElement text in band.Elements("Text")) container.Components.Add(new StiText { Text = text.Value });
                page.Components.Add(container);
            }
        }

        /// <summary>The report as HTML: a table per band, a row per data row for a data band.</summary>
        internal void Render(HtmlTextWriter writer)
        {
            foreach (StiPage page in Pages)
                foreach (StiComponent component in page.Components)
                {
                    StiContainer band = component as StiContainer;
                    if (band == null) continue;
                    DataTable source = null;
                    if (band is StiDataBand data && (data.DataSourceName == null || !Dictionary.Sources.TryGetValue(data.DataSourceName, out source))) continue;
                    writer.Write("<table border=\"1\" class=\"" + (source == null ? "header" : "data") + "\">");
                    foreach (DataRow row in source == null ? new DataRow[] { null } : (IEnumerable<DataRow>)source.Rows.Cast())
                    {
                        writer.Write("<tr>");
                        foreach (StiComponent cell in band.Components)
                            if (cell is StiText text) writer.Write("<td>" + HttpUtility.HtmlEncode(Fill(text.Text.Value, row)) + "</td>");
                        writer.Write("</tr>");
                    }
                    writer.Write("</table>");
                }
        }

        static string Fill(string expression, DataRow row)
        {
            if (row == null || expression == null) return expression;
            return Regex.Replace(expression, "\\{[^.}]+\\.([^}]+)\\}", m =>
            {
                foreach (DataColumn column in row.Table.Columns)
                    if (CodeDom.StiCodeDomSerializator.ReplaceSymbols(column.ColumnName) == m.Groups[1].Value) return row[column].ToString();
                return m.Value;
            });
        }
    }

    static class RowsExtensions
    {
        public static IEnumerable<DataRow> Cast(this DataRowCollection rows)
        {
            foreach (DataRow row in rows) yield return row;
        }
    }
}

namespace Stimulsoft.Report.Web
{
    /// <summary>Shows its report in the page.</summary>
    public class StiWebViewer : System.Web.UI.WebControls.WebControl
    {
        public StiReport Report { get; set; }
        public string ImagesPath { get; set; }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            Report?.Render(writer);
        }
    }
}
