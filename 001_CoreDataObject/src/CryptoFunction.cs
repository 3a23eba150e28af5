/*
 * Chooses which cipher applies: none, DES, or RSA.
 */
namespace Core.DataObject
{
    public enum CryptoFunction
    {
        NONE,
        DES,
        RSA
    }
}
