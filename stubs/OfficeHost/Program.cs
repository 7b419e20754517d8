// Stand-in for Office's window: the add-in's ribbon (groups, buttons and menus by their labels)
// above a plain view of the document and a field for the current selection.
//   mono OfficeHost.exe <add-in dll> <document file>
//   mono OfficeHost.exe --batch <add-in dll> <source file> <target file> <direction 0-3>
//     plays the outside program that drives the add-in's batch (prints progress and TransRes)
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Tools.Ribbon;

namespace OfficeHost
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 5 && args[0] == "--batch")
            {
                var res = Session.RunBatch(Session.LoadAddIn(args[1]), args[2], args[3], args[4],
                    (kind, value) => Console.WriteLine((kind == 1 ? "progress max " : "progress ") + value));
                Console.WriteLine("TransRes " + res);
                return res == "OK" ? 0 : 1;
            }
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: mono OfficeHost.exe <add-in dll> <document file>\n" +
                    "       mono OfficeHost.exe --batch <add-in dll> <source file> <target file> <direction 0-3>");
                return 2;
            }
            Application.EnableVisualStyles();
            var session = Session.Start(args[0], args[1]);
            Application.Run(new HostForm(session));
            return 0;
        }
    }

    class HostForm : Form
    {
        readonly Session session;
        readonly FlowLayoutPanel ribbon = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(4) };
        readonly TextBox view = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false };
        readonly TextBox selection = new TextBox { Width = 200 };

        public HostForm(Session session)
        {
            this.session = session;
            Text = "OfficeHost - " + System.IO.Path.GetFileName(session.DocumentPath);
            Size = new Size(900, 600);
            var bar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            var select = new Button { Text = "Select", AutoSize = true };
            select.Click += (s, e) => Run(() => session.Select(selection.Text));
            var save = new Button { Text = "Save", AutoSize = true };
            save.Click += (s, e) => Run(() => session.Save());
            bar.Controls.AddRange(new Control[] { new Label { Text = "Selection", AutoSize = true, Margin = new Padding(3, 8, 3, 3) }, selection, select, save });
            Controls.Add(view);
            Controls.Add(bar);
            Controls.Add(ribbon);
            FormClosing += (s, e) => session.Close();
            Refresh2();
        }

        void Run(Action action)
        {
            try { action(); }
            catch (Exception ex) { MessageBox.Show(ex.Message, "OfficeHost"); }
            Refresh2();
        }

        /// <summary>Rebuilds the ribbon (labels change at run time) and the document view.</summary>
        void Refresh2()
        {
            ribbon.Controls.Clear();
            // The groups of every tab of every ribbon appear in one row. Office instead shows one
            // tab at a time and leaves out controls and groups that are not visible.
            foreach (var group in session.Ribbons.SelectMany(r => r.Tabs).SelectMany(t => t.Groups))
            {
                ribbon.Controls.Add(new Label { Text = group.Label, AutoSize = true, Font = new Font(Font, FontStyle.Bold), Margin = new Padding(3, 8, 3, 3) });
                foreach (var c in group.Items) ribbon.Controls.Add(ControlFor(c));
            }
            view.Text = session.Describe().Replace("\n", "\r\n");
            view.Select(0, 0);
        }

        Control ControlFor(RibbonControl c)
        {
            // Every control that is not a menu becomes a plain button that only calls
            // PerformClick. Unlike Office, the control's Visible flag is not read, so hidden
            // controls still show. Check boxes, toggle buttons, drop-downs and galleries get none
            // of their own look or state here.
            var b = new Button { Text = c.Label ?? "", AutoSize = true, Enabled = c.Enabled };
            if (c is RibbonMenu m)
            {
                b.Text += " ▼";
                var menu = new ContextMenuStrip();
                AddItems(menu.Items, m);
                b.Click += (s, e) => menu.Show(b, new Point(0, b.Height));
            }
            else b.Click += (s, e) => Run(c.PerformClick);
            return b;
        }

        void AddItems(ToolStripItemCollection items, RibbonMenu m)
        {
            foreach (var c in m.Items)
            {
                if (c is RibbonSeparator) { items.Add(new ToolStripSeparator()); continue; }
                var item = new ToolStripMenuItem(c.Label ?? "");
                if (c is RibbonMenu sub) AddItems(item.DropDownItems, sub);
                else item.Click += (s, e) => Run(c.PerformClick);
                items.Add(item);
            }
        }
    }
}
