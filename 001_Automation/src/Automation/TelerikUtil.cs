using Telerik.Web.UI;

namespace Automation
{
    /// <summary>Helpers for the pages' grids.</summary>
    public static class TelerikUtil
    {
        /// <summary>The text of the row's cell in the column of that UniqueName.</summary>
        public static string GetGridItemText(GridItem item, string uniqueName)
        {
            return ((GridDataItem)item)[uniqueName].Text;
        }
    }
}
