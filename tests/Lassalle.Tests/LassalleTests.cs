/*
 * Tests the graph helpers. Connect sets and reads per-node and per-link algorithm state, with
 * nodes tagged with a Vertex and links with an Edge, and lists a node's in-links and out-links.
 * PredefinedGeometry builds drawing paths for every node shape, orientation and arrow head, and
 * fills default arrow properties. The assembly attribute makes xUnit run every test one after
 * another.
 */
using System;
using System.Drawing.Drawing2D;
using Lassalle.AlgoFlow;
using Lassalle.Flow;
using Lassalle.Geometries;
using Xunit;

// Mono 6.8 can crash (SIGSEGV in the runtime) when test classes start their first calls on several threads at once: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class ConnectTests
{
    [Fact]
    public void Vertex_and_edge_state_is_set_and_read_on_nodes_and_links()
    {
        var a = new Node { Tag = new Vertex() };
        var b = new Node { Tag = new Vertex() };
        var ab = new Link(a, b) { Tag = new Edge() };

        Connect.SetConnectedPart(a, 2);
        Connect.SetVisitOrder(a, 3);
        Connect.SetPostOrderNumber(a, 4);
        Connect.SetIsArticulation(a, true);
        Connect.SetStatus(b, ShortedPathStatus.WasInList);
        Connect.SetDist(b, 7);
        Connect.SetCost(ab, 5);
        Connect.SetInPathTree(ab, true);
        Connect.SetIsVisited(ab, true);
        Connect.SetIsRigid(a, true);

        Assert.Equal(2, Connect.GetConnectedPart(a));
        Assert.Equal(3, Connect.GetVisitOrder(a));
        Assert.Equal(4, Connect.GetPostOrderNumber(a));
        Assert.True(Connect.GetIsArticulation(a));
        Assert.Equal(ShortedPathStatus.WasInList, Connect.GetStatus(b));
        Assert.Equal(7, Connect.GetDist(b));
        Assert.Equal(5, Connect.GetCost(ab));
        Assert.True(Connect.GetIsInPathTree(ab));
        Assert.True(Connect.GetIsVisited(ab));
        // a was never marked visited, so its flag reads false; the visited flag set on the link ab
        // does not carry over to its node.
        Assert.False(Connect.GetIsVisited(a));
        Assert.True(Connect.GetIsRigid(a));
        // A null node reads as 0 instead of throwing.
        Assert.Equal(0, Connect.GetConnectedPart(null));
    }

    [Fact]
    public void In_and_out_links_keep_a_self_loop_once()
    {
        var a = new Node();
        var b = new Node();
        var ab = new Link(a, b);
        var ba = new Link(b, a);
        var loop = new Link(a, a);

        // The a-to-a loop appears exactly once in each of a's lists, after ba or ab, in the order
        // the links were created.
        Assert.Equal(new[] { ba, loop }, Connect.GetInlinks(a));
        Assert.Equal(new[] { ab, loop }, Connect.GetOutlinks(a));
        Assert.Equal(new[] { ab }, Connect.GetInlinks(b));
    }
}

public class GeometryTests
{
    [Fact]
    public void Every_shape_and_arrow_head_gives_a_path()
    {
        // Tries every NodeShapeStyle with every ShapeOrientation; the assertion message names the
        // failing pair.
        foreach (NodeShapeStyle style in Enum.GetValues(typeof(NodeShapeStyle)))
            foreach (ShapeOrientation o in Enum.GetValues(typeof(ShapeOrientation)))
                using (GraphicsPath path = PredefinedGeometry.GetNodePath(style, o))
                    Assert.True(path.PointCount > 0, style + " " + o);

        foreach (LinkArrowStyle style in Enum.GetValues(typeof(LinkArrowStyle)))
        {
            GraphicsPath head = PredefinedGeometry.GetLinkArrowStyle(style, 10, 6);
            // None is the one arrow style expected to give no path; every other head built at
            // sizes 10 and 6 must have points.
            Assert.True(style == LinkArrowStyle.None ? head == null : head.PointCount > 0, style.ToString());
        }
    }

    [Fact]
    public void Default_link_arrow_properties_are_filled_once()
    {
        var link = new Link(new Node(), new Node());
        // ArrowDstHead is set beforehand so the test shows DefaultModLinkArrow keeps a value
        // already set, while it still fills the unset ArrowDstSize with Medium.
        link.Properties["ArrowDstHead"].Value = LinkArrowStyle.Circle;

        PredefinedGeometry.DefaultModLinkArrow(link);

        Assert.Equal(LinkArrowStyle.Circle, link.Properties["ArrowDstHead"].Value);
        Assert.Equal(ArrowSize.Medium, link.Properties["ArrowDstSize"].Value);
    }
}
