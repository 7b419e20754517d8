' Runs the add-in's ribbon. On load it calls JSWordStart, loads the stored settings or creates
' them, and fills the 1-based direction tables from the translation type. On close it saves the
' settings and calls JSWordEnd. The direction button shows the label of the selected table entry,
' and its dialog updates nCJ_JCSel and regDataNew together. The other buttons pass control to
' book, sheet and selection translation or to dictionary and translation-memory import and export.
' An error in any handler ends it without a message from this class.
Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' The settings and tables this class uses (regDataNew, nCJ_JCSel, UseLanguage and the L_Select
''' arrays) are not members of it. The load handler fills them and the buttons read them. Entry n of
''' L_Select, L_Select_Str, L_Select_Font and L_Select_LangID describes one direction. The load
''' handler sets entries 1 to L_Select_Num for the current type.
''' </summary>
Public Class Excel2013JB7Ribbon

    '---------------------------------------------------------
    '   終了処理 
    '---------------------------------------------------------
    Private Sub Excel2013JB7Ribbon_Close(sender As Object, e As System.EventArgs) Handles MyBase.Close
        ' Any error jumps to the empty label at the end, so if RegSave raises an error, JSWordEnd
        ' is not called.
        On Error GoTo ErrorHandle

        Call RegSave()
        Call JSWordEnd()

