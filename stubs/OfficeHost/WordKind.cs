// Part of the host stand-in: Word documents (the Word stand-in's XML files, root <document>).
using System.IO;
using System.Linq;
using System.Text;
using Word = Microsoft.Office.Interop.Word;

namespace OfficeHost
{
    class WordKind : IDocumentKind
    {
        public string RootElement => "document";
        public string RegistryKey => "WORD";
        public object CreateApplication() => new Word.Application();
        public void Open(object application, string path) => ((Word.Application)application).Documents.Open(path);

        /// <summary>"5:12" (body offsets Start:End) or "p2" / "p2-3" (body paragraphs).</summary>
        public void Select(object application, string selection)
        {
            var doc = ((Word.Application)application).ActiveDocument;
            if (selection.StartsWith("p"))
            {
                var n = selection.Substring(1).Split('-').Select(int.Parse).ToArray();
                doc.Range(doc.Paragraphs[n[0]].Range.Start, doc.Paragraphs[n.Last()].Range.End).Select();
            }
            else
            {
                var n = selection.Split(':').Select(int.Parse).ToArray();
                doc.Range(n[0], n.Last()).Select();
            }
        }

        public string Save(object application, string documentPath)
        {
            var doc = ((Word.Application)application).ActiveDocument;
            doc.Save();
            return doc.FullName;
        }

        /// <summary>Visible marks: cell/row end ¦, inline shape ▣, note reference ※, line break ↵, section break §.</summary>
        static string Show(string text) =>
            text.TrimEnd('\r').Replace("\r\a", " ¦").Replace("\u0001", "▣").Replace("\u0002", "※").Replace("\v", "↵").Replace("\f", "§").Replace("\r", " ¶ ");

        static string Font(Word.Range r) => " [" + r.Font.NameFarEast + " " + (int)r.LanguageIDFarEast + (r.Font.Italic != 0 ? " italic" : "") + "]";

        /// <summary>The documents; the active one's paragraphs (offsets, style, text, far-east font and language), notes, headers and footers, inline and floating shapes.</summary>
        public string Describe(object application)
        {
            var sb = new StringBuilder();
            var app = (Word.Application)application;
            foreach (Word.Document d in app.Documents) sb.AppendLine((d == app.ActiveDocument ? "* " : "  ") + d.Name);
            if (app.SideBySide != null) sb.AppendLine("side by side: " + string.Join(" | ", app.SideBySide.Select(d => d.Name)));
            if (app.Documents.Count == 0) return sb.ToString();
            var doc = app.ActiveDocument;
            sb.AppendLine("selection: " + app.Selection.Start + ":" + app.Selection.End);
            int i = 0;
            foreach (Word.Paragraph p in doc.Paragraphs)
            {
                var r = p.Range;
                sb.AppendLine("p" + ++i + " " + r.Start + ":" + r.End + " " + r.Style.NameLocal + (true.Equals(r.Information(Word.WdInformation.wdWithInTable)) ? " (table)" : "")
                    + ": " + Show(r.Text) + (r.End - r.Start > 1 ? Font(r.Characters[1]) : ""));
            }
            i = 0;
            foreach (Word.Footnote n in doc.Content.Footnotes) sb.AppendLine("footnote " + ++i + ": " + Show(n.Range.Text) + Font(n.Range));
            i = 0;
            foreach (Word.Endnote n in doc.Content.Endnotes) sb.AppendLine("endnote " + ++i + ": " + Show(n.Range.Text) + Font(n.Range));
            foreach (Word.Section s in doc.Sections)
                foreach (var kind in new[] { "header", "footer" })
                    foreach (Word.HeaderFooter h in kind == "header" ? s.Headers : s.Footers)
                        if (h.Range.Text.Trim('\r').Length > 0) sb.AppendLine(kind + ": " + Show(h.Range.Text) + Font(h.Range.Characters[1]));
            foreach (Word.InlineShape s in doc.InlineShapes)
            {
                if (s.Chart != null && s.Chart.HasTitle) sb.AppendLine("chart title: " + s.Chart.ChartTitle.Text + " [" + (s.Chart.ChartTitle.Store.FontNameFarEast ?? s.Chart.ChartTitle.Store.FontName) + "]");
                if (s.SmartArt != null) Nodes(sb, s.SmartArt.Nodes, "");
            }
            Shapes(sb, doc.Shapes, "");
            return sb.ToString();
        }

        static void Nodes(StringBuilder sb, Microsoft.Office.Core.SmartArtNodes list, string indent)
        {
            foreach (Microsoft.Office.Core.SmartArtNode n in list)
            {
                sb.AppendLine(indent + "smartart node: " + n.Store.Text + " [" + (n.Store.FontNameFarEast ?? n.Store.FontName) + "]");
                Nodes(sb, n.Nodes, indent + "  ");
            }
        }

        static void Shapes(StringBuilder sb, Word.Shapes list, string indent)
        {
            foreach (Word.Shape s in list)
            {
                var t = s.TextFrame.TextRange;
                sb.AppendLine(indent + s.Type + " " + s.Name + (t.End > t.Start ? ": " + Show(t.Text) + Font(t.Characters[1]) : ""));
                Shapes(sb, s.GroupItems, indent + "  ");
            }
        }
    }
}
