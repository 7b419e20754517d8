''' <summary>Presentation, slide and selection translation from the ribbon, and the batch call, Japanese to Simplified Chinese.</summary>
Public Class TranslationTests

    Const PRES As String = "<presentation>" &
        "<slide><shape type=""msoPlaceholder"" name=""Title""><p size=""40"">会議</p></shape>" &
        "<shape type=""msoTextBox"" name=""Body""><p>こんにちは</p><p>売上<br/>合計</p></shape><notes><p>資料</p></notes></slide>" &
        "<slide><shape type=""msoTextBox"" name=""T2""><p>翻訳</p></shape>" &
        "<shape type=""msoChart"" name=""Chart""><title text=""売上"" /><shape type=""msoTextBox"" name=""CT""><p>表</p></shape></shape></slide>" &
        "</presentation>"

    ''' <summary>Starts with Japanese → Simplified Chinese chosen.</summary>
    Private Function Start(ByVal document As String) As OfficeHost.Session
        Install("2", "T", "PowerPoint")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, document, ".xml")
        nCJ_JCSel = 2
        regDataNew.nCJJC_Sel = 2
        Return host
    End Function

    Private Function InPlace(ByVal document As String) As OfficeHost.Session
        Dim host = Start(document)
        regDataNew.bCreateBook = False
        regDataNew.bCreateSheet = False
        regDataNew.bDisplayAlert = False
        Return host
    End Function

    Private Function Active(ByVal host As OfficeHost.Session) As PowerPoint.Presentation
        Return CType(host.Application, PowerPoint.Application).ActivePresentation
    End Function

    Private Function Text(ByVal slide As PowerPoint.Slide, ByVal name As String) As PowerPoint.TextRange
        Return slide.Shapes(name).TextFrame.TextRange
    End Function

    <Fact>
    Public Sub PresentationIsTranslatedIntoACopyWithTheFirstFreeNumber()
        Dim host = Start(PRES)
        Dim taken = host.DocumentPath.Replace(".xml", "_JCS1.xml")
        IO.File.WriteAllText(taken, "")
        Dim messages = WatchMessages()
        host.Click("プレゼンテーション")

        Dim copy = Active(host)
        Assert.Equal(IO.Path.GetFileName(host.DocumentPath.Replace(".xml", "_JCS2.xml")), copy.Name)
        Assert.Contains("訳文ファイル: ", messages.Single())
        ' Every slide and the notes; the line break inside a paragraph stays.
        Assert.Equal("会议", Text(copy.Slides(1), "Title").Text)
        Assert.Equal("SimSun", Text(copy.Slides(1), "Title").Font.NameFarEast)
        Assert.Equal(Microsoft.Office.Core.MsoLanguageID.msoLanguageIDSimplifiedChinese, Text(copy.Slides(1), "Title").LanguageID)
        Assert.Equal("你好" & vbCr & "销售额" & vbVerticalTab & "合计", Text(copy.Slides(1), "Body").Text)
        Assert.Equal("资料", copy.Slides(1).NotesPage.Shapes.Placeholders(2).TextFrame.TextRange.Text)
        Assert.Equal("翻译", Text(copy.Slides(2), "T2").Text)
        ' The copy is saved; the original is left as it was, open and on disk.
        Assert.Contains("翻译", IO.File.ReadAllText(copy.FullName))
        Assert.Equal("会議", Text(CType(host.Application, PowerPoint.Application).Presentations(1).Slides(1), "Title").Text)
        Assert.Contains("会議", IO.File.ReadAllText(host.DocumentPath))
        host.Close()
    End Sub

    <Fact>
    Public Sub PresentationInPlaceAsksFirst()
        Dim host = Start(PRES)
        regDataNew.bCreateBook = False
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonCancel.PerformClick())
        host.Click("プレゼンテーション")
        Assert.Equal("会議", Text(Active(host).Slides(1), "Title").Text)

        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("プレゼンテーション")
        Assert.Equal(1, CType(host.Application, PowerPoint.Application).Presentations.Count)
        Assert.Equal("会议", Text(Active(host).Slides(1), "Title").Text)
        ' An in-place run is not saved.
        Assert.Contains("会議", IO.File.ReadAllText(host.DocumentPath))
        host.Close()
    End Sub

    <Fact>
    Public Sub NotesPagesWithoutTextPlaceholderStillReleaseTheEngine()
        Dim host = InPlace(PRES)
        For Each slide As PowerPoint.Slide In Active(host).Slides
            slide.NotesPage.Shapes.List.RemoveAt(1)
        Next
        host.Click("プレゼンテーション")
        Assert.Equal("翻译", Text(Active(host).Slides(2), "T2").Text)
        Assert.Equal(0, JSWordKjdllState("51", "Set", "MutexTrans", 0))
        JSWordKjdllState("51", "Get", "MutexTrans", 0)
        host.Close()
    End Sub

    <Fact>
    Public Sub GroupsAreUngroupedAndTheirShapesTranslated()
        Dim host = InPlace("<presentation><slide><shape type=""msoGroup"" name=""G"">" &
            "<shape type=""msoTextBox"" name=""A""><p>資料</p></shape>" &
            "<shape type=""msoGroup"" name=""G2""><shape type=""msoAutoShape"" name=""B""><p>会議</p></shape></shape>" &
            "</shape></slide></presentation>")
        host.Click("プレゼンテーション")
        ' One level is taken apart; the group that comes up is translated through its items.
        Dim slide = Active(host).Slides(1)
        Assert.Equal({"A", "G2"}, slide.Shapes.List.Select(Function(s) s.Name).ToArray())
        Assert.Equal("资料", Text(slide, "A").Text)
        Assert.Equal("会议", slide.Shapes("G2").GroupItems("B").TextFrame.TextRange.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub TableCellsAreTranslatedUnlessAlreadyInTheTargetLanguage()
        Dim host = InPlace("<presentation><slide><shape type=""msoTable"" name=""Table""><table>" &
            "<tr><td><p>合計</p></td><td><p lang=""2052"">日本語</p></td></tr></table></shape></slide></presentation>")
        host.Click("プレゼンテーション")
        Dim table = Active(host).Slides(1).Shapes("Table").Table
        Assert.Equal("合计", table.Cell(1, 1).Shape.TextFrame.TextRange.Text)
        Assert.Equal("日本語", table.Cell(1, 2).Shape.TextFrame.TextRange.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub ParagraphFormatsAreRestoredAndWiderTextShrunk()
        Dim host = InPlace("<presentation><slide><shape type=""msoTextBox"" name=""T"">" &
            "<p size=""24"" bold=""true"">こんにちは</p><p size=""24"" italic=""true"" color=""255"">売上</p></shape></slide></presentation>")
        host.Click("プレゼンテーション")
        Dim body = Text(Active(host).Slides(1), "T")
        Assert.Equal("你好" & vbCr & "销售额", body.Text)
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoTrue, body.Paragraphs(1).Font.Bold)
        Assert.Equal(24.0F, body.Paragraphs(1).Font.Size)
        ' The second paragraph gets its own format back, and is made as narrow as it was (2 × 24).
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoFalse, body.Paragraphs(2).Font.Bold)
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoTrue, body.Paragraphs(2).Font.Italic)
        Assert.Equal(255, body.Paragraphs(2).Font.Color.RGB)
        Assert.Equal(16.0F, body.Paragraphs(2).Font.Size)
        host.Close()
    End Sub

    <Fact>
    Public Sub WrappedLinesGoWithTheirSentenceUpToTheBreak()
        ' こんにちは wraps after four characters; the line break switches to line by line.
        Const P As String = "<p>売上<br/>こんにちは</p>"
        Dim notes = "<p>売上<br/>" & New String("あ"c, 25) & "こんにちは</p>"
        For Each button In {"範囲", "スライド", "プレゼンテーション"}
            Dim host = InPlace("<presentation><slide><shape type=""msoTextBox"" name=""T"" width=""72"">" & P & "</shape>" &
                "<shape type=""msoGroup"" name=""G""><shape type=""msoGroup"" name=""G2""><shape type=""msoTextBox"" name=""B"" width=""72"">" & P & "</shape></shape></shape>" &
                "<shape type=""msoTable"" name=""Tb""><table><tr><td width=""72"">" & P & "</td></tr></table></shape><notes>" & notes & "</notes></slide></presentation>")
            regDataNew.bSelToClipboard = False
            host.Select("1/T/*")
            host.Click(button)
            Dim slide = Active(host).Slides(1)
            Assert.Equal("销售额" & vbVerticalTab & "你好", Text(slide, "T").Text)
            If button <> "範囲" Then
                Assert.Equal("销售额" & vbVerticalTab & "你好", slide.Shapes("G2").GroupItems("B").TextFrame.TextRange.Text)
                Assert.Equal("销售额" & vbVerticalTab & "你好", slide.Shapes("Tb").Table.Cell(1, 1).Shape.TextFrame.TextRange.Text)
                Assert.EndsWith("你好", slide.NotesPage.Shapes.Placeholders(2).TextFrame.TextRange.Text)
            End If
            host.Close()
        Next
    End Sub

    <Fact>
    Public Sub WordArtSmartArtAndChartAreTranslated()
        Dim host = InPlace("<presentation><slide><shape type=""msoTextEffect"" name=""W""><p>翻訳</p></shape>" &
            "<shape type=""msoSmartArt"" name=""S""><node text=""会議""><node text=""資料"" /></node></shape>" &
            "<shape type=""msoChart"" name=""C""><title text=""売上"" /><shape type=""msoTextBox"" name=""CT""><p>表</p></shape></shape>" &
            "</slide></presentation>")
        host.Click("プレゼンテーション")
        Dim shapes = Active(host).Slides(1).Shapes
        Assert.Equal("翻译", shapes("W").TextEffect.Text)
        Assert.Equal("SimSun", shapes("W").TextEffect.FontName)
        Assert.Equal("会议", shapes("S").SmartArt.Nodes(1).TextFrame2.TextRange.Text)
        Assert.Equal("资料", shapes("S").SmartArt.Nodes(1).Nodes(1).TextFrame2.TextRange.Text)
        Assert.Equal("销售额", shapes("C").Chart.ChartTitle.Text)
        Assert.Equal("表格", shapes("C").Chart.Shapes("CT").TextFrame.TextRange.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub AbortFromTheProgressDialogStopsTheRun()
        Dim slides As New System.Text.StringBuilder
        For i = 1 To 300
            slides.Append("<slide><shape type=""msoTextBox"" name=""T""><p>こんにちは</p></shape></slide>")
        Next
        Dim host = InPlace("<presentation>" & slides.ToString() & "</presentation>")
        Answer(Of COMJB7_TransKeikaDlg)(Sub(f) f.AbortBTN.PerformClick())
        host.Click("プレゼンテーション")
        Assert.Equal("你好", Text(Active(host).Slides(1), "T").Text)
        Assert.Equal("こんにちは", Text(Active(host).Slides(300), "T").Text)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) TypeOf f Is COMJB7_TransKeikaDlg)
        host.Close()
    End Sub

    <Fact>
    Public Sub SlideIsTranslatedIntoACopyHoldingOnlyThatSlide()
        Dim host = Start(PRES)
        host.Select("2")
        WatchMessages()
        host.Click("スライド")
        Dim copy = Active(host)
        Assert.EndsWith("_JCS1.xml", copy.Name)
        Assert.Equal(1, copy.Slides.Count)
        Assert.Equal("翻译", Text(copy.Slides(1), "T2").Text)
        Assert.Contains("翻译", IO.File.ReadAllText(copy.FullName))
        Assert.Equal(2, CType(host.Application, PowerPoint.Application).Presentations(1).Slides.Count)
        Assert.Contains("翻訳", IO.File.ReadAllText(host.DocumentPath))
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectionGoesToTheClipboardAndTheSlideStays()
        Dim host = Start(PRES)
        host.Select("1/Body/*")
        host.Click("範囲")
        Assert.Equal("你好" & vbCr & "销售额" & vbVerticalTab & "合计", Clipboard.GetText())
        Assert.Equal("こんにちは", Text(Active(host).Slides(1), "Body").Paragraphs(1).Text.TrimEnd(vbCr))
        Dim done = Application.OpenForms.OfType(Of COMJB7_CompleteDialog)().Single()
        done.OK_Button.PerformClick()
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectionIsReplacedAfterConfirmation()
        Dim host = Start(PRES)
        regDataNew.bSelToClipboard = False
        host.Select("1/Body/1:5")
        ' Cancel releases the engine's lock.
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonCancel.PerformClick())
        host.Click("範囲")
        Assert.Equal(0, JSWordKjdllState("51", "Set", "MutexTrans", 0))
        JSWordKjdllState("51", "Get", "MutexTrans", 0)
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("範囲")
        Dim body = Text(Active(host).Slides(1), "Body")
        Assert.Equal("你好" & vbCr & "売上" & vbVerticalTab & "合計", body.Text)
        Assert.Equal("SimSun", body.Characters(1, 2).Font.NameFarEast)
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectionThatIsNoTextIsLeftAlone()
        Dim host = Start(PRES)
        host.Select("1/Body")
        Clipboard.SetText("x")
        host.Click("範囲")
        Assert.Equal("x", Clipboard.GetText())
        Assert.Equal("こんにちは", Text(Active(host).Slides(1), "Body").Paragraphs(1).Text.TrimEnd(vbCr))
        host.Close()
    End Sub

    <Fact>
    Public Sub BatchWritesTheTranslationToTheTarget()
        Install("2", "T", "PowerPoint")
        Dim source = IO.Path.Combine(IO.Path.GetTempPath(), "batch-" & Guid.NewGuid().ToString("N") & ".xml")
        Dim target = source.Replace(".xml", "-out.xml")
        IO.File.WriteAllText(source, PRES)
        Dim progress As New List(Of String)
        Dim res = OfficeHost.Session.RunBatch(GetType(ThisAddIn).Assembly, source, target, "0", Sub(kind, value) progress.Add(kind & ":" & value))

        Assert.Equal("OK", res)
        Assert.Equal({"1:2", "2:1", "2:2"}, progress.ToArray())
        Dim result = XElement.Load(target).Value
        Assert.Contains("会议", result)
        Assert.Contains("表格", result)
        Assert.Equal(PRES, IO.File.ReadAllText(source))
    End Sub

End Class
