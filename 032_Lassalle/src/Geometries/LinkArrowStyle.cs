using Lassalle.Flow;
using System;

namespace Lassalle.Geometries
{
    /// <summary>
    /// End arrow styles
    /// </summary>
    public enum LinkArrowStyle
    {
        /// <summary>
        /// No arrow heads
        /// </summary>
        None = 0,

        /// <summary>
        /// Circle
        /// </summary>
        Circle = 1,

        /// <summary>
        /// Arrow solid
        /// </summary>
        Arrow = 2,

        /// <summary>
        /// Fork
        /// </summary>
        Fork = 3,

        /// <summary>
        /// Closed Fork
        /// </summary>
        ClosedFork = 4,

        /// <summary>
        /// Losange
        /// </summary>
        Losange = 5,

        /// <summary>
        /// Many
        /// </summary>
        Many = 6,

        /// <summary>
        /// Many Optional
        /// </summary>
        ManyOptional = 7,

        /// <summary>
        /// One
        /// </summary>
        One = 8,

        /// <summary>
        /// One Optional
        /// </summary>
        OneOptional = 9,

        /// <summary>
        /// One Or Many
        /// </summary>
        OneOrMany = 10,

        /// <summary>
        /// Arrow
        /// </summary>
        OpenedArrow = 11,

        /// <summary>
        /// Half Arrow
        /// </summary>
        HalfArrow = 12,

        /// <summary>
        /// Opened half arrow
        /// </summary>
        OpenedHalfArrow = 13,

        /// <summary>
        /// Arrow 2
        /// </summary>
        Arrow2 = 14,
    }
}
