/*
 * Holds per-link algorithm flags and cost that Connect reaches through a link's Tag cast to Edge,
 * so a link needs an Edge there first.
 */
namespace Lassalle.AlgoFlow
{
    public class Edge
    {
        public Edge()
        {
            IsVisited = false;
            IsInSpanningTree = false;
            IsInPathTree = false;
            IsUsed = false;
            Cost = 0;
            Tag = null;
        }

        #region Properties

        // Structural properties
        public bool IsVisited { get; internal set; }

        // Traveling salesman
        public bool IsUsed { get; internal set; }

        // Spanning tree
        public bool IsInSpanningTree { get; internal set; }

        // Shortest path
        public bool IsInPathTree { get; internal set; }
        /// <summary>
        /// Cost starts at 0, the same value Connect.GetCost returns for a null link.
        /// </summary>
        public int Cost { get; internal set; }

        // Generic
        public object Tag { get; set; }

        #endregion
    }
}
