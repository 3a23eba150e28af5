/*
 * Declares loading configuration data, reading a value by key, setting a value, and adding a
 * user-defined key and value.
 */
namespace velvaNex.Base.ProjectBase.ProjectConfig
{
    public interface IConfiguration
    {
        void GetConfigurationData();

        /// <summary>
        /// Key:Value
        /// </summary>
        /// <param name="paramKey"></param>
        /// <returns></returns>
        string AppSettings(string paramKey);

        void SetConfigValue(string paramKey, string paramValue);

        void AddUserDefinitionConfiguration(string paramKey, string paramValue);
    }
}
