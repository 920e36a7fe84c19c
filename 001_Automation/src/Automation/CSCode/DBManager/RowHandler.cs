/*
 * Declares four handler signatures for row events; all take an object sender and
 * DataRowChangeEventArgs, so a method fitting one fits every one.
 */
using System.Data;

namespace Automation.CSCode.DBManager
{
    public delegate void DataRowChangedEventHandler(object sender, DataRowChangeEventArgs e);
    public delegate void DataRowChangingEventHandler(object sender, DataRowChangeEventArgs e);
    public delegate void DataRowDeletedEventHandler(object sender, DataRowChangeEventArgs e);
    public delegate void DataRowDeletingEventHandler(object sender, DataRowChangeEventArgs e);
}
