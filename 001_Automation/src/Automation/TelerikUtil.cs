using Telerik.Web.UI;

namespace Automation
{
    /// <summary>Helpers for the pages' grids.</summary>
    public static class TelerikUtil
    {
        /// <summary>Marks the grid's row of that index as the chosen one, the others plain.</summary>
        public static void SetGridRowBackColor(RadGrid grid, int index)
        {
            for (int i = 0; i < grid.Items.Count; i++)
                grid.Items[i].BackColor = i == index ? System.Drawing.Color.FromArgb(255, 255, 153) : System.Drawing.Color.White;
        }

        /// <summary>The text of the row's cell in the column of that UniqueName.</summary>
        public static string GetGridItemText(GridItem item, string uniqueName)
        {
            return ((GridDataItem)item)[uniqueName].Text;
        }
    }
}
