using Lassalle.Flow;
using System.Collections.Generic;
using Lassalle.Geometries;

namespace Lassalle.AlgoFlow
{
    /// <summary>
    /// Static accessors for algorithm state kept on the diagram: node state lives in a Vertex in
    /// Node.Tag and link state in an Edge in Link.Tag. Rigid and visited flags live in item
    /// Properties instead.
    /// </summary>
    public static class Connect
    {  
        #region Connected component
         
        /// <summary>
        /// Get the connected part number
        /// </summary>
        public static int GetConnectedPart(Node node)
        {
            // A null node reads as part 0, the same as the Vertex default, so a missing node is
            // indistinguishable from an unassigned one.
            if (node == null)
                return 0;
            // Tag is cast with "as", so a node whose Tag is not a Vertex throws
            // NullReferenceException here rather than an InvalidCastException.
            return (node.Tag as Vertex).ConnectedPart;
        }
        /// <summary>
        /// Set the connected part
        /// </summary>
        public static void SetConnectedPart(Node node, int value)
        {
            // Null is ignored silently; a non-Vertex Tag still throws.
            if (node != null) 
                (node.Tag as Vertex).ConnectedPart = value;
        }

        #endregion

        #region Biconnected components

        /// <summary>
        /// Get the biconnected part number
        /// </summary>
        public static int GetBiconnectedPart(Node node)
        {
            if (node == null)
                return 0;
            return (node.Tag as Vertex).BiconnectedPart;
        }
        /// <summary>
        /// Set the biconnected part
        /// </summary>
        public static void SetBiconnectedPart(Node node, int value)
        {
            if (node != null)
                (node.Tag as Vertex).BiconnectedPart = value;
        }

        /// <summary>
        /// Get the node visit order index
        /// </summary>
        public static int GetVisitOrder(Node node)
        {
            if (node == null)
                return 0;
            return (node.Tag as Vertex).VisitOrder;
        }
        /// <summary>
        /// Set the node visit order index
        /// </summary>
        public static void SetVisitOrder(Node node, int value)
        {
            if (node != null)
                (node.Tag as Vertex).VisitOrder = value;
        }

        /// <summary>
        /// Get the node post order index
        /// </summary>
        public static int GetPostOrderNumber(Node node)
        {
            if (node == null)
                return 0;
            return (node.Tag as Vertex).PostOrderNumber;
        }
        /// <summary>
        /// Set the node post order index
        /// </summary>
        public static void SetPostOrderNumber(Item node, int value)
        {
            // This takes any Item rather than a Node, so a Link is accepted; it throws unless its
            // Tag holds a Vertex.
            if (node != null)
                (node.Tag as Vertex).PostOrderNumber = value;
        }

        /// <summary>
        /// Is node an articulation point ?
        /// </summary>
        public static bool GetIsArticulation(Node node)
        {
            if (node == null)
                return false;
            return (node.Tag as Vertex).IsArticulation;            
        }
        /// <summary>
        /// Set if node is an articulation point
        /// </summary>
        public static void SetIsArticulation(Node node, bool value)
        {
            if (node != null) 
                (node.Tag as Vertex).IsArticulation = value;
        }

        #endregion
         
        #region Traveling salesman

        /// <summary>
        /// Is the node marked ?
        /// </summary>
        public static bool GetIsMarked(Node node)
        {
            if (node == null)
                return false;
            return (node.Tag as Vertex).IsMarked;
        }
        /// <summary>
        /// Mark a node
        /// </summary>
        public static void SetIsMarked(Node node, bool value)
        {
            if (node != null) 
                (node.Tag as Vertex).IsMarked = value;
        }

        /// <summary>
        /// Is it a rigid item ?        
        /// </summary>
        public static bool GetIsRigid(Item item)
        {
            // Only Node and Link carry the flag; any other Item, including null, reads as false.
            if (item is Node)
            {
                var node = item as Node;
                // A property whose value was never set is null and reads as not rigid. The cast
                // throws if some other code stored a non-bool value.
                if (node.Properties["IsRigid"].Value == null) return false;
                else return (bool)node.Properties["IsRigid"].Value;
            }
            else if (item is Link)
            {
                var link = item as Link;
                if (link.Properties["IsRigid"].Value == null) return false;
                else return (bool)link.Properties["IsRigid"].Value;
            }
            else return false;
        }

        /// <summary>
        /// Set whether it is a rigid item
        /// </summary>
        public static void SetIsRigid(Item item, bool value)
        {
            // Items other than Node or Link are ignored, so a later GetIsRigid on them still
            // returns false.
            if (item is Node)
            {
                var node = item as Node;
                node.Properties["IsRigid"].Value = value;
            }
            else if (item is Link)
            {
                var link = item as Link;
                link.Properties["IsRigid"].Value = value;
            }
        }

