namespace Lassalle.Geometries
{
    /// <summary>
    /// Angle
    /// </summary>
    public enum ArrowAngle
    {
        /// <summary>
        /// Angle of 15 deg
        /// </summary>
        deg15 = 0,
        
        /// <summary>
        /// Angle of 30 deg
        /// </summary>
        deg30 = 1,
        
        /// <summary>
        ///  Angle of 45 deg
        /// </summary>
        deg45 = 2
    }
}
