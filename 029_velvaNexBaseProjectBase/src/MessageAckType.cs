/*
 * Three acknowledgement choices for a message: Ack, PP01 or Nothing.
 */
namespace velvaNex.Base.ProjectBase
{
    public enum MessageAckType
    {
        Ack,
        PP01,
        Nothing,
    }
}
