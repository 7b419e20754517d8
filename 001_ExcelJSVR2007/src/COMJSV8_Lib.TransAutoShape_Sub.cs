/*
 * Translates a shape's text one line at a time. Each run between line feeds is put on the
 * clipboard, JSWordClipTransClip is called with the L_Select entry of slot regDataNew.nCJJC_Sel,
 * and the reply read back from the clipboard is cut at its first NUL, stripped of a trailing CR LF
 * and added to strTemp. Only when every line has succeeded is the whole text replaced and set in
 * that slot's L_Select_Font; the clipboard is left cleared.
 */
using System;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.VisualBasic;

namespace ExcelJSVR2007 {
    internal sealed partial class COMJSV8_Lib {

        /// <summary>
        /// This translates the text of a text box, auto shape or callout line by line through the
        /// engine, then replaces the whole text and sets the target font on it. A negative engine
        /// code returns false and leaves the text as it was.
        /// </summary>
        public static bool TransAutoShape_Sub(Excel.Shape shapeObj)
        {
            long L_j = 0L;
            string strTemp = "";
            long lPos = 1L;
            long lMax = shapeObj.TextFrame.Characters(Type.Missing, Type.Missing).Count;
            if (lMax > 0L)
            {
                while (lPos <= lMax)
                {
                    bool bNew = false;
                    long L_i;
                    for (L_i = lPos; L_i <= lMax; L_i++)
                    {
                        if (shapeObj.TextFrame.Characters(L_i, 1).Text == Constants.vbLf)
                        {
                            bNew = true;
                            break;
                        }
                    }

                    // L_i equal to lPos means a line feed sits right at lPos, an empty line, which
                    // adds only a line feed below.
                    if (L_i > lPos)
                    {
                        long L_BSize = L_i - lPos;
                        if (!bNew)
                            L_BSize = L_BSize + 1L;
                        string strSrc = shapeObj.TextFrame.Characters(lPos, L_BSize).Text;
                        Clipboard.Clear();
                        Clipboard.SetText(strSrc);
                        long L_Rc = JSWordClipTransClip(ref L_Select[regDataNew.nCJJC_Sel], 1, 2);
                        // Returning here drops strTemp, so lines already translated are not
                        // written either.
                        if (L_Rc < 0L)
                        {
                            return false;
                        }

                        string strDst = Clipboard.GetText();
                        Clipboard.Clear();
                        if (Strings.Len(strDst) > 0)
                        {
                            // L_j is the reply's own index: L_i still marks where the next line
                            // starts.
                            int replyLen = Strings.Len(strDst);
                            // L_j stops at the first NUL, or at replyLen + 1; one step back gives
                            // the last character before it, then a trailing LF and a CR before it
                            // are dropped. Example: reply "销售额\r\n", 5 characters, no NUL: L_j 6 →
                            // 5, LF → 4, CR → 3, so Left keeps "销售额".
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

                        // An empty reply leaves L_j as it was, but Left of an empty string is
                        // empty, so nothing is added.
                        strTemp = strTemp + Strings.Left(strDst, (int)L_j);
                        if (L_BSize + lPos < lMax)
                            strTemp = strTemp + Constants.vbLf;
                    }
                    else
                    {
                        strTemp = strTemp + Constants.vbLf;
                    }

                    lPos = L_i + 1L;
                }

                shapeObj.TextFrame.Characters(Type.Missing, Type.Missing).Text = strTemp;
                shapeObj.TextFrame.Characters(Type.Missing, Type.Missing).Font.Name = L_Select_Font[regDataNew.nCJJC_Sel, 1];
            }

            return true;
        }

    }
}
