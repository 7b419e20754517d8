''' <summary>The ツール menu through this part's own export and import modules.</summary>
Public Class DictionaryTests

    ''' <summary>
    ''' The dictionary files live in the .JB7Trans folder under HOME.
    ''' </summary>
    Private Shared ReadOnly Folder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".JB7Trans")

    ''' <summary>
    ''' Deletes the three dictionary files first, so Lines sees only what the run writes, and
    ''' installs with a clean add-in key.
    ''' </summary>
    Private Function Start(ByVal sheets As String) As OfficeHost.Session
        IO.Directory.CreateDirectory(Folder)
        For Each f In {"user.dic", "tm_sc.dic", "tm_tc.dic"}
            IO.File.Delete(IO.Path.Combine(Folder, f))
        Next
        Install("2", "T", "EXCEL")
        Return StartHost(GetType(ThisAddIn).Assembly, "<workbook>" & sheets & "</workbook>", ".xml")
    End Function

    Private Function Lines(ByVal file As String) As String()
        Return IO.File.ReadAllLines(IO.Path.Combine(Folder, file))
    End Function

    ''' <summary>
    ''' Queued before the click: the dialog runs a modal loop, where the timer ticks, checks
    ''' ChineseFirst and presses OK.
    ''' </summary>
    Private Sub AnswerDialog()
        Answer(Of ExcelTMIP1.DictionaryDialog)(Sub(f)
                                                   f.ChineseFirst.Checked = True
                                                   f.OK_Button.PerformClick()
                                               End Sub)
    End Sub

    <Fact>
    Public Sub UserDictionaryExport()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">签呈</cell><cell r=""B1"">名詞</cell><cell r=""C1"">稟議</cell><cell r=""D1"">りんぎ</cell></sheet>")
        AnswerDialog()
        host.Click("ユーザ辞書に書き出し")
        Assert.Equal("15" & vbTab & "签呈" & vbTab & "稟議", Lines("user.dic").Last())
        host.Close()
    End Sub

    <Fact>
    Public Sub TranslationMemoryExportListsRefusedRows()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell><cell r=""B1"">签呈</cell><cell r=""A2"">会議</cell><cell r=""B2"">かいぎ</cell></sheet>")
        host.Select("A1:B2")
        AnswerDialog()
        host.Click("簡体字辞書に書き出し")
        ' Row 1 is written twice, once in each order. Row 2 is refused because かいぎ is not Chinese,
        ' and it goes to the error workbook.
        Assert.Equal({"51" & vbTab & "稟議" & vbTab & "签呈", "15" & vbTab & "签呈" & vbTab & "稟議"}, Lines("tm_sc.dic"))
        ' Workbooks(2) is the error workbook the export added beside the test book.
        Dim errors = CType(host.Application, Excel.Application).Workbooks(2).Worksheets(1)
        Assert.Equal("翻訳メモリ辞書一括登録エラーメッセージ", errors.Name)
        Assert.Equal("指定された範囲の 2行目の中国語(簡体字)の欄に中国語以外の文字が存在します", errors.Range("A1").Value)
        host.Close()
    End Sub

    <Fact>
    Public Sub TranslationMemoryImport()
        Dim host = Start("<sheet name=""Sheet1"" />")
        ' Written after Start, because Start deletes the dictionary files.
        IO.File.WriteAllLines(IO.Path.Combine(Folder, "tm_tc.dic"), {"52" & vbTab & "稟議" & vbTab & "簽呈"})
        AnswerDialog()
        host.Click("繁体字辞書から読み込み")
        Dim ws = CType(host.Application, Excel.Application).ActiveSheet
        Assert.Equal({"稟議", "簽呈"}, {ws.Range("A1").Value, ws.Range("B1").Value})
        ' The traditional-Chinese column takes the BIG5 font from the settings.
        Assert.Equal(regDataNew.szBIG5Font, ws.Range("B1").Font.Name)
        host.Close()
    End Sub

    <Fact>
    Public Sub JobsEndQuietlyWithoutTheServer()
        Dim host = Start("<sheet name=""Sheet1""><cell r=""A1"">稟議</cell><cell r=""B1"">签呈</cell></sheet>")
        host.Select("A1:B1")
        ' Hides the server DLL by renaming it. The test passes if none of the three jobs throws,
        ' and Finally restores the file for the tests that follow.
        Dim server = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ThisAddIn).Assembly.Location), "ExcelTMIP1.dll")
        IO.File.Move(server, server & ".off")
        Try
            MIVAREX_ImportTMDic.RunImport(0)
            MIVAREX_ExportUserDic.Handler_4()
            MIVAREX_ExportTMDic.RunExport(0)
        Finally
            IO.File.Move(server & ".off", server)
        End Try
        host.Close()
    End Sub

End Class
