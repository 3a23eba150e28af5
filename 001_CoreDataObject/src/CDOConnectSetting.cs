/*
 * Plain holder pairing a provider name with a connection string; both start null and are not
 * validated.
 */
namespace Core.DataObject
{
    public class CDOConnectSetting
    {
        #region 類別成員定義##
        #endregion

        #region 類別成員屬性##
        public string ProviderName
        {
            get;
            set;
        }

        public string ConnectionString
        {
            get;
            set;
        }
        #endregion

        #region 類別建構子、解構子##

        #endregion
    }
}
