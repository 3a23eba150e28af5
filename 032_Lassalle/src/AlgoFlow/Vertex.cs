/*
 * Holds per-node algorithm state that Connect reaches through a node's Tag cast to Vertex, so a
 * node needs a Vertex there before those accessors run; counters start at 0, flags at false and
 * Status at NotInList.
 */
using System.Collections.Generic;
using Lassalle.Flow;

namespace Lassalle.AlgoFlow
{
    public class Vertex
    {
        public Vertex()
        {
            ConnectedPart = 0;
            BiconnectedPart = 0;
            IsVisited = false;
            IsMarked = false;
            IsArticulation = false;
            InLinks = new List<Link>();
            OutLinks = new List<Link>();
            Status = ShortedPathStatus.NotInList;
            PostOrderNumber = 0;
            VisitOrder = 0;
            Dist = 0;
            Info = "";
            Tag = null;
        }

        #region Properties

        // General graph algorithms
        public bool IsVisited { get; internal set; }

        // Traveling salesman
        public bool IsMarked { get; internal set; }

        // Connected part
        public bool IsArticulation { get; internal set; }
        public int ConnectedPart { get; internal set; }
        public int BiconnectedPart { get; internal set; }
        public int PostOrderNumber { get; internal set; }
        public int VisitOrder { get; internal set; }

        // Shortest path
        public int Dist { get; internal set; }
        /// <summary>
        /// Status starts at NotInList, the same value Connect.GetStatus returns for a null node.
        /// </summary>
        public ShortedPathStatus Status { get; internal set; }
        /// <summary>
        /// These start empty; Connect's GetInlinks and GetOutlinks build their own lists from
        /// node.Links rather than reading these.
        /// </summary>
        public List<Link> InLinks { get; set; }
        public List<Link> OutLinks { get; set; }

        // Generic
        public string Info { get; set; }
        public object Tag { get; set; }

        #endregion
    }
}
