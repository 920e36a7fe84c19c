/*
 * Lists three row filters: all rows, deleted rows, or undeleted rows.
 */
namespace Automation.CSCode.DBManager
{
    public enum SearchMethod
    {
        AllRows, 
        DeletedRows, 
        UndeletedRows
    }
}
