namespace Lassalle.Geometries
{
    /// <summary>
    /// Size
    /// </summary>
    public enum ArrowSize
    {
        /// <summary>
        /// Very small
        /// </summary>
        VerySmall = 0,

        /// <summary>
        /// Small
        /// </summary>
        Small = 1,

        /// <summary>
        /// Medium
        /// </summary>
        Medium = 2,

        /// <summary>
        /// Large
        /// </summary>
        Large = 3
    }
}
