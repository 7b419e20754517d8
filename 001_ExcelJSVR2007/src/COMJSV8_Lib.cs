/*
 * Shared static helpers for an Excel add-in: Win32 and native DLL imports, registry reads and
 * writes, per-user settings, and routines that translate text inside shapes through the clipboard.
 * Settings are held in two RegData values, and RegSave writes regDataNew under the current user's
 * EXCEL subkey. Each shape routine puts one line of source text on the clipboard and calls
 * JSWordClipTransClip with the code L_Select[regDataNew.nCJJC_Sel]. It then reads the reply back
 * from the clipboard, trims a trailing NUL, LF and CR, and rejoins the lines with LF before
 * writing them into the shape. The group and chart walkers recurse into each other and stop at the
 * first failure.
 */
using Microsoft.Win32;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office;
using Microsoft.VisualBasic;
using Microsoft.Office.Core;

namespace ExcelJSVR2007 {
    internal sealed partial class COMJSV8_Lib {

        /// <summary>
        /// Index values for GetSystemMetrics that return the primary screen's width and height in
        /// pixels.
        /// </summary>
        public const short SM_CXSCREEN = 0;
        public const short SM_CYSCREEN = 1;
        /// <summary>
        /// Shared buffer that GetCursorPos can fill by reference with the cursor position in screen
        /// coordinates.
        /// </summary>
        public static POINTAPI wPoint;
        public static RECT wRect;
        /// <summary>
        /// SHAppBarMessage message that fills APPBARDATA.rc with the taskbar's bounds.
        /// </summary>
        public const byte ABM_GETTASKBARPOS = 5;

        /// <summary>
        /// These structs follow the Windows layout: 32-bit fields, with pointer-sized handles.
        /// </summary>
        public struct APPBARDATA {
            /// <summary>
            /// Must be set to Marshal.SizeOf(typeof(APPBARDATA)) before calling SHAppBarMessage, as
            /// Win32 requires.
            /// </summary>
            public int cbSize;
            public IntPtr hWnd;
            public int uCallbackMessage;
            public int uEdge;
            /// <summary>
            /// Receives the taskbar rectangle in screen coordinates when ABM_GETTASKBARPOS is sent.
            /// </summary>
            public RECT rc;
            public IntPtr LParam;
        }

        /// <summary>
        /// Same layout as the Win32 POINT, since C# structs default to sequential layout.
        /// </summary>
        public struct POINTAPI {
            public int x;
            public int y;
        }

        public struct RECT {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }

