''' <summary>The settings dialog (設定), with this machine's fonts.</summary>
Public Class SettingsTests

    Const BOOK As String = "<workbook><sheet name=""Sheet1""><cell r=""A1"">こんにちは</cell></sheet></workbook>"

    ''' <summary>The families fontconfig says cover a language.</summary>
    Private Function Families(ByVal lang As String) As String
        ' fc-list prints one line per family set covering the language, with aliases split by
        ' commas; the leading line break and the comma replacement let each name be matched as a
        ' whole line.
        Dim p = Process.Start(New ProcessStartInfo("fc-list", ":lang=" & lang & " family") With {.RedirectStandardOutput = True, .UseShellExecute = False})
        Dim text = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return vbLf & text.Replace(",", vbLf)
    End Function

    Private Sub AssertCovers(ByVal list As ListBox, ByVal lang As String)
        Dim covering = Families(lang)
        ' lang doubles as the failure message; each list must be enabled and offer more than one
        ' family.
        Assert.True(list.Enabled And list.Items.Count > 1, lang)
        For Each name As String In list.Items
            ' Wrapping the name in line breaks means a name that is only part of a family's name
            ' does not pass.
            Assert.Contains(vbLf & name & vbLf, covering)
        Next
    End Sub

    <Fact>
    Public Sub OkSavesTheChoicesAndFontsListOnlyCoveringFamilies()
        Install("15", "T", "EXCEL")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, BOOK, ".xml")
        Dim chosen As String = Nothing
        Answer(Of COMJB7EnvDialog)(Sub(f)
                                       AssertCovers(f.FontListBox1, "ja")
                                       AssertCovers(f.FontListBox2, "zh-cn")
                                       AssertCovers(f.FontListBox3, "zh-tw")
                                       AssertCovers(f.FontListBox4, "ko")
                                       AssertCovers(f.FontListBox5, "en")
                                       ' Checking BookOverwrite and NotDisplayAlert clears
                                       ' bCreateBook and bDisplayAlert, as the assertions after
                                       ' the click show.
                                       f.BookOverwrite.Checked = True
                                       f.NotDisplayAlert.Checked = True
                                       f.FontListBox2.SelectedIndex = 1
                                       ' Text is read after SelectedIndex changes, so it holds the
                                       ' family the dialog will save.
                                       chosen = f.FontListBox2.Text
                                       f.OK_Button.PerformClick()
                                   End Sub)
        host.Click("設定")
        Assert.False(regDataNew.bCreateBook)
        Assert.False(regDataNew.bDisplayAlert)
        Assert.Equal(chosen, regDataNew.szGBFont)
        ' Entry 4 is Japanese → Simplified Chinese: its target font is the Chinese one.
        Assert.Equal(chosen, L_Select_Font(4, 1))
        host.Close()
        ' Close stores the choices as strings, the Boolean as "False".
        Assert.Equal(chosen, RegValue("EXCEL", "GBFONT"))
        Assert.Equal("False", RegValue("EXCEL", "CREATE_NEW_BOOK"))
    End Sub

    <Fact>
    Public Sub CancelKeepsTheSettings()
        Install("2", "T", "EXCEL")
        Dim host = StartHost(GetType(ThisAddIn).Assembly, BOOK, ".xml")
        Dim messages = WatchMessages()
        Answer(Of COMJB7EnvDialog)(Sub(f)
                                       ' 詳細設定 shows the engine's settings.
                                       f.BtnTransCfg.PerformClick()
                                       ' Exactly one message box appears for 詳細設定, and its text
                                       ' names JB7Trans.dic.
                                       Assert.Contains("JB7Trans.dic", messages.Single())
                                       ' Only the Japanese and Simplified Chinese groups are shown.
                                       Assert.False(f.GroupBox7.Visible)
                                       Assert.True(f.GroupBox6.Visible)
                                       f.BookOverwrite.Checked = True
                                       f.Cancel_Button.PerformClick()
                                   End Sub)
        host.Click("設定")
        ' Cancel discarded the checked box, so bCreateBook keeps its default True.
        Assert.True(regDataNew.bCreateBook)
        host.Close()
    End Sub

End Class