ErrorHandle:
    End Sub


    '----------------------------------------------------------------------------
    '   ロード・イベント
    '----------------------------------------------------------------------------
    Private Sub Excel2013JB7Ribbon_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load
        '-----------------------------------------------------
        '   初期化処理
        '-----------------------------------------------------
        Dim fRet As Boolean

        ' From here any error ends the load at once. Tables not yet reached keep their earlier
        ' contents, and the button label is not set.
        On Error GoTo ErrorHandle

        ' The flag on JB7TransCJBook is cleared on each load, before any button on this ribbon can
        ' start a translation.
        JB7TransCJBook.bBatch = False  ''バッチ処理中ではない
        Call JSWordStart()
        ' RegLoad returns False when it cannot load. In that case RegInit runs, regDataNew is
        ' taken from regDataOld, and RegSave is called right away instead of waiting for close.
        fRet = RegLoad()    '登録情報ロード
        If fRet = False Then
            Call RegInit()
            regDataNew = regDataOld
            Call RegSave()
        Else
            ' Both branches end with regDataNew copied from regDataOld. From here on, this class
            ' reads and writes only regDataNew.
            regDataNew = regDataOld
        End If
        ' The type picks one branch of the Select Case below. A value outside 1 to 17 matches no
        ' branch, so the tables and L_Select_Num keep whatever they held before.
        UseLanguage = GetTranslateType() ''翻訳タイプ
        ' The saved index is taken as it is and checked only after the tables are built, because
        ' its upper limit, L_Select_Num, depends on the type.
        nCJ_JCSel = regDataNew.nCJJC_Sel    ''前回翻訳方向選択

        ' GetTitle is called twice: once for ExcelAppName and once for the label of COMJB7Addin.
        ExcelAppName = GetTitle()   ''タイトル
        COMJB7Addin.Label = GetTitle()

        '翻訳方向の選択
        Select Case UseLanguage
            ' For entry n, L_Select(n) is a two-digit code and L_Select_Str(n) is the button
            ' label. Column 1 of L_Select_Font and L_Select_LangID belongs to the label's target
            ' language and column 2 to its source. Example: entry 1 here, 英語→日本語, has code "35",
            ' szSJISFont with 1041 in column 1, and szEnglishFont with 1033 in column 2. In every
            ' branch each font comes with the same ID: szSJISFont 1041, szEnglishFont 1033,
            ' szGBFont 2052, szBIG5Font 1028, szKoreanFont 1042.
            Case 1
                L_Select_Num = 2
                L_Select(1) = "35" : L_Select(2) = "53"
                L_Select_Str(1) = "英語→日本語" : L_Select_Str(2) = "日本語→英語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
            ' In types 1 to 15, each language is paired with Japanese as two entries: first the
            ' language to Japanese, then the reverse. The code digits swap between the two, here
            ' "15" then "51", and the two columns of the font and ID tables swap the same way.
            Case 2
                L_Select_Num = 2
                L_Select(1) = "15" : L_Select(2) = "51"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052 : L_Select_LangID(2, 2) = 1041
            ' Types 1, 2, 4 and 8 each hold one pair. Types 3, 5, 6, 7 and 9 to 15 are sums of
            ' these, and they list the pairs in the order 1, 2, 4, 8. Example: type 3 = 1 + 2, so
            ' the English entries of type 1 become entries 1 and 2, the simplified Chinese entries
            ' of type 2 become entries 3 and 4, and L_Select_Num is 4.
            Case 3
                L_Select_Num = 4
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "15" : L_Select(4) = "51"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        " : L_Select_Str(3) = "中国語(簡)→日本語" : L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052 : L_Select_LangID(4, 2) = 1041
            ' Type 4 holds the traditional Chinese pair. In the sums it comes after the English
            ' and simplified Chinese pairs: third and fourth in types 5 and 6, fifth and sixth in
            ' type 7.
            Case 4
                L_Select_Num = 2
                L_Select(1) = "25" : L_Select(2) = "52"
                L_Select_Str(1) = "中国語(繁)→日本語" : L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1028
                L_Select_LangID(2, 1) = 1028 : L_Select_LangID(2, 2) = 1041
            Case 5
                L_Select_Num = 4
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "25" : L_Select(4) = "52"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        " : L_Select_Str(3) = "中国語(繁)→日本語" : L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028 : L_Select_LangID(4, 2) = 1041
            Case 6
                L_Select_Num = 4
                L_Select(1) = "15" : L_Select(2) = "51" : L_Select(3) = "25" : L_Select(4) = "52"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)" : L_Select_Str(3) = "中国語(繁)→日本語" : L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028 : L_Select_LangID(4, 2) = 1041
            ' Type 7 = 1 + 2 + 4 is the first branch with three pairs, so it fills six entries.
            Case 7
                L_Select_Num = 6
                L_Select(1) = "35" : L_Select(2) = "53"
                L_Select(3) = "15" : L_Select(4) = "51"
                L_Select(5) = "25" : L_Select(6) = "52"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語" : L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語" : L_Select_Str(6) = "日本語→中国語(繁)"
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
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052 : L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041 : L_Select_LangID(5, 2) = 1028
                L_Select_LangID(6, 1) = 1028 : L_Select_LangID(6, 2) = 1041
            ' Type 8 holds the Korean pair. In every sum from 9 to 15 it comes last, after the
            ' English and Chinese pairs.
            Case 8
                L_Select_Num = 2
                L_Select(1) = "45" : L_Select(2) = "54"
                L_Select_Str(1) = "韓国語→日本語" : L_Select_Str(2) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1042
                L_Select_LangID(2, 1) = 1042 : L_Select_LangID(2, 2) = 1041
            ' The same direction's label is padded differently from type to type: 英語→日本語 has no
            ' trailing spaces in type 1, three in type 9 and eight in types 3, 5, 7, 11, 13 and
            ' 15. So label text cannot be compared across types.
            Case 9
                L_Select_Num = 4
                L_Select(1) = "35" : L_Select(2) = "53" : L_Select(3) = "45" : L_Select(4) = "54"
                L_Select_Str(1) = "英語→日本語   " : L_Select_Str(2) = "日本語→英語   " : L_Select_Str(3) = "韓国語→日本語" : L_Select_Str(4) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042 : L_Select_LangID(4, 2) = 1041
            Case 10
                L_Select_Num = 4
                L_Select(1) = "15" : L_Select(2) = "51" : L_Select(3) = "45" : L_Select(4) = "54"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)" : L_Select_Str(3) = "韓国語→日本語     " : L_Select_Str(4) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042 : L_Select_LangID(4, 2) = 1041
            Case 11
                L_Select_Num = 6
                L_Select(1) = "35" : L_Select(2) = "53"
                L_Select(3) = "15" : L_Select(4) = "51"
                L_Select(5) = "45" : L_Select(6) = "54"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語" : L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "韓国語→日本語     " : L_Select_Str(6) = "日本語→韓国語     "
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
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052 : L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041 : L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042 : L_Select_LangID(6, 2) = 1041
            Case 12
                L_Select_Num = 4
                L_Select(1) = "25" : L_Select(2) = "52"
                L_Select(3) = "45" : L_Select(4) = "54"
                L_Select_Str(1) = "中国語(繁)→日本語" : L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Str(3) = "韓国語→日本語     " : L_Select_Str(4) = "日本語→韓国語     "
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1028
                L_Select_LangID(2, 1) = 1028 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042 : L_Select_LangID(4, 2) = 1041
            Case 13
                L_Select_Num = 6
                L_Select(1) = "35" : L_Select(2) = "53"
                L_Select(3) = "25" : L_Select(4) = "52"
                L_Select(5) = "45" : L_Select(6) = "54"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(繁)→日本語" : L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     " : L_Select_Str(6) = "日本語→韓国語     "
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
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028 : L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041 : L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042 : L_Select_LangID(6, 2) = 1041
            Case 14
                L_Select_Num = 6
                L_Select(1) = "15" : L_Select(2) = "51"
                L_Select(3) = "25" : L_Select(4) = "52"
                L_Select(5) = "45" : L_Select(6) = "54"
                L_Select_Str(1) = "中国語(簡)→日本語" : L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Str(3) = "中国語(繁)→日本語" : L_Select_Str(4) = "日本語→中国語(繁)"
                L_Select_Str(5) = "韓国語→日本語     " : L_Select_Str(6) = "日本語→韓国語     "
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
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028 : L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041 : L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042 : L_Select_LangID(6, 2) = 1041
            ' Type 15 = 1 + 2 + 4 + 8 holds all four pairs in eight entries. It is the longest
            ' list among types 1 to 15, so every table must accept index 8.
            Case 15
                L_Select_Num = 8
                L_Select(1) = "35" : L_Select(2) = "53"
                L_Select(3) = "15" : L_Select(4) = "51"
                L_Select(5) = "25" : L_Select(6) = "52"
                L_Select(7) = "45" : L_Select(8) = "54"
                L_Select_Str(1) = "英語→日本語        " : L_Select_Str(2) = "日本語→英語        "
                L_Select_Str(3) = "中国語(簡)→日本語" : L_Select_Str(4) = "日本語→中国語(簡)"
                L_Select_Str(5) = "中国語(繁)→日本語" : L_Select_Str(6) = "日本語→中国語(繁)"
                L_Select_Str(7) = "韓国語→日本語     " : L_Select_Str(8) = "日本語→韓国語     "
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
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041 : L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052 : L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041 : L_Select_LangID(5, 2) = 1028
                L_Select_LangID(6, 1) = 1028 : L_Select_LangID(6, 2) = 1041
                L_Select_LangID(7, 1) = 1041 : L_Select_LangID(7, 2) = 1042
                L_Select_LangID(8, 1) = 1042 : L_Select_LangID(8, 2) = 1041
            ' Types 16 and 17 break the sum pattern. They pair Korean with other languages, and
            ' from entry 3 on the entries do not involve Japanese, so column 1 is not always
            ' szSJISFont. Entry 3, 韓国語→中国語(簡), has code "41", the target's szGBFont and 2052 in
            ' column 1, and the source's szKoreanFont and 1042 in column 2.
            Case 16
                L_Select_Num = 4
                L_Select(1) = "45" : L_Select(2) = "54"
                L_Select(3) = "41" : L_Select(4) = "14"
                L_Select_Str(1) = "韓国語→日本語     " : L_Select_Str(2) = "日本語→韓国語     "
                L_Select_Str(3) = "韓国語→中国語(簡)" : L_Select_Str(4) = "中国語(簡)→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_Font(3, 1) = regDataNew.szGBFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szGBFont
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1042
                L_Select_LangID(2, 1) = 1042 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 2052 : L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042 : L_Select_LangID(4, 2) = 2052
            ' Type 17 is type 16 plus the Korean and English pair as entries 5 and 6, with codes
            ' "43" and "34" and szEnglishFont with 1033 on the English side.
            Case 17
                L_Select_Num = 6
                L_Select(1) = "45" : L_Select(2) = "54"
                L_Select(3) = "41" : L_Select(4) = "14"
                L_Select(5) = "43" : L_Select(6) = "34"
                L_Select_Str(1) = "韓国語→日本語     " : L_Select_Str(2) = "日本語→韓国語     "
                L_Select_Str(3) = "韓国語→中国語(簡)" : L_Select_Str(4) = "中国語(簡)→韓国語"
                L_Select_Str(5) = "韓国語→英語        " : L_Select_Str(6) = "英語→韓国語        "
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
                L_Select_LangID(1, 1) = 1041 : L_Select_LangID(1, 2) = 1042
                L_Select_LangID(2, 1) = 1042 : L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 2052 : L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042 : L_Select_LangID(4, 2) = 2052
                L_Select_LangID(5, 1) = 1033 : L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042 : L_Select_LangID(6, 2) = 1033
        End Select
        ' A saved index beyond the current list falls back to the first entry. Example: 5 was
        ' saved, but type 1 offers only 2 entries, so entry 1 is used, and regDataNew, which the
        ' jobs and the engine read, takes the same entry.
        If nCJ_JCSel > L_Select_Num Then nCJ_JCSel = 1
        regDataNew.nCJJC_Sel = nCJ_JCSel
        ' The label comes from the same table entry that nCJ_JCSel selects. Example: with type 1
        ' and a saved index of 2, the button reads 日本語→英語.
        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)

        ' Written last, so the flag is set only when the whole setup above ran without error.
        Call JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\EXCEL")
        Exit Sub

