/*
 * Names the control kinds handled: Windows, Web, or Web label.
 */
namespace Core.DataObject
{
    public enum ControlType
    {
        Windows,
        Web,
        WebLabel
    }
}
