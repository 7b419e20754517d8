/*
 * Each test writes a one-sheet workbook from an XML shape list through Sheet, runs one
 * TransAutoShape_ routine or RegSave, and asserts the texts and fonts left behind. The tests share
 * COMJSV8_Lib's static settings, the engine, the clipboard and the registry, so parallel runs are
 * turned off. The constructor, which xUnit runs before every test, resets slot 2 and restarts the
 * engine.
 */
using System;
using System.IO;
using Microsoft.Win32;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ExcelJSVR2007.Tests {

    /// <summary>Shape translation, Japanese to Simplified Chinese, and the settings' registry values.</summary>
    public class COMJSV8_LibTests {

        const int SEL = 2;

        public COMJSV8_LibTests() {
            COMJSV8_Lib.L_Select[SEL] = "51";
            COMJSV8_Lib.L_Select_Font[SEL, 1] = "SimSun";
            COMJSV8_Lib.regDataNew.nCJJC_Sel = SEL;
            // A test cannot start unless JSWordAppInitial returns 0 for slot 2.
            Assert.Equal(0, COMJSV8_Lib.JSWordAppInitial(ref COMJSV8_Lib.L_Select[SEL], 2));
        }

        /// <summary>The active sheet of a workbook written to a temporary file and opened with the Excel stand-in.</summary>
        static Excel.Worksheet Sheet(string shapes) {
            string path = Path.Combine(Path.GetTempPath(), "book-" + Guid.NewGuid().ToString("N") + ".xml");
            File.WriteAllText(path, "<workbook><sheet name=\"Sheet1\">" + shapes + "</sheet></workbook>");
            // Each call makes a new application and points COMJSV8_Lib.oExcel at it, as Program
            // does, so no workbook carries over between tests.
            COMJSV8_Lib.oExcel = new Excel.Application();
            COMJSV8_Lib.oExcel.Workbooks.Open(path);
            return (Excel.Worksheet)COMJSV8_Lib.oExcel.ActiveSheet;
        }

        [Fact]
        public void GroupTranslatesItsShapesLineByLineAndRecursesIntoItsChart() {
            // The auto shape's empty middle line must come back as a bare line feed; the nested
            // chart's callout is expected translated while its title is asserted unchanged.
            var ws = Sheet("<shape type=\"msoGroup\" name=\"G\">" +
                "<shape type=\"msoAutoShape\" name=\"R\" text=\"売上&#10;&#10;合計\" />" +
                "<shape type=\"msoChart\" name=\"C\"><title text=\"会議\" /><shape type=\"msoCallout\" name=\"CT\" text=\"表\" /></shape>" +
                "</shape>");
            Assert.True(COMJSV8_Lib.TransAutoShape_Group(ws.Shapes["G"]));
            var r = ws.Shapes["G"].GroupItems.Item("R");
            Assert.Equal("销售额\n\n合计", r.TextFrame.Characters().Text);
            Assert.Equal("SimSun", r.TextFrame.Characters().Font.Name);
            var chart = ws.Shapes["G"].GroupItems.Item("C").Chart;
            Assert.Equal("表格", chart.Shapes["CT"].TextFrame.Characters().Text);
            Assert.Equal("会议", chart.ChartTitle.Text);
        }

        [Fact]
        public void EngineFailureLeavesTheTextAndReturnsFalse() {
            var ws = Sheet("<shape type=\"msoGroup\" name=\"G\"><shape type=\"msoTextBox\" name=\"T\" text=\"売上\" /></shape>");
            // Closing slot 2's engine makes the translation fail; it is restarted at the end, with
            // its result unchecked.
            COMJSV8_Lib.JSWordClose(ref COMJSV8_Lib.L_Select[SEL]);
            Assert.False(COMJSV8_Lib.TransAutoShape_Group(ws.Shapes["G"]));
            Assert.Equal("売上", ws.Shapes["G"].GroupItems.Item("T").TextFrame.Characters().Text);
            COMJSV8_Lib.JSWordAppInitial(ref COMJSV8_Lib.L_Select[SEL], 2);
        }

        [Fact]
        public void ChartTitleIsTranslatedLineByLineInTheTargetFont() {
            // The title starts in Arial: only the far-east font becomes SimSun, and Name keeps
            // Arial.
            var ws = Sheet("<shape type=\"msoChart\" name=\"C\"><title text=\"売上&#10;会議\" font=\"Arial\" /></shape>");
            Assert.True(COMJSV8_Lib.TransAutoShape_Chart(ws.Shapes["C"]));
            var title = ws.Shapes["C"].Chart.ChartTitle;
            Assert.Equal("销售额\n会议", title.Text);
            Assert.Equal("SimSun", title.Format.TextFrame2.TextRange.Font.NameFarEast);
            Assert.Equal("Arial", title.Format.TextFrame2.TextRange.Font.Name);
        }

        [Fact]
        public void SmartArtItemsArePastedBack() {
            // The child node checks that nested nodes are reached, and the empty third node checks
            // that empty text stays empty.
            var ws = Sheet("<shape type=\"msoSmartArt\" name=\"S\"><node text=\"会議\"><node text=\"資料&#10;売上\" /></node><node text=\"\" /></shape>");
            Assert.True(COMJSV8_Lib.TransAutoShape_SmartArt(ws.Shapes["S"]));
            var nodes = ws.Shapes["S"].SmartArt.Nodes;
            Assert.Equal("会议", nodes[1].TextFrame2.TextRange.Text);
            Assert.Equal("资料\n销售额", nodes[1].Nodes[1].TextFrame2.TextRange.Text);
            Assert.Equal("", nodes[2].TextFrame2.TextRange.Text);
        }

        [Fact]
        public void RegSaveWritesTheSettingsAndAnEmptyValueReadsAsMissing() {
            const string key = "Software\\Quatevel\\jBeijing7\\EXCEL";
            // Deleting the key first makes every value read back one that this RegSave wrote.
            Registry.CurrentUser.DeleteSubKeyTree(key, false);
            COMJSV8_Lib.regDataNew.bCreateBook = true;
            COMJSV8_Lib.regDataNew.szGBFont = "SimSun";
            COMJSV8_Lib.regDataNew.szBIG5Font = "MingLiU";
            COMJSV8_Lib.regDataNew.szSJISFont = "MS Mincho";
            COMJSV8_Lib.regDataNew.szEnglishFont = "Arial";
            COMJSV8_Lib.regDataNew.szKoreanFont = "Batang";
            Assert.True(COMJSV8_Lib.RegSave());

            string data = null;
            Assert.True(COMJSV8_Lib.JL4RegReadString("CREATE_NEW_BOOK", ref data, COMJSV8_Lib.HKEY_CURRENT_USER, key));
            // bCreateBook is stored as "True", and nCJJC_Sel, set to 2 by the constructor, as "2".
            Assert.Equal("True", data);
            Assert.True(COMJSV8_Lib.JL4RegReadString("CJJC_SELECT", ref data, COMJSV8_Lib.HKEY_CURRENT_USER, key));
            Assert.Equal("2", data);
            Assert.True(COMJSV8_Lib.JL4RegReadString("GBFONT", ref data, COMJSV8_Lib.HKEY_CURRENT_USER, key));
            Assert.Equal("SimSun", data);

            // An empty value reads as false, and the empty string is handed back.
            Assert.True(COMJSV8_Lib.JL4RegWriteString("GBFONT", "", COMJSV8_Lib.HKEY_CURRENT_USER, key));
            Assert.False(COMJSV8_Lib.JL4RegReadString("GBFONT", ref data, COMJSV8_Lib.HKEY_CURRENT_USER, key));
            Assert.Equal("", data);
        }
    }
}