ErrorHandle:
    End Sub

    '============================================================================
    '   翻訳メニュー
    '============================================================================
    Private Sub TransMethodBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles TransMethodBtn.Click
        ' A new dialog is created on each click and disposed after it closes. ShowDialog blocks
        ' until the user closes it.
        Dim TM_SelDialog As COMJB7_TMSel

        On Error GoTo ErrorHandle

        TM_SelDialog = New COMJB7_TMSel
        TM_SelDialog.ShowDialog()
        ' Cancel, or closing the dialog any other way, leaves nCJ_JCSel, regDataNew and the button
        ' label as they were.
        If TM_SelDialog.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The list box counts from 0 and the tables count from 1, so the selected index is
            ' shifted by one. Example: the third row has index 2 and selects entry 3. The index,
            ' regDataNew and the label are updated together, in the same way as at the end of the
            ' load handler.
            nCJ_JCSel = TM_SelDialog.TMListBox.SelectedIndex + 1
            regDataNew.nCJJC_Sel = nCJ_JCSel
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)
        End If
        TM_SelDialog.Dispose()
ErrorHandle:
    End Sub

    '---------------------------------------------------------
    '   環境設定 
    '---------------------------------------------------------
    Private Sub EnvSettingBTN_New_Click(sender As Object, e As RibbonControlEventArgs) Handles EnvSettingBTN_New.Click
        ' The dialog is modal, and its result is not read here. Nothing on the ribbon changes
        ' after it closes.
        Dim fDialog As COMJB7EnvDialog
        On Error GoTo ErrorHandle

        fDialog = New COMJB7EnvDialog
        fDialog.ShowDialog()
        fDialog.Dispose()

