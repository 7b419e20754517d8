' Connects the PowerPoint ribbon to a translation library. On load it starts the engine and
' restores the saved settings, then fills five parallel 1-based tables with one row per
' translation direction: L_Select, L_Select_Str, L_Select_Font, L_Select_LangID and
' L_Select_LangExt. The value of UseLanguage decides which rows are filled. The selected row is
' held in nCJ_JCSel and regDataNew.nCJJC_Sel, and the method button shows that row's label. The
' other buttons hand off to library routines that work on the whole presentation, a slide or the
' selection, or to a settings dialog. Every handler ends silently on an error.
Imports Office = Microsoft.Office.Core

''' <summary>
''' The handlers are bound to ribbon events by their Handles clauses. They share state only through
''' names such as regDataNew, nCJ_JCSel, bBatch and the L_Select tables, so a change to how one
''' handler fills these changes what the others see.
''' </summary>
Public Class PPointMIVAREX2010Ribbon

    ''' <summary>
    ''' Saves the settings first and then ends the engine. If RegSave raises an error, the jump to
    ''' Catch1 skips JSWordEnd. Catch1 sits directly before End Sub here and in every other On Error
    ''' handler of this class, so an error simply ends the sub with no message and no Resume.
    ''' </summary>
    Private Sub PPointJSVR2010Ribbon_Close(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Close
        On Error GoTo Catch1

        Call COMJB7_Lib.RegSave()
        Call COMJB7_Lib.JSWordEnd()

Catch1:

    End Sub

    ''' <summary>
    ''' Runs once when the ribbon loads. It starts the engine, brings regDataNew up to date from the
    ''' stored settings, and builds the direction tables for the current UseLanguage. It then clamps
    ''' the saved row and shows it on the method button. Any error exits early, so the button label
    ''' and the registry write at the end happen only after a full pass.
    ''' </summary>
    Private Sub PPointJSVR2010Ribbon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load

        On Error GoTo Catch1

        bBatch = False
        ' The engine is started before the settings are read. GetTranslateType and GetTitle are
        ' called after this point.
        Call COMJB7_Lib.JSWordStart()

        ' When RegLoad reports no stored data, RegInit supplies defaults and RegSave writes them
        ' at once, so a later load takes the Else branch. Both branches end with regDataNew taken
        ' from regDataOld.
        If COMJB7_Lib.RegLoad() = False Then
            Call COMJB7_Lib.RegInit()
            regDataNew = regDataOld
            Call COMJB7_Lib.RegSave()
        Else
            regDataNew = regDataOld
        End If

        UseLanguage = COMJB7_Lib.GetTranslateType()

        ' Copies the saved row number into the library's nCJ_JCSel before the tables exist. The
        ' range check after the Select Case decides whether that number survives.
        COMJB7_Lib.nCJ_JCSel = regDataNew.nCJJC_Sel

        PPAppName = COMJB7_Lib.GetTitle()
        ' GetTitle is called a second time rather than reusing PPAppName, so the ribbon group
        ' label and PPAppName both come from the library.
        COMPPJSV8Addin.Label = COMJB7_Lib.GetTitle()

        ' For values 1 to 15, the case number works as a sum of flags, two rows per flag, always
        ' added in this order: 1 adds the 英語 pair, 2 the 中国語(簡) pair, 4 the 中国語(繁) pair and 8 the
        ' 韓国語 pair. Example: 13 = 1 + 4 + 8 gives rows 1–2 英語, 3–4 中国語(繁) and 5–6 韓国語, so
        ' L_Select_Num is 6. Cases 16 and 17 fall outside this scheme. There is no Case Else, so
        ' any other value leaves L_Select_Num and every table as it was.
        Select Case UseLanguage
            Case 1
                ' In every case the rows come in pairs: an odd row is one direction and the next
                ' even row is its reverse. L_Select_Num is therefore always even and equals twice
                ' the number of pairs.
                L_Select_Num = 2
                ' The reverse row's code has the same two digits swapped, as with 35 and 53. The
                ' same holds for 15/51, 25/52, 45/54, 41/14 and 43/34.
                L_Select(1) = "35"
                L_Select(2) = "53"
                ' These strings become TransMethodBtn.Label word for word through
                ' L_Select_Str(nCJ_JCSel).
                L_Select_Str(1) = "英語→日本語"
                L_Select_Str(2) = "日本語→英語"
                ' Column 1 holds the font of the language to the right of the arrow, and column 2
                ' the font of the language to the left. Row 1, 英語→日本語, gets szSJISFont then
                ' szEnglishFont, and row 2 swaps them. The values are read from regDataNew only
                ' here, so a later font change in regDataNew reaches this table only when Load
                ' runs again.
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                ' Each row's value follows the language to the right of the arrow in its label.
                ' Every row ending in 日本語 gets 1041, while 英語 gets 1033, 中国語(簡) 2052, 中国語(繁) 1028
                ' and 韓国語 1042.
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                ' The suffix letters follow the pair in label order, and the reverse row reverses
                ' them, as with _EJ and _JE.
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
            Case 2
                L_Select_Num = 2
                L_Select(1) = "15"
                L_Select(2) = "51"
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 2052
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
            ' 3 = 1 + 2. The 英語 rows come first, then the 中国語(簡) rows at 3–4.
            Case 3
                L_Select_Num = 4
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "15"
                L_Select(4) = "51"
                ' In cases that mix pairs, the labels carry trailing spaces whose count differs
                ' from case to case. Case 9, for example, pads only the 英語 rows, with four spaces.
                ' These spaces end up in the button label as they stand, so keep them when
                ' editing.
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 2052
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
            ' 4 is the 中国語(繁) flag alone. The fonts use szBIG5Font against szSJISFont.
            Case 4
                L_Select_Num = 2
                L_Select(1) = "25"
                L_Select(2) = "52"
                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1028
                L_Select_LangExt(1) = "_CTJ"
                L_Select_LangExt(2) = "_JCT"
            Case 5
                L_Select_Num = 4
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "25"
                L_Select(4) = "52"
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1028
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
            Case 6
                L_Select_Num = 4
                L_Select(1) = "15"
                L_Select(2) = "51"
                L_Select(3) = "25"
                L_Select(4) = "52"
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 2052
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1028
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
            ' 7 = 1 + 2 + 4, giving three pairs in flag order and six rows.
            Case 7
                L_Select_Num = 6
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "15"
                L_Select(4) = "51"
                L_Select(5) = "25"
                L_Select(6) = "52"
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語"
                L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font
                L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 2052
                L_Select_LangID(5) = 1041
                L_Select_LangID(6) = 1028
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ"
                L_Select_LangExt(6) = "_JCT"
            ' 8 is the 韓国語 flag alone, giving rows 1–2 with szKoreanFont and 1042.
            Case 8
                L_Select_Num = 2
                L_Select(1) = "45"
                L_Select(2) = "54"
                L_Select_Str(1) = "韓国語→日本語"
                L_Select_Str(2) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1042
                L_Select_LangExt(1) = "_KJ"
                L_Select_LangExt(2) = "_JK"
            Case 9
                L_Select_Num = 4
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "45"
                L_Select(4) = "54"
                L_Select_Str(1) = "英語→日本語    "
                L_Select_Str(2) = "日本語→英語    "
                L_Select_Str(3) = "韓国語→日本語"
                L_Select_Str(4) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1042
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
            Case 10
                L_Select_Num = 4
                L_Select(1) = "15"
                L_Select(2) = "51"
                L_Select(3) = "45"
                L_Select(4) = "54"
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "韓国語→日本語     "
                L_Select_Str(4) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 2052
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1042
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
            ' 11 = 1 + 2 + 8. The 中国語(繁) pair is absent, so 韓国語 takes rows 5–6.
            Case 11
                L_Select_Num = 6
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "15"
                L_Select(4) = "51"
                L_Select(5) = "45"
                L_Select(6) = "54"
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 2052
                L_Select_LangID(5) = 1041
                L_Select_LangID(6) = 1042
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
            Case 12
                L_Select_Num = 4
                L_Select(1) = "25"
                L_Select(2) = "52"
                L_Select(3) = "45"
                L_Select(4) = "54"
                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Str(3) = "韓国語→日本語     "
                L_Select_Str(4) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1028
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1042
                L_Select_LangExt(1) = "_CTJ"
                L_Select_LangExt(2) = "_JCT"
                L_Select_LangExt(3) = "_KJ"
                L_Select_LangExt(4) = "_JK"
            Case 13
                L_Select_Num = 6
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "25"
                L_Select(4) = "52"
                L_Select(5) = "45"
                L_Select(6) = "54"
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1028
                L_Select_LangID(5) = 1041
                L_Select_LangID(6) = 1042
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
            Case 14
                L_Select_Num = 6
                L_Select(1) = "15"
                L_Select(2) = "51"
                L_Select(3) = "25"
                L_Select(4) = "52"
                L_Select(5) = "45"
                L_Select(6) = "54"
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     "
                L_Select_Str(6) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 2052
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 1028
                L_Select_LangID(5) = 1041
                L_Select_LangID(6) = 1042
                L_Select_LangExt(1) = "_CSJ"
                L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ"
                L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ"
                L_Select_LangExt(6) = "_JK"
            ' 15 sets all four flags and yields the most rows of any case, eight. L_Select,
            ' L_Select_Str, L_Select_LangID and L_Select_LangExt must accept index 8, and
            ' L_Select_Font must accept a first index of 8. Otherwise this case raises an error,
            ' and Load leaves before the clamp, the button label and the registry write.
            Case 15
                L_Select_Num = 8
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "15"
                L_Select(4) = "51"
                L_Select(5) = "25"
                L_Select(6) = "52"
                L_Select(7) = "45"
                L_Select(8) = "54"
                L_Select_Str(1) = "英語→日本語        "
                L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語"
                L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Str(7) = "韓国語→日本語     "
                L_Select_Str(8) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font
                L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_Font(7, 1) = regDataNew.szSJISFont
                L_Select_Font(7, 2) = regDataNew.szKoreanFont
                L_Select_Font(8, 1) = regDataNew.szKoreanFont
                L_Select_Font(8, 2) = regDataNew.szSJISFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1033
                L_Select_LangID(3) = 1041
                L_Select_LangID(4) = 2052
                L_Select_LangID(5) = 1041
                L_Select_LangID(6) = 1028
                L_Select_LangID(7) = 1041
                L_Select_LangID(8) = 1042
                L_Select_LangExt(1) = "_EJ"
                L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ"
                L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ"
                L_Select_LangExt(6) = "_JCT"
                L_Select_LangExt(7) = "_KJ"
                L_Select_LangExt(8) = "_JK"
            ' In 16, rows 1–2 are the 韓国語/日本語 pair, but rows 3–4 pair 韓国語 with 中国語(簡) and contain
            ' no 日本語. Column 1 there is szGBFont or szKoreanFont and the IDs are 2052 and 1042, so
            ' not every row has 1041 or szSJISFont on one side.
            Case 16
                L_Select_Num = 4
                L_Select(1) = "45"
                L_Select(2) = "54"
                L_Select(3) = "41"
                L_Select(4) = "14"
                L_Select_Str(1) = "韓国語→日本語     "
                L_Select_Str(2) = "日本語→韓国語     "
                L_Select_Str(3) = "韓国語→中国語(簡)"
                L_Select_Str(4) = "中国語(簡)→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szGBFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szGBFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1042
                L_Select_LangID(3) = 2052
                L_Select_LangID(4) = 1042
                L_Select_LangExt(1) = "_KJ"
                L_Select_LangExt(2) = "_JK"
                L_Select_LangExt(3) = "_KCS"
                L_Select_LangExt(4) = "_CSK"
            ' 17 is case 16 plus a 韓国語/英語 pair at rows 5–6. Those rows pair szEnglishFont with
            ' szKoreanFont and use 1033 and 1042.
            Case 17
                L_Select_Num = 6
                L_Select(1) = "45"
                L_Select(2) = "54"
                L_Select(3) = "41"
                L_Select(4) = "14"
                L_Select(5) = "43"
                L_Select(6) = "34"
                L_Select_Str(1) = "韓国語→日本語     "
                L_Select_Str(2) = "日本語→韓国語     "
                L_Select_Str(3) = "韓国語→中国語(簡)"
                L_Select_Str(4) = "中国語(簡)→韓国語"
                L_Select_Str(5) = "韓国語→英語        "
                L_Select_Str(6) = "英語→韓国語        "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szGBFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szGBFont
                L_Select_Font(5, 1) = regDataNew.szEnglishFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szEnglishFont
                L_Select_LangID(1) = 1041
                L_Select_LangID(2) = 1042
                L_Select_LangID(3) = 2052
                L_Select_LangID(4) = 1042
                L_Select_LangID(5) = 1033
                L_Select_LangID(6) = 1042
                L_Select_LangExt(1) = "_KJ"
                L_Select_LangExt(2) = "_JK"
                L_Select_LangExt(3) = "_KCS"
                L_Select_LangExt(4) = "_CSK"
                L_Select_LangExt(5) = "_KE"
                L_Select_LangExt(6) = "_EK"
        End Select

        ' Only the upper bound is checked. A saved row above the count, e.g. 7 after a switch to a
        ' two-row case, falls back to row 1, and regDataNew, which the jobs read, takes row 1 too.
        If nCJ_JCSel > L_Select_Num Then
            nCJ_JCSel = 1
        End If
        regDataNew.nCJJC_Sel = nCJ_JCSel

        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)

        ' This line is reached only when every step above succeeded.
        Call COMJB7_Lib.JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\PowerPoint")

