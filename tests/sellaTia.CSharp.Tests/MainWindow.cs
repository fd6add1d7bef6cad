using System;
using System.Globalization;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace sellaTia.CSharp.Tests
{
    /// <summary>
    /// The main window of the test run: the host's unEdMDIForm made and loaded (settings, language,
    /// plug-in list) as the start makes it, not shown, with the docked project explorer and properties
    /// window that the editors refresh joined as its Shown joins them. The host finds its main window
    /// among the open forms by name, so the tests share one.
    /// </summary>
    internal static class MainWindow
    {
        internal static readonly Form Form = Open();

        private static Form Open()
        {
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            Type type = typeof(unEdServis).Assembly.GetType("sellaTia.unEdMDIForm");
            Form form = (Form)Activator.CreateInstance(type, true);
            type.GetMethod("OnLoad", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { EventArgs.Empty });
            foreach (string step in new[] { "ShowProjectExplorerAndPropertiesDockedForms", "ConnectPropertyGrid" })
                type.GetMethod(step, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, null);
            return form;
        }

        /// <summary>
        /// Project > New: the template's tables, code lists, relations, rules and map window.
        /// </summary>
        internal static void NewProject()
        {
            Form.GetType().GetMethod("LoadNewEmptyProject").Invoke(Form, new object[] { true });
        }

        /// <summary>
        /// A right click on the header of a selected row of a shown grid, as Mono raises it: MouseClick alone.
        /// </summary>
        internal static void RightClickRowHeader(DataGridView grid, int row)
        {
            grid.ClearSelection();
            grid.Rows[row].Selected = true;
            MouseEventArgs click = new MouseEventArgs(MouseButtons.Right, 1, 3, grid.GetRowDisplayRectangle(row, false).Top + 3, 0);
            typeof(Control).GetMethod("OnMouseClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid, new object[] { click });
        }
    }
}
