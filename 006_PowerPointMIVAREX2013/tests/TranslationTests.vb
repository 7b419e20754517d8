<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The 2013 translation modules behind the PowerPoint ribbon: presentation, slide (with a chart)
''' and selection, and the batch call, Japanese to Simplified Chinese.
''' </summary>
Public Class TranslationTests

    ''' <summary>
    ''' Two slides. Slide 1 has a size-40 title, a body of two paragraphs (the second split by a
    ''' line break) and notes. Slide 2 has a text box and a chart holding a title and its own text
    ''' box.
    ''' </summary>
    Const PRES As String = "<presentation>" &
        "<slide><shape type=""msoPlaceholder"" name=""Title""><p size=""40"">会議</p></shape>" &
        "<shape type=""msoTextBox"" name=""Body""><p>こんにちは</p><p>売上<br/>合計</p></shape><notes><p>資料</p></notes></slide>" &
        "<slide><shape type=""msoTextBox"" name=""T2""><p>翻訳</p></shape>" &
        "<shape type=""msoChart"" name=""Chart""><title text=""売上"" /><shape type=""msoTextBox"" name=""CT""><p>表</p></shape></shape></slide>" &
        "</presentation>"

    ' A text box, then an empty WordArt (the clipboard refuses empty text); a group.
    Const PRES2 As String = "<presentation><slide><shape type=""msoTextBox"" name=""T""><p>翻訳</p></shape>" &
        "<shape type=""msoTextEffect"" name=""W""/></slide><slide><shape type=""msoGroup"" name=""G"">" &
        "<shape type=""msoTextBox"" name=""GT""><p>翻訳</p></shape></shape></slide></presentation>"

    ''' <summary>
    ''' Selection 2 goes into both globals, and every engine call in these tests passes L_Select(2)
    ''' to match.
    ''' </summary>
    Private Function Start(Optional ByVal doc As String = PRES) As OfficeHost.Session
        Install("2", "T", "PowerPoint")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, doc, ".xml")
        nCJ_JCSel = 2
        regDataNew.nCJJC_Sel = 2
        Return host
    End Function

    Private Function Active(ByVal host As OfficeHost.Session) As PowerPoint.Presentation
        Return CType(host.Application, PowerPoint.Application).ActivePresentation
    End Function

    Private Function Text(ByVal slide As PowerPoint.Slide, ByVal name As String) As PowerPoint.TextRange
        Return slide.Shapes(name).TextFrame.TextRange
    End Function

    ' The engine is closed and the translation mutex free again.
    Private Sub AssertEngineReleased()
        ' Both calls pass L_Select(2), the same selection that Start sets.
        Assert.Equal(-2, JSWordClipTransClip(L_Select(2), 1, 4))
        Assert.Equal(0, JSWordKjdllState(L_Select(2), "Set", "MutexTrans", 0))
        JSWordKjdllState(L_Select(2), "Get", "MutexTrans", 0)
    End Sub

    <Fact>
    Public Sub PresentationIsTranslatedIntoACopy()
        Dim host = Start()
        Dim messages = WatchMessages()
        host.Click("プレゼンテーション")
        Dim copy = Active(host)
        ' The translation lands in a new file whose name ends in _JCS1, and the only message shown
        ' names that file.
        Assert.EndsWith("_JCS1.xml", copy.Name)
        Assert.Contains("訳文ファイル: ", messages.Single())
        Assert.Equal("会议", Text(copy.Slides(1), "Title").Text)
        ' Translation keeps the run's font size.
        Assert.Equal(40.0F, Text(copy.Slides(1), "Title").Font.Size)
        ' The CR between paragraphs and the vertical tab from the line break survive translation.
        Assert.Equal("你好" & vbCr & "销售额" & vbVerticalTab & "合计", Text(copy.Slides(1), "Body").Text)
        Assert.Equal("资料", copy.Slides(1).NotesPage.Shapes.Placeholders(2).TextFrame.TextRange.Text)
        ' The copy is saved with the translation, while the source file on disk still holds the
        ' original text.
        Assert.Contains("翻译", IO.File.ReadAllText(copy.FullName))
        Assert.Contains("会議", IO.File.ReadAllText(host.DocumentPath))
        host.Close()
    End Sub

    <Fact>
    Public Sub SlideWithAChartIsTranslatedIntoACopy()
        Dim host = Start()
        ' With slide 2 selected, the copy holds that one slide only.
        host.Select("2")
        Dim messages = WatchMessages()
        host.Click("スライド")
        Dim copy = Active(host)
        Assert.Equal(1, copy.Slides.Count)
        Dim chart = copy.Slides(1).Shapes("Chart").Chart
        Assert.Equal("销售额", chart.ChartTitle.Text)
        ' TransAutoShape_Chart replaces the whole title and gives it one font, so a single font
        ' name is checked.
        Assert.Equal("SimSun", chart.ChartTitle.Store.FontName)
        ' Text boxes drawn inside the chart are translated along with its title.
        Assert.Equal("表格", chart.Shapes("CT").TextFrame.TextRange.Text)
        Assert.Equal("翻译", Text(copy.Slides(1), "T2").Text)
        ' Only the confirmation of the copy's name is shown.
        Assert.Contains("訳文ファイル: ", messages.Single())
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectionIsReplacedLineByLineAfterConfirmation()
        Dim host = Start()
        regDataNew.bSelToClipboard = False
        ' Counting the CR at 6, characters 7 to 11 of Body are exactly the second paragraph: 売上,
        ' vertical tab, 合計. The assertion below expects the first paragraph unchanged.
        host.Select("1/Body/7:5")
        ' Cancelling the alert releases the engine.
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonCancel.PerformClick())
        host.Click("範囲")
        AssertEngineReleased()
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("範囲")
        Dim body = Text(Active(host).Slides(1), "Body")
        Assert.Equal("こんにちは" & vbCr & "销售额" & vbVerticalTab & "合计", body.Text)
        ' The replaced paragraph gets its East Asian font set.
        Assert.Equal("SimSun", body.Paragraphs(2).Font.NameFarEast)
        host.Close()
    End Sub

    <Fact>
    Public Sub NotesPagesWithoutTextPlaceholderStillReleaseTheEngine()
        Dim host = Start()
        ' Both switches are off so the run works on the open presentation with no dialog. Each
        ' notes page then loses its first placeholder.
        regDataNew.bCreateBook = False
        regDataNew.bDisplayAlert = False
        For Each slide As PowerPoint.Slide In Active(host).Slides
            slide.NotesPage.Shapes.List.RemoveAt(1)
        Next
        host.Click("プレゼンテーション")
        ' Slide 2 is still reached, so missing notes text does not stop the run.
        Assert.Equal("翻译", Text(Active(host).Slides(2), "T2").Text)
        AssertEngineReleased()
        host.Close()
    End Sub

    <Fact>
    Public Sub SlideStoppedByAnErrorIsNotSavedAsDone()
        Dim host = Start(PRES2)
        host.Select("1")
        WatchMessages()
        ' The empty WordArt makes the run return -1. The text box before it is already changed in
        ' memory, but the file is not saved.
        Assert.Equal(-1L, COMJB7_TransPPSheet.TransSheet())
        Assert.Equal("翻译", Text(Active(host).Slides(1), "T").Text)
        Assert.DoesNotContain("翻译", IO.File.ReadAllText(Active(host).FullName))
        host.Close()
    End Sub

    <Fact>
    Public Sub GroupInClipboardModeIsLeftAsItIs()
        Dim host = Start(PRES2)
        regDataNew.bSelToClipboard = True
        ' RGItemCall is called directly, so the engine is opened and closed around it here.
        JSWordAppInitial(L_Select(2), 3)
        Assert.True(RGItemCall(Active(host).Slides(2).Shapes("G")))
        JSWordClose(L_Select(2))
        ' In clipboard mode the group's text stays as it is, and the translation goes to the
        ' clipboard instead.
        Assert.Equal("翻訳", Active(host).Slides(2).Shapes("G").GroupItems("GT").TextFrame.TextRange.Text)
        Assert.Equal("翻译", Clipboard.GetText())
        host.Close()
    End Sub

    <Fact>
    Public Sub BatchWritesTheTranslationToTheTarget()
        Install("2", "T", "PowerPoint")
        ' A unique temporary name keeps runs apart, and the target sits beside the source.
        Dim source = IO.Path.Combine(IO.Path.GetTempPath(), "batch-" & Guid.NewGuid().ToString("N") & ".xml")
        Dim target = source.Replace(".xml", "-out.xml")
        IO.File.WriteAllText(source, PRES)
        Dim progress As New List(Of String)
        Dim res = OfficeHost.Session.RunBatch(GetType(ThisAddIn).Assembly, source, target, "0", Sub(kind, value) progress.Add(kind & ":" & value))

        Assert.Equal("OK", res)
        ' Progress reports arrive in this order.
        Assert.Equal({"1:2", "2:1", "2:2"}, progress.ToArray())
        Assert.Contains("销售额", XElement.Load(target).Value)
        ' The batch leaves the source file byte for byte unchanged.
        Assert.Equal(PRES, IO.File.ReadAllText(source))
    End Sub

End Class
