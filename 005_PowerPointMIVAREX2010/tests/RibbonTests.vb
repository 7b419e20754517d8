<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The add-in's start (ribbon Load), the direction saved at Close, and 設定.</summary>
Public Class RibbonTests

    Const PRES As String = "<presentation><slide><shape type=""msoTextBox"" name=""T""><p>会議</p></shape></slide></presentation>"

    Private Function Start() As OfficeHost.Session
        Return StartHost(GetType(ThisAddIn).Assembly, PRES, ".xml")
    End Function

    <Fact>
    Public Sub LoadFillsTablesAndLabelsFromRegistry()
        Install("2", "テスト翻訳", "PowerPoint")
        Dim host = Start()

        Assert.Same(host.Application, oPPoint)
        Assert.Equal("テスト翻訳", host.Ribbons(0).Tabs(0).Groups(0).Label)
        Assert.Equal(2, L_Select_Num)
        Assert.Equal("51", L_Select(2))
        Assert.Equal(2052, L_Select_LangID(2))
        Assert.Equal("_JCS", L_Select_LangExt(2))
        Assert.Equal("中国語(簡)→日本語", host.Control("中国語(簡)→日本語").Label)
        ' A first start saves the defaults and marks the preparation done.
        Assert.Equal("True", RegValue("PowerPoint", "CREATE_NEW_BOOK"))
        Assert.Equal("GO", RegValue("PowerPoint", "TransPreParations"))
        host.Close()
    End Sub

    <Fact>
    Public Sub SavedDirectionPastTheListFallsBackToTheFirstEverywhere()
        Install("15", "T", "PowerPoint")
        Dim host = Start()
        regDataNew.nCJJC_Sel = 7
        host.Close()

        JB7Setup.Write("1", "T")
        host = Start()
        Assert.Equal(1, nCJ_JCSel)
        Assert.Equal(1, regDataNew.nCJJC_Sel)
        Assert.Equal("英語→日本語", host.Control("英語→日本語").Label)
        host.Close()
        Assert.Equal("1", RegValue("PowerPoint", "CJJC_SELECT"))
    End Sub

    <Fact>
    Public Sub DirectionChosenInTheDialogIsShownAndSavedAtClose()
        Install("15", "T", "PowerPoint")
        Dim host = Start()

        Answer(Of COMJB7_TMSel)(Sub(f)
                                    f.TMListBox.SelectedIndex = 3
                                    f.OK_Button.PerformClick()
                                End Sub)
        host.Click("英語→日本語")
        Assert.Equal(4, regDataNew.nCJJC_Sel)
        Assert.Equal("日本語→中国語(簡)", host.Control("日本語→中国語(簡)").Label)

        host.Close()
        Assert.Equal("4", RegValue("PowerPoint", "CJJC_SELECT"))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedUnderThePowerPointKey()
        Install("2", "T", "PowerPoint")
        Dim host = Start()
        Answer(Of COMJB7EnvDialog)(Sub(f)
                                       f.SheetCreate.Checked = False
                                       f.OK_Button.PerformClick()
                                   End Sub)
        host.Click("設定")
        Assert.False(regDataNew.bCreateSheet)
        host.Close()
        Assert.Equal("False", RegValue("PowerPoint", "CREATE_NEW_SHEET"))
    End Sub

End Class
