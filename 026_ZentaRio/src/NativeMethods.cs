/*
 * Converts a point from a window's client coordinates to screen coordinates in place, through the
 * WinForms control that owns the handle.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZentaRio
{
    /// <summary>Screen coordinates of a point of a window, on the window's control.</summary>
    internal static class NativeMethods
    {
        public struct NativeCursorPoint
        {
            public int X;
            public int Y;
        }

        public static bool ClientToScreen(IntPtr handle, ref NativeCursorPoint point)
        {
            Control control = Control.FromHandle(handle);
            // A handle with no WinForms control behind it returns false and leaves the point
            // unchanged.
            if (control == null) return false;
            Point p = control.PointToScreen(new Point(point.X, point.Y));
            point.X = p.X;
            point.Y = p.Y;
            return true;
        }
    }
}
