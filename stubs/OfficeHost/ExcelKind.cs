// Part of the host stand-in: Excel workbooks (the Excel stand-in's XML files, root <workbook>).
using System.IO;
using System.Linq;
using System.Text;
using Excel = Microsoft.Office.Interop.Excel;

namespace OfficeHost
{
    class ExcelKind : IDocumentKind
    {
        public string RootElement => "workbook";
        public string RegistryKey => "EXCEL";
        public object CreateApplication() => new Excel.Application();
        public void Open(object application, string path) => ((Excel.Application)application).Workbooks.Open(path);

        /// <summary>"A1:B3" on the active sheet, or "Sheet2!A1:B3".</summary>
        public void Select(object application, string selection)
        {
            var xl = (Excel.Application)application;
            var parts = selection.Split('!');
            if (parts.Length > 1) ((Excel.Worksheet)xl.Worksheets[parts[0]]).Activate();
            ((Excel.Worksheet)xl.ActiveSheet).Range(parts.Last()).Select();
        }

        public string Save(object application, string documentPath)
        {
            var wb = ((Excel.Application)application).ActiveWorkbook;
            // A workbook that was never saved is written beside the opened document under its own
            // name plus ".xml", with no dialog; Excel's own Save would put it in its default
            // folder.
            if (wb.FullName == null) wb.SaveAs(Path.Combine(Path.GetDirectoryName(documentPath), wb.Name + ".xml"));
            else wb.Save();
            return wb.FullName;
        }

        /// <summary>The workbooks, the active workbook's sheets, and the active sheet's cells, shapes and headers.</summary>
        public string Describe(object application)
        {
            var sb = new StringBuilder();
            var xl = (Excel.Application)application;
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
