/*
 * Declares saving an event log entry with a description, level and modifier, identified by a Form
 * or by its name and text.
 */
namespace velvaNex.Base.ProjectBase.EventLog.PGSQL
{
    using System.Windows.Forms;

    public interface IEventLogUtility
    {
        void SaveEventLog(Form paramForm, string paramLogDesc, LogLevelMode paramLogLevel, string paramModifier);

        void SaveEventLog(string paramFormName, string paramFormText, string paramLogDesc, LogLevelMode paramLogLevel, string paramModifier);
    }
}
