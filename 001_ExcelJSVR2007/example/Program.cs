/*
 * Opens the workbook named by the first argument and points COMJSV8_Lib.oExcel at its application.
 * It then fills the regDataNew font names and selection slot 2, makes slot 2 the current one and
 * starts the engine with it. Each top-level group, chart or SmartArt shape of the active sheet
 * goes to its TransAutoShape_ routine, which may recurse, and the result and the texts now in the
 * shape are printed; other shape types are passed over. RegSave runs once, after the loop.
 */
using System;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office.Core;

namespace ExcelJSVR2007 {
    /// <summary>
    /// Translates the groups, charts and SmartArt of a workbook's active sheet from Japanese
    /// to Simplified Chinese, prints their texts, and saves the settings.
    /// Usage: ExcelJSVR2007.Example.exe book.xml
    /// </summary>
    internal static class Program {

        [STAThread]
        static int Main(string[] args) {
            var book = new Excel.Application().Workbooks.Open(args[0]);
            COMJSV8_Lib.oExcel = book.Application;
            var sheet = (Excel.Worksheet)COMJSV8_Lib.oExcel.ActiveSheet;

            COMJSV8_Lib.regDataNew.szGBFont = "SimSun";
            COMJSV8_Lib.regDataNew.szBIG5Font = "MingLiU";
            COMJSV8_Lib.regDataNew.szSJISFont = "MS Mincho";
            COMJSV8_Lib.regDataNew.szEnglishFont = "Arial";
            COMJSV8_Lib.regDataNew.szKoreanFont = "Batang";
            // Slot 2 of L_Select gets the code handed to the engine and L_Select_Font[2, 1] the
            // font for translated text; nCJJC_Sel = 2 makes TransAutoShape_Sub use both.
            COMJSV8_Lib.L_Select[2] = "51";
            COMJSV8_Lib.L_Select_Font[2, 1] = COMJSV8_Lib.regDataNew.szGBFont;
            COMJSV8_Lib.regDataNew.nCJJC_Sel = 2;
            // The return code is only printed; the loop runs whatever it is.
            Console.WriteLine("JSWordAppInitial: " + COMJSV8_Lib.JSWordAppInitial(ref COMJSV8_Lib.L_Select[2], 2));

            foreach (Excel.Shape shape in sheet.Shapes) {
                bool done;
                if (shape.Type == MsoShapeType.msoGroup) done = COMJSV8_Lib.TransAutoShape_Group(shape);
                else if (shape.Type == MsoShapeType.msoChart) done = COMJSV8_Lib.TransAutoShape_Chart(shape);
                else if (shape.Type == MsoShapeType.msoSmartArt) done = COMJSV8_Lib.TransAutoShape_SmartArt(shape);
                else continue;
                Console.WriteLine(shape.Name + ": " + done);
                Print(shape, "  ");
            }

            Console.WriteLine("RegSave: " + COMJSV8_Lib.RegSave());
            return 0;
        }

        static void Print(Excel.Shape shape, string indent) {
            if (shape.Type == MsoShapeType.msoChart) {
                // Line breaks become " / " so a title of several lines prints on one line,
                // followed by its far-east font name.
                Console.WriteLine(indent + "title: " + shape.Chart.ChartTitle.Text.Replace("\n", " / ") + " (" + shape.Chart.ChartTitle.Format.TextFrame2.TextRange.Font.NameFarEast + ")");
                foreach (Excel.Shape s in shape.Chart.Shapes) Print(s, indent + "  ");
            } else if (shape.Type == MsoShapeType.msoGroup || shape.Type == MsoShapeType.msoSmartArt) {
                foreach (Excel.Shape s in shape.GroupItems) Print(s, indent + "  ");
            } else {
                string font = shape.TextFrame.Characters().Font.Name;
                // A shape with a null name is labelled "node", and a null font name adds nothing
                // after the text.
                Console.WriteLine(indent + (shape.Name ?? "node") + ": " + shape.TextFrame.Characters().Text.Replace("\n", " / ") + (font == null ? "" : " (" + font + ")"));
            }
        }
    }
}
