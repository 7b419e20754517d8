''' <summary>Book, sheet and range translation from the ribbon, Japanese to Simplified Chinese.</summary>
Public Class TranslationTests

    ''' <summary>
    ''' One sheet carries every kind of text the book run handles, including a header centre with an
    ''' Excel font code &amp;"ＭＳ 明朝,標準" before its text, and a protected second sheet that must be
    ''' refused.
    ''' </summary>
    Const BOOK As String = "<workbook><sheet name=""Sheet1"">" &
        "<cell r=""A1"">こんにちは</cell><cell r=""B1"">会議</cell><cell r=""A2"" t=""n"">123</cell>" &
        "<header left="""" center=""&amp;&quot;ＭＳ 明朝,標準&quot;会議"" right="""" /><footer left=""資料"" center="""" right="""" />" &
        "<shape type=""msoTextBox"" name=""T"" text=""こんにちは&#10;会議"" />" &
        "<shape type=""msoGroup"" name=""G""><shape type=""msoAutoShape"" name=""R"" text=""売上"" />" &
        "<shape type=""msoGroup"" name=""G2""><shape type=""msoCallout"" name=""C"" text=""合計"" /></shape></shape>" &
        "<shape type=""msoChart"" name=""Chart""><title text=""売上"" /><shape type=""msoTextBox"" name=""CT"" text=""表"" /></shape>" &
        "<shape type=""msoSmartArt"" name=""S""><node text=""会議""><node text=""資料"" /></node></shape>" &
        "<shape type=""msoTextEffect"" name=""W"" text=""翻訳"" />" &
        "</sheet><sheet name=""Locked"" protected=""true""><cell r=""A1"">日本語</cell></sheet></workbook>"

    ''' <summary>Starts with Japanese → Simplified Chinese chosen and the given settings.</summary>
    Private Function Start(ByVal document As String) As OfficeHost.Session
        Install("2", "T", "EXCEL")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, document, ".xml")
        ' Set after the host starts so it overrides the direction the ribbon loaded.
        regDataNew.nCJJC_Sel = 2
        Return host
    End Function

    Private Function Sheet(ByVal host As OfficeHost.Session, ByVal name As String) As Excel.Worksheet
        Return CType(host.Application, Excel.Application).ActiveWorkbook.Worksheets(name)
    End Function

    <Fact>
    Public Sub BookIsTranslatedIntoANewWorkbook()
        Dim host = Start(BOOK)
        Dim source = CType(host.Application, Excel.Application).ActiveWorkbook
        ' Messages are watched before the click because Click returns only when the job ends.
        Dim messages = WatchMessages()
        host.Click("ブック")

        Dim xl = CType(host.Application, Excel.Application)
        ' With the default bCreateBook the run writes into a second workbook, which becomes
        ' active, and the source keeps its text.
        Assert.Equal(2, xl.Workbooks.Count)
        Assert.NotSame(source, xl.ActiveWorkbook)
        Assert.Equal("こんにちは", source.Worksheets("Sheet1").Range("A1").Value)
        Dim ws = Sheet(host, "Sheet1")
        Assert.Equal("你好", ws.Range("A1").Value)
        ' SimSun is the default GB font, applied to translated Chinese cells.
        Assert.Equal("SimSun", ws.Range("A1").Font.Name)
        Assert.Equal("会议", ws.Range("B1").Value)
        ' The numeric cell is left alone and still reads 123 as a Double.
        Assert.Equal(123.0, ws.Range("A2").Value)
        ' Text boxes line by line, groups within groups, the chart's shapes and title font, SmartArt
        ' nodes within nodes, WordArt, and the headers without their font codes.
        Assert.Equal("你好" & vbLf & "会议", ws.Shapes("T").TextFrame.Characters.Text)
        Assert.Equal("SimSun", ws.Shapes("T").TextFrame.Characters.Font.Name)
        Assert.Equal("销售额", ws.Shapes("G").GroupItems("R").TextFrame.Characters.Text)
        Assert.Equal("合计", ws.Shapes("G").GroupItems("G2").GroupItems("C").TextFrame.Characters.Text)
        Assert.Equal("表格", ws.Shapes("Chart").Chart.Shapes("CT").TextFrame.Characters.Text)
        Assert.Equal("SimSun", ws.Shapes("Chart").Chart.ChartTitle.Format.TextFrame2.TextRange.Font.NameFarEast)
        Assert.Equal("会议", ws.Shapes("S").SmartArt.Nodes(1).TextFrame2.TextRange.Text)
        Assert.Equal("资料", ws.Shapes("S").SmartArt.Nodes(1).Nodes(1).TextFrame2.TextRange.Text)
        Assert.Equal("翻译", ws.Shapes("W").TextEffect.Text)
        ' The header keeps only the translated text; the font code before it is gone.
        Assert.Equal("会议", ws.PageSetup.CenterHeader)
        Assert.Equal("资料", ws.PageSetup.LeftFooter)
        ' The protected sheet is refused and left as it was.
        Assert.Equal("日本語", Sheet(host, "Locked").Range("A1").Value)
        ' The protected sheet's refusal is one of the messages, and the book's completion message
        ' comes last.
        Assert.Contains("シートが保護されているため翻訳できません。", messages)
        Assert.Equal("ブック翻訳が終了しました。", messages.Last())
        host.Close()
    End Sub

    <Fact>
    Public Sub ShapesReportAnEngineFailure()
        Dim host = Start("<workbook><sheet name=""Sheet1""><shape type=""msoTextBox"" name=""T"" text=""会議"" />" &
            "<shape type=""msoSmartArt"" name=""S""><node text=""""><node text=""資料"" /></node></shape>" &
            "</sheet><sheet name=""Sheet2""><shape type=""msoGroup"" name=""G""><shape type=""msoAutoShape"" name=""R"" text=""売上"" /></shape></sheet></workbook>")
        ' Closed for the direction, the engine returns a negative result for every text.
        JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        Dim ws = Sheet(host, "Sheet1")
        ' Each shape routine returns False on the engine's failure: a text box, a single shape, a
        ' SmartArt whose first node is empty, and a sheet whose only shape sits inside a group.
        Assert.False(TransTextBox(ws))
        Assert.False(TransAutoShape_Sub(ws.Shapes("T")))
        Assert.False(TransAutoShape_SmartArt(ws.Shapes("S")))
        Assert.False(TransAutoShape(Sheet(host, "Sheet2")))
        host.Close()
    End Sub

    <Fact>
    Public Sub BookInPlaceAsksFirst()
        Dim host = Start(BOOK)
        ' In place, with bDisplayAlert at its default, the run asks for confirmation first.
        regDataNew.bCreateBook = False
        Dim messages = WatchMessages()
        ' The engine's translation lock is free again after a cancelled and after a finished run.
        Dim lockFree = Function() (JSWordKjdllState(L_Select(2), "Set", "MutexTrans", 0) = 0) And (JSWordKjdllState(L_Select(2), "Get", "MutexTrans", 0) = 0)
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonCancel.PerformClick())
        host.Click("ブック")
        ' Cancel leaves the text as it was.
        Assert.Equal("こんにちは", Sheet(host, "Sheet1").Range("A1").Value)
        Assert.True(lockFree())

        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("ブック")
        Dim xl = CType(host.Application, Excel.Application)
        ' Once confirmed, the run stays in the one workbook and overwrites its cells.
        Assert.Equal(1, xl.Workbooks.Count)
        Assert.Equal("你好", Sheet(host, "Sheet1").Range("A1").Value)
        Assert.True(lockFree())
        host.Close()
    End Sub

    <Fact>
    Public Sub NoWorkbookIsReported()
        Dim host = Start(BOOK)
        Dim messages = WatchMessages()
        ' With no workbook open, the book run shows exactly one message and stops.
        CType(host.Application, Excel.Application).ActiveWorkbook.Close()
        host.Click("ブック")
        Assert.Equal({"翻訳するブックがありません。"}, messages.ToArray())
        host.Close()
    End Sub

    <Fact>
    Public Sub AbortFromTheProgressDialogStopsTheRun()
        Dim cells As New System.Text.StringBuilder
        For r = 1 To 1500
            cells.Append("<cell r=""A" & r & """>こんにちは</cell>")
        Next
        Dim host = Start("<workbook><sheet name=""Sheet1"">" & cells.ToString() & "</sheet></workbook>")
        regDataNew.bCreateBook = False
        regDataNew.bDisplayAlert = False
        Dim messages = WatchMessages()
        ' Abort leaves A1500, the last cell, untranslated, and an aborted run shows no message at
        ' all.
        Answer(Of COMJB7_TransKeikaDlg)(Sub(f) f.AbortBTN.PerformClick())
        host.Click("ブック")
        Dim ws = Sheet(host, "Sheet1")
        Assert.Equal("こんにちは", ws.Range("A1500").Value)
        Assert.Empty(messages)
        host.Close()
    End Sub

    <Fact>
    Public Sub SheetIsTranslatedIntoACopy()
        Dim host = Start(BOOK)
        Dim messages = WatchMessages()
        host.Click("シート")
        Dim xl = CType(host.Application, Excel.Application)
        ' The copy is named "Sheet1 (2)" and is the active sheet once the run ends.
        Assert.Equal("Sheet1 (2)", xl.ActiveSheet.Name)
        Assert.Equal("你好", Sheet(host, "Sheet1 (2)").Range("A1").Value)
        ' The copy's shapes and header are translated too, while the original sheet keeps its
        ' text.
        Assert.Equal("你好" & vbLf & "会议", Sheet(host, "Sheet1 (2)").Shapes("T").TextFrame.Characters.Text)
        Assert.Equal("会议", Sheet(host, "Sheet1 (2)").PageSetup.CenterHeader)
        Assert.Equal("こんにちは", Sheet(host, "Sheet1").Range("A1").Value)
        ' Exactly one message, the sheet's completion message.
        Assert.Equal({"シート翻訳が終了しました。"}, messages.ToArray())
        host.Close()
    End Sub

    <Fact>
    Public Sub BookAndSheetEndWithTheirMessagesWhenTheClipboardMessageIsOff()
        Dim host = Start(BOOK)
        host.Select("A1")
        Answer(Of COMJB7_CompleteDialog)(Sub(f)
                                             ' Checking DontDisplayMessage in the range's
                                             ' completion dialog clears bDisplayCompleteMessage,
                                             ' yet the sheet and book runs still report their end.
                                             f.DontDisplayMessage.Checked = True
                                             f.OK_Button.PerformClick()
                                         End Sub)
        host.Click("範囲")
        Assert.False(regDataNew.bDisplayCompleteMessage)
        Dim messages = WatchMessages()
        host.Click("シート")
        Assert.Equal({"シート翻訳が終了しました。"}, messages.ToArray())
        host.Click("ブック")
        Assert.Equal("ブック翻訳が終了しました。", messages.Last())
        host.Close()
    End Sub

    <Fact>
    Public Sub RangeGoesToTheClipboardAndTheSheetStays()
        Dim host = Start(BOOK)
        host.Select("A1:B1")
        Dim shown As Boolean
        Answer(Of COMJB7_CompleteDialog)(Sub(f)
                                             shown = True
                                             f.OK_Button.PerformClick()
                                         End Sub)
        host.Click("範囲")
        Assert.True(shown)
        ' The clipboard holds the row as 你好, a tab, 会议 and a closing CRLF, one tab between
        ' columns.
        Assert.Equal("你好" & vbTab & "会议" & vbCrLf, Clipboard.GetText())
        Dim xl = CType(host.Application, Excel.Application)
        Assert.Equal("こんにちは", Sheet(host, "Sheet1").Range("A1").Value)
        ' The temporary sheet is gone: Sheet1 is active again and the book still has its two
        ' sheets.
        Assert.Equal("Sheet1", xl.ActiveSheet.Name)
        Assert.Equal(2, xl.ActiveWorkbook.Worksheets.Count)
        host.Close()
    End Sub

    <Fact>
    Public Sub RangeIsOverwrittenAfterConfirmation()
        Dim host = Start(BOOK)
        regDataNew.bSelToClipboard = False
        host.Select("A1:B1")
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        host.Click("範囲")
        Dim ws = Sheet(host, "Sheet1")
        Assert.Equal("你好", ws.Range("A1").Value)
        Assert.Equal("会议", ws.Range("B1").Value)
        ' The text box T lies outside A1:B1 and stays untranslated.
        Assert.Equal("こんにちは" & vbLf & "会議", ws.Shapes("T").TextFrame.Characters.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub RangeOfSeveralAreasIsOverwrittenWhole()
        Dim host = Start("<workbook><sheet name=""Sheet1""><cell r=""E1"">こんにちは</cell><cell r=""C3"">会議</cell></sheet></workbook>")
        regDataNew.bSelToClipboard = False
        host.Select("E1,C3")
        Answer(Of COMJB7_AssertDialog)(Sub(f) f.ButtonOK.PerformClick())
        ' In place, a selection of two areas is accepted and both E1 and C3 are translated, unlike
        ' the clipboard run.
        host.Click("範囲")
        Assert.Equal("你好", Sheet(host, "Sheet1").Range("E1").Value)
        Assert.Equal("会议", Sheet(host, "Sheet1").Range("C3").Value)
        host.Close()
    End Sub

    <Fact>
    Public Sub RangeRefusesSeveralAreasAndMoreThan10000Cells()
        Dim host = Start(BOOK)
        Dim completed As Boolean
        Answer(Of COMJB7_CompleteDialog)(Sub(f)
                                             completed = True
                                             f.OK_Button.PerformClick()
                                         End Sub)
        Dim messages = WatchMessages()
        host.Select("A1,B1")
        host.Click("範囲")
        ' To the clipboard, two areas give this one message.
        Assert.Equal({"複数の選択範囲に対して一度にクリップボード翻訳を行うことはできません。"}, messages.ToArray())

        ' To the clipboard, an oversized range gives its message only: no completion dialog and no
        ' untranslated copy on the clipboard.
        Clipboard.SetText("before")
        messages.Clear()
        host.Select("A1:Z400")
        ' A1:Z400 is 26 columns by 400 rows, 10,400 cells, which is past the 10,000-cell limit.
        host.Click("範囲")
        Assert.Equal({"選択された範囲が大きすぎます。（最大10000セル）"}, messages.ToArray())
        Assert.False(completed)
        ' The clipboard keeps the "before" text set above.
        Assert.Equal("before", Clipboard.GetText())

        regDataNew.bSelToClipboard = False
        regDataNew.bDisplayAlert = False
        messages.Clear()
        host.Select("A1:Z400")
        ' In place the same limit applies: the message alone, and A1 keeps its text.
        host.Click("範囲")
        Assert.Equal({"選択された範囲が大きすぎます。（最大10000セル）"}, messages.ToArray())
        Assert.Equal("こんにちは", Sheet(host, "Sheet1").Range("A1").Value)
        host.Close()
    End Sub

End Class
