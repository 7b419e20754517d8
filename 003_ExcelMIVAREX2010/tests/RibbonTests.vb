' Drives the Excel 2010 add-in through a test host. Each test installs settings, starts a session
' on BOOK, queues dialog answers, clicks ribbon controls by label, then checks the shared globals,
' the cells and the registry. Parallel runs are off because the tests share the registry key, the
' module globals regDataNew and oExcel, and TestHost's timer list.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The Excel 2010 ribbon: its start, its own dialogs and the translation buttons.</summary>
Public Class RibbonTests

    Const BOOK As String = "<workbook><sheet name=""Sheet1""><cell r=""A1"">こんにちは</cell><cell r=""B1"">会議</cell></sheet></workbook>"

    Private Function Start() As OfficeHost.Session
        Return StartHost(GetType(ThisAddIn).Assembly, BOOK, ".xml")
    End Function

    Private Function Cell(ByVal host As OfficeHost.Session, ByVal address As String) As Object
        Return CType(host.Application, Excel.Application).ActiveSheet.Range(address).Value
    End Function

    <Fact>
    Public Sub LoadClampsTheSavedDirectionAndCloseSavesTheChoice()
        Install("15", "T2010", "EXCEL")
        Dim host = Start()
        Assert.Same(host.Application, oExcel)
        Assert.Equal("T2010", host.Ribbons(0).Tabs(0).Groups(0).Label)
        Answer(Of COMJB7_TMSel)(Sub(f)
                                    ' Index 7 is the eighth entry, so nCJJC_Sel becomes 8, and
                                    ' closing the host stores that value in CJJC_SELECT.
                                    f.TMListBox.SelectedIndex = 7
                                    f.OK_Button.PerformClick()
                                End Sub)
        host.Click("英語→日本語")
        Assert.Equal(8, regDataNew.nCJJC_Sel)
        host.Close()
        Assert.Equal("8", RegValue("EXCEL", "CJJC_SELECT"))

        ' With two directions only, the saved 8 falls back to the first, in regDataNew too.
        JB7Setup.Write("1", "T2010")
        host = Start()
        Assert.Equal(1, regDataNew.nCJJC_Sel)
        Assert.Equal("英語→日本語", host.Control("英語→日本語").Label)
        host.Close()
    End Sub

    <Fact>
    Public Sub SettingsDialogIsThisPartsOwn()
        Install("2", "T", "EXCEL")
        Dim host = Start()
        Answer(Of ExcelMIVAREX_2010.COMJB7EnvDialog)(Sub(f)
                                                         f.SheetOverwrite.Checked = True
                                                         f.OK_Button.PerformClick()
                                                     End Sub)
        host.Click("設定")
        Assert.False(regDataNew.bCreateSheet)
        host.Close()
    End Sub

    <Fact>
    Public Sub BookSheetAndRangeButtonsTranslate()
        Install("2", "T", "EXCEL")
        Dim host = Start()
        ' These are set after Start and before the clicks, so no confirmation or completion dialog
        ' interrupts. WatchMessages closes the remaining message boxes and keeps their text.
        regDataNew.nCJJC_Sel = 2
        regDataNew.bDisplayCompleteMessage = False
        regDataNew.bDisplayAlert = False
        Dim messages = WatchMessages()
        Dim xl = CType(host.Application, Excel.Application)

        host.Select("A1")
        host.Click("範囲")
        Assert.Equal("你好" & vbCrLf, Clipboard.GetText())

        host.Click("シート")
        Assert.Equal("Sheet1 (2)", xl.ActiveSheet.Name)
        Assert.Equal("会议", Cell(host, "B1"))

        xl.ActiveWorkbook.Worksheets("Sheet1").Activate()
        host.Click("ブック")
        ' The book button produces a second workbook, and the two collected messages are the sheet
        ' and book completions in that order.
        Assert.Equal(2, xl.Workbooks.Count)
        Assert.Equal("你好", xl.ActiveWorkbook.Worksheets("Sheet1").Range("A1").Value)
        Assert.Equal({"シート翻訳が終了しました。", "ブック翻訳が終了しました。"}, messages.ToArray())
        host.Close()
    End Sub

End Class
