/*
 * Selects whether check errors show through ErrorProvider or MessageBox.
 */
namespace Core.DataObject.DataCheck
{
    public enum ShowErrorMethod
    {
        ErrorProvider,
        MessageBox
    }
}
