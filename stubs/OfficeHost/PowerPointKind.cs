// Part of the host stand-in: PowerPoint presentations (the PowerPoint stand-in's XML files, root
// <presentation>).
using System.IO;
using System.Linq;
using System.Text;
using Microsoft.Office.Core;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

namespace OfficeHost
{
    class PowerPointKind : IDocumentKind
    {
        public string RootElement => "presentation";
        public string RegistryKey => "PowerPoint";
        public object CreateApplication() => new PowerPoint.Application();
        public void Open(object application, string path) => ((PowerPoint.Application)application).Presentations.Open(path);

        /// <summary>"2" (slide 2), "2/Title 1" (a shape on it) or "2/Title 1/3:4" (its characters 3 to 6; "*": all).</summary>
        public void Select(object application, string selection)
        {
            var window = ((PowerPoint.Application)application).ActiveWindow;
            var parts = selection.Split('/');
            int slide = int.Parse(parts[0]);
            var shape = parts.Length > 1 ? window.Presentation.Slides[slide].Shapes[parts[1]] : null;
            if (parts.Length < 3) { window.Selection.Select(slide, shape); return; }
            var range = parts[2] == "*" ? new[] { 1, shape.TextFrame.TextRange.Length } : parts[2].Split(':').Select(int.Parse).ToArray();
            window.Selection.Select(slide, shape, range[0], range[1]);
        }

        public string Save(object application, string documentPath)
        {
            var p = ((PowerPoint.Application)application).ActivePresentation;
            p.Save();
            return p.FullName;
        }

        /// <summary>The presentations, then the active one's slides: shapes, tables, charts, SmartArt and notes.</summary>
        public string Describe(object application)
        {
            var sb = new StringBuilder();
            var app = (PowerPoint.Application)application;
            if (app.Presentations.Count == 0) return "";
            foreach (PowerPoint.Presentation p in app.Presentations) sb.AppendLine((p == app.ActivePresentation ? "* " : "  ") + p.Name);
            var window = app.ActiveWindow;
            var sel = window.Selection;
            sb.AppendLine("selection: " + sel.Type + (sel.Type == PowerPoint.PpSelectionType.ppSelectionText ? " \"" + Plain(sel.TextRange.Text) + "\"" : ""));
            foreach (PowerPoint.Slide s in window.Presentation.Slides)
            {
                sb.AppendLine((s.SlideIndex == sel.SlideRange.SlideIndex ? "* " : "  ") + "slide " + s.SlideIndex);
                shapes(s.Shapes, "    ");
                var notes = s.NotesPage.Shapes.Placeholders[2].TextFrame.TextRange;
                if (notes.Length > 0) sb.AppendLine("    notes: " + Text(notes));
            }
            return sb.ToString();

            void shapes(PowerPoint.Shapes list, string indent)
            {
                foreach (PowerPoint.Shape sh in list)
                {
                    sb.AppendLine(indent + sh.Type + " " + sh.Name + ": " + (sh.HasTextFrame == MsoTriState.msoTrue ? Text(sh.TextFrame.TextRange) : ""));
                    shapes(sh.GroupItems, indent + "  ");
                    if (sh.Table != null)
                        for (int r = 1; r <= sh.Table.Rows.Count; r++)
                            for (int c = 1; c <= sh.Table.Columns.Count; c++)
                                sb.AppendLine(indent + "  cell " + r + "," + c + ": " + Text(sh.Table.Cell(r, c).Shape.TextFrame.TextRange));
                    if (sh.Chart != null)
                    {
                        if (sh.Chart.HasTitle) sb.AppendLine(indent + "  title: " + sh.Chart.ChartTitle.Text + " [" + sh.Chart.ChartTitle.Store.FontName + "]");
                        shapes(sh.Chart.Shapes, indent + "  ");
                    }
                    if (sh.SmartArt != null) nodes(sh.SmartArt.Nodes, indent + "  ");
                }
            }
            void nodes(SmartArtNodes list, string indent)
            {
                foreach (SmartArtNode n in list)
                {
                    sb.AppendLine(indent + "node: " + n.Store.Text + " [" + (n.Store.FontNameFarEast ?? n.Store.FontName) + "]");
                    nodes(n.Nodes, indent + "  ");
                }
            }
        }

        static string Plain(string text) => text.Replace("\r", " ¶ ").Replace("\v", " ↵ ");

        /// <summary>Each paragraph with its first character's font and size.</summary>
        static string Text(PowerPoint.TextRange range)
        {
            var parts = new StringBuilder();
            for (int i = 1; i <= range.Paragraphs().Count; i++)
            {
                var p = range.Paragraphs(i);
                var f = p.Characters(1).Font;
                parts.Append((i > 1 ? " ¶ " : "") + Plain(p.Text.TrimEnd('\r')) + " [" + (f.NameFarEast != null ? f.NameFarEast + " " : "") + f.Size + "pt]");
            }
            return parts.ToString();
        }
    }
}
