using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// Places a tool's dialog: floating on the desktop (left/top on the screen), or docked to Solid Edge's main
    /// window (left/top relative to that window, the dialog staying in front of it). A place off every screen, or
    /// outside the main window, is replaced by the default offsets, and so is 0/0.
    /// </summary>
    public static class WindowsFormHelper
    {
        /// <summary>The place of a form whose own place is off the screens or outside the main window.</summary>
        public static int DefaultLeftOffset { get; set; } = 10;
        public static int DefaultTopOffset { get; set; } = 120;

        /// <summary>Floats or docks the form at left/top; with change the form keeps the place it has now.</summary>
        public static void SetFormMode(Form form, SolidEdgeFramework_VALRETIA.Application application, bool change, bool floating,
            ref int left, ref int top)
        {
            Form host = HostWindow(application);
            if (change)
            {
                left = form.Left - (floating || host == null ? 0 : host.Left);
                top = form.Top - (floating || host == null ? 0 : host.Top);
            }
            form.StartPosition = FormStartPosition.Manual;
            if (floating)
            {
                if (form.Owner != null) form.Owner = null;
                var place = new Point(left, top);
                if (!Screen.AllScreens.Any(s => s.Bounds.Contains(place)) || (left == 0 && top == 0))
                {
                    left = DefaultLeftOffset;
                    top = DefaultTopOffset;
                }
                form.Location = new Point(left, top);
            }
            else if (application != null)
            {
                Rectangle window = host?.Bounds ?? Rectangle.Empty;
                if (!InsideWindow(window, left, top) || (left == 0 && top == 0))
                {
                    left = DefaultLeftOffset;
                    top = DefaultTopOffset;
                }
                if (host != null && host != form) form.Owner = host;
                form.Location = new Point(window.Left + left, window.Top + top);
            }
        }

        /// <summary>The form's place as SetFormMode takes it.</summary>
        public static void GetCurrentLocation(Form form, SolidEdgeFramework_VALRETIA.Application application, bool floating,
            ref int left, ref int top)
        {
            Form host = floating ? null : HostWindow(application);
            left = form.Left - (host?.Left ?? 0);
            top = form.Top - (host?.Top ?? 0);
        }

        /// <summary>Solid Edge's main window when it is a window of this program, else null.</summary>
        private static Form HostWindow(SolidEdgeFramework_VALRETIA.Application application)
        {
            int handle = application?.HWnd ?? 0;
            return handle == 0 ? null : Control.FromHandle(new IntPtr(handle)) as Form;
        }

        /// <summary>A docked place is inside when (left + 4, top + 65) lies in the window less 10 pixels at the right and bottom.</summary>
        private static bool InsideWindow(Rectangle window, int left, int top)
        {
            if (window.Width == 0 && window.Height == 0) return false;
            var inner = new Rectangle(0, 0, Math.Max(window.Width - 10, 0), Math.Max(window.Height - 10, 0));
            return inner.Contains(left + 4, top + 65);
        }
    }
}
