// Stand-in for Office and the VSTO runtime as the program that loads an add-in: it opens the
// document with the Office stand-in's object model, creates the add-in's ThisAddIn with the
// factory and the Application, raises Startup, creates the ribbons and raises Load; a click raises
// the control's Click; Close raises the ribbons' Close and the add-in's Shutdown.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Ribbon;
using Microsoft.Win32;

namespace OfficeHost
{
    public class Session : IServiceProvider
    {
        public object Application { get; private set; }
        public IAddInEntryPoint AddIn { get; private set; }
        public List<OfficeRibbonBase> Ribbons { get; private set; }
        public string DocumentPath { get; private set; }
        public IDocumentKind Kind { get; private set; }

        static readonly IDocumentKind[] Kinds = typeof(Session).Assembly.GetTypes()
            .Where(t => typeof(IDocumentKind).IsAssignableFrom(t) && !t.IsInterface)
            .Select(t => (IDocumentKind)Activator.CreateInstance(t)).ToArray();

        /// <summary>The application whose files have this root element.</summary>
        static IDocumentKind KindOf(string path)
        {
            var root = System.Xml.Linq.XElement.Load(path).Name.LocalName;
            return Kinds.FirstOrDefault(k => k.RootElement == root) ?? throw new ArgumentException("Unknown document: " + path);
        }

        /// <summary>Opens the document, loads the add-in and shows its ribbons, as Office does at start.</summary>
        public static Session Start(string addInPath, string documentPath) => Start(LoadAddIn(addInPath), documentPath);

        public static Assembly LoadAddIn(string addInPath)
        {
            // The add-in's folder is where its own dependencies are found, as for an add-in in Office.
            var dir = Path.GetDirectoryName(Path.GetFullPath(addInPath));
            AppDomain.CurrentDomain.AssemblyResolve += (o, e) =>
            {
                var p = Path.Combine(dir, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(p) ? Assembly.LoadFrom(p) : null;
            };
            return Assembly.LoadFrom(Path.GetFullPath(addInPath));
        }

        /// <summary>The same with an add-in already loaded (the tests').</summary>
        public static Session Start(Assembly asm, string documentPath)
        {
            var s = new Session { DocumentPath = Path.GetFullPath(documentPath), Kind = KindOf(documentPath) };
            s.Application = s.Kind.CreateApplication();
            s.Kind.Open(s.Application, s.DocumentPath);
            s.Load(asm);
            return s;
        }

        /// <summary>Creates the add-in's ThisAddIn, raises Startup, creates the ribbons and raises Load.</summary>
        void Load(Assembly asm)
        {
            var s = this;
            var type = asm.GetTypes().First(t => typeof(AddInBase).IsAssignableFrom(t) && !t.IsAbstract);
            var ctor = type.GetConstructors().OrderByDescending(c => c.GetParameters().Length).First();
            var args = ctor.GetParameters().Length == 2 ? new object[] { new HostFactory(), s } : new object[0];
            s.AddIn = (IAddInEntryPoint)ctor.Invoke(args);
            s.AddIn.Initialize();
            s.Ribbons = s.AddIn.CreateRibbons().ToList();
            s.AddIn.OnStartup();
            foreach (var r in s.Ribbons) r.RaiseLoad();
        }

        public object GetService(Type serviceType) => serviceType.IsInstanceOfType(Application) ? Application : null;

        /// <summary>
        /// Plays the outside program that drives the add-in's batch: writes the inputs under the
        /// add-in's registry key (direction, source and target files, its window for progress
        /// messages), starts the application with no document, calls batch through the add-in's
        /// automation object, then reads TransRes. progress gets each (kind, value) message.
        /// </summary>
        public static string RunBatch(Assembly asm, string source, string target, string direction, Action<int, int> progress)
        {
            var s = new Session { DocumentPath = Path.GetFullPath(source), Kind = KindOf(source) };
            s.Application = s.Kind.CreateApplication();
            s.Load(asm);
            var key = @"HKEY_CURRENT_USER\Software\Quatevel\jBeijing7\" + s.Kind.RegistryKey;
            using (var window = new ProgressWindow(progress))
            {
                Registry.SetValue(key, "TransDir", direction);
                Registry.SetValue(key, "TransSrc", Path.GetFullPath(source));
                Registry.SetValue(key, "TransDst", Path.GetFullPath(target));
                Registry.SetValue(key, "TransPHWND", (int)window.Handle, RegistryValueKind.DWord);
                Registry.SetValue(key, "TransRes", "");
                var utilities = s.AddIn.RequestComAddInAutomationService();
                utilities.GetType().GetMethod("batch").Invoke(utilities, null);
                System.Windows.Forms.Application.DoEvents();
            }
            s.Close();
            return (string)Registry.GetValue(key, "TransRes", "");
        }

        /// <summary>The outside program's window: receives the add-in's progress messages (WM_USER + 30).</summary>
        class ProgressWindow : System.Windows.Forms.Form
        {
            readonly Action<int, int> progress;
            public ProgressWindow(Action<int, int> progress) { this.progress = progress; CreateHandle(); }
            protected override void WndProc(ref System.Windows.Forms.Message m)
            {
                if (m.Msg == 0x400 + 30) progress((int)m.WParam, (int)m.LParam);
                else base.WndProc(ref m);
            }
        }

        public IEnumerable<RibbonControl> Controls => Ribbons.SelectMany(r => r.AllControls());

        /// <summary>The control whose label reads so (spaces around the label ignored).</summary>
        public RibbonControl Control(string label) =>
            Controls.FirstOrDefault(c => (c.Label ?? "").Trim() == label.Trim()) ?? throw new ArgumentException("No ribbon control labelled " + label);

        public void Click(string label) => Control(label).PerformClick();

        /// <summary>What the user selects in the document, e.g. "A1:B3" on the active sheet.</summary>
        public void Select(string selection) => Kind.Select(Application, selection);

        /// <summary>Saves the active document; a new one is saved beside the opened file under its own name.</summary>
        public string Save() => Kind.Save(Application, DocumentPath);

        public string Describe() => Kind.Describe(Application);

        /// <summary>Office closes: the ribbons' Close, then the add-in's Shutdown.</summary>
        public void Close()
        {
            foreach (var r in Ribbons) r.RaiseClose();
            AddIn.OnShutdown();
        }
    }
}
