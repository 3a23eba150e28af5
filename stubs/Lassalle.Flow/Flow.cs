// STAND-IN for the commercial flow-diagram control (namespace Lassalle.Flow), which can't be had:
// only the diagram items and the members 032 calls: Tag, Properties[key].Value, Node.Links, Link.Org/Dst.
using System.Collections.Generic;

namespace Lassalle.Flow
{
    /// <summary>A user property of an item; Value is null until set.</summary>
    public class Property
    {
        public object Value { get; set; }
    }

    /// <summary>The user properties of an item by key; a key never set gives an entry whose Value is null.</summary>
    public class PropertyCollection
    {
        private readonly Dictionary<string, Property> items = new Dictionary<string, Property>();

        public Property this[string key]
        {
            get
            {
                if (!items.TryGetValue(key, out Property p)) items[key] = p = new Property();
                return p;
            }
        }
    }

    /// <summary>A node or a link of the diagram.</summary>
    public abstract class Item
    {
        public object Tag { get; set; }
        public PropertyCollection Properties { get; } = new PropertyCollection();
    }

    public class Node : Item
    {
        /// <summary>The links that start or end at this node; a self-loop stands here twice, as it leaves and as it arrives.</summary>
        public List<Link> Links { get; } = new List<Link>();
    }

    public class Link : Item
    {
        /// <summary>A link from org to dst, added to the links of both nodes.</summary>
        public Link(Node org, Node dst)
        {
            Org = org;
            Dst = dst;
            org.Links.Add(this);
            dst.Links.Add(this);
        }

        public Node Org { get; }
        public Node Dst { get; }
    }
}
