''' <summary>Whole-document (全文), selection (範囲) and batch translation, Japanese to Simplified Chinese.</summary>
Public Class TranslationTests

    Const SAMPLE As String = "<document><section>" &
        "<header>会議資料</header><footer>翻訳</footer>" &
        "<toc><p style='目次 1'>会議</p></toc>" &
        "<p style='見出し 1'>会議</p>" &
        "<p>こんにちは<footnote>資料</footnote>ありがとう</p>" &
        "<table><tr><td>売上</td><td>合計</td></tr></table>" &
        "<p>売上<chart title='売上' /></p>" &
        "<p><smartart><node text='会議'><node text='資料' /></node></smartart></p>" &
        "</section>" &
        "<shape type='msoTextBox' name='T'><p>翻訳</p><p>表</p></shape>" &
        "<shape type='msoGroup' name='G'><shape type='msoAutoShape' name='R'>合計</shape>" &
        "<shape type='msoGroup' name='G2'><shape type='msoCallout' name='C'>グラフ</shape></shape></shape>" &
        "<shape type='msoCanvas' name='K'><shape type='msoTextBox' name='KT'><p>会議<picture />資料</p><p>売上</p></shape></shape>" &
        "</document>"

    ''' <summary>Starts with Japanese → Simplified Chinese chosen.</summary>
    Private Function Start(ByVal document As String) As OfficeHost.Session
        RibbonTests.Setup("2")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, document, ".xml")
        nCJ_JCSel = 2
        regDataNew.nCJJC_Sel = 2
        Return host
    End Function

    ''' <summary>The same, translating in place without asking.</summary>
    Private Function StartInPlace(ByVal document As String) As OfficeHost.Session
        Dim host = Start(document)
        regDataNew.bCreateBook = False
        regDataNew.bDisplayAlert = False
        Return host
    End Function

    Private Function Doc(ByVal host As OfficeHost.Session) As Word.Document
        Return CType(host.Application, Word.Application).ActiveDocument
    End Function

    Private Function Para(ByVal d As Word.Document, ByVal n As Integer) As String
        Return d.Paragraphs(n).Range.Text
    End Function

    <Fact>
    Public Sub WholeDocumentIsTranslatedIntoACopyShownBesideIt()
        Dim host = Start(SAMPLE)
        Dim source = Doc(host)
        Dim messages = WatchMessages()
        host.Click("全文")

        Dim copy = Doc(host)
        Assert.NotSame(source, copy)
        Assert.Equal(source.Name.Replace(".xml", "_JCS1.xml"), copy.Name)
        Assert.StartsWith("翻訳結果を以下のファイルに作成します。よろしいですか？", messages.Single())
        Assert.Equal({copy, source}, CType(host.Application, Word.Application).SideBySide)
        Assert.Equal("会議" & vbCr, Para(source, 2))
        Assert.Equal("こんにちは" & ChrW(2) & "ありがとう" & vbCr, Para(source, 3))

        ' The copy is saved translated: body, heading and table of contents, note, table cells,
        ' inline chart (kept in its place) and SmartArt, header and footer, text box, groups
        ' within groups, and the canvas's text box paragraph by paragraph.
        Dim saved = New Word.Application().Documents.Open(copy.FullName)
        Assert.Equal("会议" & vbCr, Para(saved, 1))
        Assert.Equal("目次 1", saved.Paragraphs(1).Range.Style.NameLocal)
        Assert.Equal("会议" & vbCr, Para(saved, 2))
        Assert.Equal("SimSun", saved.Paragraphs(2).Range.Characters(1).Font.NameFarEast)
        Assert.Equal(Word.WdLanguageID.wdSimplifiedChinese, saved.Paragraphs(2).Range.Characters(1).LanguageIDFarEast)
        Assert.Equal("你好" & ChrW(2) & "谢谢" & vbCr, Para(saved, 3))
        Assert.Equal("资料", saved.Content.Footnotes(1).Range.Text)
        Assert.Equal("销售额" & vbCr & ChrW(7), saved.Tables(1).Range.Cells(1).Range.Text)
        Assert.Equal("合计" & vbCr & ChrW(7), saved.Tables(1).Range.Cells(2).Range.Text)
        Assert.Equal("销售额" & ChrW(1) & vbCr, Para(saved, 7))
        Assert.Equal("销售额", saved.InlineShapes(1).Chart.ChartTitle.Text)
        Assert.Equal("SimSun", saved.InlineShapes(1).Chart.ChartTitle.Format.TextFrame2.TextRange.Font.NameFarEast)
        Assert.Equal("会议", saved.InlineShapes(2).SmartArt.Nodes(1).TextFrame2.TextRange.Text)
        Assert.Equal("资料", saved.InlineShapes(2).SmartArt.Nodes(1).Nodes(1).TextFrame2.TextRange.Text)
        Assert.Equal("会议资料" & vbCr, saved.Sections(1).Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range.Text)
        Assert.Equal("翻译" & vbCr, saved.Sections(1).Footers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range.Text)
        Assert.Equal("翻译" & vbCr & "表格" & vbCr, saved.Shapes("T").TextFrame.TextRange.Text)
        Assert.Equal("合计" & vbCr, saved.Shapes("G").GroupItems("R").TextFrame.TextRange.Text)
        Assert.Equal("图表" & vbCr, saved.Shapes("G").GroupItems("G2").GroupItems("C").TextFrame.TextRange.Text)
        Assert.Equal("会议" & ChrW(1) & "资料" & vbCr & "销售额" & vbCr, saved.Shapes("K").GroupItems("KT").TextFrame.TextRange.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub SecondCopyTakesTheNextFreeNumber()
        Dim host = Start("<document><p>会議</p></document>")
        Dim source = Doc(host)
        Dim messages = WatchMessages()
        host.Click("全文")
        Dim first = Doc(host).FullName
        Dim written = IO.File.GetLastWriteTimeUtc(first)
        source.Activate()
        host.Click("全文")
        Assert.Equal(source.Name.Replace(".xml", "_JCS2.xml"), Doc(host).Name)
        Assert.Equal(written, IO.File.GetLastWriteTimeUtc(first))
        host.Close()
    End Sub

    <Fact>
    Public Sub WholeDocumentInPlaceAsksFirst()
        Dim host = Start("<document><p>会議</p></document>")
        regDataNew.bCreateBook = False
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonCancel.PerformClick())
        host.Click("全文")
        Assert.Equal("会議" & vbCr, Para(Doc(host), 1))
        ' Cancel releases the engine's translation lock.
        Assert.Equal(0, JSWordKjdllState(L_Select(2), "Set", "MutexTrans", 0))
        JSWordKjdllState(L_Select(2), "Get", "MutexTrans", 0)

        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("全文")
        Assert.Equal(1, CType(host.Application, Word.Application).Documents.Count)
        Assert.Equal("会议" & vbCr, Para(Doc(host), 1))
        host.Close()
    End Sub

    <Fact>
    Public Sub TextAlreadyInTheTargetLanguageIsSkipped()
        Dim host = StartInPlace("<document><p>会議</p><p langFarEast='2052'>会議</p></document>")
        host.Click("全文")
        Assert.Equal("会议" & vbCr, Para(Doc(host), 1))
        Assert.Equal("会議" & vbCr, Para(Doc(host), 2))
        host.Close()
    End Sub

    <Fact>
    Public Sub ParagraphStartingHiddenIsKept()
        Dim host = StartInPlace("<document><p><r hidden='1'>注</r>会議</p></document>")
        host.Click("全文")
        Assert.Equal("注会議" & vbCr, Para(Doc(host), 1))
        host.Close()
    End Sub

    <Fact>
    Public Sub HeadersOfTheSectionOnTheLastPageAreTranslated()
        Dim host = StartInPlace("<document><section><header>会議</header><p>a</p></section><section><header>資料</header><p>b</p></section></document>")
        host.Click("全文")
        Assert.Equal("资料" & vbCr, Doc(host).Sections(2).Headers(Word.WdHeaderFooterIndex.wdHeaderFooterPrimary).Range.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub AbortFromTheProgressDialogStopsTheRun()
        Dim body As New System.Text.StringBuilder
        For i = 1 To 400
            body.Append("<p>こんにちは</p>")
        Next
        Dim host = StartInPlace("<document>" & body.ToString() & "</document>")
        Answer(Of COMJB7_TransKeikaDlg)(Sub(f) f.AbortBTN.PerformClick())
        host.Click("全文")
        Assert.Equal("こんにちは" & vbCr, Para(Doc(host), 400))
        host.Close()
    End Sub

    <Fact>
    Public Sub TextTheEngineFailsOnIsMarkedInTheSourceLanguageAndItalic()
        ' The engine gives nothing back for 失敗.
        Dim folder = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".JB7Trans")
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "user.dic"), "51" & vbTab & "失敗" & vbTab & vbLf)
        Try
            Dim host = StartInPlace("<document><p>失敗</p><p>会議<footnote>失敗</footnote>資料</p><p>会議</p></document>")
            host.Click("全文")
            Dim d = Doc(host)
            For Each r In {d.Range(0, 2), d.Content.Footnotes(1).Range}
                Assert.Equal("失敗", r.Text)
                Assert.Equal(-1, r.Font.Italic)
                Assert.Equal("ＭＳ 明朝", r.Font.NameFarEast)
                Assert.Equal(Word.WdLanguageID.wdJapanese, r.LanguageIDFarEast)
            Next
            ' The note's failure ends its paragraph: the text after the reference was done, the
            ' text before it is left; the next paragraph is translated.
            Assert.Equal("会議" & ChrW(2) & "资料" & vbCr, Para(d, 2))
            Assert.Equal("会议" & vbCr, Para(d, 3))
            host.Close()
        Finally
            IO.File.Delete(IO.Path.Combine(folder, "user.dic"))
        End Try
    End Sub

    <Fact>
    Public Sub PartialTranslationKeepsTheNoteFontSizes()
        Dim host = StartInPlace("<document><p>会議<footnote><r size='8'>資</r><r size='12'>料</r></footnote>表</p></document>")
        regDataNew.bFSReflex = True
        host.Click("全文")
        Dim note = Doc(host).Content.Footnotes(1).Range
        Assert.Equal("资料", note.Text)
        Assert.Equal(8.0F, note.Characters(1).Font.Size)
        Assert.Equal(12.0F, note.Characters(2).Font.Size)
        host.Close()
    End Sub

    <Fact>
    Public Sub LongLinedTextBoxIsTranslatedLineByLineFromItsEnd()
        ' Over 1200 characters with manual line breaks: each line is pasted over its own range,
        ' the last first, and the earlier lines are found again by their offsets.
        Dim lines = String.Concat(Enumerable.Repeat("こんにちは<br />", 250))
        Dim host = StartInPlace("<document><p /><shape type='msoTextBox' name='T'><p>" & lines & "会議</p></shape></document>")
        host.Click("全文")
        Assert.Equal(String.Concat(Enumerable.Repeat("你好" & vbVerticalTab, 250)) & "会议" & vbCr, Doc(host).Shapes("T").TextFrame.TextRange.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectionGoesToTheClipboardAndTheDocumentStays()
        Dim host = Start("<document><p>こんにちは</p><p>会議</p><p>資料</p></document>")
        host.Select("p1-2")
        Dim shown As Boolean
        Answer(Of COMJB7_CompleteDialog)(Sub(f)
                                             shown = True
                                             f.OK_Button.PerformClick()
                                         End Sub)
        host.Click("範囲")
        Assert.True(shown)
        Assert.Equal("你好" & vbCrLf & "会议", Clipboard.GetText())
        Assert.Equal("こんにちは" & vbCr, Para(Doc(host), 1))
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectedParagraphsAreTranslatedInPlaceAfterConfirmation()
        Dim host = Start("<document><p>こんにちは</p><p>会議</p><p>資料</p></document>")
        regDataNew.bSelToClipboard = False
        host.Select("p2")
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonCancel.PerformClick())
        host.Click("範囲")
        Assert.Equal("会議" & vbCr, Para(Doc(host), 2))

        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("範囲")
        Dim d = Doc(host)
        Assert.Equal({"こんにちは" & vbCr, "会议" & vbCr, "資料" & vbCr}, {Para(d, 1), Para(d, 2), Para(d, 3)})
        host.Close()
    End Sub

    <Fact>
    Public Sub BatchTranslatesIntoTheTargetFileAndLeavesTheSource()
        RibbonTests.Setup("15")
        Dim source = IO.Path.Combine(IO.Path.GetTempPath(), "batch-" & Guid.NewGuid().ToString("N") & ".xml")
        Dim target = source.Replace(".xml", "_zh.xml")
        IO.File.WriteAllText(source, SAMPLE)
        Dim progress As New List(Of Integer())

        ' Direction "1": Japanese → Simplified Chinese.
        Dim result = OfficeHost.Session.RunBatch(GetType(ThisAddIn).Assembly, source, target, "1", Sub(kind, value) progress.Add({kind, value}))

        Assert.Equal("OK", result)
        Assert.Equal(SAMPLE, IO.File.ReadAllText(source))
        Dim d = New Word.Application().Documents.Open(target)
        Assert.Equal("会议" & vbCr, Para(d, 2))
        Assert.Equal("资料", d.Content.Footnotes(1).Range.Text)
        Assert.Equal("翻译" & vbCr & "表格" & vbCr, d.Shapes("T").TextFrame.TextRange.Text)
        ' The maximum first (8 paragraphs, a table, three shapes), then the position up to it.
        Assert.Equal({1, 12}, progress.First())
        Assert.Equal({2, 12}, progress.Last())
    End Sub

End Class