        /// <summary>
        /// Is the item visited ?
        /// </summary>
        public static bool GetIsVisited(Item item)
        {
            // Visited state is kept in item Properties, not in Vertex.IsVisited or Edge.IsVisited,
            // so those fields are not updated by this setter.
            if (item is Node)
            {
                var node = item as Node;
                if (node.Properties["IsVisited"].Value == null) return false;
                else return (bool)node.Properties["IsVisited"].Value;
            }
            else if (item is Link)
            {
                var link = item as Link;
                if (link.Properties["IsVisited"].Value == null) return false;
                else return (bool)link.Properties["IsVisited"].Value;
            }
            else return false;
        }
        /// <summary>
        /// Set whether item is visited
        /// </summary>
        public static void SetIsVisited(Item item, bool value)
        {
            if (item is Node)
            {
                var node = item as Node;
                node.Properties["IsVisited"].Value = value;
            }
            else if (item is Link)
            {
                var link = item as Link;
                link.Properties["IsVisited"].Value = value;
            }
        }
        
        #endregion

        #region General graph algorithms

        /// <summary>
        /// Is the link used ?
        /// </summary>
        public static bool GetIsUsed(Link link)
        {
            if (link == null)
                return false;
            // Only links whose Tag holds an Edge are supported; other links throw.
            return (link.Tag as Edge).IsUsed;            
        }

        /// <summary>
        /// Set whether the link is used
        /// </summary>
        public static void SetIsUsed(Link link, bool value)
        {
            if (link != null) 
                (link.Tag as Edge).IsUsed = value;
        }

        /// <summary>
        /// Get link cost
        /// </summary>
        public static int GetCost(Link link)
        {
            // A null link costs 0, so summing costs over a path containing nulls does not fail.
            if (link == null)
                return 0;
            return (link.Tag as Edge).Cost;
        }
 
        /// <summary>
        /// Set link cost
        /// </summary>
        public static void SetCost(Link link, int value)
        {
            if (link != null) 
                (link.Tag as Edge).Cost = value;
        }

        /// <summary>
        /// Is link in spanning tree
        /// </summary>
        public static bool GetIsInSpanningTree(Link link)
        {
            if (link == null)
                return false;
            return (link.Tag as Edge).IsInSpanningTree;
        }

        /// <summary>
        /// Set link In Spanning Tree
        /// </summary>
        public static void SetIsInSpanningTree(Link link, bool value)
        {
            if (link != null) 
                (link.Tag as Edge).IsInSpanningTree = value;
        }

        /// <summary>
        /// Is link in Shortest Path tree
        /// </summary>
        public static bool GetIsInPathTree(Link link)
        {
            if (link == null)
                return false;
            return (link.Tag as Edge).IsInPathTree;
        }

        /// <summary>
        /// Set link in Path Tree
        /// </summary>
        public static void SetInPathTree(Link link, bool value)
        {
            if (link != null) 
                (link.Tag as Edge).IsInPathTree = value;
        }

        /// <summary>
        /// Get the inlinks of a node
        /// </summary>
        public static List<Link> GetInlinks(Node node)
        {
            // Self-loops count as both in-links and out-links. When a loop appears consecutively
            // twice in node.Links, the toggle keeps only its first occurrence.
            List<Link> links = new List<Link>();
            // Toggle state: 0 means the next self-loop is taken, 1 means it is skipped. Example:
            // loops A, A, B give [A, B], and the second A resets the toggle.
            int savelink = 0;
            // A null node throws here; unlike the accessors, this has no null guard.
            foreach (Link link in node.Links)
            {
                if (link.Dst == node && link.Org == node)
                {
                    if (savelink == 0)
                    {
                        links.Add(link);
                        savelink = 1;
                    }
                    else savelink = 0; // done
                }
                else if (link.Dst == node) links.Add(link);

            }
            // A new list is built on every call, and order follows node.Links.
            return links;
        }

        /// <summary>
        /// Get the outlinks of a node
        /// </summary>
        public static List<Link> GetOutlinks(Node node)
        {
            // Self-loops are handled exactly as in GetInlinks, so a loop appears in both lists.
            int savelink = 0;
            List<Link> links = new List<Link>();
            foreach (Link link in node.Links)
            {
                if (link.Dst == node && link.Org == node)
                {
                    if (savelink == 0)
                    {
                        links.Add(link);
                        savelink = 1;
                    }
                    else savelink = 0; // done
                } 
                else if (link.Org == node) links.Add(link);
            }
            return links;
        }

        /// <summary>
        /// Get shortest path status      
        /// </summary>
        public static ShortedPathStatus GetStatus(Node node)
        {
            // A null node reports NotInList, which matches the Vertex default.
            if (node == null)
                return ShortedPathStatus.NotInList;
            return (node.Tag as Vertex).Status;
        }
        /// <summary>
        /// Set shortest path status
        /// </summary>
        public static void SetStatus(Node node, ShortedPathStatus value)
        {
            if (node != null) 
                (node.Tag as Vertex).Status = value;
        }

        /// <summary>
        /// Get node distance from root
        /// </summary>
        public static int GetDist(Node node)
        {
            // A null node reads as distance 0, which is the same as the root's distance.
            if (node == null)
                return 0;
            return (node.Tag as Vertex).Dist;
        }
        /// <summary>
        /// Set node distance from root
        /// </summary>
        public static void SetDist(Node node, int value)
        {
            if (node != null)
                (node.Tag as Vertex).Dist = value;
        }

        #endregion
    }
}
