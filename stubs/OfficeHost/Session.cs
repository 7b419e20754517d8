// Stand-in for Office and the VSTO runtime as the program that loads an add-in: it opens the
// document with the Office stand-in's object model, creates the add-in's ThisAddIn with the
// factory and the Application, raises Startup, creates the ribbons and raises Load; a click raises
// the control's Click; Close raises the ribbons' Close and the add-in's Shutdown.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Ribbon;
using Excel = Microsoft.Office.Interop.Excel;

namespace OfficeHost
{
    public class Session : IServiceProvider
    {
        public object Application { get; private set; }
        public IAddInEntryPoint AddIn { get; private set; }
        public List<OfficeRibbonBase> Ribbons { get; private set; }
        public string DocumentPath { get; private set; }

        /// <summary>Opens the document, loads the add-in and shows its ribbons, as Office does at start.</summary>
        public static Session Start(string addInPath, string documentPath)
        {
            // The add-in's folder is where its own dependencies are found, as for an add-in in Office.
            var dir = Path.GetDirectoryName(Path.GetFullPath(addInPath));
            AppDomain.CurrentDomain.AssemblyResolve += (o, e) =>
            {
                var p = Path.Combine(dir, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(p) ? Assembly.LoadFrom(p) : null;
            };
            return Start(Assembly.LoadFrom(Path.GetFullPath(addInPath)), documentPath);
        }

        /// <summary>The same with an add-in already loaded (the tests').</summary>
        public static Session Start(Assembly asm, string documentPath)
        {
            var s = new Session { DocumentPath = Path.GetFullPath(documentPath) };
            s.Application = OpenDocument(s.DocumentPath);
            var type = asm.GetTypes().First(t => typeof(AddInBase).IsAssignableFrom(t) && !t.IsAbstract);
            var ctor = type.GetConstructors().OrderByDescending(c => c.GetParameters().Length).First();
            var args = ctor.GetParameters().Length == 2 ? new object[] { new HostFactory(), s } : new object[0];
            s.AddIn = (IAddInEntryPoint)ctor.Invoke(args);
            s.AddIn.Initialize();
            s.Ribbons = s.AddIn.CreateRibbons().ToList();
            s.AddIn.OnStartup();
            foreach (var r in s.Ribbons) r.RaiseLoad();
            return s;
        }

        public object GetService(Type serviceType) => serviceType.IsInstanceOfType(Application) ? Application : null;

        static object OpenDocument(string path)
        {
            var app = new Excel.Application();
            app.Workbooks.Open(path);
            return app;
        }

        public IEnumerable<RibbonControl> Controls => Ribbons.SelectMany(r => r.AllControls());

        /// <summary>The control whose label reads so (spaces around the label ignored).</summary>
        public RibbonControl Control(string label) =>
            Controls.FirstOrDefault(c => (c.Label ?? "").Trim() == label.Trim()) ?? throw new ArgumentException("No ribbon control labelled " + label);

        public void Click(string label) => Control(label).PerformClick();

        /// <summary>What the user selects in the document, e.g. "A1:B3" on the active sheet.</summary>
        public void Select(string selection)
        {
            if (Application is Excel.Application xl) ((Excel.Worksheet)xl.ActiveSheet).Range(selection).Select();
        }

        /// <summary>Saves the active document; a new one is saved beside the opened file under its own name.</summary>
        public string Save()
        {
            if (Application is Excel.Application xl)
            {
                var wb = xl.ActiveWorkbook;
                if (wb.FullName == null) wb.SaveAs(Path.Combine(Path.GetDirectoryName(DocumentPath), wb.Name + ".xml"));
                else wb.Save();
                return wb.FullName;
            }
            return null;
        }

        /// <summary>Office closes: the ribbons' Close, then the add-in's Shutdown.</summary>
        public void Close()
        {
            foreach (var r in Ribbons) r.RaiseClose();
            AddIn.OnShutdown();
        }

        /// <summary>A plain view of the document: the active workbook's sheets, cells, shapes and headers.</summary>
        public string Describe()
        {
            var sb = new StringBuilder();
            if (Application is Excel.Application xl)
            {
                foreach (Excel.Workbook b in xl.Workbooks) sb.AppendLine((b == xl.ActiveWorkbook ? "* " : "  ") + b.Name);
                var wb = xl.ActiveWorkbook;
                if (wb == null) return sb.ToString();
                sb.AppendLine("sheets: " + string.Join(", ", wb.Worksheets.Cast<Excel.Worksheet>().Select(w => (w == wb.ActiveSheet ? "*" : "") + w.Name)));
                var ws = (Excel.Worksheet)wb.ActiveSheet;
                if (ws == null) return sb.ToString();
                sb.AppendLine("selection: " + ((xl.Selection as Excel.Range)?.Address ?? ""));
                foreach (Excel.Range c in ws.UsedRange)
                    if (c.Text.Length > 0) sb.AppendLine(c.Address.Replace("$", "") + "\t" + c.Text + "\t[" + c.Font.Name + "]");
                void shapes(Excel.Shapes list, string indent)
                {
                    foreach (Excel.Shape sh in list)
                    {
                        sb.AppendLine(indent + sh.Type + " " + sh.Name + ": " + sh.Store.Text.Replace("\n", " / ") + " [" + sh.Store.FontName + "]");
                        shapes(sh.GroupItems, indent + "  ");
                        if (sh.Chart != null)
                        {
                            if (sh.Chart.HasTitle) sb.AppendLine(indent + "  title: " + sh.Chart.ChartTitle.Text + " [" + (sh.Chart.ChartTitle.Store.FontNameFarEast ?? sh.Chart.ChartTitle.Store.FontName) + "]");
                            shapes(sh.Chart.Shapes, indent + "  ");
                        }
                        if (sh.SmartArt != null) nodes(sh.SmartArt.Nodes, indent + "  ");
                    }
                }
                void nodes(Microsoft.Office.Core.SmartArtNodes list, string indent)
                {
                    foreach (Microsoft.Office.Core.SmartArtNode n in list)
                    {
                        sb.AppendLine(indent + "node: " + n.Store.Text + " [" + (n.Store.FontNameFarEast ?? n.Store.FontName) + "]");
                        nodes(n.Nodes, indent + "  ");
                    }
                }
                shapes(ws.Shapes, "");
                var p = ws.PageSetup;
                sb.AppendLine("header: " + p.LeftHeader + " | " + p.CenterHeader + " | " + p.RightHeader);
                sb.AppendLine("footer: " + p.LeftFooter + " | " + p.CenterFooter + " | " + p.RightFooter);
            }
            return sb.ToString();
        }
    }
}
