using System.Data;

/// <summary>The typed data set of the secretariat counts report (ReportPanel's DabAmar, Reports_MRT/AmarDab.mrt).</summary>
public class DataSet1 : DataSet
{
    /// <summary>A user's name and the incoming and outgoing letters he registered.</summary>
    public class AmarDabDataTable : DataTable
    {
        public AmarDabDataTable() : base("AmarDab")
        {
            Columns.Add("FULL_NAME", typeof(string));
            Columns.Add("InputCount", typeof(int));
            Columns.Add("OutputCount", typeof(int));
        }

        public DataRow AddAmarDabRow(string FULL_NAME, int InputCount, int OutputCount)
        {
            return Rows.Add(FULL_NAME, InputCount, OutputCount);
        }
    }
}
