// Stand-in for Infragistics.Win UI elements and draw filters (not served by any registry), written from the project's calls.
// An element is a rectangle of a control with the objects it shows (row, cell, column header ...) as its context.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    public class UIElement
    {
        private readonly List<object> _contexts = new List<object>();
        internal readonly List<UIElement> ChildElementsList = new List<UIElement>();

        public UIElement Parent { get; internal set; }
        public Rectangle Rect { get; internal set; }
        public Rectangle RectInsideBorders { get { return Rectangle.Inflate(Rect, -1, -1); } }
        public IList<UIElement> ChildElements { get { return ChildElementsList; } }

        internal T AddChild<T>(T child) where T : UIElement { child.Parent = this; ChildElementsList.Add(child); return child; }
        internal void AddContext(object context) { if (context != null) _contexts.Add(context); }

        /// <summary>The first object of the type shown by this element or one of its ancestors.</summary>
        public object GetContext(Type type) { return GetContext(type, true); }
        public object GetContext(Type type, bool checkParentElementContexts)
        {
            for (UIElement e = this; e != null; e = checkParentElementContexts ? e.Parent : null)
                foreach (object c in e._contexts)
                    if (type == null || type.IsInstanceOfType(c)) return c;
            return null;
        }

        public UIElement GetAncestor(Type type)
        {
            for (UIElement e = Parent; e != null; e = e.Parent)
                if (type.IsInstanceOfType(e)) return e;
            return null;
        }

        public UIElement GetDescendant(Type type)
        {
            foreach (UIElement c in ChildElementsList)
            {
                if (type.IsInstanceOfType(c)) return c;
                UIElement d = c.GetDescendant(type);
                if (d != null) return d;
            }
            return null;
        }

        public UIElement GetDescendant(Type type, object context)
        {
            foreach (UIElement c in ChildElementsList)
            {
                if (type.IsInstanceOfType(c) && c._contexts.Contains(context)) return c;
                UIElement d = c.GetDescendant(type, context);
                if (d != null) return d;
            }
            return null;
        }

        /// <summary>The deepest element containing the point.</summary>
        public virtual UIElement ElementFromPoint(Point point)
        {
            if (!Rect.Contains(point)) return null;
            foreach (UIElement c in ChildElementsList)
            {
                UIElement hit = c.ElementFromPoint(point);
                if (hit != null) return hit;
            }
            return this;
        }
    }

    /// <summary>The element of a whole control; remembers the element the mouse entered last.</summary>
    public class ControlUIElementBase : UIElement
    {
        public UIElement LastElementEntered { get; internal set; }
    }

    public class TextUIElement : UIElement { }
    public class ImageUIElement : UIElement { }
    public class EmbeddableUIElementBase : UIElement { }
    public class EditorWithTextDisplayTextUIElement : EmbeddableUIElementBase { }

    public class ImageAndTextUIElement : UIElement
    {
        public class ImageAndTextDependentTextUIElement : TextUIElement { }
    }

    public class UIElementEventArgs : EventArgs
    {
        public UIElementEventArgs(UIElement element) { Element = element; }
        public UIElement Element { get; }
    }

    public delegate void UIElementEventHandler(object sender, UIElementEventArgs e);

    /// <summary>What a draw filter gets for one element and phase.</summary>
    public struct UIElementDrawParams
    {
        internal UIElementDrawParams(UIElement element, Graphics graphics, DrawPhase phase) { Element = element; Graphics = graphics; DrawPhase = phase; }
        public UIElement Element { get; }
        public Graphics Graphics { get; }
        public DrawPhase DrawPhase { get; }
    }

    /// <summary>Lets code take over drawing of elements in the phases it asks for.</summary>
    public interface IUIElementDrawFilter
    {
        DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams);
        bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams);
    }
}
