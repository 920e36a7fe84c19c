/*
 * Declares two identical handler signatures for column events, each receiving
 * DataColumnChangeEventArgs.
 */
using System.Data;

namespace Automation.CSCode.DBManager
{
    public delegate void DataColumnChangedEventHandler(object sender, DataColumnChangeEventArgs e);
    public delegate void DataColumnChangingEventHandler(object sender, DataColumnChangeEventArgs e);
}
