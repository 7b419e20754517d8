// Stand-in for Word's object model (Microsoft.Office.Interop.Word): the members the Word add-in
// calls, each doing its work in memory, with Word's range rules. A document's text lives in
// stories (the body, each note, text box, header and footer); Start and End are offsets in a
// story. Paragraphs end in vbCr; a table cell, and a table row, ends in one mark that reads
// Chr(13) & Chr(7); note references are Chr(2), inline shapes Chr(1), manual line breaks Chr(11),
// section breaks Chr(12). Every Range keeps its Start/End right across edits of its story. Copy
// puts the text on the WinForms clipboard (paragraph marks as CR LF) and Paste takes it back,
// with the copied formatting and objects while the clipboard still holds what was copied, else
// as plain text in the range's formatting, splitting paragraphs at CR; the range is left over the
// pasted text. A document is kept in a plain XML file of this stand-in's own (root <document>,
// see Documents.Open and Document.SaveAs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    public enum WdViewType { wdNormalView = 1, wdOutlineView = 2, wdPrintView = 3, wdPrintPreview = 4, wdMasterView = 5, wdWebView = 6, wdReadingView = 7 }
    public enum WdAlertLevel { wdAlertsNone = 0, wdAlertsAll = -1, wdAlertsMessageBox = -2 }
    public enum WdUnits { wdCharacter = 1, wdLine = 5, wdStory = 6 }
    public enum WdMovementType { wdMove = 0, wdExtend = 1 }
    public enum WdInformation { wdActiveEndPageNumber = 3, wdNumberOfPagesInDocument = 4, wdWithInTable = 12 }
    public enum WdInlineShapeType { wdInlineShapeEmbeddedOLEObject = 1, wdInlineShapeLinkedOLEObject = 2, wdInlineShapePicture = 3, wdInlineShapeLinkedPicture = 4, wdInlineShapeChart = 12, wdInlineShapeSmartArt = 15 }
    public enum WdHeaderFooterIndex { wdHeaderFooterPrimary = 1, wdHeaderFooterFirstPage = 2, wdHeaderFooterEvenPages = 3 }
    public enum WdLanguageID { wdTraditionalChinese = 1028, wdEnglishUS = 1033, wdJapanese = 1041, wdKorean = 1042, wdSimplifiedChinese = 2052, wdUndefined = 9999999 }

    /// <summary>Holds Application.Application, which C# cannot declare on Application itself.</summary>
    public class _Application
    {
        public Application Application => (Application)this;
    }

    public class Application : _Application
    {
        internal readonly List<Document> docs = new List<Document>();
        internal Document active;
        internal Document[] sideBySide;
        /// <summary>The stand-in's own, for the host's view: the two documents shown side by side (Windows.CompareSideBySideWith), or null.</summary>
        public IList<Document> SideBySide => sideBySide;
        public Application() { Documents = new Documents(this); Windows = new Windows(this); }

        public WdAlertLevel DisplayAlerts { get; set; } = WdAlertLevel.wdAlertsAll;
        public Documents Documents { get; }
        public Windows Windows { get; }
        public Options Options { get; } = new Options();
        public Document ActiveDocument => active ?? throw new COMException("This command is not available because no document is open.");
        public Window ActiveWindow => ActiveDocument.ActiveWindow;
        public Selection Selection => ActiveDocument.selection;
    }

    public class Options
    {
        public bool ReplaceSelection { get; set; } = true;
    }

    public class Documents : IEnumerable
    {
        readonly Application app;
        internal Documents(Application app) { this.app = app; }
        public int Count => app.docs.Count;
        public IEnumerator GetEnumerator() => app.docs.ToList().GetEnumerator();

        /// <summary>Opens a document file; it becomes the active document.</summary>
        public Document Open(object FileName)
        {
            var d = Document.Load(app, (string)FileName);
            app.docs.Add(d);
            d.Activate();
            return d;
        }
    }

    public class Windows
    {
        readonly Application app;
        internal Windows(Application app) { this.app = app; }

        /// <summary>Shows the active document and the given one side by side.</summary>
        public bool CompareSideBySideWith(object doc)
        {
            app.sideBySide = new[] { app.ActiveDocument, (Document)doc };
            return true;
        }
    }

    public class Window
    {
        public View View { get; } = new View();
    }

    public class View
    {
        public WdViewType Type { get; set; } = WdViewType.wdPrintView;
        public bool ShowAll { get; set; }
        public bool ShowFieldCodes { get; set; }
        public Zoom Zoom { get; } = new Zoom();
    }

    public class Zoom
    {
        public int Percentage { get; set; } = 100;
    }

    /// <summary>Character formatting; a paragraph's style is kept on its paragraph mark. Shared between characters: never changed in place.</summary>
    internal sealed class Fmt
    {
        public string Name = "Century", NameFarEast = "ＭＳ 明朝", Style = "標準";
        public float Size = 10.5f;
        public int Lang = 1041, LangFarEast = 1041;
        public bool Italic, Hidden, Superscript, Subscript, StrikeThrough, DoubleStrikeThrough, AllCaps;

        public Fmt With(Action<Fmt> change) { var f = (Fmt)MemberwiseClone(); change(f); return f; }

        /// <summary>The same formatting apart from the style.</summary>
        public bool Same(Fmt o) => Name == o.Name && NameFarEast == o.NameFarEast && Size == o.Size && Lang == o.Lang && LangFarEast == o.LangFarEast
            && Italic == o.Italic && Hidden == o.Hidden && Superscript == o.Superscript && Subscript == o.Subscript
            && StrikeThrough == o.StrikeThrough && DoubleStrikeThrough == o.DoubleStrikeThrough && AllCaps == o.AllCaps;

        /// <summary>The attributes font, fontFarEast, size, lang, langFarEast, italic, hidden, superscript, subscript, strike, dstrike, caps.</summary>
        public Fmt Read(XElement e) => With(f =>
        {
            string a(string n) => (string)e.Attribute(n);
            bool b(string n, bool v) => a(n) == null ? v : a(n) == "1" || a(n) == "true";
            f.Name = a("font") ?? f.Name; f.NameFarEast = a("fontFarEast") ?? f.NameFarEast;
            if (a("size") != null) f.Size = float.Parse(a("size"), CultureInfo.InvariantCulture);
            if (a("lang") != null) f.Lang = int.Parse(a("lang"));
            if (a("langFarEast") != null) f.LangFarEast = int.Parse(a("langFarEast"));
            f.Italic = b("italic", f.Italic); f.Hidden = b("hidden", f.Hidden);
            f.Superscript = b("superscript", f.Superscript); f.Subscript = b("subscript", f.Subscript);
            f.StrikeThrough = b("strike", f.StrikeThrough); f.DoubleStrikeThrough = b("dstrike", f.DoubleStrikeThrough); f.AllCaps = b("caps", f.AllCaps);
        });

        /// <summary>The attributes in which this formatting differs from def.</summary>
        public IEnumerable<XAttribute> Write(Fmt def)
        {
            if (Name != def.Name) yield return new XAttribute("font", Name);
            if (NameFarEast != def.NameFarEast) yield return new XAttribute("fontFarEast", NameFarEast);
            if (Size != def.Size) yield return new XAttribute("size", Size.ToString(CultureInfo.InvariantCulture));
            if (Lang != def.Lang) yield return new XAttribute("lang", Lang);
            if (LangFarEast != def.LangFarEast) yield return new XAttribute("langFarEast", LangFarEast);
            foreach (var x in new[] { ("italic", Italic, def.Italic), ("hidden", Hidden, def.Hidden),
                ("superscript", Superscript, def.Superscript), ("subscript", Subscript, def.Subscript), ("strike", StrikeThrough, def.StrikeThrough),
                ("dstrike", DoubleStrikeThrough, def.DoubleStrikeThrough), ("caps", AllCaps, def.AllCaps) })
                if (x.Item2 != x.Item3) yield return new XAttribute(x.Item1, x.Item2 ? "1" : "0");
        }
    }

    /// <summary>A table cell's or row's end, or a section break: one character of the body that ends a paragraph.</summary>
    internal sealed class Mark
    {
        public const int Cell = 1, Row = 2, Section = 3;
        public readonly int Kind;
        public readonly Table Table;
        public Mark(int kind, Table table) { Kind = kind; Table = table; }
    }

    /// <summary>What a story character can carry: an inline shape or a note reference.</summary>
    internal interface IAnchored
    {
        Story Story { get; set; }
        IAnchored Copy();
    }

    internal sealed class Ch
    {
        public char C;
        public Fmt F;
        public object Obj;
        public Ch(char c, Fmt f, object obj = null) { C = c; F = f; Obj = obj; }
    }

    /// <summary>The text of the body, a note, a text box, a header or a footer, and the ranges over it.</summary>
    internal sealed class Story
    {
        public readonly Document Doc;
        public readonly List<Ch> Chars = new List<Ch>();
        readonly List<WeakReference<Range>> ranges = new List<WeakReference<Range>>();
        public Story(Document doc) { Doc = doc; }
        public int Count => Chars.Count;
        public void Track(Range r) => ranges.Add(new WeakReference<Range>(r));

        public static bool EndsParagraph(Ch c) => c.Obj is Mark || c.C == '\r';

        public int IndexOf(object obj)
        {
            int i = Chars.FindIndex(c => c.Obj == obj);
            return i >= 0 ? i : throw new COMException("The object has been deleted.");
        }

        /// <summary>
        /// Replaces [a, b) with ins; marks (cells, rows, sections) in [a, b) stay, after ins.
        /// Ranges before a keep their place, ranges after b move, a range that starts or ends in
        /// [a, b) covers the new text; self is left over ins.
        /// </summary>
        public void Replace(int a, int b, IList<Ch> ins, Range self)
        {
            var kept = new List<int>();
            for (int i = a; i < b; i++) if (Chars[i].Obj is Mark) kept.Add(i);
            var keptChars = kept.Select(i => Chars[i]).ToList();
            Chars.RemoveRange(a, b - a);
            Chars.InsertRange(a, ins.Concat(keptChars));
            foreach (var c in ins) if (c.Obj is IAnchored o) o.Story = this;
            int n = ins.Count, delta = n + kept.Count - (b - a);
            int map(int p, bool isEnd) => p <= a ? p : p >= b ? p + delta : isEnd ? a + n + kept.Count(k => k < p) : a;
            ranges.RemoveAll(w => !w.TryGetTarget(out _));
            foreach (var w in ranges)
                if (w.TryGetTarget(out var r) && r != self) { r.start = map(r.start, false); r.end = Math.Max(r.start, map(r.end, true)); }
            if (self != null) { self.start = a; self.end = a + n; }
            Doc.undo++;
        }

        /// <summary>The text as Range.Text reads it: a cell or row mark as Chr(13) & Chr(7).</summary>
        public string Render(int a, int b, bool includeHidden)
        {
            var sb = new StringBuilder();
            for (int i = a; i < b; i++)
            {
                if (!includeHidden && Chars[i].F.Hidden) continue;
                if (Chars[i].Obj is Mark m && m.Kind != Mark.Section) sb.Append("\r\a"); else sb.Append(Chars[i].C);
            }
            return sb.ToString();
        }

        /// <summary>The text as Copy puts it on the clipboard: paragraphs end in CR LF, cells are tab-separated.</summary>
        public string ClipText(int a, int b)
        {
            var sb = new StringBuilder();
            for (int i = a; i < b; i++)
            {
                var m = Chars[i].Obj as Mark;
                if (m != null && m.Kind == Mark.Cell) sb.Append(i + 1 < Count && Chars[i + 1].Obj is Mark r && r.Kind == Mark.Row ? "" : "\t");
                else if (m != null || Chars[i].C == '\r') sb.Append("\r\n");
                else sb.Append(Chars[i].C);
            }
            return sb.ToString();
        }

        /// <summary>The paragraphs as [start, end) pairs; the last one may lack a paragraph mark.</summary>
        public List<int[]> Paras()
        {
            var list = new List<int[]>();
            int s = 0;
            for (int i = 0; i < Count; i++) if (EndsParagraph(Chars[i])) { list.Add(new[] { s, i + 1 }); s = i + 1; }
            if (s < Count || list.Count == 0) list.Add(new[] { s, Count });
            return list;
        }

        public int[] ParaAt(int p) { var l = Paras(); return l.FirstOrDefault(x => p >= x[0] && p < x[1]) ?? l.Last(); }

        public string StyleAt(int p)
        {
            var x = ParaAt(p);
            return x[1] > x[0] && EndsParagraph(Chars[x[1] - 1]) ? Chars[x[1] - 1].F.Style : Doc.defaults.Style;
        }

        /// <summary>The formatting typed text takes here: the first replaced character's, else the one before.</summary>
        public Fmt FormatFor(int a, int b) =>
            b > a ? Chars[a].F : a > 0 && !EndsParagraph(Chars[a - 1]) ? Chars[a - 1].F : a < Count ? Chars[a].F : Doc.defaults;

        /// <summary>Plain text as Word pastes it: CR LF, CR and LF each end a paragraph.</summary>
        public List<Ch> Plain(string text, Fmt f, string style)
        {
            var mark = f.With(x => x.Style = style);
            return text.Replace("\r\n", "\r").Replace('\n', '\r').Select(c => new Ch(c, c == '\r' ? mark : f)).ToList();
        }

        /// <summary>The page of a body position: one more than the page and section breaks before it.</summary>
        public int PageAt(int p) => 1 + Chars.Take(p).Count(c => c.C == '\f');

        public IEnumerable<T> Objects<T>(int a, int b) where T : class =>
            Chars.Skip(a).Take(b - a).Select(c => c.Obj as T).Where(o => o != null).ToList();
    }

    /// <summary>What Copy and Cut last put on the clipboard, with its formatting and objects.</summary>
    internal static class Clip
    {
        static string text;
        static List<Ch> chars;

        public static void Put(Story s, int a, int b)
        {
            text = s.ClipText(a, b);
            chars = s.Chars.GetRange(a, b - a).Select(c => c.Obj is Mark ? new Ch('\r', c.F) : new Ch(c.C, c.F, c.Obj)).ToList();
            Clipboard.Clear();
            if (text.Length > 0) Clipboard.SetText(text);
        }

        /// <summary>The clipboard's content for pasting into s; an object still in a document is pasted as a copy.</summary>
        public static List<Ch> Take(Story s, int a, int b)
        {
            var t = Clipboard.GetText();
            if (chars == null || t != text) return s.Plain(t, s.FormatFor(a, b), s.StyleAt(a));
            return chars.Select(c =>
            {
                var o = c.Obj as IAnchored;
                if (o != null && o.Story != null && o.Story.Chars.Any(x => x.Obj == o)) o = o.Copy();
                return new Ch(c.C, c.F, o ?? c.Obj);
            }).ToList();
        }
    }

    public class Range
    {
        internal readonly Story story;
        internal int start, end;
        internal Range(Story story, int start, int end)
        {
            this.story = story;
            this.start = Math.Max(0, Math.Min(start, story.Count));
            this.end = Math.Max(this.start, Math.Min(end, story.Count));
            story.Track(this);
        }

        int Clamp(int p) => Math.Max(0, Math.Min(p, story.Count));
        public int Start => start;
        public int End => end;
        public TextRetrievalMode TextRetrievalMode { get; } = new TextRetrievalMode();

        public string Text
        {
            get => story.Render(start, end, TextRetrievalMode.IncludeHiddenText);
            set => story.Replace(start, end, story.Plain(value ?? "", story.FormatFor(start, end), story.StyleAt(start)), this);
        }

        public void SetRange(int Start, int End) { start = Clamp(Start); end = Math.Max(start, Clamp(End)); }

        public int MoveStart(WdUnits Unit = WdUnits.wdCharacter, int Count = 1)
        {
            if (Unit != WdUnits.wdCharacter) throw new NotSupportedException("MoveStart by " + Unit);
            int old = start;
            start = Clamp(start + Count);
            end = Math.Max(start, end);
            return start - old;
        }

        public int MoveEnd(WdUnits Unit = WdUnits.wdCharacter, int Count = 1)
        {
            if (Unit != WdUnits.wdCharacter) throw new NotSupportedException("MoveEnd by " + Unit);
            int old = end;
            end = Clamp(end + Count);
            start = Math.Min(start, end);
            return end - old;
        }

        public Characters Characters => new Characters(this);
        public Paragraphs Paragraphs => new Paragraphs(story, start, end);
        public InlineShapes InlineShapes => new InlineShapes(story.Objects<InlineShape>(start, end));
        public Footnotes Footnotes => new Footnotes(story.Objects<Footnote>(start, end));
        public Endnotes Endnotes => new Endnotes(story.Objects<Endnote>(start, end));
        public Comments Comments => new Comments(story.Objects<Comment>(start, end));
        public Cells Cells => new Cells(story.Doc.tables.Where(t => t.range.story == story).SelectMany(t => t.AllCells())
            .Where(c => { var r = c.Range; return r.end > start && r.start < end; }));
        public Font Font => new Font(this);
        public Style Style => new Style(story.StyleAt(start));

        public WdLanguageID LanguageID
        {
            get => (WdLanguageID)Common(f => f.Lang, 9999999);
            set => Apply(f => f.Lang = (int)value);
        }

        public WdLanguageID LanguageIDFarEast
        {
            get => (WdLanguageID)Common(f => f.LangFarEast, 9999999);
            set => Apply(f => f.LangFarEast = (int)value);
        }

        public object Information(WdInformation Type)
        {
            var body = story.Doc.body;
            switch (Type)
            {
                case WdInformation.wdWithInTable:
                    return story.Doc.tables.Any(t => t.range.story == story && start >= t.range.start && start < t.range.end);
                case WdInformation.wdActiveEndPageNumber:
                    return story == body ? body.PageAt(end > start ? end - 1 : end) : 1;
                case WdInformation.wdNumberOfPagesInDocument:
                    return body.PageAt(body.Count);
            }
            throw new NotSupportedException("Information(" + Type + ")");
        }

        public void Select() => story.Doc.selection.r = new Range(story, start, end);
        public void Copy() => Clip.Put(story, start, end);
        public void Paste() => story.Replace(start, end, Clip.Take(story, start, end), this);
        public int Delete() { int n = end - start; story.Replace(start, end, new List<Ch>(), this); return n; }

        /// <summary>The value all characters share (the typing formatting when empty), else mixed.</summary>
        internal T Common<T>(Func<Fmt, T> get, T mixed)
        {
            if (end == start) return get(story.FormatFor(start, end));
            var first = get(story.Chars[start].F);
            for (int i = start + 1; i < end; i++) if (!Equals(get(story.Chars[i].F), first)) return mixed;
            return first;
        }

        internal void Apply(Action<Fmt> change)
        {
            for (int i = start; i < end; i++) story.Chars[i].F = story.Chars[i].F.With(change);
        }
    }

    public class TextRetrievalMode
    {
        public bool IncludeHiddenText { get; set; } = true;
    }

    /// <summary>A range's character formatting; a property mixed over the range reads 9999999 (wdUndefined) or "".</summary>
    public class Font
    {
        readonly Range r;
        internal Font(Range r) { this.r = r; }
        int Flag(Func<Fmt, bool> get) => r.Common(f => get(f) ? -1 : 0, 9999999);
        public string Name { get => r.Common(f => f.Name, ""); set => r.Apply(f => f.Name = value); }
        public string NameFarEast { get => r.Common(f => f.NameFarEast, ""); set => r.Apply(f => f.NameFarEast = value); }
        public float Size { get => r.Common(f => f.Size, 9999999f); set => r.Apply(f => f.Size = value); }
        public int Italic { get => Flag(f => f.Italic); set => r.Apply(f => f.Italic = value != 0); }
        public int Hidden { get => Flag(f => f.Hidden); set => r.Apply(f => f.Hidden = value != 0); }
        public int Superscript { get => Flag(f => f.Superscript); set => r.Apply(f => f.Superscript = value != 0); }
        public int Subscript { get => Flag(f => f.Subscript); set => r.Apply(f => f.Subscript = value != 0); }
        public int StrikeThrough { get => Flag(f => f.StrikeThrough); set => r.Apply(f => f.StrikeThrough = value != 0); }
        public int DoubleStrikeThrough { get => Flag(f => f.DoubleStrikeThrough); set => r.Apply(f => f.DoubleStrikeThrough = value != 0); }
        public int AllCaps { get => Flag(f => f.AllCaps); set => r.Apply(f => f.AllCaps = value != 0); }
    }

    public class Style
    {
        internal Style(string name) { NameLocal = name; }
        public string NameLocal { get; }
    }

    public class Selection
    {
        internal Range r;
        internal Selection(Story s) { r = new Range(s, 0, 0); }
        public Range Range => new Range(r.story, r.start, r.end);
        public string Text => r.Text;
        public int Start => r.start;
        public int End => r.end;
        public Footnotes Footnotes => r.Footnotes;
        public Endnotes Endnotes => r.Endnotes;
        public void SetRange(int Start, int End) => r.SetRange(Start, End);
        public void Cut() { r.Copy(); r.Delete(); }

        /// <summary>Replaces the selection with the clipboard and leaves the insertion point after it.</summary>
        public void Paste() { r.Paste(); r.start = r.end; }

        public int HomeKey(WdUnits Unit = WdUnits.wdLine, WdMovementType Extend = WdMovementType.wdMove)
        {
            if (Unit != WdUnits.wdStory) throw new NotSupportedException("HomeKey by " + Unit);
            int moved = r.start;
            r.start = 0;
            if (Extend == WdMovementType.wdMove) r.end = 0;
            return moved;
        }
    }

    public class Characters
    {
        readonly Range r;
        internal Characters(Range r) { this.r = r; }
        public int Count => r.end - r.start;
        public Range this[int Index] => Index >= 1 && Index <= Count
            ? new Range(r.story, r.start + Index - 1, r.start + Index)
            : throw new COMException("The requested member of the collection does not exist.");
    }

    public class Paragraphs : IEnumerable
    {
        readonly Story story;
        readonly List<int[]> list;
        internal Paragraphs(Story s, int a, int b)
        {
            story = s;
            list = s.Paras().Where(p => a == b ? p[0] <= a && (a < p[1] || p[1] == s.Count) : p[1] > a && p[0] < b).ToList();
        }
        public int Count => list.Count;
        public Paragraph this[int Index] => Index >= 1 && Index <= Count
            ? new Paragraph(new Range(story, list[Index - 1][0], list[Index - 1][1]))
            : throw new COMException("The requested member of the collection does not exist.");
        public IEnumerator GetEnumerator() => Enumerable.Range(1, Count).Select(i => this[i]).ToList().GetEnumerator();
    }

    /// <summary>A paragraph follows its text: its Range is the paragraph around where it started.</summary>
    public class Paragraph
    {
        readonly Range anchor;
        internal Paragraph(Range anchor) { this.anchor = anchor; }
        public Range Range { get { var p = anchor.story.ParaAt(anchor.start); return new Range(anchor.story, p[0], p[1]); } }
    }

    public class ObjectList<T> : IEnumerable
    {
        readonly List<T> list;
        internal ObjectList(IEnumerable<T> items) { list = items.ToList(); }
        public int Count => list.Count;
        public T this[int Index] => Index >= 1 && Index <= Count ? list[Index - 1] : throw new COMException("The requested member of the collection does not exist.");
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class InlineShapes : ObjectList<InlineShape> { internal InlineShapes(IEnumerable<InlineShape> l) : base(l) { } }
    public class Footnotes : ObjectList<Footnote> { internal Footnotes(IEnumerable<Footnote> l) : base(l) { } }
    public class Endnotes : ObjectList<Endnote> { internal Endnotes(IEnumerable<Endnote> l) : base(l) { } }
    public class Comments : ObjectList<Comment> { internal Comments(IEnumerable<Comment> l) : base(l) { } }
    public class Cells : ObjectList<Cell> { internal Cells(IEnumerable<Cell> l) : base(l) { } }
    public class Tables : ObjectList<Table> { internal Tables(IEnumerable<Table> l) : base(l) { } }
    public class Sections : ObjectList<Section> { internal Sections(IEnumerable<Section> l) : base(l) { } }
    public class TablesOfContents : ObjectList<TableOfContents> { internal TablesOfContents(IEnumerable<TableOfContents> l) : base(l) { } }
    public class Indexes : ObjectList<Index> { internal Indexes(IEnumerable<Index> l) : base(l) { } }

    /// <summary>A picture, chart or SmartArt in the text: one Chr(1) character.</summary>
    public class InlineShape : IAnchored
    {
        internal Story story;
        Story IAnchored.Story { get => story; set => story = value; }
        public WdInlineShapeType Type { get; internal set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public Chart Chart { get; internal set; }
        public SmartArt SmartArt { get; internal set; }
        public MsoTriState HasChart => Chart != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public MsoTriState HasSmartArt => SmartArt != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public TextEffectFormat TextEffect { get; } = new TextEffectFormat();
        public Range Range { get { int i = story.IndexOf(this); return new Range(story, i, i + 1); } }
        public void Select() => Range.Select();
        public void Delete() => Range.Delete();
        IAnchored IAnchored.Copy() => (InlineShape)MemberwiseClone();
    }

    public class TextEffectFormat
    {
        readonly TextStore store = new TextStore();
        public string Text { get => store.Text; set => store.Text = value ?? ""; }
        public string FontName { get => store.FontName; set => store.FontName = value; }
    }

    public class Chart
    {
        public bool HasTitle { get; set; }
        public ChartTitle ChartTitle { get; } = new ChartTitle();
    }

    public class ChartTitle
    {
        public readonly TextStore Store = new TextStore();
        public string Text { get => Store.Text; set => Store.Text = value ?? ""; }
        public ChartFormat Format => new ChartFormat(Store);
    }

    public class ChartFormat
    {
        readonly TextStore store;
        internal ChartFormat(TextStore store) { this.store = store; }
        public TextFrame2 TextFrame2 => new TextFrame2(store);
    }

    /// <summary>A footnote, endnote or comment: its reference character in the text and its own text.</summary>
    public class Note : IAnchored
    {
        internal Story story, text;
        Story IAnchored.Story { get => story; set => story = value; }
        public Range Reference { get { int i = story.IndexOf(this); return new Range(story, i, i + 1); } }
        public Range Range => new Range(text, 0, text.Count);
        IAnchored IAnchored.Copy()
        {
            var n = (Note)MemberwiseClone();
            n.text = new Story(text.Doc);
            n.text.Chars.AddRange(text.Chars.Select(c => new Ch(c.C, c.F, c.Obj)));
            return n;
        }
    }

    public class Footnote : Note { }
    public class Endnote : Note { }
    public class Comment : Note { }

    public class Table
    {
        internal Range range;
        public Range Range => new Range(range.story, range.start, range.end);
        internal IEnumerable<Cell> AllCells() =>
            range.story.Objects<Mark>(range.start, range.end).Where(m => m.Kind == Mark.Cell && m.Table == this).Select(m => new Cell(m)).ToList();
    }

    public class Cell
    {
        readonly Mark mark;
        internal Cell(Mark mark) { this.mark = mark; }

        /// <summary>From the previous mark (or the table's start) through this cell's mark.</summary>
        public Range Range
        {
            get
            {
                var s = mark.Table.range.story;
                int i = s.IndexOf(mark), b = i;
                while (b > mark.Table.range.start && !(s.Chars[b - 1].Obj is Mark)) b--;
                return new Range(s, b, i + 1);
            }
        }
    }

    public class Section
    {
        readonly Document doc;
        internal Section(Document doc)
        {
            this.doc = doc;
            Headers = new HeadersFooters(doc);
            Footers = new HeadersFooters(doc);
        }
        public HeadersFooters Headers { get; }
        public HeadersFooters Footers { get; }
        public PageSetup PageSetup { get; } = new PageSetup();

        /// <summary>From the previous section break to this one's (included), or to the end.</summary>
        public Range Range
        {
            get
            {
                var body = doc.body;
                var breaks = Enumerable.Range(0, body.Count).Where(i => body.Chars[i].Obj is Mark m && m.Kind == Mark.Section).ToList();
                int n = doc.sections.IndexOf(this);
                return new Range(body, n == 0 ? 0 : breaks[n - 1] + 1, n < breaks.Count ? breaks[n] + 1 : body.Count);
            }
        }
    }

    public class PageSetup
    {
        public int OddAndEvenPagesHeaderFooter { get; set; }
        public int DifferentFirstPageHeaderFooter { get; set; }
    }

    /// <summary>A section's primary, first-page and even-page headers (or footers).</summary>
    public class HeadersFooters : IEnumerable
    {
        internal readonly HeaderFooter[] items;
        internal HeadersFooters(Document doc) { items = Enumerable.Range(0, 3).Select(i => new HeaderFooter(doc)).ToArray(); }
        public HeaderFooter this[WdHeaderFooterIndex Index] => items[(int)Index - 1];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class HeaderFooter
    {
        internal readonly Story story;
        internal HeaderFooter(Document doc) { story = new Story(doc); story.Chars.Add(new Ch('\r', doc.defaults)); }
        public Range Range => new Range(story, 0, story.Count);
    }

    /// <summary>A table of contents: Update rewrites it from the body's headings (styles 見出し N / Heading N).</summary>
    public class TableOfContents
    {
        internal Range range;

        public void Update()
        {
            var body = range.story;
            var lines = new List<Ch>();
            foreach (var p in body.Paras())
            {
                if (p[0] >= range.start && p[1] <= range.end) continue;
                var style = body.StyleAt(p[0]);
                var level = style.StartsWith("見出し ") ? style.Substring(4) : style.StartsWith("Heading ") ? style.Substring(8) : null;
                if (level == null || p[1] == p[0]) continue;
                for (int i = p[0]; i < p[1] - 1; i++) if (body.Chars[i].Obj == null && body.Chars[i].C >= ' ') lines.Add(new Ch(body.Chars[i].C, body.Chars[i].F));
                lines.Add(new Ch('\r', body.Chars[p[1] - 1].F.With(f => f.Style = "目次 " + level)));
            }
            body.Replace(range.start, range.end, lines, range);
        }
    }

    /// <summary>An index: Update rewrites it from its entries, sorted.</summary>
    public class Index
    {
        internal Range range;
        internal readonly List<string> entries = new List<string>();

        public void Update()
        {
            var body = range.story;
            var f = body.FormatFor(range.start, range.end).With(x => x.Style = "索引 1");
            var lines = entries.Distinct().OrderBy(e => e, StringComparer.Ordinal).SelectMany(e => body.Plain(e + "\r", f, "索引 1")).ToList();
            body.Replace(range.start, range.end, lines, range);
        }
    }

    public class Shapes : IEnumerable
    {
        internal readonly List<Shape> List = new List<Shape>();
        public int Count => List.Count;
        public Shape this[object Index] => Index is string s ? List.First(x => x.Name == s) : List[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
    }

    public class GroupShapes : Shapes { }

    /// <summary>A floating shape: a text box or auto shape with its own text, a group or a canvas of shapes, a picture.</summary>
    public class Shape
    {
        internal readonly Story story;
        internal Shape(Document doc) { story = new Story(doc); }
        public string Name { get; set; }
        public MsoShapeType Type { get; set; }
        public TextFrame TextFrame => new TextFrame(story);
        /// <summary>A group's shapes, or a canvas's.</summary>
        public GroupShapes GroupItems { get; } = new GroupShapes();
    }

    public class TextFrame
    {
        readonly Story story;
        internal TextFrame(Story story) { this.story = story; }
        public int HasText => story.Chars.Any(c => !Story.EndsParagraph(c)) ? -1 : 0;
        public Range TextRange => new Range(story, 0, story.Count);
        public Range ContainingRange => TextRange;
    }

    public class Document
    {
        readonly Application app;
        internal readonly Story body;
        internal readonly Fmt defaults;
        internal readonly List<Section> sections = new List<Section>();
        internal readonly List<Table> tables = new List<Table>();
        internal readonly List<TableOfContents> tocs = new List<TableOfContents>();
        internal readonly List<Index> indexes = new List<Index>();
        internal Selection selection;
        /// <summary>Edits since the last UndoClear.</summary>
        internal int undo;

        Document(Application app, string fullName, Fmt defaults)
        {
            this.app = app;
            this.defaults = defaults;
            body = new Story(this);
            FullName = fullName;
            Name = System.IO.Path.GetFileName(fullName);
        }

        public string Name { get; private set; }
        public string FullName { get; private set; }
        public string Path => System.IO.Path.GetDirectoryName(FullName);
        public Window ActiveWindow { get; } = new Window();
        public bool ShowRevisions { get; set; } = true;
        public Range Content => new Range(body, 0, body.Count);
        public Range Range(int Start = 0, int End = int.MaxValue) => new Range(body, Start, End);
        public Paragraphs Paragraphs => Content.Paragraphs;
        public InlineShapes InlineShapes => Content.InlineShapes;
        public Shapes Shapes { get; } = new Shapes();
        public Tables Tables => new Tables(tables.Where(t => t.range.end > t.range.start));
        public Sections Sections => new Sections(sections);
        public TablesOfContents TablesOfContents => new TablesOfContents(tocs);
        public Indexes Indexes => new Indexes(indexes);
        public void Activate() => app.active = this;
        public void UndoClear() => undo = 0;

        public void Save() => SaveAs(FullName);

        public void SaveAs(object FileName)
        {
            FullName = System.IO.Path.GetFullPath((string)FileName);
            Name = System.IO.Path.GetFileName(FullName);
            new Writer(this).Document().Save(FullName);
        }

        internal static Document Load(Application app, string path)
        {
            var full = System.IO.Path.GetFullPath(path);
            var root = XElement.Load(full);
            var doc = new Document(app, full, new Fmt().Read(root));
            new Reader(doc).Document(root);
            return doc;
        }

        /// <summary>
        /// Reads the XML: &lt;document&gt; (default formatting attributes) holds &lt;section&gt;s
        /// (or their content directly) and floating &lt;shape&gt;s. A section holds &lt;header&gt; /
        /// &lt;footer&gt; (type="first"|"even") and blocks: &lt;p style&gt;, &lt;table&gt;&lt;tr&gt;&lt;td&gt;,
        /// &lt;toc&gt;, &lt;index entries="a;b"&gt;. A paragraph holds text, &lt;r&gt; runs with
        /// formatting attributes, &lt;br/&gt;, &lt;c code/&gt;, &lt;footnote&gt; / &lt;endnote&gt; /
        /// &lt;comment&gt; (their text), &lt;picture/&gt;, &lt;chart title/&gt;, &lt;smartart&gt;&lt;node text&gt;.
        /// An element holding no blocks is one paragraph.
        /// </summary>
        sealed class Reader
        {
            readonly Document doc;
            public Reader(Document doc) { this.doc = doc; }
            static readonly string[] BlockNames = { "p", "table", "toc", "index" };

            public void Document(XElement root)
            {
                var secs = root.Elements("section").ToList();
                if (secs.Count == 0) secs.Add(root);
                foreach (var x in secs)
                {
                    var sec = new Section(doc);
                    if (doc.body.Count > 0)
                    {
                        var last = doc.body.Chars[doc.body.Count - 1];
                        doc.body.Chars[doc.body.Count - 1] = new Ch('\f', last.F, new Mark(Mark.Section, null));
                    }
                    doc.sections.Add(sec);
                    sec.PageSetup.OddAndEvenPagesHeaderFooter = (bool?)x.Attribute("oddEven") == true ? -1 : 0;
                    sec.PageSetup.DifferentFirstPageHeaderFooter = (bool?)x.Attribute("firstPage") == true ? -1 : 0;
                    foreach (var h in x.Elements("header")) HeaderFooter(sec.Headers, h);
                    foreach (var h in x.Elements("footer")) HeaderFooter(sec.Footers, h);
                    int before = doc.body.Count;
                    Blocks(doc.body, x, doc.defaults, false);
                    if (doc.body.Count == before) doc.body.Chars.Add(new Ch('\r', doc.defaults));
                }
                foreach (var s in root.Elements("shape")) doc.Shapes.List.Add(Shape(s));
                doc.selection = new Selection(doc.body);
            }

            void HeaderFooter(HeadersFooters hf, XElement x)
            {
                var t = (string)x.Attribute("type");
                var s = hf[t == "first" ? WdHeaderFooterIndex.wdHeaderFooterFirstPage : t == "even" ? WdHeaderFooterIndex.wdHeaderFooterEvenPages : WdHeaderFooterIndex.wdHeaderFooterPrimary].story;
                s.Chars.Clear();
                Blocks(s, x, doc.defaults, true);
            }

            void Blocks(Story s, XElement parent, Fmt f, bool orParagraph)
            {
                var blocks = parent.Elements().Where(e => BlockNames.Contains(e.Name.LocalName)).ToList();
                if (blocks.Count == 0 && orParagraph) Para(s, parent, f);
                foreach (var b in blocks)
                {
                    int start = s.Count;
                    switch (b.Name.LocalName)
                    {
                        case "p": Para(s, b, f); break;
                        case "table": Table(s, b, f); break;
                        case "toc":
                            Blocks(s, b, f, false);
                            doc.tocs.Add(new TableOfContents { range = new Range(s, start, s.Count) });
                            break;
                        case "index":
                            Blocks(s, b, f, false);
                            var ix = new Index { range = new Range(s, start, s.Count) };
                            ix.entries.AddRange(((string)b.Attribute("entries") ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
                            doc.indexes.Add(ix);
                            break;
                    }
                }
            }

            void Para(Story s, XElement p, Fmt f)
            {
                f = f.Read(p);
                Inline(s, p.Nodes(), f);
                s.Chars.Add(new Ch('\r', f.With(x => x.Style = (string)p.Attribute("style") ?? doc.defaults.Style)));
            }

            void Table(Story s, XElement x, Fmt f)
            {
                var t = new Table();
                int start = s.Count;
                foreach (var tr in x.Elements("tr"))
                {
                    foreach (var td in tr.Elements("td"))
                    {
                        Blocks(s, td, f, true);
                        s.Chars[s.Count - 1] = new Ch('\a', s.Chars[s.Count - 1].F, new Mark(Mark.Cell, t));
                    }
                    s.Chars.Add(new Ch('\a', f, new Mark(Mark.Row, t)));
                }
                t.range = new Range(s, start, s.Count);
                doc.tables.Add(t);
            }

            void Inline(Story s, IEnumerable<XNode> nodes, Fmt f)
            {
                foreach (var n in nodes)
                {
                    if (n is XText t) { s.Chars.AddRange(t.Value.Select(c => new Ch(c, f))); continue; }
                    var e = n as XElement;
                    if (e == null) continue;
                    switch (e.Name.LocalName)
                    {
                        case "r": Inline(s, e.Nodes(), f.Read(e)); break;
                        case "br": s.Chars.Add(new Ch('\v', f)); break;
                        case "c": s.Chars.Add(new Ch((char)(int)e.Attribute("code"), f)); break;
                        case "footnote": Note(s, new Footnote(), e, f, '\u0002'); break;
                        case "endnote": Note(s, new Endnote(), e, f, '\u0002'); break;
                        case "comment": Note(s, new Comment(), e, f, '\u0005'); break;
                        case "picture": case "chart": case "smartart": s.Chars.Add(new Ch('\u0001', f, InlineShape(e, s))); break;
                    }
                }
            }

            void Note(Story s, Note note, XElement e, Fmt f, char c)
            {
                note.story = s;
                note.text = new Story(doc);
                Blocks(note.text, e, doc.defaults, true);
                note.text.Chars.RemoveAt(note.text.Count - 1);
                s.Chars.Add(new Ch(c, f, note));
            }

            static InlineShape InlineShape(XElement e, Story s)
            {
                var sh = new InlineShape { story = s, Width = (float?)e.Attribute("width") ?? 100, Height = (float?)e.Attribute("height") ?? 100 };
                switch (e.Name.LocalName)
                {
                    case "picture": sh.Type = WdInlineShapeType.wdInlineShapePicture; break;
                    case "chart":
                        sh.Type = WdInlineShapeType.wdInlineShapeChart;
                        sh.Chart = new Chart { HasTitle = e.Attribute("title") != null };
                        sh.Chart.ChartTitle.Store.Text = (string)e.Attribute("title") ?? "";
                        sh.Chart.ChartTitle.Store.FontName = (string)e.Attribute("font");
                        sh.Chart.ChartTitle.Store.FontNameFarEast = (string)e.Attribute("fontFarEast");
                        break;
                    case "smartart":
                        sh.Type = WdInlineShapeType.wdInlineShapeSmartArt;
                        sh.SmartArt = new SmartArt();
                        sh.SmartArt.Nodes.List.AddRange(e.Elements("node").Select(SmartArtNode.FromXml));
                        break;
                }
                return sh;
            }

            Shape Shape(XElement x)
            {
                var s = new Shape(doc) { Name = (string)x.Attribute("name"), Type = (MsoShapeType)Enum.Parse(typeof(MsoShapeType), (string)x.Attribute("type")) };
                var items = x.Elements("shape").ToList();
                s.GroupItems.List.AddRange(items.Select(Shape));
                if (items.Count == 0 && s.Type != MsoShapeType.msoPicture) Blocks(s.story, x, doc.defaults, true);
                return s;
            }
        }

        /// <summary>Writes what Reader reads.</summary>
        sealed class Writer
        {
            readonly Document doc;
            public Writer(Document doc) { this.doc = doc; }

            public XElement Document()
            {
                var body = doc.body;
                var root = new XElement("document", doc.defaults.Write(new Fmt()));
                int start = 0;
                for (int n = 0; n < doc.sections.Count; n++)
                {
                    var sec = doc.sections[n];
                    var x = new XElement("section");
                    if (sec.PageSetup.OddAndEvenPagesHeaderFooter != 0) x.SetAttributeValue("oddEven", true);
                    if (sec.PageSetup.DifferentFirstPageHeaderFooter != 0) x.SetAttributeValue("firstPage", true);
                    HeaderFooter(x, "header", sec.Headers);
                    HeaderFooter(x, "footer", sec.Footers);
                    int end = sec.Range.end;
                    x.Add(Blocks(body, start, end));
                    root.Add(x);
                    start = end;
                }
                root.Add(doc.Shapes.List.Select(Shape));
                return root;
            }

            void HeaderFooter(XElement sec, string name, HeadersFooters hf)
            {
                string[] types = { null, "first", "even" };
                for (int i = 0; i < 3; i++)
                {
                    var s = hf.items[i].story;
                    if (!s.Chars.Any(c => !Story.EndsParagraph(c))) continue;
                    var x = new XElement(name, Blocks(s, 0, s.Count));
                    if (types[i] != null) x.SetAttributeValue("type", types[i]);
                    sec.Add(x);
                }
            }

            IEnumerable<XElement> Blocks(Story s, int a, int b)
            {
                var list = new List<XElement>();
                foreach (var p in s.Paras().Where(p => p[0] >= a && p[0] < b))
                {
                    bool at(Range r) => r.story == s && r.start <= p[0] && p[0] < r.end;
                    var t = doc.tables.FirstOrDefault(x => at(x.range));
                    var toc = doc.tocs.FirstOrDefault(x => at(x.range));
                    var ix = doc.indexes.FirstOrDefault(x => at(x.range));
                    if (t != null) { if (t.range.start == p[0]) list.Add(Table(t)); }
                    else if (toc != null) { if (toc.range.start == p[0]) list.Add(new XElement("toc", Paras(s, toc.range))); }
                    else if (ix != null) { if (ix.range.start == p[0]) list.Add(new XElement("index", new XAttribute("entries", string.Join(";", ix.entries)), Paras(s, ix.range))); }
                    else list.Add(Para(s, p[0], p[1]));
                }
                return list;
            }

            IEnumerable<XElement> Paras(Story s, Range r) => s.Paras().Where(p => p[0] >= r.start && p[0] < r.end).Select(p => Para(s, p[0], p[1])).ToList();

            XElement Table(Table t)
            {
                var s = t.range.story;
                var x = new XElement("table");
                var tr = new XElement("tr");
                int cellStart = t.range.start;
                for (int i = t.range.start; i < t.range.end; i++)
                {
                    if (!(s.Chars[i].Obj is Mark m)) continue;
                    if (m.Kind == Mark.Row) { x.Add(tr); tr = new XElement("tr"); }
                    else tr.Add(new XElement("td", s.Paras().Where(p => p[0] >= cellStart && p[0] <= i).Select(p => Para(s, p[0], p[1]))));
                    cellStart = i + 1;
                }
                return x;
            }

            XElement Para(Story s, int a, int b)
            {
                var p = new XElement("p");
                if (b > a && Story.EndsParagraph(s.Chars[b - 1]))
                {
                    if (s.Chars[b - 1].F.Style != doc.defaults.Style) p.SetAttributeValue("style", s.Chars[b - 1].F.Style);
                    b--;
                }
                XElement run = null;
                Fmt runFmt = null;
                for (int i = a; i < b; i++)
                {
                    var c = s.Chars[i];
                    var special = Special(c);
                    if (special != null) { p.Add(special); run = null; continue; }
                    if (run == null || !c.F.Same(runFmt))
                    {
                        runFmt = c.F;
                        run = c.F.Same(doc.defaults) ? p : new XElement("r", c.F.Write(doc.defaults));
                        if (run != p) p.Add(run);
                    }
                    run.Add(c.C.ToString());
                }
                // Text that is only white space is kept when the file is read back.
                if (p.DescendantNodes().OfType<XText>().Any(t => t.Value.Trim().Length == 0)) p.SetAttributeValue(XNamespace.Xml + "space", "preserve");
                return p;
            }

            XElement Special(Ch c)
            {
                if (c.Obj is Note n)
                    return new XElement(n is Footnote ? "footnote" : n is Endnote ? "endnote" : "comment", Blocks(n.text, 0, n.text.Count));
                if (c.Obj is InlineShape sh)
                {
                    var size = new[] { new XAttribute("width", sh.Width), new XAttribute("height", sh.Height) };
                    if (sh.Type == WdInlineShapeType.wdInlineShapeChart)
                    {
                        var x = new XElement("chart", size);
                        if (sh.Chart.HasTitle) x.SetAttributeValue("title", sh.Chart.ChartTitle.Text);
                        x.SetAttributeValue("font", sh.Chart.ChartTitle.Store.FontName);
                        x.SetAttributeValue("fontFarEast", sh.Chart.ChartTitle.Store.FontNameFarEast);
                        return x;
                    }
                    if (sh.Type == WdInlineShapeType.wdInlineShapeSmartArt) return new XElement("smartart", size, sh.SmartArt.Nodes.List.Select(SmartArtNode.ToXml));
                    return new XElement("picture", size);
                }
                if (c.C == '\v') return new XElement("br");
                if (c.C < ' ' && c.C != '\t') return new XElement("c", new XAttribute("code", (int)c.C));
                return null;
            }

            XElement Shape(Shape sh)
            {
                var x = new XElement("shape", new XAttribute("type", sh.Type), new XAttribute("name", sh.Name ?? ""));
                x.Add(sh.GroupItems.List.Select(Shape));
                if (sh.GroupItems.Count == 0 && sh.story.Count > 0) x.Add(Blocks(sh.story, 0, sh.story.Count));
                return x;
            }
        }
    }
}