ErrorHandle:
    End Sub

    '---------------------------------------------------------
    '   ユーザ辞書に書き出し
    '---------------------------------------------------------
    Private Sub WriteUserDicBtn_Click(sender As Object, e As RibbonControlEventArgs) Handles WriteUserDicBtn.Click
        ' Errors from reading the active sheet or from either export handler are caught and
        ' dropped, so the button simply does nothing.
        Try
            ' If the active sheet cannot be cast to a Worksheet, CType throws, and the click ends
            ' in the empty Catch.
            Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = CType(oExcel.ActiveWindow.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            ' The export runs only when the used range starts in column A. In any other case the
            ' click does nothing.
            If oSheet.UsedRange.Column = 1 Then
                ' A used range exactly four columns wide picks Handler_4, and any other width
                ' picks Handler_2. Example: data in A1:D20 starts at column 1 and is 4 columns
                ' wide, so Handler_4 runs. A1:C20 is 3 columns wide, so Handler_2 runs. B1:E20
                ' starts at column 2, so nothing runs.
                If oSheet.UsedRange.Columns.Count = 4 Then
                    MIVAREX_ExportUserDic.Handler_4()
                Else
                    MIVAREX_ExportUserDic.Handler_2()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   ユーザ辞書から読み込み
    '---------------------------------------------------------
    Private Sub ReadUserDic_Click(sender As Object, e As RibbonControlEventArgs) Handles ReadUserDic.Click
        Try
            ' Unlike the export above, no check of the active sheet is made here before Handler is
            ' called.
            MIVAREX_ImportUserDic.Handler()
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳メモリ辞書に書き出し(簡体字)
    '---------------------------------------------------------
    Private Sub TM_WriteSCDic_Click(sender As Object, e As RibbonControlEventArgs) Handles TM_WriteSCDic.Click
        Try
            ' RunExport receives 0 from the simplified Chinese button and 1 from the traditional
            ' Chinese button. The two import buttons below use the same 0 and 1.
            MIVAREX_ExportTMDic.RunExport(0)
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳メモリ辞書に書き出し(繁体字)
    '---------------------------------------------------------
    Private Sub TM_WriteTCDic_Click(sender As Object, e As RibbonControlEventArgs) Handles TM_WriteTCDic.Click
        Try
            ' Same export as the simplified Chinese button, but with argument 1 for traditional
            ' Chinese.
            MIVAREX_ExportTMDic.RunExport(1)
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳メモリ辞書から読み込み(簡体字)
    '---------------------------------------------------------
    Private Sub TM_ReadSCDic_Click(sender As Object, e As RibbonControlEventArgs) Handles TM_ReadSCDic.Click
        Try
            ' RunImport receives the same 0 for simplified Chinese as RunExport.
            MIVAREX_ImportTMDic.RunImport(0)
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳メモリ辞書から読み込み(繁体字)
    '---------------------------------------------------------
    Private Sub TM_ReadTCDic_Click(sender As Object, e As RibbonControlEventArgs) Handles TM_ReadTCDic.Click
        Try
            ' Argument 1, as in TM_WriteTCDic_Click, is used for traditional Chinese.
            MIVAREX_ImportTMDic.RunImport(1)
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳アドイン呼び出し処理(ブック)
    '---------------------------------------------------------
    Private Sub ALLTransBTN_New_Click(sender As Object, e As RibbonControlEventArgs) Handles ALLTransBTN_New.Click
        Try
            ' Handler takes no arguments, so this call does not pass in the direction chosen on
            ' the ribbon.
            JB7TransCJBook.Handler()
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳アドイン呼び出し処理(シート)
    '---------------------------------------------------------
    Private Sub SheetTransBTN_New_Click(sender As Object, e As RibbonControlEventArgs) Handles SheetTransBTN_New.Click
        Try
            ' The sheet translation is called the same way as the book translation, with any error
            ' dropped.
            JB7TransCJSheet.Handler()
        Catch ex As Exception
        End Try
    End Sub

    '---------------------------------------------------------
    '   翻訳アドイン呼び出し処理(選択範囲)
    '---------------------------------------------------------
    Private Sub PartTransBTN_New_Click(sender As Object, e As RibbonControlEventArgs) Handles PartTransBTN_New.Click
        Try
            ' The selection translation also gets no arguments from here, and any error it raises
            ' is swallowed by the empty Catch.
            JB7TransCJSel.Handler()
        Catch ex As Exception
        End Try
    End Sub
End Class
