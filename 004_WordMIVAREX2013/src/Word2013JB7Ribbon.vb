' Builds the Word ribbon of a translation add-in around shared global state. On load it calls
' JSWordStart, loads or initializes the registry settings, and fills a table of translation
' directions chosen by the language set that GetTranslateType returns. It then puts the saved
' direction onto the method button. L_Select, L_Select_Str, L_Select_Font, L_Select_LangID and
' L_Select_LangExt are parallel 1-based tables with L_Select_Num rows in use, and nCJ_JCSel
' together with regDataNew.nCJJC_Sel names the active row. The method dialog changes that row, the
' other buttons open the settings dialog or start the selection and whole-document jobs, and
' closing saves settings and calls JSWordEnd.
Imports Microsoft.Office.Tools.Ribbon
Imports System.Windows.Forms

''' <summary>
''' Ribbon class whose handlers read and write module-level globals rather than fields of their own,
''' so every handler depends on the tables that the Load handler builds.
''' </summary>
Public Class Word2013JB7Ribbon

    ''' <summary>
    ''' Runs when the ribbon closes. It saves the registry settings first and only then calls
    ''' JSWordEnd, so the saved data is written before the shutdown call runs.
    ''' </summary>
    Private Sub Word2013JB7Ribbon_Close(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Close
        ' Any error jumps straight to L0 and is swallowed, so if RegSave raises, JSWordEnd is
        ' skipped for this close.
        On Error GoTo L0

        Call RegSave()
        Call JSWordEnd()

L0:
    End Sub

    ''' <summary>
    ''' Builds the per-session direction tables, restores the active row and labels the ribbon. Each
    ''' button handler reads the state this sets up, so it must have run, and completed, before they
    ''' are used.
    ''' </summary>
    Private Sub Word2013JB7Ribbon_Load(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        ' An error at any step ends the handler silently at L0, leaving the tables and labels
        ' filled only up to the failing step and skipping the registry write at the end.
        On Error GoTo L0

        ' Cleared before JSWordStart, so the start sequence and everything after it run with
        ' bBatch False for this interactive session.
        bBatch = False

        ' Called before RegLoad, so the start call runs without the registry data loaded here.
        Call JSWordStart()

        ' A False result from RegLoad takes the first branch: RegInit sets defaults and RegSave
        ' writes them back at once. A True result only points regDataNew at regDataOld, and
        ' nothing is saved here.
        If RegLoad() = False Then
            Call RegInit()
            '古い登録データがない場合は、旧登録データを新登録データにコピー
            regDataNew = regDataOld
            Call RegSave()
        Else
            '古い登録データがある場合には、新登録データにコピー
            '古い登録データを新データに置き換え
            regDataNew = regDataOld
        End If

        'ワードの設定と同じ翻訳作業に利用する言語の設定(追加)
        UseLanguage = GetTranslateType()

        ' The saved direction row is read before any table exists. It is checked against
        ' L_Select_Num only after the Select Case below has set that count.
        nCJ_JCSel = regDataNew.nCJJC_Sel

        ' Stored in the global WordAppName. The ribbon label below comes from COMJB7_Lib.GetTitle
        ' instead, which is a separate call.
        WordAppName = GetTitle()

        'リボンタイトルの設定
        Me.COMJB7Addin.Label = COMJB7_Lib.GetTitle

        ' Each value picks a fixed set of direction pairs. For 1 to 15 the value acts like a sum
        ' of flags: 1 adds English, 2 adds simplified Chinese, 4 adds traditional Chinese and 8
        ' adds Korean, each paired with Japanese in both directions, in that order. For example, 5
        ' = 1 + 4 gives the English rows, then the traditional rows, so L_Select_Num is 4. Values
        ' 16 and 17 are Korean-centred sets. Any other value matches no arm, so the tables and
        ' L_Select_Num keep what they held before.
        Select Case UseLanguage
            ' Every arm writes rows 1 to L_Select_Num of all five tables, one direction per row,
            ' with the reverse direction always on the next row.
            Case 1
                L_Select_Num = 2
                ' Each code sits beside its label: "35" is on the 英語→日本語 row and "53" on its
                ' reverse, so a reversed direction carries the same two digits swapped.
                L_Select(1) = "35" : L_Select(2) = "53"
                L_Select_Str(1) = "英語→日本語" : L_Select_Str(2) = "日本語→英語"
                ' Column 1 holds the font of the target language and column 2 the font of the
                ' source. Row 1 (英語→日本語) therefore gets szSJISFont then szEnglishFont, and row 2
                ' gets the same two fonts swapped.
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                ' The language IDs follow the same column order as the fonts, so each pair is
                ' swapped between a direction and its reverse.
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                ' The suffixes name the direction in label order, so "_EJ" pairs with 英語→日本語 and
                ' "_JE" with 日本語→英語.
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"

            Case 2
                L_Select_Num = 2
                L_Select(1) = "15" : L_Select(2) = "51"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H804
                L_Select_LangID(2, 1) = &H804 : L_Select_LangID(2, 2) = &H411
                L_Select_LangExt(1) = "_CSJ" : L_Select_LangExt(2) = "_JCS"

            Case 3
                ' The English rows take positions 1 and 2 and the simplified Chinese rows take 3
                ' and 4, which matches the order in which case 1 and case 2 list them.
                L_Select_Num = 4
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "15" : L_Select(4) = "51"
                ' The trailing spaces belong to the label strings, so they are carried into the
                ' button label. Their length differs from set to set, as case 9 shows with shorter
                ' padding for the same text.
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語" : L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H804
                L_Select_LangID(4, 1) = &H804 : L_Select_LangID(4, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ" : L_Select_LangExt(4) = "_JCS"

            ' Same layout as case 2, with szBIG5Font and the "_CTJ"/"_JCT" suffixes in place of
            ' the simplified Chinese entries.
            Case 4
                L_Select_Num = 2
                L_Select(1) = "25" : L_Select(2) = "52"
                L_Select_Str(1) = "中国語(繁)→日本語" : L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H404
                L_Select_LangID(2, 1) = &H404 : L_Select_LangID(2, 2) = &H411
                L_Select_LangExt(1) = "_CTJ" : L_Select_LangExt(2) = "_JCT"

            Case 5
                L_Select_Num = 4
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "25" : L_Select(4) = "52"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語" : L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H404
                L_Select_LangID(4, 1) = &H404 : L_Select_LangID(4, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ" : L_Select_LangExt(4) = "_JCT"

            Case 6
                L_Select_Num = 4
                L_Select(1) = "15" : L_Select(2) = "51" : L_Select(3) = "25" : L_Select(4) = "52"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語" : L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H804
                L_Select_LangID(2, 1) = &H804 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H404
                L_Select_LangID(4, 1) = &H404 : L_Select_LangID(4, 2) = &H411
                L_Select_LangExt(1) = "_CSJ" : L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ" : L_Select_LangExt(4) = "_JCT"

            Case 7
                ' Six rows in the order English, simplified Chinese, traditional Chinese. A saved
                ' row of 5 or 6 from this set only stays valid under sets that also have six or
                ' more rows.
                L_Select_Num = 6
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "15" : L_Select(4) = "51" : L_Select(5) = "25" : L_Select(6) = "52"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        " : L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)" : L_Select_Str(5) = "中国語(繁)→日本語" : L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont : L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font : L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H804
                L_Select_LangID(4, 1) = &H804 : L_Select_LangID(4, 2) = &H411
                L_Select_LangID(5, 1) = &H411 : L_Select_LangID(5, 2) = &H404
                L_Select_LangID(6, 1) = &H404 : L_Select_LangID(6, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ" : L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ" : L_Select_LangExt(6) = "_JCT"

            Case 8
                ' Korean alone; the flag sets 9 to 15 below add its two rows after the Chinese and
                ' English rows.
                L_Select_Num = 2
                L_Select(1) = "45" : L_Select(2) = "54"
                L_Select_Str(1) = "韓国語→日本語" : L_Select_Str(2) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H412
                L_Select_LangID(2, 1) = &H412 : L_Select_LangID(2, 2) = &H411
                L_Select_LangExt(1) = "_KJ" : L_Select_LangExt(2) = "_JK"

            Case 9
                L_Select_Num = 4
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "45" : L_Select(4) = "54"
                L_Select_Str(1) = "英語→日本語   " : L_Select_Str(2) = "日本語→英語   "
                L_Select_Str(3) = "韓国語→日本語" : L_Select_Str(4) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H412
                L_Select_LangID(4, 1) = &H412 : L_Select_LangID(4, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_KJ" : L_Select_LangExt(4) = "_JK"

            Case 10
                L_Select_Num = 4
                L_Select(1) = "15" : L_Select(2) = "51" : L_Select(3) = "45" : L_Select(4) = "54"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "韓国語→日本語     " : L_Select_Str(4) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H804
                L_Select_LangID(2, 1) = &H804 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H412
                L_Select_LangID(4, 1) = &H412 : L_Select_LangID(4, 2) = &H411
                L_Select_LangExt(1) = "_CSJ" : L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_KJ" : L_Select_LangExt(4) = "_JK"

            Case 11
                L_Select_Num = 6
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "15" : L_Select(4) = "51" : L_Select(5) = "45" : L_Select(6) = "54"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        " : L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)" : L_Select_Str(5) = "韓国語→日本語     " : L_Select_Str(6) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont : L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont : L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H804
                L_Select_LangID(4, 1) = &H804 : L_Select_LangID(4, 2) = &H411
                L_Select_LangID(5, 1) = &H411 : L_Select_LangID(5, 2) = &H412
                L_Select_LangID(6, 1) = &H412 : L_Select_LangID(6, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ" : L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_KJ" : L_Select_LangExt(6) = "_JK"

            Case 12
                L_Select_Num = 4
                L_Select(1) = "25" : L_Select(2) = "52" : L_Select(3) = "45" : L_Select(4) = "54"
                L_Select_Str(1) = "中国語(繁)→日本語" : L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Str(3) = "韓国語→日本語     " : L_Select_Str(4) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H404
                L_Select_LangID(2, 1) = &H404 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H412
                L_Select_LangID(4, 1) = &H412 : L_Select_LangID(4, 2) = &H411
                L_Select_LangExt(1) = "_CTJ" : L_Select_LangExt(2) = "_JCT"
                L_Select_LangExt(3) = "_KJ" : L_Select_LangExt(4) = "_JK"

            Case 13
                L_Select_Num = 6
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "25" : L_Select(4) = "52" : L_Select(5) = "45" : L_Select(6) = "54"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        " : L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)" : L_Select_Str(5) = "韓国語→日本語     " : L_Select_Str(6) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont : L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont : L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H404
                L_Select_LangID(4, 1) = &H404 : L_Select_LangID(4, 2) = &H411
                L_Select_LangID(5, 1) = &H411 : L_Select_LangID(5, 2) = &H412
                L_Select_LangID(6, 1) = &H412 : L_Select_LangID(6, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CTJ" : L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ" : L_Select_LangExt(6) = "_JK"

            Case 14
                L_Select_Num = 6
                L_Select(1) = "15" : L_Select(2) = "51" : L_Select(3) = "25" : L_Select(4) = "52" : L_Select(5) = "45" : L_Select(6) = "54"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)" : L_Select_Str(3) = "中国語(繁)→日本語"
                L_Select_Str(4) = "日本語→中国語(繁)" : L_Select_Str(5) = "韓国語→日本語     " : L_Select_Str(6) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont : L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont : L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H804
                L_Select_LangID(2, 1) = &H804 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H404
                L_Select_LangID(4, 1) = &H404 : L_Select_LangID(4, 2) = &H411
                L_Select_LangID(5, 1) = &H411 : L_Select_LangID(5, 2) = &H412
                L_Select_LangID(6, 1) = &H412 : L_Select_LangID(6, 2) = &H411
                L_Select_LangExt(1) = "_CSJ" : L_Select_LangExt(2) = "_JCS"
                L_Select_LangExt(3) = "_CTJ" : L_Select_LangExt(4) = "_JCT"
                L_Select_LangExt(5) = "_KJ" : L_Select_LangExt(6) = "_JK"

            Case 15
                ' The full flag set. Its eight rows are the most any arm produces, so the tables
                ' must hold at least index 8.
                L_Select_Num = 8
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "15" : L_Select(4) = "51" : L_Select(5) = "25" : L_Select(6) = "52" : L_Select(7) = "45" : L_Select(8) = "54"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        " : L_Select_Str(3) = "中国語(簡)→日本語"
                L_Select_Str(4) = "日本語→中国語(簡)" : L_Select_Str(5) = "中国語(繁)→日本語" : L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Str(7) = "韓国語→日本語     " : L_Select_Str(8) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont : L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont : L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_Font(5, 1) = regDataNew.szSJISFont : L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font : L_Select_Font(6, 2) = regDataNew.szSJISFont
                L_Select_Font(7, 1) = regDataNew.szSJISFont : L_Select_Font(7, 2) = regDataNew.szKoreanFont
                L_Select_Font(8, 1) = regDataNew.szKoreanFont : L_Select_Font(8, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H409
                L_Select_LangID(2, 1) = &H409 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H411 : L_Select_LangID(3, 2) = &H804
                L_Select_LangID(4, 1) = &H804 : L_Select_LangID(4, 2) = &H411
                L_Select_LangID(5, 1) = &H411 : L_Select_LangID(5, 2) = &H404
                L_Select_LangID(6, 1) = &H404 : L_Select_LangID(6, 2) = &H411
                L_Select_LangID(7, 1) = &H411 : L_Select_LangID(7, 2) = &H412
                L_Select_LangID(8, 1) = &H412 : L_Select_LangID(8, 2) = &H411
                L_Select_LangExt(1) = "_EJ" : L_Select_LangExt(2) = "_JE"
                L_Select_LangExt(3) = "_CSJ" : L_Select_LangExt(4) = "_JCS"
                L_Select_LangExt(5) = "_CTJ" : L_Select_LangExt(6) = "_JCT"
                L_Select_LangExt(7) = "_KJ" : L_Select_LangExt(8) = "_JK"

            ' Outside the flag pattern. Rows 3 and 4 pair Korean with simplified Chinese, so
            ' neither font column holds szSJISFont: the target column gets szGBFont for 韓国語→中国語(簡)
            ' and szKoreanFont for the reverse.
            Case 16
                L_Select_Num = 4
                L_Select(1) = "45" : L_Select(2) = "54" : L_Select(3) = "41" : L_Select(4) = "14"
                L_Select_Str(1) = "韓国語→日本語     " : L_Select_Str(2) = "日本語→韓国語     "
                L_Select_Str(3) = "韓国語→中国語(簡)" : L_Select_Str(4) = "中国語(簡)→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                ' Row 3 translates Korean into simplified Chinese, so column 1 (target) is
                ' szGBFont and column 2 (source) is szKoreanFont, following the same rule as the
                ' Japanese rows.
                L_Select_Font(3, 1) = regDataNew.szGBFont : L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont : L_Select_Font(4, 2) = regDataNew.szGBFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H412
                L_Select_LangID(2, 1) = &H412 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H804 : L_Select_LangID(3, 2) = &H412
                L_Select_LangID(4, 1) = &H412 : L_Select_LangID(4, 2) = &H804
                L_Select_LangExt(1) = "_KJ" : L_Select_LangExt(2) = "_JK"
                L_Select_LangExt(3) = "_KCS" : L_Select_LangExt(4) = "_CSK"

            ' Extends case 16 with a Korean–English pair on rows 5 and 6, coded "43"/"34" with
            ' suffixes "_KE"/"_EK".
            Case 17
                L_Select_Num = 6
                L_Select(1) = "45" : L_Select(2) = "54" : L_Select(3) = "41" : L_Select(4) = "14" : L_Select(5) = "43" : L_Select(6) = "34"
                L_Select_Str(1) = "韓国語→日本語     " : L_Select_Str(2) = "日本語→韓国語     "
                L_Select_Str(3) = "韓国語→中国語(簡)" : L_Select_Str(4) = "中国語(簡)→韓国語"
                L_Select_Str(5) = "韓国語→英語        " : L_Select_Str(6) = "英語→韓国語        "
                L_Select_Font(1, 1) = regDataNew.szSJISFont : L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont : L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szGBFont : L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont : L_Select_Font(4, 2) = regDataNew.szGBFont
                L_Select_Font(5, 1) = regDataNew.szEnglishFont : L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont : L_Select_Font(6, 2) = regDataNew.szEnglishFont
                L_Select_LangID(1, 1) = &H411 : L_Select_LangID(1, 2) = &H412
                L_Select_LangID(2, 1) = &H412 : L_Select_LangID(2, 2) = &H411
                L_Select_LangID(3, 1) = &H804 : L_Select_LangID(3, 2) = &H412
                L_Select_LangID(4, 1) = &H412 : L_Select_LangID(4, 2) = &H804
                L_Select_LangID(5, 1) = &H409 : L_Select_LangID(5, 2) = &H412
                L_Select_LangID(6, 1) = &H412 : L_Select_LangID(6, 2) = &H409
                L_Select_LangExt(1) = "_KJ" : L_Select_LangExt(2) = "_JK"
                L_Select_LangExt(3) = "_KCS" : L_Select_LangExt(4) = "_CSK"
                L_Select_LangExt(5) = "_KE" : L_Select_LangExt(6) = "_EK"

        End Select

        ' A saved selection can exceed the current set. For example, 6 saved under a six-direction
        ' set becomes invalid when only 2 directions remain, so it falls back to row 1, and
        ' regDataNew, which the jobs and the engine read, takes the same row.
        If nCJ_JCSel < 1 Or nCJ_JCSel > L_Select_Num Then
            nCJ_JCSel = 1
        End If
        regDataNew.nCJJC_Sel = nCJ_JCSel

        ' The button shows the label text of the active row, padding included, so it always
        ' matches the row that regDataNew now holds.
        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)

        ' This write happens only when every step above completed without error.
        Call JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\WORD")

' Reached both after a normal finish and after an error, so reaching it does not show that the
' tables were fully built.
L0:
    End Sub

    ''' <summary>
    ''' Lets the user choose another direction from COMJB7_TMSel. The active row changes only when
    ''' the dialog returns OK; Cancel leaves nCJ_JCSel, regDataNew and the label untouched.
    ''' </summary>
    Private Sub TransMethodBtn_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransMethodBtn.Click
        On Error GoTo L0

        Dim TransMethodDlg = New COMJB7_TMSel
        ' ShowDialog blocks until the dialog closes, so DialogResult and the list selection are
        ' read only after the user has finished.
        TransMethodDlg.ShowDialog()
        If TransMethodDlg.DialogResult = DialogResult.OK Then
            ' The list position is 0-based while the L_Select tables are 1-based, so position 0
            ' maps to row 1 and position 3 to row 4. Nothing is written to the registry here; only
            ' regDataNew and the label change.
            nCJ_JCSel = TransMethodDlg.TMListBox.SelectedIndex + 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)
        End If
        ' If any line above raises, the handler jumps to L0 and this Dispose is skipped for that
        ' dialog.
        TransMethodDlg.Dispose()
        TransMethodDlg = Nothing
L0:
    End Sub

    ''' <summary>
    ''' Opens the settings dialog modally. Its result is not read here, so any changes it makes
    ''' reach the ribbon only through the dialog's own code.
    ''' </summary>
    Private Sub EnvSettingBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles EnvSettingBTN.Click
        On Error GoTo L0

        Dim EnvSetDlg = New COMJB7EnvDialog
        EnvSetDlg.ShowDialog()
        ' As in the method handler, an error in ShowDialog jumps past this Dispose.
        EnvSetDlg.Dispose()
L0:
    End Sub

    ''' <summary>
    ''' Hands the translation of the current selection to COMJB7_SelTrans.Main. Any error it raises
    ''' is swallowed at L0, so the click ends silently.
    ''' </summary>
    Private Sub SelTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles SelTransBTN.Click
        On Error GoTo L0

        Call WordMIVAREX_2013.COMJB7_SelTrans.Main()

L0:
    End Sub

    ''' <summary>
    ''' Runs the whole-document translation. Unlike the other handlers it uses structured handling,
    ''' and the Catch names only FileNotFoundException.
    ''' </summary>
    Private Sub ALLTransBTN_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ALLTransBTN.Click
        Try
            ' A FileNotFoundException from Main is caught and ignored. Any other exception type is
            ' not caught here and leaves the click handler.
            Call WordMIVAREX_2013.COMJB7_AllTrans.Main()
        Catch fe As System.IO.FileNotFoundException

        End Try
    End Sub
End Class
