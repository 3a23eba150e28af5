namespace Lassalle.Geometries
{
    /// <summary>
    /// Orientation
    /// </summary>
    public enum ShapeOrientation
    {
        /// <summary>
        /// Rotated by an angle of 0 degree
        /// </summary>
        so_0,

        /// <summary>
        /// Rotated by an angle of 90 degree
        /// </summary>
        so_90,

        /// <summary>
        /// Rotated by an angle of 180 degree
        /// </summary>
        so_180,

        /// <summary>
        /// Rotated by an angle of 270 degree
        /// </summary>
        so_270
    }
}
