<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The add-in's start (ribbon Load), the translation-direction choice saved at Close, and the settings dialog.</summary>
Public Class RibbonTests

    Const DOC As String = "<document><p>こんにちは</p></document>"

    ''' <summary>The engine's setup step; the add-in starts as new (002's library keeps the settings under EXCEL).</summary>
    Public Shared Sub Setup(ByVal useLanguage As String, Optional ByVal title As String = "T")
        Install(useLanguage, title, "WORD")
        Install(useLanguage, title, "EXCEL")
    End Sub

    Private Function Start() As OfficeHost.Session
        Return StartHost(GetType(ThisAddIn).Assembly, DOC, ".xml")
    End Function

    <Fact>
    Public Sub LoadFillsTablesAndLabelsFromRegistry()
        Setup("2", "テスト翻訳")
        Dim host = Start()

        Assert.Same(host.Application, oWord)
        Assert.Equal("テスト翻訳", host.Ribbons(0).Tabs(0).Groups(0).Label)
        Assert.Equal("テスト翻訳", WordAppName)
        Assert.Equal(2, L_Select_Num)
        Assert.Equal("51", L_Select(2))
        Assert.Equal("_JCS", L_Select_LangExt(2))
        Assert.Equal("中国語(簡)→日本語", host.Control("中国語(簡)→日本語").Label)
        ' A first start saves the defaults and marks the preparation done.
        Assert.Equal("True", RegValue("EXCEL", "CREATE_NEW_BOOK"))
        Assert.Equal("GO", RegValue("WORD", "TransPreParations"))
        host.Close()
    End Sub

    <Fact>
    Public Sub SavedDirectionPastTheListFallsBackToTheFirstEverywhere()
        Setup("15")
        Dim host = Start()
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
        Setup("15")
        Dim host = Start()

        Answer(Of COMJB7_TMSel)(Sub(f)
                                    Assert.Equal(8, f.TMListBox.Items.Count)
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
        Assert.Equal("4", RegValue("EXCEL", "CJJC_SELECT"))
        host = Start()
        Assert.Equal("日本語→中国語(簡)", host.Control("日本語→中国語(簡)").Label)
        host.Close()
    End Sub

    <Fact>
    Public Sub SettingsDialogOkSavesTheChoices()
        Setup("15")
        Dim host = Start()
        Answer(Of COMJB7EnvDialog)(Sub(f)
                                       f.BookOverwrite.Checked = True
                                       f.NotDisplayAlert.Checked = True
                                       f.OK_Button.PerformClick()
                                   End Sub)
        host.Click("設定")
        Assert.False(regDataNew.bCreateBook)
        Assert.False(regDataNew.bDisplayAlert)
        host.Close()
        Assert.Equal("False", RegValue("EXCEL", "CREATE_NEW_BOOK"))
        Assert.Equal("False", RegValue("EXCEL", "DISPLAY_ALERT"))
    End Sub

End Class
