namespace Core.DataObject
{
    /// <summary>
    /// Values of CDOAttribute.CryptoMode: how a column is encrypted in the database.
    /// </summary>
    public static class ColumnCOFlags
    {
        public const int NonCryption = 0;
        public const int DESCryption = 1;
    }
}
