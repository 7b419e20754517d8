Imports Microsoft.Office.Interop

''' <summary>
''' Ribbon shown on Excel workbooks. Load builds the translation-direction tables for the product's
''' language set and restores the chosen direction, and Close saves settings. Each button passes its
''' work to a translation or dictionary handler.
''' </summary>
Public Class Excel2010JB7Ribbon
    Inherits Microsoft.Office.Tools.Ribbon.OfficeRibbon

    ''' <summary>
    ''' Saves settings first, then runs JSWordEnd. Under On Error GoTo, an error in RegSave skips
    ''' JSWordEnd, and no error reaches Excel.
    ''' </summary>
    Private Sub Excel2010JSV8Ribbon_Close(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Close
        On Error GoTo EndSub
        RegSave()
        JSWordEnd()
EndSub:
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order. JSWordStart runs, settings are loaded or created, the language
    ''' set and title are read, the tables are filled from regDataNew fonts, the saved direction is
    ''' clamped and shown, and a registry marker is written last. regDataNew must hold the settings
    ''' before the Select Case, because every font entry is read from it.
    ''' </summary>
    Private Sub Excel2010JSV8Ribbon_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load
        ' Any error from here jumps to EndSub and silently abandons the rest of loading. The
        ' tables may then stay unfilled, and TransMethodBtn keeps its designer label.
        On Error GoTo EndSub

        bBatch = False

        ' Paired with JSWordEnd in the Close handler.
        JSWordStart()
        ' Both branches go on to read regDataOld, so whatever RegLoad or RegInit leaves there
        ' becomes the working copy. The Boolean result only chooses the branch.
        Dim registryOK As Boolean = RegLoad()
        '初回起動
        If (registryOK = False) Then
            ' RegLoad returning False is treated as first start. Defaults are set up, copied into
            ' regDataNew and saved at once rather than only at Close.
            RegInit()
            ' RegInit has to come first so that this assignment takes its defaults. RegSave comes
            ' after it, so a first start saves the new settings even if the Close handler never
            ' completes.
            regDataNew = regDataOld
            RegSave()
        Else
            ' Both branches end with regDataNew taken from regDataOld. From here on, the fonts and
            ' the starting direction come from regDataNew only.
            regDataNew = regDataOld '環境設定ダイヤログでいじっても大丈夫なように
        End If

        ' Only 1 to 17 are handled below. Any other value matches no case and leaves the tables as
        ' they were.
        UseLanguage = GetTranslateType()
        ' nCJ_JCSel is read before the tables exist. It can only be checked against L_Select_Num
        ' after the Select Case, because the entry count depends on UseLanguage.
        nCJ_JCSel = regDataNew.nCJJC_Sel
        ' The same title also replaces the designer text "J北京7" on the ribbon group.
        ExcelAppName = GetTitle()
        ' The group label is set on every load that gets this far, so editing the designer label
        ' has no visible effect after loading.
        COMJSV8Addin.Label = GetTitle()

        ' Each case fills four parallel tables indexed from 1 to L_Select_Num. L_Select holds a
        ' two-digit direction code and L_Select_Str the text shown on TransMethodBtn.
        ' L_Select_Font and L_Select_LangID hold a target/source pair for each entry. Entry i must
        ' describe the same direction in every table, because nCJ_JCSel indexes all of them with
        ' one number.
        Select Case UseLanguage

            ' Each code is the source digit followed by the target digit, matching the labels: 3
            ' is English, 5 Japanese, 1 simplified Chinese, 2 traditional Chinese, 4 Korean. So
            ' "35" is English to Japanese and "53" the reverse.
            Case 1 '日本語--英語
                ' L_Select_Num must equal the number of entries this case fills, here 2, because
                ' the clamp after the Select Case uses it as the highest valid nCJ_JCSel.
                L_Select_Num = 2
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select_Str(1) = "英語→日本語"
                L_Select_Str(2) = "日本語→英語"
                ' Column 1 of the font and LangID tables is the target language and column 2 the
                ' source. For "35" that puts the Japanese font and 1041 in column 1, and the
                ' English font and 1033 in column 2.
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                ' Entry 2 is the reverse direction "53", so its columns are swapped: the English
                ' font as target in column 1 and the Japanese font as source in column 2.
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                ' These are Windows locale IDs: 1041 Japanese, 1033 English (United States), 2052
                ' Chinese (PRC, simplified), 1028 Chinese (Taiwan, traditional), 1042 Korean.
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                ' The locale IDs of entry 2 are swapped the same way: target English 1033 in
                ' column 1, source Japanese 1041 in column 2.
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041

            ' Simplified Chinese is digit 1 in the codes and takes szGBFont and 2052. Japanese
            ' keeps szSJISFont and 1041, so only the non-Japanese half differs from case 1.
            Case 2 '日本語--北京語(中国語　簡体字)
                L_Select_Num = 2
                L_Select(1) = "15"
                L_Select(2) = "51"
                L_Select_Str(1) = "中国語(簡)→日本語"
                L_Select_Str(2) = "日本語→中国語(簡)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont 'simplified chinese for SEIMEI Service
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 2052
                ' For "51" the target is simplified Chinese, so 2052 sits in column 1 and Japanese
                ' 1041 in column 2.
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
            ' Combined cases keep a fixed order of pairs: English, then simplified Chinese, then
            ' traditional Chinese, then Korean. Positions therefore shift between cases: "51" is
            ' entry 2 in case 2 but entry 4 here. A saved nCJ_JCSel is a position, not a
            ' direction. If UseLanguage differs between runs, the same number can select another
            ' direction.
            Case 3 '日本語--英語、日本語--北京語(中国語　簡体字)
                L_Select_Num = 4
                L_Select(1) = "35"
                L_Select(2) = "53"
                ' Entries 3 and 4 copy case 2's codes, labels, fonts and locale IDs row for row;
                ' only their indexes rise by 2.
                L_Select(3) = "15"
                L_Select(4) = "51"
                ' The trailing spaces belong to the text and appear as they are on the button
                ' label. The amount of padding differs from case to case.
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
            ' Traditional Chinese is digit 2 and pairs szBIG5Font with 1028. Otherwise the layout
            ' is the same as case 2.
            Case 4 '日本語--北京語(中国語　繁体字)(Taiwan)
                L_Select_Num = 2
                L_Select(1) = "25"
                L_Select(2) = "52"
                L_Select_Str(1) = "中国語(繁)→日本語"
                L_Select_Str(2) = "日本語→中国語(繁)"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041
                ' For "25" the source is traditional Chinese, so 1028 goes in column 2 beside the
                ' Japanese target 1041.
                L_Select_LangID(1, 2) = 1028
                L_Select_LangID(2, 1) = 1028
                L_Select_LangID(2, 2) = 1041

            ' Case 5 is case 3 with the simplified pair replaced by the traditional one. Entries 3
            ' and 4 become "25" and "52", with szBIG5Font and 1028 in place of szGBFont and 2052.
            Case 5 '日本語--英語、日本語--北京語(中国語　繁体字)(Taiwan)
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041

            ' With no English pair, simplified Chinese takes entries 1 and 2 and traditional
            ' Chinese takes 3 and 4, keeping the fixed order of pairs.
            Case 6 '日本語--北京語(中国語　簡体字)(China)、日本語--北京語(中国語　繁体字)(Taiwan)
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041

            ' Three pairs give six entries. For instance, entry 5 is "25", traditional Chinese to
            ' Japanese, with the Japanese font and 1041 as target in column 1.
            Case 7 '日本語--英語、日本語--北京語(中国語　簡体字)(China)、日本語--北京語(中国語　繁体字)(Taiwan)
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1028
                L_Select_LangID(6, 1) = 1028
                L_Select_LangID(6, 2) = 1041

            ' Korean is digit 4, with szKoreanFont and 1042. Japanese stays in the other column
            ' exactly as in cases 1, 2 and 4.
            Case 8 '日本語--韓国語
                L_Select_Num = 2
                L_Select(1) = "45"
                L_Select(2) = "54"
                L_Select_Str(1) = "韓国語→日本語"
                L_Select_Str(2) = "日本語→韓国語"
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
                L_Select_LangID(1, 1) = 1041
                ' For "45" the source is Korean, so 1042 is in column 2 and the Japanese target
                ' 1041 in column 1.
                L_Select_LangID(1, 2) = 1042
                L_Select_LangID(2, 1) = 1042
                L_Select_LangID(2, 2) = 1041

            ' English keeps entries 1 and 2 and Korean follows as 3 and 4, so case 9 has the shape
            ' of case 3 with Korean in place of simplified Chinese.
            Case 9 '日本語--英語、日本語--韓国語
                L_Select_Num = 4
                L_Select(1) = "35"
                L_Select(2) = "53"
                L_Select(3) = "45"
                L_Select(4) = "54"
                L_Select_Str(1) = "英語→日本語   "
                L_Select_Str(2) = "日本語→英語   "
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 1041

            ' Korean is last in the fixed order and follows simplified Chinese here: "45" is entry
            ' 3 and "54" entry 4.
            Case 10 '日本語--中国語(中国語　簡体字)、日本語--韓国語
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 1041

            ' English, simplified Chinese and Korean give six entries. The Korean pair sits at 5
            ' and 6, the positions traditional Chinese takes in case 7.
            Case 11 '日本語--英語、日本語--中国語(中国語　簡体字)、日本語--韓国語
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1041

            ' This is case 10 with traditional Chinese in place of simplified, so entries 1 and 2
            ' use szBIG5Font and 1028.
            Case 12 '日本語--中国語(中国語　繁体字)、日本語--韓国語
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1028
                L_Select_LangID(2, 1) = 1028
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 1041

            ' Case 13 is case 11 with traditional Chinese at entries 3 and 4. A saved nCJ_JCSel of
            ' 3 therefore means "15" under case 11 but "25" here.
            Case 13 '日本語--英語、日本語--中国語(中国語　繁体字)、日本語--韓国語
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1041

            ' Every Chinese and Korean pair appears, without English. Korean takes entries 5 and 6
            ' because there is no English pair ahead of it.
            Case 14 '日本語--中国語(中国語　簡体字)(China)、日本語--中国語(中国語　繁体字)(Taiwan)、日本語--韓国語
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 2052
                L_Select_LangID(2, 1) = 2052
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 1028
                L_Select_LangID(4, 1) = 1028
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1041

            ' This case fills all eight entries, the largest L_Select_Num, so every table must
            ' accept indexes up to 8.
            Case 15 'JC/CJ
                L_Select_Num = 8
                ' All four Japanese pairs appear in the fixed order, so each smaller case's
                ' entries sit here at the same or a later position. For example, "54" moves from
                ' entry 2 in case 8 to entry 8.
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
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1033
                L_Select_LangID(2, 1) = 1033
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 1041
                L_Select_LangID(3, 2) = 2052
                L_Select_LangID(4, 1) = 2052
                L_Select_LangID(4, 2) = 1041
                L_Select_LangID(5, 1) = 1041
                L_Select_LangID(5, 2) = 1028
                L_Select_LangID(6, 1) = 1028
                L_Select_LangID(6, 2) = 1041
                L_Select_LangID(7, 1) = 1041
                L_Select_LangID(7, 2) = 1042
                L_Select_LangID(8, 1) = 1042
                L_Select_LangID(8, 2) = 1041

            ' From here the pairs need not involve Japanese. "41" is Korean to simplified Chinese,
            ' so column 1 holds the GB font and 2052, and column 2 the Korean font and 1042.
            Case 16 'KC/CK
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
                ' "14" reverses entry 3: Korean is the target, so column 1 takes szKoreanFont and
                ' 1042, and column 2 takes szGBFont and 2052.
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szGBFont
                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1042
                L_Select_LangID(2, 1) = 1042
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 2052
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 2052

            ' The first four entries are the same as in case 16, and Korean–English is added as
            ' entries 5 and 6.
            Case 17 'KJ/JK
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

                ' "43" is Korean to English, so the English font and 1033 go in column 1 as target
                ' and the Korean font and 1042 in column 2. Entry 6, "34", swaps them.
                L_Select_Font(5, 1) = regDataNew.szEnglishFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szEnglishFont

                L_Select_LangID(1, 1) = 1041
                L_Select_LangID(1, 2) = 1042
                L_Select_LangID(2, 1) = 1042
                L_Select_LangID(2, 2) = 1041
                L_Select_LangID(3, 1) = 2052
                L_Select_LangID(3, 2) = 1042
                L_Select_LangID(4, 1) = 1042
                L_Select_LangID(4, 2) = 2052
                L_Select_LangID(5, 1) = 1033
                L_Select_LangID(5, 2) = 1042
                L_Select_LangID(6, 1) = 1042
                L_Select_LangID(6, 2) = 1033

        End Select

        ' The saved index may be larger than this product's list. For example, 5 may be saved
        ' while case 1 gives only two entries; the selection then falls back to entry 1, and
        ' regDataNew, which the jobs and the engine read, takes the same entry.
        If (nCJ_JCSel > L_Select_Num) Then nCJ_JCSel = 1
        regDataNew.nCJJC_Sel = nCJ_JCSel
        ' When loading reaches this line, the label replaces the designer text 韓国語→日本語 with the
        ' entry for the clamped selection.
        TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)
        '**** Registry Avidence for Setup Only ********
        JL4RegWriteString("TransPreParations", "GO", HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\EXCEL")
        Exit Sub
EndSub:
    End Sub

    ''' <summary>
    ''' Shows the direction list as a modal dialog and, on OK, turns the chosen row into nCJ_JCSel.
    ''' Any error ends the handler through EndSub without a message.
    ''' </summary>
    Private Sub TransMethodBtn_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TransMethodBtn.Click
        On Error GoTo EndSub
        Dim frm As COMJB7_TMSel
        frm = New COMJB7_TMSel
        ' ShowDialog returns only when the dialog closes, so DialogResult and the list selection
        ' are read after the user has finished.
        frm.ShowDialog()
        ' Cancelling the dialog leaves nCJ_JCSel and the label unchanged.
        If (frm.DialogResult = Windows.Forms.DialogResult.OK) Then
            ' SelectedIndex counts from 0 while the tables count from 1, hence the +1. The
            ' dialog's list order must match L_Select_Str for the chosen entry to be the one
            ' shown.
            nCJ_JCSel = frm.TMListBox.SelectedIndex + 1
            ' The choice is also kept in regDataNew, the field Load reads the starting selection
            ' from.
            regDataNew.nCJJC_Sel = nCJ_JCSel
            ' Picking the third row gives SelectedIndex 2 and nCJ_JCSel 3. Under case 3 that entry
            ' is "15", and the label becomes 中国語(簡)→日本語.
            TransMethodBtn.Label = L_Select_Str(nCJ_JCSel)
        End If
        ' Dispose comes after the selection is read, because TMListBox belongs to the form being
        ' disposed.
        frm.Dispose()
EndSub:
    End Sub

    ''' <summary>
    ''' The settings dialog is shown modally and then disposed. Nothing is read back from it here,
    ''' so the direction tables and the TransMethodBtn label keep the values Load built.
    ''' </summary>
    Private Sub EnvSettingBTN_New_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles EnvSettingBTN_New.Click
        On Error GoTo EndSub
        Dim frmCJEnv As COMJB7EnvDialog
        frmCJEnv = New COMJB7EnvDialog
        frmCJEnv.ShowDialog()
        frmCJEnv.Dispose()
EndSub:
    End Sub

    Private Sub ALLTransBTN_New_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ALLTransBTN_New.Click
        ' Every exception from the handler is caught and dropped with no message, so a failure
        ' ends the click with no notice to the user.
        Try
            JB7TransCJBook.Handler()
        Catch
        End Try
    End Sub

    Private Sub SheetTransBTN_New_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles SheetTransBTN_New.Click
        ' As with the book button, exceptions are dropped without a message.
        Try
            JB7TransCJSheet.Handler()
        Catch
        End Try
    End Sub

    Private Sub PartTransBTN_New_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles PartTransBTN_New.Click
        ' As with the book button, exceptions are dropped without a message.
        Try
            JB7TransCJSel.Handler()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Exports the active sheet to the user dictionary, choosing the handler by the layout of the
    ''' used range. The empty Catch drops any exception, including those from the handlers.
    ''' </summary>
    Private Sub WriteUserDicBtn_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles WriteUserDicBtn.Click
        Try
            Dim sh As Excel.Worksheet
            ' If no workbook window is open, or the active sheet is not a worksheet, this line
            ' throws and the empty Catch ends the click.
            sh = oExcel.ActiveWindow.ActiveSheet
            ' Exporting happens only when the active sheet's used range begins in column A.
            ' Otherwise the click does nothing and shows no message.
            If (sh.UsedRange.Column = 1) Then
                ' Exactly four used columns selects Handler_4. Any other width, including one or
                ' five, goes to Handler_2.
                If (sh.UsedRange.Columns.Count = 4) Then
                    ' A used range of A1:D20 has four columns and comes here; A1:B20 or A1:C20
                    ' goes to Handler_2.
                    MIVAREX_ExportUserDic.Handler_4()
                Else
                    MIVAREX_ExportUserDic.Handler_2()
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub ReadUserDic_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles ReadUserDic.Click
        Try
            ' Exceptions from the import are dropped without a message.
            MIVAREX_ImportUserDic.Handler()
        Catch
        End Try
    End Sub

    Private Sub TM_WriteSCDic_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TM_WriteSCDic.Click
        Try
            ' Argument 0 is the simplified-Chinese dictionary (label 簡体字) and 1 the traditional
            ' one (繁体字).
            MIVAREX_ExportTMDic.RunExport(0)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub TM_WriteTCDic_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TM_WriteTCDic.Click
        Try
            ' Argument 1 selects the traditional-Chinese dictionary. That argument is the only
            ' difference from the simplified button above.
            MIVAREX_ExportTMDic.RunExport(1)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub TM_ReadSCDic_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TM_ReadSCDic.Click
        Try
            ' Same numbering as export: 0 is simplified, 1 traditional.
            MIVAREX_ImportTMDic.RunImport(0)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub TM_ReadTCDic_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles TM_ReadTCDic.Click
        Try
            ' Imports into the traditional-Chinese dictionary with argument 1. Failures are
            ' dropped in the same way as in the other dictionary buttons.
            MIVAREX_ImportTMDic.RunImport(1)
        Catch ex As System.Exception
        End Try
    End Sub

#Region "Windowsフォーム デザイナーで生成されたコード "
    ''' <summary>
    ''' Adding itself to the container means disposing the container also disposes this ribbon.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's own parameterless constructor, so the controls already
        ' exist by the time the ribbon joins the container.
        MyClass.New()
        If container IsNot Nothing Then
            container.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent builds every control with its designer labels. Load later overwrites the
    ''' group label and TransMethodBtn's label.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        InitializeComponent()
    End Sub

    'コンポーネント デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Finally makes the base Dispose run even if disposing the components throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only when disposing is True, that is, on an explicit Dispose
            ' call. When it is False, only the base class's Dispose runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'メモ: 以降のプロシージャはWindows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = New Microsoft.Office.Tools.Ribbon.RibbonTab
        Me.COMJSV8Addin = New Microsoft.Office.Tools.Ribbon.RibbonGroup
        Me.TransMethodBtn = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.ALLTransBTN_New = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.SheetTransBTN_New = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.PartTransBTN_New = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.EnvSettingBTN_New = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.DicToolMenu = New Microsoft.Office.Tools.Ribbon.RibbonMenu
        Me.WriteUserDicBtn = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.ReadUserDic = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.Separator1 = New Microsoft.Office.Tools.Ribbon.RibbonSeparator
        Me.TransMemoryWriteMenu = New Microsoft.Office.Tools.Ribbon.RibbonMenu
        Me.TM_WriteSCDic = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.TM_WriteTCDic = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.TransMemoryReadMenu = New Microsoft.Office.Tools.Ribbon.RibbonMenu
        Me.TM_ReadSCDic = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.TM_ReadTCDic = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.Tab1.SuspendLayout()
        Me.COMJSV8Addin.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.COMJSV8Addin)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'COMJSV8Addin
        '
        Me.COMJSV8Addin.Items.Add(Me.TransMethodBtn)
        Me.COMJSV8Addin.Items.Add(Me.ALLTransBTN_New)
        Me.COMJSV8Addin.Items.Add(Me.SheetTransBTN_New)
        Me.COMJSV8Addin.Items.Add(Me.PartTransBTN_New)
        Me.COMJSV8Addin.Items.Add(Me.EnvSettingBTN_New)
        Me.COMJSV8Addin.Items.Add(Me.DicToolMenu)
        Me.COMJSV8Addin.Label = "J北京7"
        Me.COMJSV8Addin.Name = "COMJSV8Addin"
        '
        'TransMethodBtn
        '
        Me.TransMethodBtn.Label = "韓国語→日本語"
        Me.TransMethodBtn.Name = "TransMethodBtn"
        Me.TransMethodBtn.ScreenTip = "翻訳方向"
        Me.TransMethodBtn.SuperTip = "韓国語から日本語、あるいは日本語から韓国語への翻訳方向を選択します。"
        '
        'ALLTransBTN_New
        '
        Me.ALLTransBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ALLTransBTN_New.Image = My.Resources.Resources.addin_01
        Me.ALLTransBTN_New.Label = "ブック"
        Me.ALLTransBTN_New.Name = "ALLTransBTN_New"
        Me.ALLTransBTN_New.ScreenTip = "ブック翻訳"
        Me.ALLTransBTN_New.ShowImage = True
        Me.ALLTransBTN_New.SuperTip = "現在作業中のブック全体を翻訳します。"
        '
        'SheetTransBTN_New
        '
        Me.SheetTransBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SheetTransBTN_New.Image = My.Resources.Resources.addin_02
        Me.SheetTransBTN_New.Label = "シート"
        Me.SheetTransBTN_New.Name = "SheetTransBTN_New"
        Me.SheetTransBTN_New.ScreenTip = "シート翻訳"
        Me.SheetTransBTN_New.ShowImage = True
        Me.SheetTransBTN_New.SuperTip = "現在のシートを翻訳します"
        '
        'PartTransBTN_New
        '
        Me.PartTransBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.PartTransBTN_New.Image = My.Resources.Resources.addin_03
        Me.PartTransBTN_New.Label = "範囲"
        Me.PartTransBTN_New.Name = "PartTransBTN_New"
        Me.PartTransBTN_New.ScreenTip = "範囲指定翻訳"
        Me.PartTransBTN_New.ShowImage = True
        Me.PartTransBTN_New.SuperTip = "選択された範囲を翻訳します"
        '
        'EnvSettingBTN_New
        '
        Me.EnvSettingBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.EnvSettingBTN_New.Image = My.Resources.Resources.addin_04
        Me.EnvSettingBTN_New.Label = "設定"
        Me.EnvSettingBTN_New.Name = "EnvSettingBTN_New"
        Me.EnvSettingBTN_New.ScreenTip = "環境設定"
        Me.EnvSettingBTN_New.ShowImage = True
        Me.EnvSettingBTN_New.SuperTip = "翻訳環境を設定します"
        '
        'DicToolMenu
        '
        Me.DicToolMenu.Items.Add(Me.WriteUserDicBtn)
        Me.DicToolMenu.Items.Add(Me.ReadUserDic)
        Me.DicToolMenu.Items.Add(Me.Separator1)
        Me.DicToolMenu.Items.Add(Me.TransMemoryWriteMenu)
        Me.DicToolMenu.Items.Add(Me.TransMemoryReadMenu)
        Me.DicToolMenu.Label = "ツール"
        Me.DicToolMenu.Name = "DicToolMenu"
        '
        'WriteUserDicBtn
        '
        Me.WriteUserDicBtn.Label = "ユーザ辞書に書き出し"
        Me.WriteUserDicBtn.Name = "WriteUserDicBtn"
        Me.WriteUserDicBtn.ShowImage = True
        '
        'ReadUserDic
        '
        Me.ReadUserDic.Label = "ユーザ辞書から読み込み"
        Me.ReadUserDic.Name = "ReadUserDic"
        Me.ReadUserDic.ShowImage = True
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'TransMemoryWriteMenu
        '
        Me.TransMemoryWriteMenu.Items.Add(Me.TM_WriteSCDic)
        Me.TransMemoryWriteMenu.Items.Add(Me.TM_WriteTCDic)
        Me.TransMemoryWriteMenu.Label = "翻訳メモリ辞書に書き出し"
        Me.TransMemoryWriteMenu.Name = "TransMemoryWriteMenu"
        Me.TransMemoryWriteMenu.ShowImage = True
        '
        'TM_WriteSCDic
        '
        Me.TM_WriteSCDic.Label = "簡体字辞書に書き出し"
        Me.TM_WriteSCDic.Name = "TM_WriteSCDic"
        Me.TM_WriteSCDic.ShowImage = True
        '
        'TM_WriteTCDic
        '
        Me.TM_WriteTCDic.Label = "繁体字辞書に書き出し"
        Me.TM_WriteTCDic.Name = "TM_WriteTCDic"
        Me.TM_WriteTCDic.ShowImage = True
        '
        'TransMemoryReadMenu
        '
        Me.TransMemoryReadMenu.Items.Add(Me.TM_ReadSCDic)
        Me.TransMemoryReadMenu.Items.Add(Me.TM_ReadTCDic)
        Me.TransMemoryReadMenu.Label = "翻訳メモリ辞書から読み込み"
        Me.TransMemoryReadMenu.Name = "TransMemoryReadMenu"
        Me.TransMemoryReadMenu.ShowImage = True
        '
        'TM_ReadSCDic
        '
        Me.TM_ReadSCDic.Label = "簡体字辞書から読み込み"
        Me.TM_ReadSCDic.Name = "TM_ReadSCDic"
        Me.TM_ReadSCDic.ShowImage = True
        '
        'TM_ReadTCDic
        '
        Me.TM_ReadTCDic.Label = "繁体字辞書から読み込み"
        Me.TM_ReadTCDic.Name = "TM_ReadTCDic"
        Me.TM_ReadTCDic.ShowImage = True
        '
        'Excel2010JB7Ribbon
        '
        Me.Name = "Excel2010JB7Ribbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.COMJSV8Addin.ResumeLayout(False)
        Me.COMJSV8Addin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Each control is declared WithEvents because the Handles clauses above require it. Without
    ''' WithEvents, a button's Click handler would not compile.
    ''' </summary>
    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents COMJSV8Addin As Microsoft.Office.Tools.Ribbon.RibbonGroup
    ''' <summary>
    ''' Load and the selection dialog change only the Label. ScreenTip and SuperTip keep their
    ''' designer text for every language set.
    ''' </summary>
    Friend WithEvents TransMethodBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ALLTransBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SheetTransBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents PartTransBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents EnvSettingBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents DicToolMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents WriteUserDicBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ReadUserDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    ''' <summary>
    ''' TransMemoryWriteMenu and TransMemoryReadMenu are submenus inside DicToolMenu. Each holds a
    ''' simplified and a traditional button, which pass 0 or 1 to the export or import.
    ''' </summary>
    Friend WithEvents TransMemoryWriteMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents TM_WriteSCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TM_WriteTCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TransMemoryReadMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents TM_ReadSCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TM_ReadTCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    ''' <summary>
    ''' The Items.Add calls in InitializeComponent decide where each control appears, not the order
    ''' of these declarations. Separator1 is declared last but shows between the user-dictionary
    ''' buttons and the two submenus.
    ''' </summary>
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
#End Region

End Class
