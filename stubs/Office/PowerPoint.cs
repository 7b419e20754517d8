// Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint): the members the
// add-ins call, each doing its work in memory. A text frame holds its characters with a format
// each (size, bold, italic, ..., fonts, language; text with no language set is Japanese, 1041),
// and a new character takes the format of the first one it replaces. Paragraphs end at CR (13);
// lines at CR, at the line break VT (11), or where the text reaches the frame's width by a plain
// rule: a character below U+1100 is half its font size wide, any other one its font size. So
// Lines and BoundWidth follow the font size, as in PowerPoint. TextRange.Copy puts the text on the
// WinForms clipboard and Paste takes it back. File names may hold backslashes, as on Windows.
// A presentation is kept in a plain XML file of this stand-in's own: <presentation> holds
// <slide>s of <shape type=".." name=".." width="..">; text is <p> paragraphs (format attributes
// size, bold, italic, underline, shadow, emboss, subscript, superscript, color, font, fontFarEast,
// lang; <r> runs, <br/> line breaks); a table is <table><tr><td><p>; a group holds <shape>s, a
// chart a <title text=".."/> and <shape>s, SmartArt <node text="..">s; <notes> holds the notes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpSelectionType { ppSelectionNone = 0, ppSelectionSlides = 1, ppSelectionShapes = 2, ppSelectionText = 3 }
    public enum PpAlertLevel { ppAlertsNone = 1, ppAlertsAll = 2 }
    public enum PpSaveAsFileType { ppSaveAsPresentation = 1, ppSaveAsDefault = 11, ppSaveAsOpenXMLPresentation = 24 }

    public class Application
    {
        internal readonly List<Presentation> presentations = new List<Presentation>();
        internal DocumentWindow active;
        public Application() { Presentations = new Presentations(this); }

        public PpAlertLevel DisplayAlerts { get; set; } = PpAlertLevel.ppAlertsAll;
        public Presentations Presentations { get; }
        public Presentation ActivePresentation => active?.Presentation ?? throw new COMException("No presentation is open.");
        public DocumentWindow ActiveWindow => active ?? throw new COMException("No window is open.");
    }

    public class Presentations : IEnumerable
    {
        readonly Application app;
        internal Presentations(Application app) { this.app = app; }
        public int Count => app.presentations.Count;
        public Presentation this[int Index] => app.presentations[Index - 1];
        public IEnumerator GetEnumerator() => app.presentations.ToList().GetEnumerator();

        /// <summary>Reads the file; with a window it becomes the active presentation, showing slide 1.</summary>
        public Presentation Open(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse, MsoTriState WithWindow = MsoTriState.msoTrue)
        {
            var p = Presentation.Load(FileName);
            app.presentations.Add(p);
            if (WithWindow != MsoTriState.msoFalse) app.active = p.window = new DocumentWindow(p);
            return p;
        }
    }

    public class Presentation
    {
        internal readonly List<Slide> slides = new List<Slide>();
        internal DocumentWindow window;
        internal Presentation() { Slides = new Slides(this); }

        public string FullName { get; private set; } = "";
        public string Name => System.IO.Path.GetFileName(FullName);
        /// <summary>The folder, without a trailing separator (empty for a presentation never saved).</summary>
        public string Path => FullName.Length == 0 ? "" : System.IO.Path.GetDirectoryName(FullName);
        public Slides Slides { get; }

        public void Save() => Write(FullName);

        /// <summary>Writes the file and from then on is that file.</summary>
        public void SaveAs(string FileName, PpSaveAsFileType FileFormat = PpSaveAsFileType.ppSaveAsDefault, MsoTriState EmbedTrueTypeFonts = MsoTriState.msoTriStateMixed)
        {
            FullName = Full(FileName);
            Write(FullName);
        }

        /// <summary>Writes a copy; the open presentation stays the one it was.</summary>
        public void SaveCopyAs(string FileName, PpSaveAsFileType FileFormat = PpSaveAsFileType.ppSaveAsDefault, MsoTriState EmbedTrueTypeFonts = MsoTriState.msoTriStateMixed) => Write(Full(FileName));

        /// <summary>Windows paths: a backslash is a folder separator.</summary>
        static string Full(string path) => System.IO.Path.GetFullPath(path.Replace('\\', System.IO.Path.DirectorySeparatorChar));

        void Write(string path)
        {
            if (string.IsNullOrEmpty(path)) throw new COMException("The presentation has never been saved.");
            new XElement("presentation", slides.Select(s => s.ToXml())).Save(path, SaveOptions.DisableFormatting);
        }

        internal static Presentation Load(string path)
        {
            var p = new Presentation { FullName = Full(path) };
            foreach (var x in XElement.Load(p.FullName).Elements("slide")) p.slides.Add(Slide.FromXml(p, x));
            return p;
        }
    }

    /// <summary>The window of a presentation: the slide shown and what is selected on it.</summary>
    public class DocumentWindow
    {
        internal int slideIndex = 1;
        internal DocumentWindow(Presentation presentation)
        {
            Presentation = presentation;
            Selection = new Selection(this);
        }
        public Presentation Presentation { get; }
        public Selection Selection { get; }
        /// <summary>The slide shown; after deletions the nearest one left.</summary>
        internal int SlideIndex => Math.Max(1, Math.Min(slideIndex, Presentation.slides.Count));
        internal Slide Slide => Presentation.slides[SlideIndex - 1];
    }

    public class Selection
    {
        readonly DocumentWindow window;
        internal Shape shape;
        // A text selection: its start, and the characters after its end (so edits inside it keep it whole).
        internal int textStart, textTail;
        internal bool text;
        internal Selection(DocumentWindow window) { this.window = window; }

        public PpSelectionType Type => text ? PpSelectionType.ppSelectionText : shape != null ? PpSelectionType.ppSelectionShapes : PpSelectionType.ppSelectionSlides;
        public SlideRange SlideRange => new SlideRange(window.Slide);
        public ShapeRange ShapeRange => shape != null ? new ShapeRange(shape) : throw new COMException("Nothing is selected.");
        public TextRange TextRange => text ? new TextRange(shape.body, textStart, shape.body.Text.Length - textTail - textStart, TextRange.Unit.None)
            : throw new COMException("No text is selected.");
        public void Unselect() { shape = null; text = false; }

        /// <summary>What the user selects: a slide, a shape on it, or characters of its text (1-based).</summary>
        public void Select(int slide, Shape shape = null, int start = 0, int length = 0)
        {
            window.slideIndex = slide;
            Unselect();
            this.shape = shape;
            if (shape == null || start < 1) return;
            text = true;
            textStart = Math.Min(start - 1, shape.body.Text.Length);
            textTail = shape.body.Text.Length - Math.Min(textStart + length, shape.body.Text.Length);
        }
    }

    public class SlideRange
    {
        readonly Slide slide;
        internal SlideRange(Slide slide) { this.slide = slide; }
        public int SlideIndex => slide.SlideIndex;
        public Shapes Shapes => slide.Shapes;
    }

    public class ShapeRange
    {
        readonly Shape shape;
        internal ShapeRange(Shape shape) { this.shape = shape; }
        public MsoShapeType Type => shape.Type;
    }

    public class Slides : IEnumerable
    {
        readonly Presentation p;
        internal Slides(Presentation p) { this.p = p; }
        public int Count => p.slides.Count;
        public Slide this[object Index] => p.slides[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => p.slides.ToList().GetEnumerator();
    }

    public class Slide
    {
        readonly Presentation p;
        Slide(Presentation p) { this.p = p; }
        public int SlideIndex => p.slides.IndexOf(this) + 1;
        public Shapes Shapes { get; private set; } = new Shapes();
        /// <summary>The notes page: placeholder 1 is the slide's image, placeholder 2 the notes text.</summary>
        public SlideRange NotesPage => new SlideRange(notes);
        Slide notes;
        public void Delete() => p.slides.Remove(this);

        internal XElement ToXml()
        {
            var x = new XElement("slide", Shapes.List.Select(s => s.ToXml()));
            var body = notes.Shapes.List[1].body;
            if (body.Text.Length > 0) x.Add(new XElement("notes", body.ToXml()));
            return x;
        }

        internal static Slide FromXml(Presentation p, XElement x)
        {
            var s = new Slide(p);
            s.Shapes.List.AddRange(x.Elements("shape").Select(Shape.FromXml));
            Shape.Own(s.Shapes);
            s.notes = new Slide(p);
            s.notes.Shapes.List.Add(new Shape { Name = "Slide Image Placeholder 1", Type = MsoShapeType.msoPlaceholder });
            var n = new Shape { Name = "Notes Placeholder 2", Type = MsoShapeType.msoPlaceholder, body = new TextBody { Width = 500 } };
            if (x.Element("notes") != null) n.body.FromXml(x.Element("notes"));
            s.notes.Shapes.List.Add(n);
            return s;
        }
    }

    public class Shapes : IEnumerable
    {
        public readonly List<Shape> List = new List<Shape>();
        public int Count => List.Count;
        public Shape this[object Index] => Index is string s
            ? List.FirstOrDefault(x => x.Name == s) ?? throw new COMException("No shape named " + s)
            : List[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
        public Placeholders Placeholders => new Placeholders(List.Where(s => s.Type == MsoShapeType.msoPlaceholder).ToList());
    }

    public class GroupShapes : Shapes { }

    public class Placeholders
    {
        readonly List<Shape> list;
        internal Placeholders(List<Shape> list) { this.list = list; }
        public Shape this[int Index] => list[Index - 1];
    }

    /// <summary>
    /// A placeholder, text box, auto shape, callout, WordArt, table, group, chart or SmartArt. Its
    /// text is a TextBody (null for shapes with no text frame); a group's shapes are GroupItems.
    /// </summary>
    public class Shape
    {
        internal TextBody body;
        Shapes owner;
        public string Name { get; set; }
        public MsoShapeType Type { get; set; }
        public MsoTriState HasTextFrame => body != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public TextFrame TextFrame => body != null ? new TextFrame(body) : throw new COMException("This shape has no text frame.");
        public TextFrame2 TextFrame2 => new TextFrame2((body ?? throw new COMException("This shape has no text frame.")).Store);
        public TextEffectFormat TextEffect => new TextEffectFormat(body ?? throw new COMException("This shape is not WordArt."));
        public GroupShapes GroupItems { get; } = new GroupShapes();
        public Table Table { get; private set; }
        public MsoTriState HasTable => Table != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public Chart Chart { get; private set; }
        public SmartArt SmartArt { get; private set; }

        /// <summary>Puts the group's shapes in its place on the slide (one level).</summary>
        public ShapeRange Ungroup()
        {
            if (Type != MsoShapeType.msoGroup || owner == null) throw new COMException("This shape is not a group.");
            int i = owner.List.IndexOf(this);
            owner.List.RemoveAt(i);
            owner.List.InsertRange(i, GroupItems.List);
            foreach (var s in GroupItems.List) s.owner = owner;
            return new ShapeRange(GroupItems.List.FirstOrDefault() ?? this);
        }

        internal XElement ToXml()
        {
            var x = new XElement("shape", new XAttribute("type", Type), new XAttribute("name", Name ?? ""));
            if (body != null)
            {
                x.SetAttributeValue("width", body.Width.ToString(CultureInfo.InvariantCulture));
                if (body.Store.FontName != null) x.SetAttributeValue("font", body.Store.FontName);
                x.Add(body.ToXml());
            }
            x.Add(GroupItems.List.Select(s => s.ToXml()));
            if (Table != null) x.Add(Table.ToXml());
            if (Chart != null)
            {
                if (Chart.HasTitle) x.Add(Chart.ChartTitle.ToXml());
                x.Add(Chart.Shapes.List.Select(s => s.ToXml()));
            }
            if (SmartArt != null) x.Add(SmartArt.Nodes.List.Select(SmartArtNode.ToXml));
            return x;
        }

        static readonly MsoShapeType[] NoText = { MsoShapeType.msoGroup, MsoShapeType.msoChart, MsoShapeType.msoTable, MsoShapeType.msoSmartArt,
            MsoShapeType.msoPicture, MsoShapeType.msoEmbeddedOLEObject, MsoShapeType.msoLinkedOLEObject, MsoShapeType.msoLine, MsoShapeType.msoMedia };

        internal static Shape FromXml(XElement x)
        {
            var s = new Shape { Name = (string)x.Attribute("name"), Type = (MsoShapeType)Enum.Parse(typeof(MsoShapeType), (string)x.Attribute("type")) };
            if (!NoText.Contains(s.Type))
            {
                s.body = new TextBody { Width = (float?)x.Attribute("width") ?? 400 };
                s.body.Store.FontName = (string)x.Attribute("font");
                s.body.FromXml(x);
            }
            if (s.Type == MsoShapeType.msoGroup)
            {
                s.GroupItems.List.AddRange(x.Elements("shape").Select(FromXml));
                Own(s.GroupItems);
            }
            if (s.Type == MsoShapeType.msoTable) s.Table = Table.FromXml(x.Element("table"));
            if (s.Type == MsoShapeType.msoChart)
            {
                s.Chart = new Chart();
                s.Chart.Shapes.List.AddRange(x.Elements("shape").Select(FromXml));
                var t = x.Element("title");
                if (t != null) { s.Chart.HasTitle = true; s.Chart.ChartTitle.FromXml(t); }
            }
            if (s.Type == MsoShapeType.msoSmartArt)
            {
                s.SmartArt = new SmartArt();
                s.SmartArt.Nodes.List.AddRange(x.Elements("node").Select(SmartArtNode.FromXml));
            }
            return s;
        }

        internal static void Own(Shapes shapes) { foreach (var s in shapes.List) s.owner = shapes; }
    }

    /// <summary>The format of one character.</summary>
    public class CharFormat
    {
        static readonly string[] FlagNames = { "bold", "italic", "underline", "shadow", "emboss", "subscript", "superscript" };
        public string NameAscii, NameFarEast;
        public float Size = 18;
        /// <summary>Bold, Italic, Underline, Shadow, Emboss, Subscript and Superscript, in that order.</summary>
        public MsoTriState[] Flags = new MsoTriState[7];
        public int Color;
        public int LanguageID = (int)MsoLanguageID.msoLanguageIDJapanese;
        public CharFormat Clone() { var c = (CharFormat)MemberwiseClone(); c.Flags = (MsoTriState[])Flags.Clone(); return c; }

        internal IEnumerable<XAttribute> Attributes()
        {
            var d = new CharFormat();
            if (NameAscii != null) yield return new XAttribute("font", NameAscii);
            if (NameFarEast != null) yield return new XAttribute("fontFarEast", NameFarEast);
            if (Size != d.Size) yield return new XAttribute("size", Size.ToString(CultureInfo.InvariantCulture));
            for (int i = 0; i < FlagNames.Length; i++) if (Flags[i] != MsoTriState.msoFalse) yield return new XAttribute(FlagNames[i], "true");
            if (Color != 0) yield return new XAttribute("color", Color);
            if (LanguageID != d.LanguageID) yield return new XAttribute("lang", LanguageID);
        }

        internal CharFormat With(XElement x)
        {
            var f = Clone();
            f.NameAscii = (string)x.Attribute("font") ?? f.NameAscii;
            f.NameFarEast = (string)x.Attribute("fontFarEast") ?? f.NameFarEast;
            f.Size = (float?)x.Attribute("size") ?? f.Size;
            for (int i = 0; i < FlagNames.Length; i++)
                if (x.Attribute(FlagNames[i]) != null) f.Flags[i] = (bool)x.Attribute(FlagNames[i]) ? MsoTriState.msoTrue : MsoTriState.msoFalse;
            f.Color = (int?)x.Attribute("color") ?? f.Color;
            f.LanguageID = (int?)x.Attribute("lang") ?? f.LanguageID;
            return f;
        }

        internal bool Same(CharFormat o) => Attributes().Select(a => a.ToString()).SequenceEqual(o.Attributes().Select(a => a.ToString()));
    }

    /// <summary>
    /// The text of one text frame: its characters (in a Core TextStore, which TextFrame2 shares)
    /// with one format each, and the width the lines wrap at.
    /// </summary>
    public class TextBody
    {
        public readonly TextStore Store = new TextStore();
        readonly List<CharFormat> formats = new List<CharFormat>();
        public float Width = 400;
        public string Text => Store.Text;

        /// <summary>The formats, one per character (text changed through TextFrame2 takes the first one's).</summary>
        internal List<CharFormat> Formats
        {
            get
            {
                if (formats.Count > Store.Text.Length) formats.RemoveRange(Store.Text.Length, formats.Count - Store.Text.Length);
                while (formats.Count < Store.Text.Length) formats.Add((formats.FirstOrDefault() ?? new CharFormat()).Clone());
                return formats;
            }
        }

        internal CharFormat FormatAt(int i) => Formats.Count == 0 ? new CharFormat() : Formats[Math.Max(0, Math.Min(i, Formats.Count - 1))];

        /// <summary>Replaces characters; the new ones take the format of the first one replaced (or the one before).</summary>
        internal void Replace(int start, int length, string text)
        {
            text = (text ?? "").Replace("\r\n", "\r");
            var f = FormatAt(length > 0 ? start : start - 1);
            Formats.RemoveRange(start, length);
            formats.InsertRange(start, text.Select(_ => f.Clone()));
            Store.Text = Store.Text.Substring(0, start) + text + Store.Text.Substring(start + length);
        }

        static bool IsBreak(char c) => c == '\r' || c == '\v' || c == '\n';
        internal float CharWidth(int i) => IsBreak(Text[i]) ? 0 : Text[i] < 0x1100 || Text[i] >= 0xFF61 && Text[i] <= 0xFF9F ? FormatAt(i).Size / 2 : FormatAt(i).Size;

        /// <summary>The lines as (start, length): each ends after a break or before the character that passes the width.</summary>
        internal List<int[]> Lines()
        {
            var lines = new List<int[]>();
            int lineStart = 0;
            float w = 0;
            for (int i = 0; i < Text.Length; i++)
            {
                float cw = CharWidth(i);
                if (i > lineStart && cw > 0 && w + cw > Width) { lines.Add(new[] { lineStart, i - lineStart }); lineStart = i; w = 0; }
                w += cw;
                if (IsBreak(Text[i])) { lines.Add(new[] { lineStart, i + 1 - lineStart }); lineStart = i + 1; w = 0; }
            }
            if (lineStart < Text.Length) lines.Add(new[] { lineStart, Text.Length - lineStart });
            return lines;
        }

        /// <summary>The paragraphs as (start, length), each with its CR.</summary>
        internal List<int[]> Paragraphs()
        {
            var list = new List<int[]>();
            int start = 0;
            for (int i = 0; i < Text.Length; i++)
                if (Text[i] == '\r') { list.Add(new[] { start, i + 1 - start }); start = i + 1; }
            if (start < Text.Length) list.Add(new[] { start, Text.Length - start });
            return list;
        }

        /// <summary>
        /// Paragraphs as &lt;p&gt; with their first character's format, runs in another format as
        /// &lt;r&gt; with all of theirs, line breaks as &lt;br/&gt;.
        /// </summary>
        internal IEnumerable<XElement> ToXml()
        {
            var result = new List<XElement>();
            foreach (var para in Paragraphs())
            {
                var pf = FormatAt(para[0]);
                var p = new XElement("p", pf.Attributes());
                int end = para[0] + para[1] - (Text[para[0] + para[1] - 1] == '\r' ? 1 : 0);
                for (int i = para[0]; i < end;)
                {
                    if (Text[i] == '\v') { p.Add(new XElement("br")); i++; continue; }
                    int j = i;
                    while (j < end && Text[j] != '\v' && FormatAt(j).Same(FormatAt(i))) j++;
                    var run = Text.Substring(i, j - i);
                    p.Add(FormatAt(i).Same(pf) ? (object)run : new XElement("r", FormatAt(i).Attributes(), run));
                    i = j;
                }
                result.Add(p);
            }
            if (Text.EndsWith("\r")) result.Add(new XElement("p"));
            return result;
        }

        /// <summary>Reads the &lt;p&gt; children of x: the attributes of a &lt;p&gt; set the format of its text and breaks, those of an &lt;r&gt; its own.</summary>
        internal void FromXml(XElement x)
        {
            var sb = new System.Text.StringBuilder();
            formats.Clear();
            var ps = x.Elements("p").ToList();
            for (int n = 0; n < ps.Count; n++)
            {
                var pf = new CharFormat().With(ps[n]);
                foreach (var node in ps[n].Nodes())
                {
                    if (node is XText t) { sb.Append(t.Value); formats.AddRange(t.Value.Select(_ => pf.Clone())); }
                    else if (node is XElement e && e.Name == "br") { sb.Append('\v'); formats.Add(pf.Clone()); }
                    else if (node is XElement r && r.Name == "r") { var rf = new CharFormat().With(r); sb.Append(r.Value); formats.AddRange(r.Value.Select(_ => rf.Clone())); }
                }
                if (n < ps.Count - 1) { sb.Append('\r'); formats.Add(pf.Clone()); }
            }
            Store.Text = sb.ToString();
        }
    }

    public class TextFrame
    {
        readonly TextBody body;
        internal TextFrame(TextBody body) { this.body = body; }
        public MsoTriState HasText => body.Text.Length > 0 ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public TextRange TextRange => new TextRange(body, 0, body.Text.Length, TextRange.Unit.None);
    }

    /// <summary>
    /// A run of a text frame's characters (0-based start internally), taken as characters, lines or
    /// paragraphs (what Count counts).
    /// </summary>
    public class TextRange
    {
        internal enum Unit { None, Characters, Lines, Paragraphs }
        readonly TextBody body;
        readonly int start;
        int length;
        readonly Unit unit;
        internal TextRange(TextBody body, int start, int length, Unit unit)
        {
            this.body = body;
            this.start = Math.Max(0, Math.Min(start, body.Text.Length));
            this.length = Math.Max(0, Math.Min(length, body.Text.Length - this.start));
            this.unit = unit;
        }

        public string Text
        {
            get => body.Text.Substring(start, length);
            set { body.Replace(start, length, value); length = (value ?? "").Replace("\r\n", "\r").Length; }
        }
        public int Length => length;

        /// <summary>The number of characters, lines or paragraphs this range was taken as; else 1.</summary>
        public int Count => unit == Unit.Characters ? length : unit == Unit.Lines ? Pieces(body.Lines()).Count : unit == Unit.Paragraphs ? Pieces(body.Paragraphs()).Count : 1;

        /// <summary>The pieces of the frame that lie in this range, cut to it.</summary>
        List<int[]> Pieces(List<int[]> all) =>
            all.Where(p => p[0] < start + length && p[0] + p[1] > start || length == 0 && p[0] == start)
               .Select(p => { int s = Math.Max(p[0], start), e = Math.Min(p[0] + p[1], start + length); return new[] { s, e - s }; }).ToList();

        /// <summary>Office's (Start, Length): both omitted, all; Start alone, one; 1-based.</summary>
        TextRange Take(List<int[]> pieces, int Start, int Length, Unit u)
        {
            if (Start == -1 && Length == -1) return new TextRange(body, start, length, u);
            if (Start < 1) Start = 1;
            if (Length < 1) Length = 1;
            if (Start > pieces.Count) return new TextRange(body, start + length, 0, u);
            var first = pieces[Start - 1];
            var last = pieces[Math.Min(Start + Length - 1, pieces.Count) - 1];
            return new TextRange(body, first[0], last[0] + last[1] - first[0], u);
        }

        public TextRange Characters(int Start = -1, int Length = -1) =>
            Take(Enumerable.Range(start, length).Select(i => new[] { i, 1 }).ToList(), Start, Length, Unit.Characters);
        public TextRange Lines(int Start = -1, int Length = -1) => Take(Pieces(body.Lines()), Start, Length, Unit.Lines);
        public TextRange Paragraphs(int Start = -1, int Length = -1) => Take(Pieces(body.Paragraphs()), Start, Length, Unit.Paragraphs);

        public void Copy() { Clipboard.Clear(); if (length > 0) Clipboard.SetText(Text); }

        /// <summary>Replaces this range with the clipboard's text; returns the pasted text.</summary>
        public TextRange Paste()
        {
            Text = Clipboard.GetText();
            return this;
        }

        public Font Font => new Font(body, start, length);

        /// <summary>The language of the characters (mixed: -2).</summary>
        public MsoLanguageID LanguageID
        {
            get
            {
                var ids = Enumerable.Range(start, length).Select(i => body.FormatAt(i).LanguageID).Distinct().ToList();
                return (MsoLanguageID)(ids.Count == 0 ? body.FormatAt(start - 1).LanguageID : ids.Count == 1 ? ids[0] : -2);
            }
            set { for (int i = start; i < start + length; i++) body.Formats[i].LanguageID = (int)value; }
        }

        /// <summary>The width of the widest of its lines (the part of each in this range).</summary>
        public float BoundWidth => Pieces(body.Lines()).Select(l => Enumerable.Range(l[0], l[1]).Sum(i => body.CharWidth(i))).DefaultIfEmpty(0).Max();
    }

    /// <summary>The font of a text range: reads the first character's, sets every character's.</summary>
    public class Font
    {
        readonly TextBody body;
        readonly int start, length;
        internal Font(TextBody body, int start, int length) { this.body = body; this.start = start; this.length = length; }
        CharFormat First => body.FormatAt(length > 0 ? start : start - 1);
        void Set(Action<CharFormat> set) { for (int i = start; i < start + length; i++) set(body.Formats[i]); }

        public string NameAscii { get => First.NameAscii ?? body.Store.FontName; set => Set(f => f.NameAscii = value); }
        public string NameFarEast { get => First.NameFarEast ?? body.Store.FontNameFarEast ?? body.Store.FontName; set => Set(f => f.NameFarEast = value); }
        public float Size { get => First.Size; set => Set(f => f.Size = value); }
        public MsoTriState Bold { get => First.Flags[0]; set => Set(f => f.Flags[0] = value); }
        public MsoTriState Italic { get => First.Flags[1]; set => Set(f => f.Flags[1] = value); }
        public MsoTriState Underline { get => First.Flags[2]; set => Set(f => f.Flags[2] = value); }
        public MsoTriState Shadow { get => First.Flags[3]; set => Set(f => f.Flags[3] = value); }
        public MsoTriState Emboss { get => First.Flags[4]; set => Set(f => f.Flags[4] = value); }
        public MsoTriState Subscript { get => First.Flags[5]; set => Set(f => f.Flags[5] = value); }
        public MsoTriState Superscript { get => First.Flags[6]; set => Set(f => f.Flags[6] = value); }
        public ColorFormat Color => new ColorFormat(() => First.Color, v => Set(f => f.Color = v));
    }

    public class ColorFormat
    {
        readonly Func<int> get;
        readonly Action<int> set;
        internal ColorFormat(Func<int> get, Action<int> set) { this.get = get; this.set = set; }
        public int RGB { get => get(); set => set(value); }
    }

    /// <summary>WordArt's text and font (whole).</summary>
    public class TextEffectFormat
    {
        readonly TextBody body;
        internal TextEffectFormat(TextBody body) { this.body = body; }
        public string Text { get => body.Text; set => body.Replace(0, body.Text.Length, value); }
        public string FontName
        {
            get => new Font(body, 0, body.Text.Length).NameFarEast;
            set { var f = new Font(body, 0, body.Text.Length); f.NameAscii = value; f.NameFarEast = value; }
        }
    }

    public class Table
    {
        internal readonly List<List<Shape>> rows = new List<List<Shape>>();
        public RowsOrColumns Rows => new RowsOrColumns(rows.Count);
        public RowsOrColumns Columns => new RowsOrColumns(rows.Count == 0 ? 0 : rows[0].Count);
        public Cell Cell(int Row, int Column) => new Cell(rows[Row - 1][Column - 1]);

        internal XElement ToXml() => new XElement("table", rows.Select(r => new XElement("tr", r.Select(c => new XElement("td",
            new XAttribute("width", c.body.Width.ToString(CultureInfo.InvariantCulture)), c.body.ToXml())))));

        internal static Table FromXml(XElement x)
        {
            var t = new Table();
            foreach (var tr in x?.Elements("tr") ?? Enumerable.Empty<XElement>())
                t.rows.Add(tr.Elements("td").Select(td =>
                {
                    var s = new Shape { Type = MsoShapeType.msoAutoShape, body = new TextBody { Width = (float?)td.Attribute("width") ?? 100 } };
                    s.body.FromXml(td);
                    return s;
                }).ToList());
            return t;
        }
    }

    public class RowsOrColumns
    {
        internal RowsOrColumns(int count) { Count = count; }
        public int Count { get; }
    }

    public class Cell
    {
        internal Cell(Shape shape) { Shape = shape; }
        public Shape Shape { get; }
    }

    public class Chart
    {
        public Shapes Shapes { get; } = new Shapes();
        public bool HasTitle { get; set; }
        public ChartTitle ChartTitle { get; } = new ChartTitle();
    }

    public class ChartTitle
    {
        public readonly TextStore Store = new TextStore();
        public string Text { get => Store.Text; set => Store.Text = value ?? ""; }

        /// <summary>Characters(Start, Length), 1-based; no arguments: all of the title.</summary>
        public ChartCharacters Characters(int Start = -1, int Length = -1)
        {
            int s = Start < 1 ? 0 : Math.Min(Start - 1, Store.Text.Length);
            int l = Length < 0 ? Store.Text.Length - s : Math.Min(Length, Store.Text.Length - s);
            return new ChartCharacters(new TextRange2(Store, s, l));
        }

        internal XElement ToXml()
        {
            var x = new XElement("title", new XAttribute("text", Store.Text));
            if (Store.FontName != null) x.SetAttributeValue("font", Store.FontName);
            return x;
        }

        internal void FromXml(XElement x)
        {
            Store.Text = (string)x.Attribute("text") ?? "";
            Store.FontName = (string)x.Attribute("font");
        }
    }

    public class ChartCharacters
    {
        readonly TextRange2 range;
        internal ChartCharacters(TextRange2 range) { this.range = range; }
        public string Text { get => range.Text; set => range.Text = value; }
        public int Count => range.Length;
        public ChartFont Font => new ChartFont(range.Font);
    }

    public class ChartFont
    {
        readonly Font2 font;
        internal ChartFont(Font2 font) { this.font = font; }
        public string Name { get => font.Name; set => font.Name = value; }
    }
}
