/*
 * Loads configuration and reads keyed entries as decimal or text, or checks that a key exists.
 */
namespace velvaNex.Base.ProjectBase.ProjectConfig
{
    public interface IDBConfig
    {
        void GetConfigurationData();

        decimal GetValue(string paramKey);

        string GetContent(string paramKey);

        bool Contains(string paramKey);
    }
}
