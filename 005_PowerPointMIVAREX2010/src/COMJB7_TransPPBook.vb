' Translates the text of the active PowerPoint presentation through the JSWord functions, using
' the system clipboard to carry the text: it is copied or placed on the clipboard,
' JSWordClipTransClip is called, and the result is read back or pasted in place. TransBook drives
' the run. It first makes an output copy or asks for confirmation, then ungroups shapes and walks
' slides, shapes, table cells and notes pages. After each translation it reapplies saved paragraph
' formats and shrinks fonts so the text fits its old line count and width. SmartArt, charts and
' the shapes inside charts go to the TransAutoShape functions, which call one another recursively
' and report failure as False. Everything relies on module and global state (bBatch, p_hWnd,
' regDataNew, oPPoint, FT_Array, nParagraphLineWidth), and in TransBook the translation calls run
' between the MutexTrans Set and Get calls and the engine's JSWordAppInitial and JSWordClose.
Option Explicit On
Module COMJB7_TransPPBook
    '＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊
    '　　　機能：翻訳処理
    '＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊＊
    Dim iProgressPast As Long
    ''' <summary>
    ''' Slide count of the presentation, sent as the range when batch progress starts; only the
    ''' batch path sets it.
    ''' </summary>
    Dim iProgressEnd As Long
    ''' <summary>
    ''' Chooses between the interactive run and the batch run. When True, TransBook shows no dialogs
    ''' and makes no copy, reports progress by posting messages to p_hWnd, polls the registry for a
    ''' stop request, and saves the presentation in place at the end. Its value is set outside this
    ''' module.
    ''' </summary>
    Public bBatch As Boolean
    ''' <summary>
    ''' Window that receives the batch progress messages; only used when bBatch is True.
    ''' </summary>
    Public p_hWnd As Long

    ''' <summary>
    ''' Translates the active presentation slide by slide. Returns 0 once the run reaches the
    ''' cleanup steps, whether it finished, was cancelled or stopped after a failed translation.
    ''' Returns -1 when the user declines the copy or the alert, the copy cannot be made, or an
    ''' error happens before the slide loop. The labels are reached by falling through: a normal
    ''' finish passes ErrTransBook_Shapes (save) and then ErrTransBook_Shape_TextRange (close and
    ''' release), so those blocks must stay reachable on every exit after MutexTrans is set.
    ''' </summary>
    Public Function TransBook() As Long
        Dim pTransKeikaDlg As New COMJB7_TransKeikaDlg
        Dim assertDlg As New COMJB7_AssertDialog
        Dim nParaRows As Integer, nParaCols As Integer
        Dim i As Integer, nLineCounter As Integer, iReturn As Long
        Dim k As Integer, nLineCount1 As Integer, nCharCount As Integer, nLineJoin As Integer
        Dim nAsc As Integer
        Dim iWndResult As Long
        Dim bParaHaveLine13 As Boolean  'sign of Paragraph include ver-line('
        Dim bRet As Boolean
        Dim sBuf As String              '動作設定
        Dim bHaveText As Boolean        'blank check of the textframe2
        Dim retStatus As Long
        Dim nMatsusaiNum As Integer
        Dim nMatsusaiBeginPosition As Integer
        Dim nCol As Integer, nRow As Integer
        Dim strFullName As String

        ' Until the handler changes below, an error means nothing has been set up yet, so
        ' ErrTransBook only calls the MutexTrans Get and returns -1.
        On Error GoTo ErrTransBook

        '全スライドを未選択状態にする
        oPPoint.ActiveWindow.Selection.Unselect()
        ' sBuf receives the batch stop flag read from the registry on each slide; it starts empty
        ' so it never equals STOP before a value has been read.
        sBuf = ""

        ' Interactive runs either work on a saved copy or warn the user first; batch runs go
        ' straight to translating the open presentation.
        If bBatch = False Then
            strFullName = ""

            ' With bCreateBook set, CopyPasteAll saves a copy of the presentation under a new name
            ' and opens it, so the translation below changes the copy and not the user's file; a
            ' refusal or failure there returns -1 before any engine state is touched.
            If regDataNew.bCreateBook = True Then
                If (Not CopyPasteAll(strFullName)) Then
                    TransBook = -1
                    Exit Function
                End If
            Else
                ' Without a copy the translation overwrites the open presentation. When
                ' bDisplayAlert is on, the modal warning dialog runs first, and gbCanceled, a
                ' shared flag left by the dialog, decides whether to stop with -1.
                If regDataNew.bDisplayAlert Then
                    assertDlg.ShowDialog()
                    assertDlg.Dispose()
                    If gbCanceled Then
                        TransBook = -1
                        Exit Function
                    End If
                End If
            End If

        End If

        ' Cleared before the dialog is shown, because the slide loop reads this flag after each
        ' DoEvents call and stops once it turns True.
        pTransKeikaDlg.bSelTransFlag = False

        If bBatch = False Then
            ' Show is modeless, so the loop continues while the progress dialog stays on screen.
            pTransKeikaDlg.Show()
        Else
            ' Batch progress goes to p_hWnd: the first posted message carries 1 and the slide
            ' count, and each slide then posts 2 with its index, so the receiver can follow slide
            ' i of iProgressEnd.
            iProgressEnd = oPPoint.ActivePresentation.Slides.Count

            '拡張APIのメッセージ０－バーの初期化処理
            iWndResult = PostMessage(p_hWnd, 1054, 1, iProgressEnd)
        End If

        ' From here on an error jumps to ErrTransBook_Shapes. That path still saves when a copy
        ' was made or the run is in batch mode, closes the engine and returns 0, instead of taking
        ' the early -1 exit.
        On Error GoTo ErrTransBook_Shapes
        ' Sets the MutexTrans state with 1000. Both exit paths below call the matching Get with 0,
        ' so every return after this point must go through one of them.
        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        '原語のワードを開く
        Call JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 3)

        ' First pass ungroups each group found at the top level of a slide, so most grouped text
        ' becomes ordinary shapes for the main loop; the group branch below only sees groups that
        ' are still present after this pass.
        For i = 1 To oPPoint.ActivePresentation.Slides.Count
            With oPPoint.ActivePresentation.Slides(i)
                ' The For bound is read once, so shapes that Ungroup adds to the slide are not
                ' visited again in this pass.
                For k = 1 To .Shapes.Count
                    With .Shapes(k)
                        If .Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                            Call .Ungroup()
                        End If
                    End With
                Next k
            End With
        Next i

        '全スライドのループ
        For i = 1 To oPPoint.ActivePresentation.Slides.Count
            'レベルの前処理
            If bBatch = False Then
                ' DoEvents lets the modeless dialog process its messages, which is how
                ' bSelTransFlag can change while this loop runs; the check happens once per slide,
                ' so the current slide is finished before the loop stops.
                System.Windows.Forms.Application.DoEvents()
                If pTransKeikaDlg.bSelTransFlag = True Then
                    Exit For
                End If
            Else
                ' Batch runs have no dialog, so the FileTransGoSetting value under
                ' HKEY_CURRENT_USER is read before each slide. A value of STOP ends the loop, and
                ' the run still goes on to the save and cleanup steps.
                bRet = JL4RegReadString("FileTransGoSetting", sBuf, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                If sBuf = "STOP" Then Exit For

                '拡張APIのメッセージ０－バーの更新処理
                iWndResult = PostMessage(p_hWnd, 1054, 2, i)
            End If

            ' All work for slide i happens inside this With block: its shapes first, then its
            ' notes page.
            With oPPoint.ActivePresentation.Slides(i)
                '全てのShapeオブジェクトを翻訳する
                For k = 1 To .Shapes.Count
                    'OLEオブジェクトは翻訳するものではないので、処理をスキップする
                    If _
                        .Shapes(k).Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject Or _
                        .Shapes(k).Type = Microsoft.Office.Core.MsoShapeType.msoLinkedOLEObject Then
                        ' Embedded and linked OLE objects are left unchanged; the same test is
                        ' repeated for items inside groups.
                        Continue For
                    End If
                    With .Shapes(k)
                        ' Groups that survived the ungroup pass are handled item by item through
                        ' GroupItems. The per-type rules are the same as for top-level shapes,
                        ' except that charts and tables inside a group get no branch of their own
                        ' and fall through to the text-frame test.
                        If .Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then

                            For Each muShape As Microsoft.Office.Interop.PowerPoint.Shape In .GroupItems
                                With muShape
                                    If _
                                        .Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject Or _
                                        .Type = Microsoft.Office.Core.MsoShapeType.msoLinkedOLEObject Then
                                        ' Jumps to the label just before End With, which works as
                                        ' a continue for this group item.
                                        GoTo TRANS_CONTINUEG
                                    End If

                                    ' Text effects (WordArt) are handled as plain text: the text
                                    ' is put on the clipboard, translated with mode arguments 1
                                    ' and 4, and read back. Only a result above 0 counts as
                                    ' success.
                                    If .Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
                                        My.Computer.Clipboard.Clear()
                                        My.Computer.Clipboard.SetText(muShape.TextEffect.Text)
                                        iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                        If iReturn > 0 Then
                                            muShape.TextEffect.Text = My.Computer.Clipboard.GetText()
                                            My.Computer.Clipboard.Clear()
                                            ' The translated text gets the font that L_Select_Font
                                            ' returns for the selected language.
                                            muShape.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        Else
                                            ' A failed translation jumps past the save block
                                            ' straight to closing the engine, so in this case the
                                            ' function does not save the presentation.
                                            GoTo ErrTransBook_Shape_TextRange
                                        End If
                                    ElseIf .Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                                        ' SmartArt nodes are translated by
                                        ' TransAutoShape_SmartArt; a False result takes the same
                                        ' no-save exit as a failed text effect.
                                        If TransAutoShape_SmartArt(muShape) = False Then
                                            GoTo ErrTransBook_Shape_TextRange
                                        End If
                                    Else
                                        '色々なオートシェイプ（テーブルもあり）を１つずつ処理する。
                                        If .HasTextFrame Then
                                            If .TextFrame.HasText Then

                                                '文字及び段落毎のフォントサイズ設定と、幅設定の準備
                                                bHaveText = True
                                                ' bHaveText starts True and turns False as soon as
                                                ' any character has a code outside 0 to 32. A frame
                                                ' holding only spaces, tabs and line breaks keeps
                                                ' True and is skipped.
                                                For nCharCount = 1 To muShape.TextFrame.TextRange.Length
                                                    If Not ((0 <= Asc(muShape.TextFrame.TextRange.Characters(nCharCount, 1).Text)) And (Asc(muShape.TextFrame.TextRange.Characters(nCharCount, 1).Text) <= 32)) Then
                                                        bHaveText = False
                                                    End If
                                                Next nCharCount

                                                ' Here bHaveText False means the frame has real text
                                                ' to translate.
                                                If bHaveText = False Then
                                                    ' The line count before translation is kept so the
                                                    ' font can later be shrunk until the translated text
                                                    ' takes no more lines than this.
                                                    nLineCount1 = .TextFrame.TextRange.Lines(-1, -1).Count
                                                    ' nParaRows holds the original paragraph count; it
                                                    ' sets the range for restoring formats and for the
                                                    ' line-count shrink.
                                                    nParaRows = .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                    For nParaCols = 1 To nParaRows
                                                        ' FT_Array and nParagraphLineWidth are filled for
                                                        ' paragraphs 1 to 200 only; when formats are
                                                        ' restored, later paragraphs reuse entry 200.
                                                        If nParaCols > 200 Then
                                                            Exit For
                                                        End If

                                                        ' Each paragraph's format is taken from its first
                                                        ' character, so after translation the whole
                                                        ' paragraph carries that one character's settings.
                                                        ' This branch does not record Bold.
                                                        FT_Array(nParaCols).Emboss = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Emboss
                                                        FT_Array(nParaCols).Italic = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Italic
                                                        FT_Array(nParaCols).Shadow = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Shadow
                                                        FT_Array(nParaCols).Subscript = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Subscript
                                                        FT_Array(nParaCols).Superscript = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Superscript
                                                        FT_Array(nParaCols).Underline = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Underline
                                                        FT_Array(nParaCols).Size = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Size
                                                        FT_Array(nParaCols).Color = .TextFrame.TextRange.Paragraphs(nParaCols).Characters(1).Font.Color.RGB
                                                        ' BoundWidth is stored, rounded to an integer, as
                                                        ' the width the translated paragraph should not go
                                                        ' beyond.
                                                        nParagraphLineWidth(nParaCols) = CInt(.TextFrame.TextRange.Paragraphs(nParaCols).BoundWidth)
                                                    Next nParaCols

                                                    ' Decides between two translation paths. If any line
                                                    ' ends with character 11 (the vertical tab
                                                    ' PowerPoint uses for a manual line break inside a
                                                    ' paragraph), each run of lines up to a break is
                                                    ' translated separately so the breaks survive.
                                                    ' Otherwise the whole frame goes in one call.
                                                    bParaHaveLine13 = False
                                                    For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                        For nLineCounter = 1 To .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count
                                                            nCharCount = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, -1).Characters(-1, -1).Count
                                                            ' Reads the last character of each line; CR, VT or
                                                            ' LF at that position marks how the line ended.
                                                            nAsc = Asc(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, -1).Characters(nCharCount, 1).Text)

                                                            ' The first vertical tab ends both loops, since one
                                                            ' is enough to choose the per-run path.
                                                            If (nAsc = 11) Then
                                                                bParaHaveLine13 = True
                                                                Exit For
                                                            End If
                                                        Next nLineCounter
                                                        If bParaHaveLine13 Then Exit For
                                                    Next nParaCols

                                                    If bParaHaveLine13 Then
                                                        ' Paragraphs and lines are walked from last to
                                                        ' first. Replacing a run with a translation of a
                                                        ' different length then only moves text that is
                                                        ' already done, and the indexes of the lines still
                                                        ' to come stay valid.
                                                        For nParaCols = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step (-1)
                                                            For nLineCounter = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count To 1 Step (-1)
                                                                ' A line that the frame's width wrapped waits and is sent
                                                                ' with the lines after it, up to the break, so a sentence
                                                                ' goes whole.
                                                                nLineJoin = nLineJoin + 1
                                                                If nLineCounter > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter - 1, -1).Text, 1)) = 0 Then Continue For
                                                                ' Lines(start, count) covers nLineJoin lines
                                                                ' starting at nLineCounter, and nCharCount is the
                                                                ' length of that whole run.
                                                                nCharCount = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(-1, -1).Count
                                                                nAsc = Asc(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(nCharCount, 1).Text)
                                                                ' A trailing paragraph mark, vertical tab or line
                                                                ' feed is left out of the copied range, so the break
                                                                ' itself is never sent for translation or
                                                                ' overwritten by the paste.
                                                                If (nAsc = 13) Or (nAsc = 11) Or (nAsc = 10) Then
                                                                    nCharCount = nCharCount - 1
                                                                End If
                                                                ' A run that held only its break character has
                                                                ' nothing left to translate and is skipped.
                                                                If nCharCount > 0 Then
                                                                    ' ClipTransInvoke is set to 1 before each
                                                                    ' copy-and-paste translation; the text-effect path
                                                                    ' does not set it.
                                                                    retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                    ' The copy puts the run on the clipboard and
                                                                    ' JSWordClipTransClip is called with mode arguments
                                                                    ' 1 and 4. On a result above 0, the clipboard
                                                                    ' content is pasted over the same characters.
                                                                    .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(1, nCharCount).Copy()
                                                                    iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                    If iReturn > 0 Then
                                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(1, nCharCount).Paste()
                                                                        My.Computer.Clipboard.Clear()
                                                                    Else
                                                                        ' A failed run jumps to ErrTransBook_Shapes and ends
                                                                        ' the whole loop; slides already translated are kept
                                                                        ' and saved under the same conditions as a normal
                                                                        ' finish.
                                                                        GoTo ErrTransBook_Shapes
                                                                    End If
                                                                End If
                                                                nLineJoin = 0
                                                            Next nLineCounter
                                                        Next nParaCols
                                                    Else
                                                        ' Without manual breaks the whole text range is
                                                        ' copied and translated at once.
                                                        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                        .TextFrame.TextRange.Copy()

                                                        iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                        If iReturn > 0 Then
                                                            ' Assigning Text replaces the runs and their
                                                            ' formatting with plain text, which is why the saved
                                                            ' paragraph formats are reapplied next.
                                                            .TextFrame.TextRange.Text = My.Computer.Clipboard.GetText()
                                                            My.Computer.Clipboard.Clear()
                                                        Else
                                                            GoTo ErrTransBook_Shapes
                                                        End If
                                                    End If

                                                    ' The translated text is tagged with the target
                                                    ' language ID; the table branch compares cells
                                                    ' against this same ID to skip them.
                                                    .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                                    ' When the L_Select string ends in 3, the font goes
                                                    ' to NameAscii; otherwise it goes to NameFarEast.
                                                    ' Notes and tables use the same rule.
                                                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                        .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                    Else
                                                        .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                    End If

                                                    ' Restores saved formats to the original nParaRows
                                                    ' paragraphs. Example: with 250 original paragraphs,
                                                    ' paragraphs 1 to 200 get their own entries and 201
                                                    ' to 250 all get entry 200.
                                                    For nParaCols = 1 To nParaRows
                                                        If nParaCols <= 200 Then
                                                            nMatsusaiBeginPosition = nParaCols
                                                        Else
                                                            nMatsusaiBeginPosition = 200
                                                        End If
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Emboss = FT_Array(nMatsusaiBeginPosition).Emboss
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Italic = FT_Array(nMatsusaiBeginPosition).Italic
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Shadow = FT_Array(nMatsusaiBeginPosition).Shadow
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Subscript = FT_Array(nMatsusaiBeginPosition).Subscript
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Superscript = FT_Array(nMatsusaiBeginPosition).Superscript
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Underline = FT_Array(nMatsusaiBeginPosition).Underline
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size = FT_Array(nMatsusaiBeginPosition).Size
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Color.RGB = FT_Array(nMatsusaiBeginPosition).Color
                                                    Next nParaCols

                                                    ' If the translation wrapped onto more lines than
                                                    ' before, every original paragraph loses 1 point per
                                                    ' pass, with the lines recounted each time. Example:
                                                    ' 3 lines before and 5 after, so 18 pt text goes to
                                                    ' 17, then 16 and so on until the count is back to
                                                    ' 3.
                                                    If nLineCount1 < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                                        nParaCols = 1
                                                        Do While nLineCount1 < .TextFrame.TextRange.Lines(-1, -1).Count
                                                            ' nParaCols only counts passes here. After 100
                                                            ' passes the loop gives up, which is also what ends
                                                            ' it once every paragraph has reached the size
                                                            ' floor.
                                                            If nParaCols > 100 Then
                                                                Exit Do
                                                            End If
                                                            For nLineCounter = 1 To nParaRows
                                                                ' Only sizes above 10 points are reduced, so 10.5 pt
                                                                ' becomes 9.5 pt and then stays; sizes at or below
                                                                ' 10 never change.
                                                                If .TextFrame.TextRange.Paragraphs(nLineCounter, -1).Font.Size > 10 Then
                                                                    .TextFrame.TextRange.Paragraphs(nLineCounter, -1).Font.Size = .TextFrame.TextRange.Paragraphs(nLineCounter, -1).Font.Size - 1
                                                                End If
                                                            Next
                                                            nParaCols = nParaCols + 1
                                                        Loop
                                                    End If

                                                    ' Second fitting step, one paragraph at a time:
                                                    ' while a paragraph is wider than its saved
                                                    ' BoundWidth, its font shrinks by 1 point (again
                                                    ' only above 10 points) for up to 100 passes.
                                                    For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                        If nParaCols > 200 Then
                                                            Exit For
                                                        End If
                                                        If .TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth > nParagraphLineWidth(nParaCols) Then
                                                            ' nParaRows is reused as the pass counter, so it no
                                                            ' longer holds the paragraph count after this loop.
                                                            nParaRows = 1
                                                            Do While .TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth > nParagraphLineWidth(nParaCols)
                                                                If nParaRows > 100 Then
                                                                    Exit Do
                                                                End If
                                                                If .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size > 10 Then
                                                                    .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size - 1
                                                                End If
                                                                nParaRows = nParaRows + 1
                                                            Loop
                                                        End If
                                                    Next nParaCols
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' Landing point for skipped group items.
                                    TRANS_CONTINUEG:
                                End With
                            Next

                        ' Top-level text effects take the same plain-text clipboard route as text
                        ' effects inside groups.
                        ElseIf .Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(.TextEffect.Text)
                            iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                            If iReturn > 0 Then
                                .TextEffect.Text = My.Computer.Clipboard.GetText()
                                My.Computer.Clipboard.Clear()
                                .TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            Else
                                GoTo ErrTransBook_Shape_TextRange
                            End If

                        ElseIf .Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                            ' The shape is passed by reading it again from the slide; it is the
                            ' same shape as the current With target.
                            If TransAutoShape_SmartArt(oPPoint.ActivePresentation.Slides(i).Shapes(k)) = False Then
                                GoTo ErrTransBook_Shape_TextRange
                            End If

                        ' Charts go to TransAutoShape_Chart, which handles the shapes drawn in the
                        ' chart and its title; a False result skips the save.
                        ElseIf .Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            If TransAutoShape_Chart(oPPoint.ActivePresentation.Slides(i).Shapes(k)) = False Then
                                GoTo ErrTransBook_Shape_TextRange
                            End If

                        Else
                            '色々なオートシェイプ（テーブルもあり）を１つずつ処理する。
                            If .HasTextFrame Then
                                ' Top-level text frames follow the same steps as group items, with
                                ' two differences: the save and restore loops run over the current
                                ' paragraph count, and Bold is saved and restored as well.
                                If .TextFrame.HasText Then
                                    '文字及び段落毎のフォントサイズ設定と、幅設定の準備
                                    bHaveText = True
                                    ' Same whitespace-only check as before: codes 0 to 32 do not
                                    ' count as text.
                                    For nCharCount = 1 To .TextFrame.TextRange.Length
                                        If Not ((0 <= Asc(.TextFrame.TextRange.Characters(nCharCount, 1).Text)) And (Asc(.TextFrame.TextRange.Characters(nCharCount, 1).Text) <= 32)) Then
                                            bHaveText = False
                                        End If
                                    Next nCharCount

                                    If bHaveText = False Then
                                        ' Original line count, the target for the line-count
                                        ' shrink below.
                                        nLineCount1 = .TextFrame.TextRange.Lines(-1, -1).Count
                                        nParaRows = .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                        ' The loop bound is the current paragraph count, which
                                        ' equals nParaRows here because nothing has changed the
                                        ' text yet.
                                        For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            If nParaCols > 200 Then
                                                Exit For
                                            End If

                                            FT_Array(nParaCols).Emboss = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Emboss
                                            FT_Array(nParaCols).Italic = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Italic
                                            FT_Array(nParaCols).Shadow = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Shadow
                                            FT_Array(nParaCols).Subscript = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Subscript
                                            FT_Array(nParaCols).Superscript = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Superscript
                                            FT_Array(nParaCols).Underline = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Underline
                                            FT_Array(nParaCols).Size = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Size
                                            FT_Array(nParaCols).Color = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Color.RGB
                                            ' Only this top-level branch records Bold.
                                            FT_Array(nParaCols).Bold = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Bold
                                            nParagraphLineWidth(nParaCols) = CInt(.TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth)
                                        Next nParaCols

                                        ' Same vertical-tab scan as for group items; one hit
                                        ' selects the per-run path.
                                        bParaHaveLine13 = False
                                        For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            For nLineCounter = 1 To .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count
                                                nCharCount = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, -1).Characters(-1, -1).Count
                                                nAsc = Asc(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, -1).Characters(nCharCount, 1).Text)

                                                If (nAsc = 11) Then
                                                    bParaHaveLine13 = True
                                                    Exit For
                                                End If
                                            Next nLineCounter
                                            If bParaHaveLine13 Then Exit For
                                        Next nParaCols

                                        If bParaHaveLine13 Then
                                            ' Reverse walk with joining of wrapped lines, as for
                                            ' group items, so earlier indexes stay valid while
                                            ' later runs are replaced.
                                            For nParaCols = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step (-1)
                                                For nLineCounter = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count To 1 Step (-1)
                                                    nLineJoin = nLineJoin + 1
                                                    ' A line that follows a wrap (the previous line ends
                                                    ' in neither a vertical tab nor a line feed) is held
                                                    ' back and sent with the run that starts at the next
                                                    ' break above it.
                                                    If nLineCounter > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter - 1, -1).Text, 1)) = 0 Then Continue For
                                                    nCharCount = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(-1, -1).Count
                                                    nAsc = Asc(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(nCharCount, 1).Text)

                                                    ' Drops the trailing break character from the range,
                                                    ' as in the group branch.
                                                    If (nAsc = 13) Or (nAsc = 11) Or (nAsc = 10) Then
                                                        nCharCount = nCharCount - 1
                                                    End If

                                                    ' Skips runs that held nothing but their break.
                                                    If nCharCount > 0 Then
                                                        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(1, nCharCount).Copy()
                                                        iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                        If iReturn > 0 Then
                                                            ' The paste replaces exactly the nCharCount
                                                            ' characters that were copied, and the break after
                                                            ' them stays in place.
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(1, nCharCount).Paste()
                                                            My.Computer.Clipboard.Clear()
                                                        Else
                                                            ' A failure here ends the whole translation loop
                                                            ' through ErrTransBook_Shapes.
                                                            GoTo ErrTransBook_Shapes
                                                        End If
                                                    End If
                                                    nLineJoin = 0
                                                Next nLineCounter
                                            Next nParaCols
                                        Else
                                            ' Whole-frame path for text without manual line
                                            ' breaks.
                                            retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                            .TextFrame.TextRange.Copy()
                                            iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                            If iReturn > 0 Then
                                                ' Plain text from the clipboard replaces the frame's
                                                ' text; formatting is restored below.
                                                .TextFrame.TextRange.Text = My.Computer.Clipboard.GetText()
                                                My.Computer.Clipboard.Clear()
                                            Else
                                                GoTo ErrTransBook_Shapes
                                            End If
                                        End If

                                        ' Target language and font, chosen by the same
                                        ' last-character rule.
                                        .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                            .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        Else
                                            .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        End If

                                        ' This restore loop runs over the paragraph count after
                                        ' translation; paragraphs past 200 take entry 200.
                                        For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            If nParaCols <= 200 Then
                                                nMatsusaiBeginPosition = nParaCols
                                            Else
                                                nMatsusaiBeginPosition = 200
                                            End If

                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Emboss = FT_Array(nMatsusaiBeginPosition).Emboss
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Italic = FT_Array(nMatsusaiBeginPosition).Italic
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Shadow = FT_Array(nMatsusaiBeginPosition).Shadow
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Subscript = FT_Array(nMatsusaiBeginPosition).Subscript
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Superscript = FT_Array(nMatsusaiBeginPosition).Superscript
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Underline = FT_Array(nMatsusaiBeginPosition).Underline
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size = FT_Array(nMatsusaiBeginPosition).Size
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Color.RGB = FT_Array(nMatsusaiBeginPosition).Color
                                            ' Bold is restored here because this branch saved it.
                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Bold = FT_Array(nMatsusaiBeginPosition).Bold
                                        Next nParaCols

                                        ' Line-count fitting with the same rules as for group
                                        ' items: 1 point at a time, up to 100 passes, only while a
                                        ' size is above 10 points.
                                        If nLineCount1 < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                            nParaCols = 1
                                            Do While nLineCount1 < .TextFrame.TextRange.Lines(-1, -1).Count
                                                If nParaCols > 100 Then
                                                    Exit Do
                                                End If
                                                ' Runs over the original paragraph count nParaRows,
                                                ' while the width step below uses the current count.
                                                For nLineCounter = 1 To nParaRows
                                                    If .TextFrame.TextRange.Paragraphs(nLineCounter, -1).Font.Size > 10 Then
                                                        .TextFrame.TextRange.Paragraphs(nLineCounter, -1).Font.Size = .TextFrame.TextRange.Paragraphs(nLineCounter, -1).Font.Size - 1
                                                    End If
                                                Next
                                                nParaCols = nParaCols + 1
                                            Loop
                                        End If

                                        ' Width fitting covers at most the first 200 paragraphs,
                                        ' the range nParagraphLineWidth was filled for.
                                        For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            If nParaCols > 200 Then
                                                Exit For
                                            End If
                                            If .TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth > nParagraphLineWidth(nParaCols) Then
                                                ' nParaRows becomes the pass counter here.
                                                nParaRows = 1
                                                Do While .TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth > nParagraphLineWidth(nParaCols)
                                                    If nParaRows > 100 Then
                                                        Exit Do
                                                    End If
                                                    If .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size > 10 Then
                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size - 1
                                                    End If
                                                    nParaRows = nParaRows + 1
                                                Loop
                                            End If
                                        Next nParaCols
                                    End If
                                End If
                            ' Tables: each cell's shape is translated on its own with the
                            ' text-frame steps, so formats, widths and line counts are tracked per
                            ' cell.
                            ElseIf .HasTable Then
                                ' Cells are visited column by column, top to bottom within each
                                ' column.
                                For nCol = 1 To .Table.Columns.Count
                                    For nRow = 1 To .Table.Rows.Count
                                        ' The With target is the cell's own shape, so the
                                        ' text-frame code below works on one cell.
                                        With .Table.Cell(nRow, nCol).Shape
                                            '色々なオートシェイプ（テーブルもあり）を１つずつ処理する。
                                            If .HasTextFrame Then
                                                If .TextFrame.HasText Then
                                                    ' A cell whose text already carries the target
                                                    ' language ID is skipped, so a cell that an earlier
                                                    ' visit tagged is not sent again.
                                                    If (.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)) Then
                                                        GoTo TRANS_CONTINUET
                                                    End If

                                                    '文字及び段落毎のフォントサイズ設定と、幅設定の準備
                                                    bHaveText = True
                                                    ' Whitespace-only cells are skipped by the same 0 to
                                                    ' 32 check.
                                                    For nCharCount = 1 To .TextFrame.TextRange.Length
                                                        If Not ((0 <= Asc(.TextFrame.TextRange.Characters(nCharCount, 1).Text)) And (Asc(.TextFrame.TextRange.Characters(nCharCount, 1).Text) <= 32)) Then
                                                            bHaveText = False
                                                        End If
                                                    Next nCharCount

                                                    If bHaveText = False Then
                                                        nLineCount1 = .TextFrame.TextRange.Lines(-1, -1).Count
                                                        nParaRows = .TextFrame.TextRange.Paragraphs(-1, -1).Count

                                                        ' Saves formats for up to 200 paragraphs of the
                                                        ' cell; Bold is not saved for table cells.
                                                        For nParaCols = 1 To nParaRows
                                                            If nParaCols > 200 Then
                                                                Exit For
                                                            End If

                                                            FT_Array(nParaCols).Emboss = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Emboss
                                                            FT_Array(nParaCols).Italic = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Italic
                                                            FT_Array(nParaCols).Shadow = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Shadow
                                                            FT_Array(nParaCols).Subscript = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Subscript
                                                            FT_Array(nParaCols).Superscript = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Superscript
                                                            FT_Array(nParaCols).Underline = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Underline
                                                            FT_Array(nParaCols).Size = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Size
                                                            FT_Array(nParaCols).Color = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Characters(1, -1).Font.Color.RGB
                                                            nParagraphLineWidth(nParaCols) = CInt(.TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth)
                                                        Next

                                                        bParaHaveLine13 = False
                                                        For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                            ' nMatsusaiNum is the line counter throughout the
                                                            ' table branch, while nParaCols walks the
                                                            ' paragraphs.
                                                            For nMatsusaiNum = 1 To .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count
                                                                nCharCount = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum, -1).Characters(-1, -1).Count
                                                                nAsc = Asc(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum, -1).Characters(nCharCount, 1).Text)
                                                                If (nAsc = 11) Then
                                                                    bParaHaveLine13 = True
                                                                    Exit For
                                                                End If
                                                            Next nMatsusaiNum
                                                            If bParaHaveLine13 Then Exit For
                                                        Next nParaCols

                                                        ' Per-run path, reverse order, with wrapped lines
                                                        ' joined, the same as for other text frames.
                                                        If bParaHaveLine13 Then
                                                            For nParaCols = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step (-1)
                                                                For nMatsusaiNum = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count To 1 Step (-1)
                                                                    nLineJoin = nLineJoin + 1
                                                                    ' A held-back line is joined to the run above it
                                                                    ' until a line ending in a vertical tab or line feed
                                                                    ' is found.
                                                                    If nMatsusaiNum > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum - 1, -1).Text, 1)) = 0 Then Continue For
                                                                    nCharCount = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum, nLineJoin).Characters(-1, -1).Count
                                                                    nAsc = Asc(.TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum, nLineJoin).Characters(nCharCount, 1).Text)
                                                                    If (nAsc = 13) Or (nAsc = 11) Or (nAsc = 10) Then
                                                                        nCharCount = nCharCount - 1
                                                                    End If
                                                                    ' A run reduced to nothing after dropping its break
                                                                    ' is not sent.
                                                                    If nCharCount > 0 Then
                                                                        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum, nLineJoin).Characters(1, nCharCount).Copy()
                                                                        iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                        If iReturn > 0 Then
                                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Lines(nMatsusaiNum, nLineJoin).Characters(1, nCharCount).Paste()
                                                                            My.Computer.Clipboard.Clear()
                                                                        Else
                                                                            GoTo ErrTransBook_Shapes
                                                                        End If
                                                                    End If
                                                                    nLineJoin = 0
                                                                Next nMatsusaiNum
                                                            Next nParaCols
                                                        Else
                                                            ' Whole-cell path without manual breaks.
                                                            retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                            .TextFrame.TextRange.Copy()
                                                            iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                            If iReturn > 0 Then
                                                                ' Unlike the other whole-frame paths, the cell
                                                                ' pastes the clipboard content instead of assigning
                                                                ' plain text, so any formatting the clipboard
                                                                ' carries is applied before the saved formats are
                                                                ' set again.
                                                                .TextFrame.TextRange.Paste()
                                                                My.Computer.Clipboard.Clear()
                                                            Else
                                                                GoTo ErrTransBook_Shapes
                                                            End If
                                                        End If

                                                        ' Tags the cell with the target language, which the
                                                        ' skip test above compares against on any later
                                                        ' visit.
                                                        .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                            .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                        Else
                                                            .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                        End If

                                                        ' Restores formats to the original nParaRows
                                                        ' paragraphs, reusing entry 200 past paragraph 200.
                                                        For nParaCols = 1 To nParaRows
                                                            If nParaCols <= 200 Then
                                                                nMatsusaiBeginPosition = nParaCols
                                                            Else
                                                                nMatsusaiBeginPosition = 200
                                                            End If

                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Emboss = FT_Array(nMatsusaiBeginPosition).Emboss
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Italic = FT_Array(nMatsusaiBeginPosition).Italic
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Shadow = FT_Array(nMatsusaiBeginPosition).Shadow
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Subscript = FT_Array(nMatsusaiBeginPosition).Subscript
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Superscript = FT_Array(nMatsusaiBeginPosition).Superscript
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Underline = FT_Array(nMatsusaiBeginPosition).Underline
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size = FT_Array(nMatsusaiBeginPosition).Size
                                                            .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Color.RGB = FT_Array(nMatsusaiBeginPosition).Color
                                                        Next nParaCols

                                                        ' Line-count fitting for the cell: 1 point per pass
                                                        ' over the original paragraphs, up to 100 passes,
                                                        ' floor above 10 points.
                                                        If nLineCount1 < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                                            nParaCols = 1
                                                            Do While nLineCount1 < .TextFrame.TextRange.Lines(-1, -1).Count
                                                                If nParaCols > 100 Then
                                                                    Exit Do
                                                                End If
                                                                ' nMatsusaiNum walks the paragraphs here, as
                                                                ' nLineCounter does in the other branches.
                                                                For nMatsusaiNum = 1 To nParaRows
                                                                    If .TextFrame.TextRange.Paragraphs(nMatsusaiNum, -1).Font.Size > 10 Then
                                                                        .TextFrame.TextRange.Paragraphs(nMatsusaiNum, -1).Font.Size = .TextFrame.TextRange.Paragraphs(nMatsusaiNum, -1).Font.Size - 1
                                                                    End If
                                                                Next nMatsusaiNum
                                                                nParaCols = nParaCols + 1
                                                            Loop
                                                        End If

                                                        ' Width fitting for up to 200 paragraphs of the
                                                        ' cell, with nParaRows reused as the pass counter.
                                                        For nParaCols = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                            If nParaCols > 200 Then
                                                                Exit For
                                                            End If
                                                            If .TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth > nParagraphLineWidth(nParaCols) Then
                                                                nParaRows = 1
                                                                Do While .TextFrame.TextRange.Paragraphs(nParaCols, -1).BoundWidth > nParagraphLineWidth(nParaCols)
                                                                    If nParaRows > 100 Then
                                                                        Exit Do
                                                                    End If
                                                                    If .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size > 10 Then
                                                                        .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size = .TextFrame.TextRange.Paragraphs(nParaCols, -1).Font.Size - 1
                                                                    End If
                                                                    nParaRows = nParaRows + 1
                                                                Loop
                                                            End If
                                                        Next nParaCols
                                                    End If
                                                End If

                                                ' Landing point for cells skipped by the language
                                                ' check.
                                                TRANS_CONTINUET:
                                            End If
                                        End With
                                    Next nRow
                                Next nCol
                            End If
                        End If
                    End With
                Next k


                ' Errors on the notes page are contained. Any runtime error while handling it,
                ' such as a notes page without a second placeholder, jumps to TRANS_CONTINUEP, and
                ' the loop goes on with the next slide.
                On Error GoTo TRANS_CONTINUEP
                '▽▽▽▽▽▽ノートも含め翻訳処理▽▽▽▽▽▽
                With .NotesPage.Shapes.Placeholders(2).TextFrame
                    ' Notes text uses the same break scan and reverse per-run translation as slide
                    ' text, but with no whitespace check, no saving or restoring of formats and no
                    ' font shrinking.
                    If .HasText Then
                        nLineCount1 = .TextRange.Lines(-1, -1).Count
                        nParaRows = .TextRange.Paragraphs(-1, -1).Count

                        ' The scan for a vertical tab starts fresh for each notes page.
                        bParaHaveLine13 = False

                        For nParaCols = 1 To .TextRange.Paragraphs(-1, -1).Count
                            For nLineCounter = 1 To .TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count
                                nCharCount = .TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, -1).Characters(-1, -1).Count
                                nAsc = Asc(.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, -1).Characters(nCharCount, 1).Text)
                                If (nAsc = 11) Then
                                    bParaHaveLine13 = True
                                    Exit For
                                End If
                            Next nLineCounter
                            If bParaHaveLine13 Then Exit For
                        Next nParaCols

                        ' One vertical tab anywhere in the notes selects the per-run path.
                        If bParaHaveLine13 Then
                            For nParaCols = .TextRange.Paragraphs(-1, -1).Count To 1 Step (-1)
                                For nLineCounter = .TextRange.Paragraphs(nParaCols, -1).Lines(-1, -1).Count To 1 Step (-1)
                                    nLineJoin = nLineJoin + 1
                                    ' Lines that follow a wrap are joined to the run above, as on
                                    ' the slides.
                                    If nLineCounter > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter - 1, -1).Text, 1)) = 0 Then Continue For
                                    nCharCount = .TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(-1, -1).Count
                                    nAsc = Asc(.TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(nCharCount, 1).Text)

                                    ' The trailing CR, VT or LF stays out of the range sent for
                                    ' translation.
                                    If (nAsc = 13) Or (nAsc = 11) Or (nAsc = 10) Then
                                        nCharCount = nCharCount - 1
                                    End If

                                    ' Runs that held only a break are not sent.
                                    If nCharCount > 0 Then
                                        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                        .TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(1, nCharCount).Copy()
                                        iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                        If iReturn > 0 Then
                                            .TextRange.Paragraphs(nParaCols, -1).Lines(nLineCounter, nLineJoin).Characters(1, nCharCount).Paste()
                                            My.Computer.Clipboard.Clear()
                                        Else
                                            ' A failed notes translation still ends the whole loop
                                            ' through ErrTransBook_Shapes; the notes handler only
                                            ' catches runtime errors.
                                            GoTo ErrTransBook_Shapes
                                        End If
                                    End If
                                    nLineJoin = 0
                                Next nLineCounter
                            Next nParaCols
                        Else
                            ' Whole-notes path when there are no manual breaks.
                            retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                            .TextRange.Copy()
                            iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                            If iReturn > 0 Then
                                ' Notes text is replaced with the plain clipboard text.
                                .TextRange.Text = My.Computer.Clipboard.GetText()
                                My.Computer.Clipboard.Clear()
                            Else
                                GoTo ErrTransBook_Shapes
                            End If
                        End If

                        ' Tags the notes text with the target language and sets the font by the
                        ' last-character rule.
                        .TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                            .TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        Else
                            .TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        End If
                    End If
                End With

' Reached both after the notes are done and after an error in them.
TRANS_CONTINUEP:
                ' GoTo -1 ends the handling of a notes error, so later errors reach the handler again.
                On Error GoTo -1
                ' Puts back the slide-level handler for the next slide's shapes.
                On Error GoTo ErrTransBook_Shapes
            End With
        Next i

' Reached by falling out of the slide loop (finished, cancelled or stopped) and by jumps after a
' failed translation or a runtime error in the loop.
ErrTransBook_Shapes:

        ' A failing save skips ahead to the cleanup below instead of leaving the function.
        On Error GoTo ErrTransBook_Shape_TextRange
        ' Only a copy made by CopyPasteAll or a batch run is saved; an interactive run on the
        ' original presentation leaves it unsaved.
        If regDataNew.bCreateBook = True Or bBatch = True Then
            oPPoint.ActivePresentation.Save()
        End If

' Cleanup shared by every path after MutexTrans was set, including the jumps that skip the save.
ErrTransBook_Shape_TextRange:

        ' Closes the engine opened by JSWordAppInitial at the start.
        iReturn = JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        ' Matches the Set at the start, calling Get with 0.
        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

        If bBatch = False Then
            ' Calls Atoshimatu on the progress dialog; only the interactive run has a dialog.
            pTransKeikaDlg.Atoshimatu()
        End If

        ' Every path through the cleanup returns 0, including stops after a failed translation.
        TransBook = 0
        Exit Function

' Only errors raised before the handler changed land here.
ErrTransBook:
        ' Calls the MutexTrans Get even though the run never reached the Set, then reports -1.
        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        TransBook = -1

    End Function
    ''' <summary>
    ''' Translates the text of a SmartArt graphic by passing its top-level node collection to
    ''' TransAutoShape_SmartArt_Sub. Returns True for a SmartArt with no nodes, and False on a
    ''' runtime error or any failed node.
    ''' </summary>
    Public Function TransAutoShape_SmartArt(ByVal shapeObj As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean

        On Error GoTo ErrTransAutoShape_SmartArt
        ' True is set first so a graphic with no nodes counts as done.
        TransAutoShape_SmartArt = True

        If shapeObj.SmartArt.Nodes.Count > 0 Then
            TransAutoShape_SmartArt = TransAutoShape_SmartArt_Sub(shapeObj.SmartArt.Nodes)
        End If

        Exit Function

ErrTransAutoShape_SmartArt:
        TransAutoShape_SmartArt = False

    End Function
    ''' <summary>
    ''' Walks a SmartArt node collection depth first: each node with text is translated, then its
    ''' child nodes go through a recursive call, and the first failure anywhere makes the result
    ''' False.
    ''' </summary>
    Public Function TransAutoShape_SmartArt_Sub(ByVal SArtNodesObj As Microsoft.Office.Core.SmartArtNodes) As Boolean
        Dim i As Integer
        Dim iReturn As Long

        On Error GoTo ErrTransAutoShape_SmartArt_Sub
        If SArtNodesObj.Count > 0 Then
            For i = 1 To SArtNodesObj.Count

                If SArtNodesObj(i).TextFrame2.HasText Then
                    ' The clipboard is cleared, then the node's text is copied for
                    ' JSWordClipTransClip with mode arguments 1 and 2.
                    My.Computer.Clipboard.Clear()
                    SArtNodesObj(i).TextFrame2.TextRange.Copy()
                    iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    ' Only a negative result counts as failure here, unlike TransBook, where 0
                    ' also fails.
                    If iReturn < 0 Then
                        GoTo ErrTransAutoShape_SmartArt_Sub
                    End If

                    ' Language ID and font are set on the existing characters before the paste,
                    ' and the translated clipboard content then replaces them. When L_Select ends
                    ' in 3, Name is set; otherwise NameFarEast is set.
                    SArtNodesObj(i).TextFrame2.TextRange.Characters.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                        SArtNodesObj(i).TextFrame2.TextRange.Characters.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    Else
                        SArtNodesObj(i).TextFrame2.TextRange.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    End If
                    ' The paste writes the translated text over the node's whole text range.
                    SArtNodesObj(i).TextFrame2.TextRange.Paste()
                End If

                ' Child nodes are translated after their parent, through this same function.
                If SArtNodesObj(i).Nodes.Count > 0 Then
                    If TransAutoShape_SmartArt_Sub(SArtNodesObj(i).Nodes) = False Then
                        GoTo ErrTransAutoShape_SmartArt_Sub
                    End If
                End If
            Next
        End If

        ' True only after every node at this level and below succeeded.
        TransAutoShape_SmartArt_Sub = True
        Exit Function

ErrTransAutoShape_SmartArt_Sub:
        TransAutoShape_SmartArt_Sub = False

    End Function

    ''' <summary>
    ''' Translates the shapes drawn inside a chart and the chart's title. Each shape is sent by type
    ''' to the group, chart, SmartArt or plain-text handler. The title is split at line feeds, each
    ''' piece is translated on its own, and the pieces are joined back and written as one text. Only
    ''' failures from SmartArt, plain-text shapes and the title make the result False; results from
    ''' nested groups and charts are not checked.
    ''' </summary>
    Public Function TransAutoShape_Chart(ByVal shapeObj As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
        Dim bIsNewLine As Boolean
        Dim bRet As Boolean
        Dim nPieceLen As Long, iReturn As Long, ik As Long, il As Long, im As Long
        Dim iClip As Long
        Dim sClip As String, sBf As String

        ' Chart.Shapes holds the shapes placed on the chart, not the chart's own elements.
        For Each txtShape As Microsoft.Office.Interop.PowerPoint.Shape In shapeObj.Chart.Shapes
            If txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                Call TransAutoShape_Group(txtShape)
            ElseIf txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                Call TransAutoShape_Chart(txtShape)
            ElseIf txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                bRet = TransAutoShape_SmartArt(txtShape)
                If bRet = False Then
                    GoTo ErrTransAutoShape_SubAndTest
                End If
            ElseIf txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoComment Or _
                txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Or _
                txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape Or _
                txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoCallout Then
                ' Comments, text boxes, autoshapes and callouts are translated as plain text by
                ' TransAutoShape_Sub.
                bRet = TransAutoShape_Sub(txtShape)
                If bRet = False Then
                    GoTo ErrTransAutoShape_SubAndTest
                End If
            End If
        Next

        ' The title is rebuilt into sBf piece by piece.
        If shapeObj.Chart.HasTitle Then

            sBf = ""
            il = 1

            ' im is the title length in characters, and il is the start of the current piece.
            im = shapeObj.Chart.ChartTitle.Characters().Count

            If im > 0 Then
                Do While il <= im
                    bIsNewLine = False
                    ' Finds the next line feed at or after il; if there is none, the For ends with
                    ' ik past im.
                    For ik = il To im
                        If shapeObj.Chart.ChartTitle.Characters(ik, 1).Text = vbLf Then
                            bIsNewLine = True
                            Exit For
                        End If
                    Next

                    ' A non-empty piece runs from il up to the line feed (length ik - il) or, when
                    ' there is no line feed, to the end of the title.
                    If ik > il Then
                        nPieceLen = ik - il
                        If Not bIsNewLine Then
                            nPieceLen = nPieceLen + 1
                        End If
                        sClip = shapeObj.Chart.ChartTitle.Characters(il, nPieceLen).Text

                        ' Each piece goes on the clipboard as plain text and is translated with
                        ' mode arguments 1 and 2; a negative result ends with False.
                        My.Computer.Clipboard.Clear()
                        My.Computer.Clipboard.SetText(sClip)

                        iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                        If iReturn < 0 Then
                            GoTo ErrTransAutoShape_SubAndTest
                        End If
                        sClip = My.Computer.Clipboard.GetText()
                        My.Computer.Clipboard.Clear()

                        ' Trims the result: from the first NUL character on, everything is
                        ' dropped, then one trailing line feed and one trailing carriage return.
                        ' Example: X, Y, CR, LF has length 4 and no NUL, so iClip ends at 5,
                        ' becomes 4, then 3 after the LF and 2 after the CR, and Left keeps XY.
                        If Len(sClip) > 0 Then
                            For iClip = 1 To Len(sClip)
                                If Asc(Mid$(sClip, iClip, 1)) = 0 Then Exit For
                            Next

                            ' After the scan iClip points at the NUL or one past the end, so
                            ' stepping back once makes it the length to keep.
                            If iClip > 0 Then
                                iClip = iClip - 1
                            End If

                            If iClip > 0 AndAlso Asc(Mid$(sClip, iClip, 1)) = 10 Then
                                iClip = iClip - 1
                            End If
                            If iClip > 0 AndAlso Asc(Mid$(sClip, iClip, 1)) = 13 Then
                                iClip = iClip - 1
                            End If
                        End If
                        ' Only the kept part of the translation is appended.
                        sBf = sBf & Left(sClip, iClip)
                        ' No LF is added after the last piece, because nPieceLen + il reaches im
                        ' there.
                        If (nPieceLen + il) < im Then
                            sBf = sBf & vbLf
                        End If
                    Else
                        ' ik equal to il means a line feed sits right at il, an empty piece, so
                        ' only a line feed is added; this keeps blank lines. Example: A, LF, LF, B
                        ' gives pieces A, empty and B, and is rebuilt as A', LF, LF, B'.
                        sBf = sBf & vbLf
                    End If
                    ' The next piece starts just after the line feed, or past the end when there
                    ' was none, which ends the loop.
                    il = ik + 1
                Loop

                ' The whole title is replaced at once, so per-character title formatting is not
                ' kept, and the target font is set on all of it.
                shapeObj.Chart.ChartTitle.Characters().Text = sBf
                shapeObj.Chart.ChartTitle.Characters().Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            End If
        End If

        ' Reached only when no shape or title piece failed.
        TransAutoShape_Chart = True
        Exit Function

ErrTransAutoShape_SubAndTest:
        TransAutoShape_Chart = False
    End Function

    ''' <summary>
    ''' Translates one shape's text through TextFrame2, splitting at line feeds just as the chart
    ''' title is split. Each piece goes through the clipboard on its own, and the result is cut at
    ''' the first NUL and stripped of one trailing LF and one CR. The pieces are joined with LF and
    ''' written back as one text with the target font. Returns False on a runtime error or a
    ''' negative translation result.
    ''' </summary>
    Public Function TransAutoShape_Sub(ByVal shapeObj As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
        Dim bIsNewLine As Boolean
        Dim nPieceLen As Long, iReturn As Long, il As Long, im As Long
        Dim sClip As String, sTr As String
        Dim ik As Long
        Dim iClip As Long

        On Error GoTo ErrTransAutoShape_Sub
        ' True is set first so a shape with no characters counts as done.
        TransAutoShape_Sub = True
        sTr = ""

        il = 1
        ' im is the character count, and il the start of the current piece.
        im = shapeObj.TextFrame2.TextRange.Characters().Count

        If im > 0 Then
            Do While il <= im
                bIsNewLine = False

                ' Stops at the next line feed; without one, ik ends past im and the piece takes
                ' the rest of the text.
                For ik = il To im
                    If shapeObj.TextFrame2.TextRange.Characters(ik, 1).Text = vbLf Then
                        bIsNewLine = True
                        Exit For
                    End If
                Next

                ' A line feed right at il gives an empty piece, handled in the Else branch.
                If ik > il Then
                    nPieceLen = ik - il
                    If Not bIsNewLine Then
                        nPieceLen = nPieceLen + 1
                    End If

                    sClip = shapeObj.TextFrame2.TextRange.Characters(il, nPieceLen).Text

                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetText(sClip)
                    ' Mode arguments 1 and 2, as for SmartArt and chart titles; only a negative
                    ' result fails.
                    iReturn = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    If iReturn < 0 Then
                        GoTo ErrTransAutoShape_Sub
                    End If
                    sClip = My.Computer.Clipboard.GetText()
                    My.Computer.Clipboard.Clear()

                    ' Cuts the result at the first NUL, then drops one trailing LF and one
                    ' trailing CR, in that order.
                    If Len(sClip) > 0 Then
                        For iClip = 1 To Len(sClip)
                            If Asc(Mid$(sClip, iClip, 1)) = 0 Then Exit For
                        Next

                        If iClip > 0 Then
                            iClip = iClip - 1
                        End If

                        If iClip > 0 AndAlso Asc(Mid$(sClip, iClip, 1)) = 10 Then
                            iClip = iClip - 1
                        End If
                        If iClip > 0 AndAlso Asc(Mid$(sClip, iClip, 1)) = 13 Then
                            iClip = iClip - 1
                        End If
                    End If

                    ' Pieces are joined with LF, and none is added after the last piece.
                    sTr = sTr & Left(sClip, iClip)
                    If (nPieceLen + il) < im Then
                        sTr = sTr & vbLf
                    End If
                Else
                    ' An empty piece between two line feeds adds only the line feed, so blank
                    ' lines survive.
                    sTr = sTr & vbLf
                End If
                il = ik + 1
            Loop

            ' Writing the whole text at once drops per-character formatting, and the target font
            ' is then set on all of it.
            shapeObj.TextFrame2.TextRange.Characters().Text = sTr
            shapeObj.TextFrame2.TextRange.Characters().Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)

        End If

        ' Success leaves the True set at the start.
        Exit Function

ErrTransAutoShape_Sub:
        TransAutoShape_Sub = False

    End Function

    ''' <summary>
    ''' Translates the items of a group shape. Nested groups recurse, charts inside a group are left
    ''' untouched, SmartArt goes to TransAutoShape_SmartArt, and text boxes, autoshapes and callouts
    ''' go to TransAutoShape_Sub. A False from those two ends with False, while nested group results
    ''' are not checked. TransAutoShape_Chart calls it for groups drawn inside a chart.
    ''' </summary>
    Public Function TransAutoShape_Group(ByVal shapeObj As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
        Dim bRet As Boolean
        For Each txtShape As Microsoft.Office.Interop.PowerPoint.Shape In shapeObj.GroupItems
            If txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                Call TransAutoShape_Group(txtShape)
            ElseIf txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
            ElseIf txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                ' A failed SmartArt stops the group at this item.
                bRet = TransAutoShape_SmartArt(txtShape)

                If bRet = False Then
                    GoTo ErrTransAutoShape_Group_Sub
                End If
            ElseIf txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Or _
                txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape Or _
                txtShape.Type = Microsoft.Office.Core.MsoShapeType.msoCallout Then
                ' Unlike the chart handler, comment shapes are not sent to TransAutoShape_Sub
                ' here.
                bRet = TransAutoShape_Sub(txtShape)
                If bRet = False Then
                    GoTo ErrTransAutoShape_Group_Sub
                End If
            End If
        Next

        ' Reached when every checked item succeeded.
        TransAutoShape_Group = True
        Exit Function

ErrTransAutoShape_Group_Sub:
        TransAutoShape_Group = False
    End Function
    ''' <summary>
    ''' Saves a copy of the active presentation next to it, under a name from CreateFileNameEx, and
    ''' opens that copy after the user confirms. Returns False if the presentation was never saved,
    ''' the user answers No, or the copy cannot be written. Errors do not raise here: On Error
    ''' Resume Next is in force, and Err is checked after SaveCopyAs.
    ''' </summary>
    Private Function CopyPasteAll(ByVal strSaveFullName As String) As Boolean
        Dim CurPath As String, CurName As String
        Dim sMessage As String, sTitle As String, sNewName As String

        'ファイルを別名保存する
        On Error Resume Next

        ' Title used for every message box in this function.
        sTitle = "アドイン翻訳"

        ' Path and Name are both empty for a presentation that has never been saved.
        CurPath = oPPoint.ActiveWindow.Presentation.Path
        CurName = oPPoint.ActiveWindow.Presentation.Name

        'ファイル一度も保存されていない場合は文字列の長さは０ byes.
        If CurPath = "" Or CurName = "" Then
            ' An unsaved presentation has no folder to hold the copy, so the user is asked to save
            ' the document first and the function returns False.
            MsgBox("翻訳を実行する前に現在の文書を保管してください。", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, sTitle)
            CopyPasteAll = False
            Exit Function
        End If

        'create the file name to save and show result dialog.
        sNewName = CreateFileNameEx(CurPath, CurName)
        ' The copy goes in the same folder as the original.
        strSaveFullName = String.Format("{0}\{1}", CurPath, sNewName)
        ' The confirmation message shows the full path of the output file.
        sMessage = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & "訳文ファイル: " & strSaveFullName

        ' Answering No returns False, and TransBook then ends with -1 without touching the
        ' presentation.
        If (MsgBox(sMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.No) Then
            CopyPasteAll = False
            Exit Function
        End If

        oPPoint.ActivePresentation.SaveCopyAs(strSaveFullName)
        ' Because of On Error Resume Next, a failure in SaveCopyAs shows up only in Err.Number;
        ' the user is told the output file could not be created.
        If (Err.Number <> 0) Then
            MsgBox("訳文ファイルの作成に失敗しました。", MsgBoxStyle.OkOnly, sTitle)
            CopyPasteAll = False
            Exit Function
        End If
        ' Opens the copy read-write (ReadOnly is msoFalse), so TransBook's later work on the
        ' active presentation goes to the copy.
        oPPoint.Presentations.Open(strSaveFullName, Microsoft.Office.Core.MsoTriState.msoFalse)

        'now end the function and return results
        CopyPasteAll = True
        ' True tells TransBook the copy is open and translation can start.
        Exit Function
    End Function
End Module
