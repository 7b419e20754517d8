// Stand-in for Office's shared object model (Microsoft.Office.Core): shape types, TextFrame2 /
// TextRange2 / Font2 and SmartArt, as in-memory objects. Copy and Paste go through the WinForms
// clipboard, the one clipboard the add-ins and the engine stand-in share.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Windows.Forms;

namespace Microsoft.Office.Core
{
    public enum MsoTriState { msoFalse = 0, msoTrue = -1, msoCTrue = 1, msoTriStateToggle = -3, msoTriStateMixed = -2 }

    public enum MsoShapeType
    {
        msoShapeTypeMixed = -2, msoAutoShape = 1, msoCallout = 2, msoChart = 3, msoComment = 4, msoFreeform = 5,
        msoGroup = 6, msoEmbeddedOLEObject = 7, msoFormControl = 8, msoLine = 9, msoLinkedOLEObject = 10,
        msoLinkedPicture = 11, msoOLEControlObject = 12, msoPicture = 13, msoPlaceholder = 14, msoTextEffect = 15,
        msoMedia = 16, msoTextBox = 17, msoScriptAnchor = 18, msoTable = 19, msoCanvas = 20, msoDiagram = 21,
        msoInk = 22, msoInkComment = 23, msoSmartArt = 24
    }

    public enum MsoLanguageID
    {
        msoLanguageIDEnglishUS = 1033, msoLanguageIDJapanese = 1041, msoLanguageIDKorean = 1042,
        msoLanguageIDChineseHongKongSAR = 3076, msoLanguageIDTraditionalChinese = 1028, msoLanguageIDSimplifiedChinese = 2052
    }

    /// <summary>The text of one shape, node or title, with its font and language.</summary>
    public class TextStore
    {
        public string Text = "";
        public string FontName;
        public string FontNameFarEast;
        public int LanguageID;
        public TextStore() { }
        public TextStore(string text) { Text = text ?? ""; }
    }

    public class TextFrame2
    {
        readonly TextStore store;
        public TextFrame2(TextStore store) { this.store = store; }
        public MsoTriState HasText => store.Text.Length > 0 ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public TextRange2 TextRange => new TextRange2(store, 0, store.Text.Length);
    }

    /// <summary>A run of a TextStore's text (0-based start internally).</summary>
    public class TextRange2
    {
        readonly TextStore store;
        readonly int start;
        int length;
        bool characters;
        public TextRange2(TextStore store, int start, int length) { this.store = store; this.start = start; this.length = length; }

        public string Text
        {
            get => store.Text.Substring(start, System.Math.Min(length, store.Text.Length - start));
            set { store.Text = store.Text.Substring(0, start) + (value ?? "") + store.Text.Substring(System.Math.Min(start + length, store.Text.Length)); length = (value ?? "").Length; }
        }
        public int Length => Text.Length;
        /// <summary>1; for a range that Characters returned, its number of characters, as Office counts.</summary>
        public int Count => characters ? Length : 1;
        public Font2 Font => new Font2(store);
        public MsoLanguageID LanguageID { get => (MsoLanguageID)store.LanguageID; set => store.LanguageID = (int)value; }

        /// <summary>Characters(Start, Length): 1-based, as Office counts.</summary>
        public TextRange2 get_Characters(int Start = -1, int Length = -1)
        {
            int s = Start < 1 ? 0 : System.Math.Min(Start - 1, this.length);
            int l = Length < 0 ? this.length - s : System.Math.Min(Length, this.length - s);
            return new TextRange2(store, start + s, l) { characters = true };
        }

        /// <summary>Characters(Start, Length) as Visual Basic calls it: the same as get_Characters.</summary>
        public TextRange2 Characters(int Start = -1, int Length = -1) => get_Characters(Start, Length);

        /// <summary>The default member, TextRange(Start, Length): the same as Characters.</summary>
        public TextRange2 this[int Start, int Length] => get_Characters(Start, Length);

        public void Copy() { Clipboard.Clear(); if (Text.Length > 0) Clipboard.SetText(Text); }

        /// <summary>Replaces this run with the clipboard's text.</summary>
        public TextRange2 Paste() { Text = Clipboard.GetText(); return this; }
    }

    public class Font2
    {
        readonly TextStore store;
        public Font2(TextStore store) { this.store = store; }
        public string Name { get => store.FontName; set => store.FontName = value; }
        public string NameFarEast { get => store.FontNameFarEast ?? store.FontName; set => store.FontNameFarEast = value; }
    }

    public class SmartArt
    {
        public SmartArtNodes Nodes { get; } = new SmartArtNodes();
    }

    public class SmartArtNodes : IEnumerable
    {
        public readonly List<SmartArtNode> List = new List<SmartArtNode>();
        public int Count => List.Count;
        public SmartArtNode this[object Index] => List[System.Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class SmartArtNode
    {
        public readonly TextStore Store;
        public SmartArtNode(string text) { Store = new TextStore(text); }
        public TextFrame2 TextFrame2 => new TextFrame2(Store);
        public SmartArtNodes Nodes { get; } = new SmartArtNodes();

        /// <summary>A node and its children in the stand-ins' document files.</summary>
        public static XElement ToXml(SmartArtNode n)
        {
            var x = new XElement("node", new XAttribute("text", n.Store.Text));
            if (n.Store.FontName != null) x.SetAttributeValue("font", n.Store.FontName);
            if (n.Store.FontNameFarEast != null) x.SetAttributeValue("fontFarEast", n.Store.FontNameFarEast);
            if (n.Store.LanguageID != 0) x.SetAttributeValue("lang", n.Store.LanguageID);
            x.Add(n.Nodes.List.Select(ToXml));
            return x;
        }

        public static SmartArtNode FromXml(XElement x)
        {
            var n = new SmartArtNode((string)x.Attribute("text"));
            n.Store.FontName = (string)x.Attribute("font");
            n.Store.FontNameFarEast = (string)x.Attribute("fontFarEast");
            n.Store.LanguageID = (int?)x.Attribute("lang") ?? 0;
            n.Nodes.List.AddRange(x.Elements("node").Select(FromXml));
            return n;
        }
    }
}