        /// <summary>
        /// VBByRefStr marshals the string as a writable ANSI buffer, and any change the native side
        /// makes is copied back into the caller's variable. SetLastError lets
        /// Marshal.GetLastWin32Error read the native error code afterwards.
        /// </summary>
        [DllImport("JB7Trans", EntryPoint = "JSWordGetImageToClip", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordGetImageToClip([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszDir, [MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn);
        [DllImport("JB7Trans", EntryPoint = "JSWordClipErase", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordClipErase();
        [DllImport("JB7Trans", EntryPoint = "JSWordClose", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordClose([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn);
        [DllImport("JB7Trans", EntryPoint = "JSWordClipTrans", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordClipTrans([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn, int bmRet, int nComm);
        /// <summary>
        /// An object return type is marshalled as a VARIANT by default.
        /// </summary>
        [DllImport("JB7Trans", EntryPoint = "JSGetTransResult", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern object JSGetTransResult(int bmRet);
        /// <summary>
        /// The shape routines call this with bmRet 1 and nComm 2 and read the reply from the
        /// clipboard. A negative return counts as failure. Because pszFn is passed by reference,
        /// the L_Select element passed in can be rewritten by the callee.
        /// </summary>
        [DllImport("JB7Trans", EntryPoint = "JSWordClipTransClip", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordClipTransClip([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn, int bmRet, int nComm);
        [DllImport("JB7Trans", EntryPoint = "JSWordStart", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordStart();
        [DllImport("JB7Trans", EntryPoint = "JSWordAppInitial", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordAppInitial([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn, int nArg);
        [DllImport("JB7Trans", EntryPoint = "JSWordTransCfg", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordTransCfg([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn, int nArg);
        [DllImport("JB7Trans", EntryPoint = "JSWordEnd", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordEnd();
        [DllImport("JB7Trans", EntryPoint = "JSWordKjdllState", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int JSWordKjdllState([MarshalAs(UnmanagedType.VBByRefStr)] ref string pszFn, [MarshalAs(UnmanagedType.VBByRefStr)] ref string pszMode, [MarshalAs(UnmanagedType.VBByRefStr)] ref string pszKind, int nArg);


        [DllImport("user32", EntryPoint = "GetSystemMetrics", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int GetSystemMetrics(int nIndex);
        [DllImport("shell32.dll", EntryPoint = "SHAppBarMessage", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern IntPtr SHAppBarMessage(int dwMessage, ref APPBARDATA pData);
        /// <summary>
        /// Returns nonzero on success and fills lpPoint in screen coordinates.
        /// </summary>
        [DllImport("user32", EntryPoint = "GetCursorPos", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int GetCursorPos(ref POINTAPI lpPoint);

        /// <summary>
        /// The classic Windows path length limit, in characters.
        /// </summary>
        public const short MAX_PATH = 260;

        public const short CODE_ABORT = -1;
        public const short CODE_SUCCESS = 0;
        public const short CODE_FAILURE = 1;

        /// <summary>
        /// These are the predefined handle values 0x80000001 and 0x80000002 written as signed ints.
        /// The registry helpers compare only against HKEY_CURRENT_USER, so any other value selects
        /// LocalMachine.
        /// </summary>
        public const int HKEY_CURRENT_USER = -2147483647;
        public const int HKEY_LOCAL_MACHINE = -2147483646;

        public const string MSG_SHEETTRANSCOMPLETE = "シート翻訳が終了しました。";
        public const string MSG_BOOKTRANSCOMPLETE = "ブック翻訳が終了しました。";
        public const string MSG_CANTTRANSMULTISEL = "複数の選択範囲に対して一度にクリップボード翻訳を行うことはできません。";
        public const string MSG_NOSHEET = "翻訳するシートがありません。";
        public const string MSG_CHART = "このシートは翻訳出来ません";
        public const string MSG_NOSHEET2 = "シートがありません。";
        public const string MSG_NOBOOK = "翻訳するブックがありません。";
        public const string MSG_CANTTRANSBUTCELLS = "セル以外のものは翻訳できません。選択しなおしてください。";
        public const string MSG_CANTTRANSPROTECTEDSHEETS = "シートが保護されているため翻訳できません。";

        public const string MSG_TRANSABORT = "翻訳が中断されました。";
        public const string MSG_CANTSTARTTRANS = "翻訳が開始できません！";
        public const string MSG_CANTSTARTSERVER = "翻訳エンジンが起動できません！";
        public const string MSG_LICENCEKEYNOSET_A = "ライセンスキーが設定されていません。";
        public const string MSG_LICENCEKEYNOSET_B = "ライセンスキー設定後にExcelを再起動してください。";
        public const string MSG_OB_TITLE = "アドイン翻訳";

        /// <summary>
        /// RegSave writes every setting under REGENTRY_EXCEL, which sits below REGENTRY_TITLE.
        /// </summary>
        private const string REGENTRY_EXCEL = "Software\\Quatevel\\jBeijing7\\EXCEL";
        private const string REGENTRY_TITLE = "Software\\Quatevel\\jBeijing7";

        private const string REGENTRY = "Software\\Quatevel\\jBeijing7";

        /// <summary>
        /// RegData is a struct, so assigning one of these copies every field; the strings keep
        /// shared references.
        /// </summary>
        public static RegData regDataOld;

        /// <summary>
        /// RegSave persists this copy, and the shape routines read their language index nCJJC_Sel
        /// from it.
        /// </summary>
        public static RegData regDataNew;


        /// <summary>
        /// Opens the subkey read-only on the chosen hive and returns true only when the value's
        /// text is non-empty. A missing key or value yields false with strData set to "". If an
        /// exception occurs, strData is left unchanged.
        /// </summary>
        public static bool JL4RegReadString(string strKey, ref string strData, int w_HKey, string strRegentry) {
            bool bResult;
            try {
                string strReadData = "";
                RegistryKey objRegistry;

                if (w_HKey == HKEY_CURRENT_USER) {
                    objRegistry = Registry.CurrentUser.OpenSubKey(strRegentry, false);
                    if (objRegistry != null) {
                        // Convert.ToString(null) returns "", so a missing value reads as empty; a
                        // DWORD value comes back as decimal text.
                        strReadData = System.Convert.ToString(objRegistry.GetValue(strKey));
                        objRegistry.Close();
                        if (strReadData != "") {
                            bResult = true;
                        } else {
                            bResult = false;
                        }
                    } else {
                        bResult = false;
                    }
                } else {
                    objRegistry = Registry.LocalMachine.OpenSubKey(strRegentry, false);
                    if (objRegistry != null) {
                        strReadData = System.Convert.ToString(objRegistry.GetValue(strKey));
                        objRegistry.Close();
                        if (strReadData != "") {
                            bResult = true;
                        } else {
                            bResult = false;
                        }
                    } else {
                        bResult = false;
                    }
                }
                strData = strReadData;

            } catch (Exception) {
                bResult = false;
            }
            return bResult;

        }

        /// <summary>
        /// Opens the subkey for writing and creates it, including any missing parents, when absent.
        /// The value is stored as a REG_SZ string. Any exception, such as access denied on
        /// LocalMachine or a null strData, returns false.
        /// </summary>
        public static bool JL4RegWriteString(string strKey, string strData, long w_HKey, string strRegentry) {
            try {
                RegistryKey objRegistry;

                if (w_HKey == HKEY_CURRENT_USER) {
                    objRegistry = Registry.CurrentUser.OpenSubKey(strRegentry, true);
                    if (objRegistry == null) {
                        objRegistry = Registry.CurrentUser.CreateSubKey(strRegentry);
                        if (objRegistry == null) {
                            return false;
                        }
                    }
                    if (objRegistry != null) {
                        objRegistry.SetValue(strKey, strData);
                        objRegistry.Close();
                        return true;
                    } else {
                        return false;
                    }
                } else {
                    objRegistry = Registry.LocalMachine.OpenSubKey(strRegentry, true);
                    if (objRegistry == null) {
                        objRegistry = Registry.LocalMachine.CreateSubKey(strRegentry);
                        if (objRegistry == null) {
                            return false;
                        }
                    }

                    if (objRegistry != null) {
                        objRegistry.SetValue(strKey, strData);
                        objRegistry.Close();
                        return true;
                    } else {
                        return false;
                    }
                }
            } catch (Exception) {
                return false;
            }
        }

        /// <summary>
        /// True here means only that the subkey opened. A missing value converts to 0 and still
        /// returns true. A non-numeric string makes Convert.ToInt64 throw, which returns false with
        /// lData unchanged; the inner finally closes the key first.
        /// </summary>
        public static bool JL4RegReadLong(string strKey, ref long lData, long w_HKey, string strRegentry) {
            bool bResult;
            try {
                long lReadData = 0L;
                RegistryKey objRegistry;

                if (w_HKey == HKEY_CURRENT_USER) {
                    objRegistry = Registry.CurrentUser.OpenSubKey(strRegentry, false);
                    if (objRegistry != null) {
                        // For example, a string value "12" or a DWORD 12 both give 12.
                        try { lReadData = System.Convert.ToInt64(objRegistry.GetValue(strKey)); }
                        finally { objRegistry.Close(); }
                        bResult = true;
                    } else {
                        bResult = false;
                    }
                } else {
                    objRegistry = Registry.LocalMachine.OpenSubKey(strRegentry, false);
                    if (objRegistry != null) {
                        try { lReadData = System.Convert.ToInt64(objRegistry.GetValue(strKey)); }
                        finally { objRegistry.Close(); }
                        bResult = true;
                    } else {
                        bResult = false;
                    }
                }
                lData = lReadData;
            } catch (Exception) {
                bResult = false;
            }
            return bResult;
        }

        /// <summary>
        /// Each setting is stored as text, with bools written as "True" or "False", so readers must
        /// parse them back. Only the CREATE_NEW_BOOK result is checked. Later results are
        /// overwritten, so the method returns true once that first write succeeds and nothing
        /// throws. Position and visibility fields are not written here.
        /// </summary>
        public static bool RegSave() {
            try {
                string strData;
                bool bResult;

                strData = System.Convert.ToString(regDataNew.bCreateBook);
                bResult = JL4RegWriteString("CREATE_NEW_BOOK", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                if (!bResult) {
                    return false;
                }

                strData = System.Convert.ToString(regDataNew.bCreateSheet);
                bResult = JL4RegWriteString("CREATE_NEW_SHEET", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                strData = System.Convert.ToString(regDataNew.bSelToClipboard);
                bResult = JL4RegWriteString("SELECTION_TO_CLIPBOARD", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                strData = System.Convert.ToString(regDataNew.bDisplayAlert);
                bResult = JL4RegWriteString("DISPLAY_ALERT", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                strData = System.Convert.ToString(regDataNew.bDisplayCompleteMessage);
                bResult = JL4RegWriteString("DISPLAY_COMPLETE_MESSAGE", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                strData = System.Convert.ToString(regDataNew.nCJJC_Sel);
                // Stored as decimal text; for example, index 3 becomes "3".
                bResult = JL4RegWriteString("CJJC_SELECT", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL);

                // A null font name makes SetValue throw, so the method returns false, but the
                // values already written stay in the registry.
                bResult = JL4RegWriteString("GBFONT", regDataNew.szGBFont, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                bResult = JL4RegWriteString("B5FONT", regDataNew.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                bResult = JL4RegWriteString("SJISFONT", regDataNew.szSJISFont, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                bResult = JL4RegWriteString("ENGLISHFONT", regDataNew.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                bResult = JL4RegWriteString("KSFONT", regDataNew.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_EXCEL);
                return true;

            } catch (Exception) {
                return false;
            }
        }

        public static int UseLanguage = 0;

        public static long L_Select_Num = 0;

        public static int nCJ_JCSel = 0;

        /// <summary>
        /// Codes for up to 11 choices, indexed by regDataNew.nCJJC_Sel. The shape routines index it
        /// directly, so that index must be 0 to 10 or an IndexOutOfRangeException follows.
        /// </summary>
        public static string[] L_Select = new string[11];

        public static string[] L_Select_Str = new string[11];

        /// <summary>
        /// Font names per choice, with three columns; the chart title uses column 1.
        /// </summary>
        public static string[,] L_Select_Font = new string[11, 3];

        public static string gstrTransMode;

        public static bool gbCanceled;


        public struct RegData
        {
            public bool bCreateBook;
            public bool bCreateSheet;
            public bool bSelToClipboard;
            public bool bDisplayAlert;
            public bool bDisplayCompleteMessage;
            public int nCJJC_Sel;
            public long nLeftPos;
            public long nTopPos;
            public int nPosition;
            public int nRowIndex;
            public int nVisible;
            public bool bScreenCut;
            public bool bFENotes;
            public string szGBFont;
            public string szBIG5Font;
            public string szSJISFont;
            public string szEnglishFont;
            public string szKoreanFont;
        }

        public static Excel.Application oExcel;
        public static string ExcelAppName;


        /// <summary>
        /// Walks the group's items by their one-based COM index. Each item that has text is split
        /// at LF, each non-empty line is translated through the clipboard, and the rebuilt text is
        /// pasted over the item's whole text range. A negative native return ends the walk with
        /// false; items already pasted keep their new text, and the current item's text is left as
        /// it was.
        /// </summary>
        public static bool TransAutoShape_SmartArt(Excel.Shape shapeObj)
        {
            long L_j = 0L;
            // The count is read once before the loop, so the item list is assumed not to change
            // during the walk.
            int itemCount = shapeObj.GroupItems.Count;
            for (int L_Idx = 1; L_Idx <= itemCount; L_Idx++)
            {
                // HasText is an MsoTriState, and msoTrue is -1, so any nonzero value means the
                // item has text.
                if (shapeObj.GroupItems.Item(L_Idx).TextFrame2.HasText != 0)
                {
                    string strTemp = "";
                    long lPos = 1L;
                    // Passing -1 for both start and length selects the whole text, so Count is its
                    // total length in characters.
                    long lMax = shapeObj.GroupItems.Item(L_Idx).TextFrame2.TextRange.get_Characters(-1, -1).Count;
                    if (lMax > 0L)
                    {
                        // Trace for "ab\ncd", where lMax is 5. With lPos 1, the scan stops at the
                        // LF at 3, the segment "ab" is sent, and because 2+1<5 an LF is appended.
                        // With lPos 4, no LF is found, so L_i ends at 6 and "cd" is sent; 2+4 is
                        // not below 5, so no LF is added. lPos becomes 7 and the loop ends.
                        while (lPos <= lMax)
                        {
                            long L_i;
                            for (L_i = lPos; L_i <= lMax; L_i++)
                            {
                                if (shapeObj.GroupItems.Item(L_Idx).TextFrame2.TextRange.get_Characters((int)L_i, 1).Text == Constants.vbLf)
                                {
                                    break;
                                }
                            }

                            // When L_i equals lPos the line is empty, as with two LFs in a row,
                            // and only an LF is kept.
                            if (L_i > lPos)
                            {
                                long L_BSize = L_i - lPos;
                                string strSrc = shapeObj.GroupItems.Item(L_Idx).TextFrame2.TextRange.get_Characters((int)lPos, (int)L_BSize).Text;
                                // Clearing first means GetText afterwards can only return what the
                                // native call left on the clipboard. Any earlier clipboard content
                                // the user had is lost.
                                Clipboard.Clear();
                                Clipboard.SetText(strSrc);
                                long L_Rc = JSWordClipTransClip(ref L_Select[regDataNew.nCJJC_Sel], 1, 2);
                                if (L_Rc < 0L)
                                {
                                    return false;
                                }

                                string strDst = Clipboard.GetText();
                                Clipboard.Clear();
                                // L_j stops at the first NUL, or one past the end, and then steps
                                // back to the last real character. A trailing LF and then a CR are
                                // then dropped. For example, "XY\r\n" has length 4, so L_j goes 5,
                                // 4, 3, 2 and the result is "XY".
                                if (Strings.Len(strDst) > 0)
                                {
                                    int replyLen = Strings.Len(strDst);
                                    for (L_j = 1L; L_j <= replyLen; L_j++)
                                    {
                                        if (Strings.Asc(Strings.Mid(strDst, (int)L_j, 1)) == 0)
                                        {
                                            break;
                                        }
                                    }

                                    if (L_j > 0L)
                                    {
                                        L_j -= 1L;
                                    }

                                    if (Strings.Asc(Strings.Mid(strDst, (int)L_j, 1)) == 10)
                                    {
                                        L_j -= 1L;
                                    }

                                    if (Strings.Asc(Strings.Mid(strDst, (int)L_j, 1)) == 13)
                                    {
                                        L_j -= 1L;
                                    }
                                }

                                // An empty reply adds nothing, because Left of "" is "" whatever
                                // L_j holds from an earlier line.
                                strTemp = strTemp + Strings.Left(strDst, (int)L_j);
                                if (L_BSize + lPos < lMax)
                                    strTemp = strTemp + Constants.vbLf;
                            }
                            else
                            {
                                strTemp = strTemp + Constants.vbLf;
                            }

                            // Steps past the LF that ended this segment; when none was found, this
                            // moves beyond lMax and ends the loop.
                            lPos = L_i + 1L;
                        }

                        Clipboard.Clear();
                        Clipboard.SetText(strTemp);
                        // Paste replaces the item's whole text with the joined result, and the
                        // clipboard is left holding that text.
                        shapeObj.GroupItems.Item(L_Idx).TextFrame2.TextRange.Paste();
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// This first translates shapes placed inside the chart, recursing into groups and nested
        /// charts, and then translates the chart title. A failure from a text shape, nested group or
        /// nested chart stops the walk and returns false.
        /// </summary>
        public static bool TransAutoShape_Chart(Excel.Shape shapeObj)
        {
            long L_k = 0L;

            // チャートオブジェクト内のシェイプを翻訳
            foreach (Excel.Shape TxtObj in shapeObj.Chart.Shapes)
            {
                // Only groups, charts and text-bearing shape types are handled; other shape types
                // inside the chart are skipped.
                if (TxtObj.Type == MsoShapeType.msoGroup)
                {
                    // グループ化の翻訳
                    if (!TransAutoShape_Group(TxtObj))
                        return false;
                }
                else if (TxtObj.Type == MsoShapeType.msoChart)
                {
                    // チャートオブジェクトの翻訳
                    if (!TransAutoShape_Chart(TxtObj))
                        return false;
                }
                else if (TxtObj.Type == MsoShapeType.msoTextBox | TxtObj.Type == MsoShapeType.msoAutoShape | TxtObj.Type == MsoShapeType.msoCallout)
                {
                    // TransAutoShape_Sub handles a single text box, auto shape or callout.
                    if (!TransAutoShape_Sub(TxtObj))
                        return false;
                }
            }

            if (shapeObj.Chart.HasTitle)
            {
                string strTemp = "";
                long L_i = 1L;
                // Passing Type.Missing for both arguments selects the whole title.
                long lMax = shapeObj.Chart.ChartTitle.get_Characters(Type.Missing, Type.Missing).Count;
                if (lMax > 0L)
                {
                    while (L_i <= lMax)
                    {
                        // bNew records whether this segment ended at an LF rather than at the end
                        // of the title.
                        bool bNew = false;
                        long L_j;
                        for (L_j = L_i; L_j <= lMax; L_j++)
                        {
                            if (shapeObj.Chart.ChartTitle.get_Characters(L_j, 1).Text == Constants.vbLf)
                            {
                                bNew = true;
                                break;
                            }
                        }

                        string strSrc;
                        string strDst;
                        if (L_j > L_i)
                        {
                            long L_BSize = L_j - L_i;
                            // When no LF was found, the length is widened by one before the text
                            // is read.
                            if (!bNew)
                                L_BSize = L_BSize + 1L;
                            strSrc = shapeObj.Chart.ChartTitle.get_Characters(L_i, L_BSize).Text;
                            Clipboard.Clear();
                            Clipboard.SetText(strSrc);
                            // On a negative return the title is left untouched, because it is only
                            // written after every line has been translated.
                            long L_Rc = JSWordClipTransClip(ref L_Select[regDataNew.nCJJC_Sel], 1, 2);
                            if (L_Rc < 0L)
                            {
                                return false;
                            }

                            strDst = Clipboard.GetText();
                            Clipboard.Clear();
                            if (Strings.Len(strDst) > 0)
                            {
                                var replyLen = Strings.Len(strDst);
                                for (L_k = 1L; L_k <= replyLen; L_k++)
                                {
                                    if (Strings.Asc(Strings.Mid(strDst, (int)L_k, 1)) == 0)
                                    {
                                        break;
                                    }
                                }

                                if (L_k > 0L)
                                {
                                    L_k = L_k - 1L;
                                }

                                // Same trimming as in TransAutoShape_SmartArt: cut at the first
                                // NUL, then drop one trailing LF and then one CR.
                                if (Strings.Asc(Strings.Mid(strDst, (int)L_k, 1)) == 10)
                                {
                                    L_k = L_k - 1L;
                                }

                                if (Strings.Asc(Strings.Mid(strDst, (int)L_k, 1)) == 13)
                                {
                                    L_k = L_k - 1L;
                                }
                            }

                            strDst = Strings.Left(strDst, (int)L_k);
                            strTemp = strTemp + strDst;
                            // An LF is kept between lines but not after the last one, so the line
                            // count of the title is preserved.
                            if (L_BSize + L_i < lMax)
                                strTemp = strTemp + Constants.vbLf;
                        }
                        else
                        {
                            strTemp = strTemp + Constants.vbLf;
                        }

                        L_i = L_j + 1L;
                    }

                    // A code ending in "3" sets the font Name; any other code sets NameFarEast.
                    // Both use column 1 of L_Select_Font for the chosen row, and both are set
                    // before the new text is written.
                    if (Strings.Right(L_Select[regDataNew.nCJJC_Sel], 1) != "3")
                    {
                        shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.get_Characters(-1, -1).Font.NameFarEast = L_Select_Font[regDataNew.nCJJC_Sel, 1];
                    }
                    else
                    {
                        shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.get_Characters(-1, -1).Font.Name = L_Select_Font[regDataNew.nCJJC_Sel, 1];
                    }

                    // Assigning Text through the whole-title Characters range replaces the entire
                    // title in one step.
                    shapeObj.Chart.ChartTitle.get_Characters(Type.Missing, Type.Missing).Text = strTemp;
                }
            }

            return true;
        }

        /// <summary>
        /// This walks a group's items in order, recursing into subgroups and charts. A failure from a
        /// text box, auto shape or callout, or inside a subgroup or chart, makes it return false.
        /// </summary>
        public static bool TransAutoShape_Group(Excel.Shape shapeObj)
        {
            // グループシェイプ内をひとつづつ処理

            foreach (Excel.Shape shpObj in shapeObj.GroupItems)
            {
                // Subgroups and charts recurse, so nesting of any depth is walked; types outside
                // these three branches are skipped.
                if (shpObj.Type == MsoShapeType.msoGroup)
                {
                    // グループ化の翻訳
                    if (!TransAutoShape_Group(shpObj))
                        return false;
                }
                else if (shpObj.Type == MsoShapeType.msoChart)
                {
                    // チャートオブジェクトの翻訳
                    if (!TransAutoShape_Chart(shpObj))
                        return false;
                }
                else if (shpObj.Type == MsoShapeType.msoTextBox | shpObj.Type == MsoShapeType.msoAutoShape | shpObj.Type == MsoShapeType.msoCallout)
                {
                    // オートシェイプ
                    if (!TransAutoShape_Sub(shpObj))
                        return false;
                }
            }

            return true;
        }

    }
}
