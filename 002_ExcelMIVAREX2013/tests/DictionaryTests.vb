''' <summary>
''' The dictionary tools of the ツール menu: the user dictionary and the two translation memories
''' that the dictionary server keeps in ~/.JB7Trans for the engine.
''' </summary>
Public Class DictionaryTests

    ''' <summary>
    ''' The three dictionary files that the tests check or prepare all live in this folder under
    ''' HOME.
    ''' </summary>
    Private Shared ReadOnly Folder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".JB7Trans")

    ''' <summary>Starts on the given sheets, Japanese → Simplified Chinese, with no dictionary files.</summary>
    Private Function Start(ByVal sheets As String) As OfficeHost.Session
        ' Each test starts with the folder present and none of the three files, so existence
        ' checks and line contents reflect that test alone; File.Delete does nothing for a missing
        ' file.
        IO.Directory.CreateDirectory(Folder)
        For Each f In {"user.dic", "tm_sc.dic", "tm_tc.dic"}
            IO.File.Delete(IO.Path.Combine(Folder, f))
        Next
        Install("2", "T", "EXCEL")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, "<workbook>" & sheets & "</workbook>", ".xml")
        ' Set after the host starts, so it replaces whatever direction the ribbon loaded.
        regDataNew.nCJJC_Sel = 2
        Return host
    End Function

    Private Function Lines(ByVal file As String) As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(Folder, file))
    End Function

    Private Function Sheet(ByVal host As OfficeHost.Session, ByVal name As String) As Excel.Worksheet
        Return CType(host.Application, Excel.Application).ActiveWorkbook.Worksheets(name)
    End Function

    ''' <summary>Answers the server's next dialog with OK, in the given column layout.</summary>
    Private Sub AnswerDialog(Optional ByVal chineseFirst As Boolean = True)
        ' The handler runs from a timer while the dialog's modal loop is running, so it must be
        ' registered before the Click that opens the dialog.
        Answer(Of ExcelTMIP1.DictionaryDialog)(Sub(f)
                                                   ' The two boxes are set opposite each other so
                                                   ' exactly one layout is chosen.
                                                   f.ChineseFirst.Checked = chineseFirst
                                                   f.JapaneseFirst.Checked = Not chineseFirst
                                                   f.OK_Button.PerformClick()
                                               End Sub)
    End Sub

    <Fact>
    Public Sub FourColumnsGoToTheUserDictionaryInTheChosenLayout()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">签呈</cell><cell r=""B1"">名詞</cell><cell r=""C1"">稟議</cell><cell r=""D1"">りんぎ</cell></sheet>")
        ' Cancelling the first dialog must leave no user.dic at all.
        Answer(Of ExcelTMIP1.DictionaryDialog)(Sub(f) f.Cancel_Button.PerformClick())
        host.Click("ユーザ辞書に書き出し")
        Assert.False(IO.File.Exists(IO.Path.Combine(Folder, "user.dic")))

        ' With Chinese first, A..D read Chinese, part of speech, Japanese, reading: 签呈, 名詞, 稟議,
        ' りんぎ become the 51 line 稟議, 签呈, りんぎ, 名詞 and the 15 line 签呈, 稟議.
        AnswerDialog(True)
        host.Click("ユーザ辞書に書き出し")
        Assert.Equal({"51" & vbTab & "稟議" & vbTab & "签呈" & vbTab & "りんぎ" & vbTab & "名詞", "15" & vbTab & "签呈" & vbTab & "稟議"}, Lines("user.dic"))
        host.Close()
    End Sub

    <Fact>
    Public Sub TwoColumnsComeBackInTheOtherLayout()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">签呈</cell><cell r=""B1"">稟議</cell></sheet><sheet name=""Sheet2"" />")
        AnswerDialog(True)
        host.Click("ユーザ辞書に書き出し")
        ' With only two columns, A is Chinese and B Japanese; the 51 line gets 一般名詞 and 名詞 in its
        ' last two fields.
        Assert.Equal("51" & vbTab & "稟議" & vbTab & "签呈" & vbTab & "一般名詞" & vbTab & "名詞", Lines("user.dic")(0))

        Sheet(host, "Sheet2").Activate()
        AnswerDialog(False)
        ' Read back with Japanese first, the 51 line fills A1..D1 as 稟議, 一般名詞, 签呈, 名詞, and no
        ' second row appears.
        host.Click("ユーザ辞書から読み込み")
        Dim ws = Sheet(host, "Sheet2")
        Assert.Equal({"稟議", "一般名詞", "签呈", "名詞", Nothing}, {ws.Range("A1").Value, ws.Range("B1").Value, ws.Range("C1").Value, ws.Range("D1").Value, ws.Range("A2").Value})
        ' Japanese columns take the SJIS font setting and Chinese ones the GB font.
        Assert.Equal(regDataNew.szSJISFont, ws.Range("A1").Font.Name)
        Assert.Equal(regDataNew.szGBFont, ws.Range("C1").Font.Name)
        host.Close()
    End Sub

    <Fact>
    Public Sub ExportedPairChangesTheNextTranslation()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell><cell r=""B1"">签呈</cell><cell r=""D1"">稟議</cell></sheet>")
        AnswerDialog()
        host.Click("簡体字辞書に書き出し")

        ' With the clipboard and the confirmation both off, 範囲 overwrites D1 in place, and the
        ' stored pair turns 稟議 into 签呈.
        regDataNew.bSelToClipboard = False
        regDataNew.bDisplayAlert = False
        host.Select("D1")
        host.Click("範囲")
        Assert.Equal("签呈", Sheet(host, "Sheet1").Range("D1").Value)
        host.Close()
    End Sub

    <Fact>
    Public Sub RefusedRowIsListedOnTheErrorSheet()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell><cell r=""B1"">簽呈</cell><cell r=""A2"">会議</cell><cell r=""B2"">かいぎ</cell></sheet>")
        Dim xl = CType(host.Application, Excel.Application)
        ' Row 2 holds かいぎ in the Traditional column: only row 1 is written, as a 52 and a 25 line,
        ' and row 2 is listed alone on an error sheet in a second workbook.
        host.Select("A1:B2")
        AnswerDialog()
        host.Click("繁体字辞書に書き出し")
        Assert.Equal({"52" & vbTab & "稟議" & vbTab & "簽呈", "25" & vbTab & "簽呈" & vbTab & "稟議"}, Lines("tm_tc.dic"))
        Dim errors = xl.Workbooks(2).Worksheets("翻訳メモリ辞書一括登録エラーメッセージ")
        Assert.Equal("指定された範囲の 2行目の中国語(繁体字)の欄に中国語以外の文字が存在します", errors.Range("A1").Value)
        Assert.Null(errors.Range("A2").Value)

        ' More than two columns are refused before the server is asked.
        host.Select("A1:C2")
        ' Each refused run opens its own workbook for the message, hence Workbooks(3) here.
        host.Click("繁体字辞書に書き出し")
        Assert.Equal("指定された範囲の列数が２より大きいです", xl.Workbooks(3).Worksheets(1).Range("A1").Value)
        host.Close()
    End Sub

    <Fact>
    Public Sub BlankRowInTheBlockIsReportedAndNothingIsExported()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell><cell r=""B1"">签呈</cell><cell r=""A2"">会議</cell><cell r=""B2"">会议</cell>" &
                         "<cell r=""A4"">資料</cell><cell r=""B4"">资料</cell></sheet>")
        ' Row 3 is empty in both columns inside A1:B4, so the whole export is refused and
        ' tm_sc.dic is never created.
        host.Select("A1:B4")
        AnswerDialog()
        host.Click("簡体字辞書に書き出し")
        Assert.False(IO.File.Exists(IO.Path.Combine(Folder, "tm_sc.dic")))
        Assert.Equal("指定された範囲に日本語も中国語も空白の行が存在します", CType(host.Application, Excel.Application).Workbooks(2).Worksheets(1).Range("A1").Value)
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectionWithoutValuesShowsTheErrorThatStoppedIt()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell></sheet>")
        ' D1:E2 holds no values; exactly one message box appears, ending with a CR and the text of
        ' the error that stopped the job.
        Dim messages = WatchMessages()
        host.Select("D1:E2")
        host.Click("簡体字辞書に書き出し")
        Assert.Single(messages)
        Assert.EndsWith(vbCr & "No cells were found.", messages(0))
        host.Close()
    End Sub

    <Fact>
    Public Sub TranslationMemoriesAreReadIntoColumnsAB()
        Dim host = Start("<sheet name=""Sheet1"" /><sheet name=""Sheet2"" />")
        ' Three lines are prepared in the server's layout; reading gives two rows, from the two 52
        ' lines, while the 25 line adds none, so A3 stays empty.
        IO.File.WriteAllLines(IO.Path.Combine(Folder, "tm_tc.dic"), {"52" & vbTab & "稟議" & vbTab & "簽呈", "25" & vbTab & "簽呈" & vbTab & "稟議", "52" & vbTab & "会議" & vbTab & "會議"})
        IO.File.WriteAllLines(IO.Path.Combine(Folder, "tm_sc.dic"), {"51" & vbTab & "会議" & vbTab & "会议"})
        AnswerDialog()
        host.Click("繁体字辞書から読み込み")
        Dim ws = Sheet(host, "Sheet1")
        Assert.Equal({"稟議", "簽呈", "会議", "會議", Nothing}, {ws.Range("A1").Value, ws.Range("B1").Value, ws.Range("A2").Value, ws.Range("B2").Value, ws.Range("A3").Value})
        ' As with the user dictionary, the Japanese column takes the SJIS font and the Traditional
        ' column the BIG5 font.
        Assert.Equal(regDataNew.szSJISFont, ws.Range("A2").Font.Name)
        Assert.Equal(regDataNew.szBIG5Font, ws.Range("B2").Font.Name)

        Sheet(host, "Sheet2").Activate()
        AnswerDialog()
        host.Click("簡体字辞書から読み込み")
        ' The simplified memory fills Sheet2, with the GB font in column B.
        Assert.Equal("会议", Sheet(host, "Sheet2").Range("B1").Value)
        Assert.Equal(regDataNew.szGBFont, Sheet(host, "Sheet2").Range("B1").Font.Name)
        host.Close()
    End Sub

    <Fact>
    Public Sub JobsEndQuietlyWithoutTheServer()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell><cell r=""B1"">签呈</cell></sheet>")
        host.Select("A1:B1")
        ' Moving the server assembly away from beside the add-in leaves it unloadable; the four
        ' jobs, called directly, pass only if none of them throws.
        Dim server = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ThisAddIn).Assembly.Location), "ExcelTMIP1.dll")
        IO.File.Move(server, server & ".off")
        Try
            MIVAREX_ImportTMDic.RunImport(0)
            MIVAREX_ImportUserDic.Handler()
            MIVAREX_ExportUserDic.Handler_4()
            MIVAREX_ExportTMDic.RunExport(0)
        Finally
            ' The file is moved back even when a job throws, so later tests find the server.
            IO.File.Move(server & ".off", server)
        End Try
        host.Close()
    End Sub

End Class
