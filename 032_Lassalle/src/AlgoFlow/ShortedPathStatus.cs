namespace Lassalle.AlgoFlow
{
    /// <summary>
    /// ShortedPath status : List positionning test
    /// </summary>
    public enum ShortedPathStatus
    {
        /// <summary>
        /// NotInList must stay 0, because it is the default for new vertices and the result for
        /// null nodes.
        /// </summary>
        NotInList = 0,
        NowInList = 1,
        WasInList = 2,
    }
}
