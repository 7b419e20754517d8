<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The add-in's start (ribbon Load) and the translation-direction choice saved at Close.</summary>
Public Class RibbonTests

    Const BOOK As String = "<workbook><sheet name=""Sheet1""><cell r=""A1"">こんにちは</cell></sheet></workbook>"

    Private Function Start() As OfficeHost.Session
        Return StartHost(GetType(ThisAddIn).Assembly, BOOK, ".xml")
    End Function

    <Fact>
    Public Sub LoadFillsTablesAndLabelsFromRegistry()
        Install("2", "テスト翻訳", "EXCEL")
        Dim host = Start()

        ' Startup hands the host's Application to oExcel, the object the jobs work through.
        Assert.Same(host.Application, oExcel)
        Assert.Equal("テスト翻訳", host.Ribbons(0).Tabs(0).Groups(0).Label)
        ' UseLanguage "2" gives a two-entry list whose entry 2 has the code "51", and the
        ' direction button carries that entry's label.
        Assert.Equal(2, L_Select_Num)
        Assert.Equal("51", L_Select(2))
        Assert.Equal("中国語(簡)→日本語", host.Control("中国語(簡)→日本語").Label)
        ' A first start saves the defaults and marks the preparation done.
        Assert.Equal("True", RegValue("EXCEL", "CREATE_NEW_BOOK"))
        Assert.Equal("GO", RegValue("EXCEL", "TransPreParations"))
        host.Close()
    End Sub

    <Fact>
    Public Sub SavedDirectionPastTheListFallsBackToTheFirstEverywhere()
        Install("15", "T", "EXCEL")
        Dim host = Start()
        ' 7 is a valid entry of the eight-entry "15" list and is saved at Close; under "1" it lies
        ' past the list, so both selection variables and the button fall back to entry 1.
        regDataNew.nCJJC_Sel = 7
        host.Close()

        JB7Setup.Write("1", "T")
        host = Start()
        Assert.Equal(1, nCJ_JCSel)
        Assert.Equal(1, regDataNew.nCJJC_Sel)
        Assert.Equal("英語→日本語", host.Control("英語→日本語").Label)
        host.Close()
    End Sub

    <Fact>
    Public Sub DirectionChosenInTheDialogIsShownAndSavedAtClose()
        Install("15", "T", "EXCEL")
        Dim host = Start()

        Answer(Of COMJB7_TMSel)(Sub(f)
                                    ' Eight entries with index 0 selected, since the form selects
                                    ' nCJ_JCSel - 1; index 3 becomes direction 4.
                                    Assert.Equal(8, f.TMListBox.Items.Count)
                                    Assert.Equal(0, f.TMListBox.SelectedIndex)
                                    f.TMListBox.SelectedIndex = 3
                                    f.OK_Button.PerformClick()
                                End Sub)
        host.Click("英語→日本語")
        Assert.Equal(4, regDataNew.nCJJC_Sel)
        Assert.Equal("日本語→中国語(簡)", host.Control("日本語→中国語(簡)").Label)

        ' Cancel keeps the direction.
        Answer(Of COMJB7_TMSel)(Sub(f) f.Cancel_Button.PerformClick())
        host.Click("日本語→中国語(簡)")
        Assert.Equal(4, regDataNew.nCJJC_Sel)

        host.Close()
        ' Close writes the direction as the string "4", and the next start shows its label again.
        Assert.Equal("4", RegValue("EXCEL", "CJJC_SELECT"))
        host = Start()
        Assert.Equal("日本語→中国語(簡)", host.Control("日本語→中国語(簡)").Label)
        host.Close()
    End Sub

End Class
