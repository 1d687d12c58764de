using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace Ink.Tests
{
    /// <summary>
    /// Feeds a control the mouse and key events a user makes.
    /// </summary>
    internal static class Input
    {
        private static void Raise(Control control, string method, object args)
        {
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { args });
        }

        public static void Drag(Control control, params Point[] points)
        {
            Raise(control, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, points[0].X, points[0].Y, 0));
            Raise(control, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, points[0].X, points[0].Y, 0));
            for (int i = 1; i < points.Length; i++)
                Raise(control, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 1, points[i].X, points[i].Y, 0));
            Point last = points[points.Length - 1];
            Raise(control, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, last.X, last.Y, 0));
            Application.DoEvents();
        }

        public static void Type(Control control, string text)
        {
            foreach (char c in text)
                Raise(control, "OnKeyPress", new KeyPressEventArgs(c));
            Application.DoEvents();
        }

        public static void KeyDown(Control control, Keys keys)
        {
            Raise(control, "OnKeyDown", new KeyEventArgs(keys));
        }

        public static void KeyUp(Control control, Keys keys)
        {
            Raise(control, "OnKeyUp", new KeyEventArgs(keys));
            Application.DoEvents();
        }
    }
}
