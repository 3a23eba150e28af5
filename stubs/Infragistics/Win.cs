// STAND-IN for the commercial Infragistics.Win base assembly (shared enums and the UIElement hit-test
// tree) and Infragistics.Shared's ResourceCustomizer, with the members 015, 005 and 016 use.
// The Appearance, GradientStyle and UltraLabel types live in Misc.cs.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }

    public enum HAlign { Default, Center, Right }

    public enum Alpha { Default, Transparent }

    /// <summary>An element of a control's drawn surface: a rectangle, its parent, and the objects it shows.</summary>
    public class UIElement
    {
        private readonly List<object> _contexts = new List<object>();

        public UIElement(UIElement parent, Rectangle rect, params object[] contexts)
        {
            Parent = parent;
            Rect = rect;
            if (contexts != null) _contexts.AddRange(contexts);
            if (parent != null) parent.ChildElements.Add(this);
        }

        public UIElement Parent { get; }
        public Rectangle Rect { get; }
        public List<UIElement> ChildElements { get; } = new List<UIElement>();

        /// <summary>The deepest element under the point; the grid builds its elements at the point first.</summary>
        public virtual UIElement ElementFromPoint(Point point)
        {
            if (!Rect.Contains(point)) return null;
            foreach (UIElement child in ChildElements)
            {
                UIElement hit = child.ElementFromPoint(point);
                if (hit != null) return hit;
            }
            return this;
        }

        /// <summary>This element or the nearest parent of the given type.</summary>
        public UIElement GetAncestor(Type type)
        {
            for (UIElement e = this; e != null; e = e.Parent)
                if (type.IsInstanceOfType(e)) return e;
            return null;
        }

        /// <summary>The first object of the given type shown by this element or one of its parents.</summary>
        public object GetContext(Type type)
        {
            for (UIElement e = this; e != null; e = e.Parent)
                foreach (object o in e._contexts)
                    if (type.IsInstanceOfType(o)) return o;
            return null;
        }
    }

    public class TextUIElement : UIElement
    {
        public TextUIElement(UIElement parent, Rectangle rect) : base(parent, rect) { }
    }

    public class UIElementEventArgs : EventArgs
    {
        public UIElementEventArgs(UIElement element) { Element = element; }
        public UIElement Element { get; }
    }
}

namespace Infragistics.Win.UltraWinScrollBar
{
    public class ScrollBarLook
    {
        public Infragistics.Win.Appearance Appearance { get; set; }
    }
}

namespace Infragistics.Shared
{
    /// <summary>Customised resource strings of an assembly; 016 only creates one per assembly.</summary>
    public class ResourceCustomizer
    {
    }
}