Catch1:

    End Sub

    ''' <summary>
    ''' Lets the user pick another direction from a modal list, then updates the selected row and
    ''' the button label. Nothing is changed on Cancel. Nothing here calls RegSave, so the new
    ''' choice stays in regDataNew until the Close handler's RegSave.
    ''' </summary>
    Private Sub TransMethodBtn_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransMethodBtn.Click

        On Error GoTo Catch1

        Dim TMSelForm As COMJB7_TMSel
        TMSelForm = New COMJB7_TMSel()
        ' ShowDialog blocks until the form closes, so DialogResult and the list box are read only
        ' after the user has finished.
        TMSelForm.ShowDialog()
        If TMSelForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The list index starts at 0 while the L_Select rows start at 1. Picking the second
            ' entry gives index 1, which becomes row 2 and the label L_Select_Str(2).
            nCJ_JCSel = TMSelForm.TMListBox.SelectedIndex + 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)
        End If
        ' Disposed only after SelectedIndex has been read, because the list box belongs to this
        ' form.
        TMSelForm.Dispose()

Catch1:

    End Sub

    ''' <summary>
    ''' Passes the whole-presentation job to COMJB7_TransPPBook.TransBook. Any error raised in it
    ''' ends this handler silently.
    ''' </summary>
    Private Sub ALLTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ALLTransBTN.Click

        On Error GoTo Catch1

        Call COMJB7_TransPPBook.TransBook()

Catch1:

    End Sub

    ''' <summary>
    ''' Uses Try with a bare Catch instead of On Error. Every exception from TransSheet is caught
    ''' and dropped, which matches the silent exits of the other handlers.
    ''' </summary>
    Private Sub SlideTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles SlideTransBTN.Click

        Try
            Call COMJB7_TransPPSheet.TransSheet()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Passes the selection job to COMJB7_TransPPSel.JSVRSelTrans, with errors ending the handler
    ''' silently.
    ''' </summary>
    Private Sub SelTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles SelTransBTN.Click

        On Error GoTo Catch1

        Call COMJB7_TransPPSel.JSVRSelTrans()

Catch1:

    End Sub

    ''' <summary>
    ''' Shows the settings dialog modally and disposes it after it closes. The DialogResult is not
    ''' checked here, so anything the dialog changes is done by the dialog itself.
    ''' </summary>
    Private Sub EnvSettingBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles EnvSettingBTN.Click

        On Error GoTo Catch1

        Dim Dialog As COMJB7EnvDialog
        Dialog = New COMJB7EnvDialog
        Dialog.ShowDialog()
        Dialog.Dispose()

Catch1:

    End Sub

End Class
