' Translates the text on the current PowerPoint slide in place, optionally after saving a copy of
' the presentation trimmed to that slide. TransSheet visits the slide's shapes, including group
' members, WordArt, SmartArt, charts and table cells, then the notes page. Each text frame or
' WordArt text is copied to the clipboard, translated there by JSWordClipTransClip and written
' back. It then sets language and font, reapplies formatting saved before translation, and shrinks
' fonts that now overflow. The shared arrays FT_Array and nParagraphLineWidth hold the saved state
' of only the text being processed. CopyPaste must run before the slide is chosen, since it
' changes the active presentation.
Option Explicit On
Imports Microsoft.Office.Interop
Module COMJB7_TransPPSheet
    ''' <summary>
    ''' Returns 0 when the run ends through TransNext: normal completion, a user cancel, a failed
    ''' translation of a text frame or the notes, or any runtime error raised after the progress
    ''' dialog is shown. Returns -1 when CopyPaste or the alert dialog stops the run, when an error
    ''' occurs before the progress dialog is shown, or when a WordArt translation fails. Those last
    ''' paths go to TransError, which cleans up the same way but does not save.
    ''' </summary>
    Function TransSheet() As Long
        Dim FontWork As Integer
        Dim ParagraphWork As Integer
        Dim LineWork As Integer
        Dim i, j, k, ParagraphCount, ParagraphLineCount As Integer
        Dim CellColumn, CellRow As Integer
        Dim nCharPos, nAsc As Integer
        Dim nCharCount As Integer
        Dim LineJoin As Integer
        Dim Result As Long
        Dim strDllProcID As String
        Dim oSlide As PowerPoint.Slide
        Dim oShape As PowerPoint.Shape
        Dim frmTKeika As COMJB7_TransKeikaDlg
        Dim frmassert As COMJB7_AssertDialog
        ' Stays True while every character seen so far is blank (code 0 to 32). A text whose flag
        ' is still True at the end is left untouched.
        Dim flgspace As Boolean
        ' Set when any line ends in character 11, a manual line break. It chooses line-by-line
        ' translation over whole-range translation.
        Dim flgCR As Boolean
        Dim strMessage As String
        Dim strSaveFullName As String

        ' Creating both dialogs here means TransError and TransNext can always call Atoshimatu on
        ' the progress dialog, even when the run stops before it is shown.
        frmTKeika = New COMJB7_TransKeikaDlg
        frmassert = New COMJB7_AssertDialog

        ' Until the handler is switched below, any runtime error jumps to TransError and the
        ' function returns -1.
        On Error GoTo TransError
        oPPoint.ActiveWindow.Selection.Unselect()

        strSaveFullName = ""
        ' With bCreateSheet set, CopyPaste saves and opens a copy holding only the current slide,
        ' and the rest of the function then works on that copy. Otherwise the open presentation
        ' itself is changed, after an optional confirmation.
        If regDataNew.bCreateSheet = True Then
            ' >>>翻訳結果シートを作成する <<<
            If Not CopyPaste(strSaveFullName) Then
                ' Returning here skips both cleanup labels. JSWordKjdllState and JSWordAppInitial
                ' have not yet been called in this run.
                Return (-1)
            End If
        Else
            ' >>>既存のシートを翻訳する <<<
            If regDataNew.bDisplayAlert = True Then
                ' The dialog is modal, and gbCanceled is read only after it has closed and been
                ' disposed. For a cancel to stop the run, the flag must already be set when the
                ' dialog closes.
                Call frmassert.ShowDialog()
                frmassert.Dispose()
                If gbCanceled Then
                    Return (-1)
                End If
            End If
        End If

        ' The flag is cleared before the dialog is shown. The shape loop polls it after each
        ' DoEvents, and a True value ends the run through TransNext.
        frmTKeika.bSelTransFlag = False
        frmTKeika.Show()

        ' From here on a runtime error jumps to TransNext: cleanup, a save when bCreateSheet is
        ' set, and a return of 0. The next lines call JSWordKjdllState with Set on the MutexTrans
        ' id and ignore its result, since the nonzero branch is empty, then call JSWordAppInitial.
        ' Both cleanup labels later call JSWordClose and a Get on the same id.
        On Error GoTo TransNext

        '####### 排他処理START #########

        '◆◆◆排他処理 START（JSWordCheck使用しない場合は消す)
        strDllProcID = "MutexTrans"
        'WordにスキップフラグをSetする。
        'リターンコード＝０：Set成功
        If JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", strDllProcID, 1000) <> 0 Then
            '既に翻訳処理が起動している
        End If

        '####### 排他処理END #########


        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 3)

        ' When CopyPaste ran, the active presentation is the copy it trimmed to a single slide, so
        ' the lookup reads from that copy.
        oSlide = oPPoint.ActivePresentation.Slides(oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex)
        '図形繰返し１
        For i = 1 To oSlide.Shapes.Count
            ' First pass: every top-level group is ungrouped so its members become separate shapes
            ' for the second pass. The For bound is read once, when the loop starts, so the pass
            ' covers the shape count at that moment.
            If oSlide.Shapes(i).Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                oSlide.Shapes(i).Ungroup()
            End If '---if---
        Next '---Sheps繰返し-----

        '図形繰返し２
        For i = 1 To oSlide.Shapes.Count

            ' DoEvents lets the progress dialog process a cancel click between shapes. Cancelling
            ' skips the remaining shapes and the notes page, but still runs the normal cleanup and
            ' returns 0.
            System.Windows.Forms.Application.DoEvents()
            If frmTKeika.bSelTransFlag = True Then
                GoTo TransNext
            End If ' ---Cancel---

            ' Embedded and linked OLE objects are never translated, at the top level or inside
            ' groups.
            If oSlide.Shapes(i).Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject _
            Or oSlide.Shapes(i).Type = Microsoft.Office.Core.MsoShapeType.msoLinkedOLEObject _
            Then
                ' do nothing
            Else
                With oSlide.Shapes(i)
                    If .Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                        ' Groups still present after the first pass are handled member by member.
                        ' Each member goes through the same WordArt, SmartArt and text-frame
                        ' handling as a top-level shape, but charts and tables inside a group are
                        ' not handled in this branch.
                        For Each oShape In .GroupItems
                            If oShape.Type = Microsoft.Office.Core.MsoShapeType.msoEmbeddedOLEObject _
                            Or oShape.Type = Microsoft.Office.Core.MsoShapeType.msoLinkedOLEObject _
                            Then
                                ' do nothing
                            Else
                                ' WordArt text is put on the clipboard as plain text, translated
                                ' there, and read back into TextEffect.Text. PowerPoint's own Copy
                                ' and Paste are not used for it.
                                If oShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then

                                    My.Computer.Clipboard.Clear()
                                    My.Computer.Clipboard.SetText(oShape.TextEffect.Text)
                                    '「翻訳開始」の場合
                                    '翻訳実行
                                    Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                    ' A positive result means the translated text is now on the
                                    ' clipboard. Unlike text frames, a failed WordArt translation
                                    ' jumps to TransError, so the whole run returns -1 and a
                                    ' bCreateSheet copy is not saved.
                                    If Result > 0 Then
                                        oShape.TextEffect.Text = My.Computer.Clipboard.GetText
                                        My.Computer.Clipboard.Clear()
                                        ' ***フォントの変更***
                                        oShape.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    Else
                                        GoTo TransError
                                    End If

                                Else

                                    If oShape.Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                                        Result = TransAutoShape_SmartArt(oShape)
                                        ' Result is a Long, and True converts to -1, so this test
                                        ' passes only when Result is -1. Any other value leaves
                                        ' the rest of the group through TransNextShape and goes
                                        ' on with the next shape.
                                        If Result = True Then
                                            '翻訳実行
                                        Else
                                            GoTo TransNextShape
                                        End If
                                    Else
                                        ' AndAlso means TextFrame is read only for shapes that
                                        ' have one. A shape whose frame holds no text is left as
                                        ' is.
                                        If oShape.HasTextFrame AndAlso oShape.TextFrame.HasText Then
                                            flgspace = True
                                            For nCharPos = 1 To oShape.TextFrame.TextRange.Length
                                                ' A character counts as blank when Asc returns 0 to
                                                ' 32, which covers space, tab and the break codes
                                                ' 10, 11 and 13. The loop runs to the last character
                                                ' even after a nonblank one, since only the final
                                                ' flag is used.
                                                If Asc(oShape.TextFrame.TextRange.Characters(nCharPos, 1).Text) >= 0 And Asc(oShape.TextFrame.TextRange.Characters(nCharPos, 1).Text) <= 32 Then

                                                Else
                                                    flgspace = False
                                                End If
                                            Next
                                            '空白文字のみの判定
                                            If flgspace = True Then

                                            Else

                                                ' These counts are taken before translation.
                                                ' ParagraphLineCount is the total of displayed
                                                ' lines, wrapped ones included, and is the target
                                                ' the line-count shrink step tries to get back to.
                                                ' ParagraphCount bounds the restore and shrink
                                                ' loops.
                                                ParagraphLineCount = oShape.TextFrame.TextRange.Lines.Count
                                                ParagraphCount = oShape.TextFrame.TextRange.Paragraphs.Count
                                                For FontWork = 1 To ParagraphCount
                                                    ' FT_Array and nParagraphLineWidth are filled for
                                                    ' slots 1 to 200 only. In a frame with more
                                                    ' paragraphs, every paragraph past 200 later takes
                                                    ' the values saved in slot 200.
                                                    If FontWork > 200 Then
                                                        Exit For
                                                    End If
                                                    ' Only the first character of each paragraph is
                                                    ' sampled, so a paragraph with mixed formatting
                                                    ' comes back uniform after the restore step. The
                                                    ' values overwrite whatever an earlier shape left in
                                                    ' the same slots.
                                                    FT_Array(FontWork).Emboss = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Emboss
                                                    FT_Array(FontWork).Italic = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Italic
                                                    FT_Array(FontWork).Shadow = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Shadow
                                                    FT_Array(FontWork).Subscript = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Subscript
                                                    FT_Array(FontWork).Superscript = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Superscript
                                                    FT_Array(FontWork).Underline = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Underline
                                                    FT_Array(FontWork).Size = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Size
                                                    FT_Array(FontWork).Color = oShape.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Color.RGB
                                                    ' The width before translation is the limit the
                                                    ' width-shrink step holds this paragraph to.
                                                    nParagraphLineWidth(FontWork) = oShape.TextFrame.TextRange.Paragraphs(FontWork).BoundWidth
                                                Next '---FontWork---
                                                ' Detects any manual line break, stopping at the
                                                ' first line whose last character is code 11. Exit
                                                ' For only leaves the line loop, so the flag test
                                                ' after it also leaves the paragraph loop.
                                                flgCR = False
                                                For ParagraphWork = 1 To oShape.TextFrame.TextRange.Paragraphs.Count

                                                    For LineWork = 1 To oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines.Count

                                                        ' Characters.Count of a line is the index of its
                                                        ' last character, which is the one tested next.
                                                        nCharCount = oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count
                                                        ' Only a line ended by a manual break has code 11 as
                                                        ' its last character, so wrapped lines and paragraph
                                                        ' ends do not set the flag.
                                                        nAsc = Asc(oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount).Text)
                                                        Select Case nAsc
                                                            Case 11
                                                                flgCR = True
                                                                Exit For
                                                            Case Else
                                                                '処理なし
                                                        End Select

                                                    Next '---LineWork---

                                                    If flgCR = True Then
                                                        Exit For
                                                    End If

                                                Next '---ParagraphWork---
                                                ' With manual breaks present, each break-delimited
                                                ' piece is translated on its own so the breaks stay
                                                ' in the text. Without them, the whole frame is
                                                ' translated in one call.
                                                If flgCR = True Then


                                                    ' This walks from the last paragraph and line
                                                    ' backwards. Replacing a line can reflow the rest of
                                                    ' its paragraph and everything after it, but it does
                                                    ' not move the lines still to be done. Lines counts
                                                    ' wrapped lines as well as manual breaks, so a wrapped
                                                    ' line waits and is sent with the lines after it, up to
                                                    ' the break: each sentence goes whole.
                                                    For ParagraphWork = oShape.TextFrame.TextRange.Paragraphs.Count To 1 Step -1

                                                        For LineWork = oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines.Count To 1 Step -1
                                                            LineJoin = LineJoin + 1
                                                            ' The test reads the last character of the line
                                                            ' above. Code 11 or 10 there means this line starts
                                                            ' a new piece, so the lines gathered so far are
                                                            ' sent. If the line above has empty text, InStr with
                                                            ' an empty search string returns 1, so that also
                                                            ' counts as a break.
                                                            If LineWork > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork - 1).Text, 1)) = 0 Then Continue For
                                                            ' Lines(start, length) returns LineJoin lines
                                                            ' beginning at LineWork, so the range runs from this
                                                            ' line through the last line gathered.
                                                            nCharCount = oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters.Count()
                                                            nAsc = Asc(oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(nCharCount).Text)
                                                            Select Case nAsc
                                                                ' A trailing paragraph mark (13), manual break (11)
                                                                ' or line feed (10) is dropped from the count, so
                                                                ' the break is neither sent nor replaced and stays
                                                                ' in the text. Example: "abc" followed by a break
                                                                ' has 4 characters, and 3 are sent.
                                                                Case 13, 11, 10
                                                                    nCharCount = nCharCount - 1
                                                                Case Else
                                                                    '処理なし
                                                            End Select
                                                            ' A piece made of only a break character gives 0 and
                                                            ' is skipped, so no empty text is sent.
                                                            If nCharCount > 0 Then

                                                                ' This call's Result is replaced by the translation
                                                                ' call two lines down before it is read, so only the
                                                                ' translation result decides success.
                                                                Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                                                ' Copy puts the piece on the clipboard. On success,
                                                                ' Paste writes the translated clipboard content over
                                                                ' exactly the same characters, leaving the text
                                                                ' before and after the piece untouched.
                                                                oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Copy()
                                                                Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                If Result > 0 Then
                                                                    oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Paste()
                                                                    My.Computer.Clipboard.Clear()
                                                                Else
                                                                    ' A failed piece ends the run through TransNext with
                                                                    ' return 0. Pieces already replaced stay translated,
                                                                    ' and the rest of the frame stays as it was.
                                                                    GoTo TransNext
                                                                End If
                                                            End If
                                                            LineJoin = 0
                                                        Next '---LineWork---

                                                    Next '---ParagraphWork---

                                                Else

                                                    Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                                    ' Without manual breaks, the whole frame is copied
                                                    ' and translated as one text.
                                                    oShape.TextFrame.TextRange.Copy()
                                                    Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                    If Result > 0 Then
                                                        ' The result is assigned as plain text, which
                                                        ' replaces the runs and their formatting. The
                                                        ' formatting captured before translation is
                                                        ' reapplied below, paragraph by paragraph.
                                                        oShape.TextFrame.TextRange.Text = My.Computer.Clipboard.GetText
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        GoTo TransNext
                                                    End If

                                                End If


                                                ' Word翻訳結果の言語ＩＤをPowerPointの言語ＩＤに変換する
                                                oShape.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                                ' >>>フォントの変更<<<
                                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                    ' The target font goes to NameAscii when the string
                                                    ' from L_Select ends in "3", and to NameFarEast
                                                    ' otherwise. The other font slot keeps its current
                                                    ' value.
                                                    oShape.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                Else
                                                    oShape.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                End If

                                                ' Restores the saved formatting for each paragraph
                                                ' counted before translation. Example: paragraph 250
                                                ' gets k = 200, so it takes the formatting saved for
                                                ' paragraph 200.
                                                For FontWork = 1 To ParagraphCount

                                                    If FontWork <= 200 Then
                                                        k = FontWork
                                                    Else
                                                        k = 200
                                                    End If ' ---FontWork FTMAX TEST---

                                                    ' Each saved value is applied to the whole
                                                    ' paragraph. Size, color and style flags therefore
                                                    ' return to what the paragraph's first character had
                                                    ' before translation.
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Emboss = FT_Array(k).Emboss
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Italic = FT_Array(k).Italic
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Shadow = FT_Array(k).Shadow
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Subscript = FT_Array(k).Subscript
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Superscript = FT_Array(k).Superscript
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Underline = FT_Array(k).Underline
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Size = FT_Array(k).Size
                                                    oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Color.RGB = FT_Array(k).Color
                                                Next '---FontWork---
                                                ' 行数が増えたときフォントを縮小する
                                                If ParagraphLineCount < oShape.TextFrame.TextRange.Lines.Count Then
                                                    ' Shrinks while the translated frame shows more
                                                    ' lines than before. Each round lowers every
                                                    ' paragraph's size by 1 point, for at most 100
                                                    ' rounds, and stops once the line count is back to
                                                    ' the original. Example: 3 lines before and 5 after,
                                                    ' all at 18 pt; the rounds give 17, 16 and so on
                                                    ' until the text fits in 3 lines or every paragraph
                                                    ' reaches the floor.
                                                    For j = 1 To 100

                                                        If ParagraphLineCount >= oShape.TextFrame.TextRange.Lines.Count Then
                                                            Exit For
                                                        End If ' ---行数-----
                                                        For FontWork = 1 To ParagraphCount
                                                            ' Paragraphs at 10 pt or less are not reduced.
                                                            ' Because the test uses the current size, 10.5 pt
                                                            ' still drops once, to 9.5 pt, and then stops. When
                                                            ' every paragraph is at the floor, the remaining
                                                            ' rounds change nothing.
                                                            If oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Size <= 10 Then
                                                                '縮小せず
                                                            Else
                                                                oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Size = oShape.TextFrame.TextRange.Paragraphs(FontWork).Font.Size - 1
                                                            End If '---フォント---
                                                        Next '---FontWork---
                                                    Next '---フォント縮小Loop---
                                                End If
                                                ' 段落前幅より翻訳後幅が広がったとき、指定サイズにフォントを縮小する
                                                For ParagraphWork = 1 To oShape.TextFrame.TextRange.Paragraphs.Count

                                                    ' Only the first 200 paragraphs have a saved width,
                                                    ' so later paragraphs are never shrunk for width.
                                                    If ParagraphWork > 200 Then
                                                        Exit For
                                                    End If

                                                    ' A paragraph shrinks only when it is now wider than
                                                    ' before translation. Each round takes 1 point off
                                                    ' that paragraph alone, for at most 100 rounds, with
                                                    ' the same 10 pt floor. Example: saved width 300 and
                                                    ' now 340 at 14 pt; it goes to 13, 12 and so on
                                                    ' until its width is 300 or less.
                                                    If oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).BoundWidth <= nParagraphLineWidth(ParagraphWork) Then
                                                        '一行は可能なので縮小せず
                                                    Else
                                                        For j = 1 To 100

                                                            If oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).BoundWidth <= nParagraphLineWidth(ParagraphWork) Then
                                                                Exit For
                                                            End If ' ---幅-----
                                                            If oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size <= 10 Then
                                                                '縮小せず
                                                            Else
                                                                oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size = oShape.TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size - 1
                                                            End If '---フォント---

                                                        Next '---フォント縮小Loop---
                                                    End If
                                                Next '---ParagraphWork---
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next '---GroupItems---
                    Else
                        ' Top-level WordArt is handled as in the group branch, including the jump
                        ' to TransError on failure.
                        If .Type = Microsoft.Office.Core.MsoShapeType.msoTextEffect Then


                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(.TextEffect.Text)
                            '「翻訳開始」の場合
                            '翻訳実行
                            Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                            If Result > 0 Then
                                .TextEffect.Text = My.Computer.Clipboard.GetText
                                My.Computer.Clipboard.Clear()
                                ' ***フォントの変更***
                                .TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            Else
                                GoTo TransError
                            End If


                        Else

                            If .Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                                ' The whole top-level shape is passed, not just its text.
                                Result = TransAutoShape_SmartArt(oSlide.Shapes(i))
                                ' As in the group path, only a result of -1 counts as True here.
                                ' Anything else jumps to TransNextShape, which goes on with
                                ' the next shape.
                                If Result = True Then
                                    '翻訳実行
                                Else
                                    GoTo TransNextShape
                                End If
                            Else

                                If .Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                                    ' Charts are handled only at the top level, and
                                    ' TransAutoShape_Chart gets the whole shape.
                                    Result = TransAutoShape_Chart(oSlide.Shapes(i))
                                    ' The same -1 test applies to charts. A failing chart also
                                    ' goes on with the next shape.
                                    If Result = True Then
                                        '翻訳実行
                                    Else
                                        GoTo TransNextShape
                                    End If

                                Else

                                    ' Top-level text frames go through the same steps as group
                                    ' members: blank check, capture, break detection, translation,
                                    ' language and font, restore, then the two shrink steps.
                                    If .HasTextFrame Then
                                        If .TextFrame.HasText Then
                                            flgspace = True
                                            For nCharPos = 1 To .TextFrame.TextRange.Length
                                                If Asc(.TextFrame.TextRange.Characters(nCharPos, 1).Text) >= 0 And Asc(.TextFrame.TextRange.Characters(nCharPos, 1).Text) <= 32 Then

                                                Else
                                                    flgspace = False
                                                End If
                                            Next
                                            '空白文字のみの判定
                                            If flgspace = True Then

                                            Else
                                                ParagraphLineCount = .TextFrame.TextRange.Lines.Count
                                                ParagraphCount = .TextFrame.TextRange.Paragraphs.Count
                                                ' Here the bound is the live paragraph count rather
                                                ' than ParagraphCount. At this point, before
                                                ' translation, the two are equal, and slots past 200
                                                ' are still not filled.
                                                For FontWork = 1 To .TextFrame.TextRange.Paragraphs.Count
                                                    If FontWork > 200 Then
                                                        Exit For
                                                    End If
                                                    FT_Array(FontWork).Emboss = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Emboss
                                                    FT_Array(FontWork).Italic = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Italic
                                                    FT_Array(FontWork).Shadow = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Shadow
                                                    FT_Array(FontWork).Subscript = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Subscript
                                                    FT_Array(FontWork).Superscript = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Superscript
                                                    FT_Array(FontWork).Underline = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Underline
                                                    FT_Array(FontWork).Size = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Size
                                                    FT_Array(FontWork).Color = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Color.RGB

                                                    nParagraphLineWidth(FontWork) = .TextFrame.TextRange.Paragraphs(FontWork).BoundWidth
                                                Next '---FontWork---
                                                flgCR = False
                                                For ParagraphWork = 1 To .TextFrame.TextRange.Paragraphs.Count

                                                    For LineWork = 1 To .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines.Count

                                                        nCharCount = .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count()
                                                        nAsc = Asc(.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount).Text)
                                                        Select Case nAsc
                                                            Case 11
                                                                flgCR = True
                                                                Exit For
                                                            Case Else
                                                                '処理なし
                                                        End Select

                                                    Next '---LineWork---

                                                    If flgCR = True Then
                                                        Exit For
                                                    End If

                                                Next '---ParagraphWork---

                                                ' Same choice as in the group branch: line-by-line
                                                ' pieces when a manual break was found, otherwise
                                                ' the whole frame at once.
                                                If flgCR = True Then


                                                    For ParagraphWork = .TextFrame.TextRange.Paragraphs.Count To 1 Step -1

                                                        For LineWork = .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines.Count To 1 Step -1
                                                            LineJoin = LineJoin + 1
                                                            If LineWork > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork - 1).Text, 1)) = 0 Then Continue For

                                                            nCharCount = .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters.Count
                                                            nAsc = Asc(.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(nCharCount).Text)
                                                            Select Case nAsc
                                                                Case 13, 11, 10
                                                                    nCharCount = nCharCount - 1
                                                                Case Else
                                                                    '処理なし
                                                            End Select
                                                            If nCharCount > 0 Then


                                                                Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                                                .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Copy()
                                                                Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                If Result > 0 Then
                                                                    .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Paste()
                                                                    My.Computer.Clipboard.Clear()
                                                                Else
                                                                    GoTo TransNext
                                                                End If
                                                            End If
                                                            LineJoin = 0
                                                        Next '---LineWork---

                                                    Next '---ParagraphWork---

                                                Else

                                                    Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                                    .TextFrame.TextRange.Copy()
                                                    Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                    If Result > 0 Then
                                                        ' As in the group branch, the plain text result
                                                        ' replaces the runs, and the formatting is restored
                                                        ' next.
                                                        .TextFrame.TextRange.Text = My.Computer.Clipboard.GetText
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        GoTo TransNext
                                                    End If

                                                End If


                                                ' Word翻訳結果の言語ＩＤをPowerPointの言語ＩＤに変換する
                                                .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                                ' >>>フォントの変更<<<
                                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                    .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                Else
                                                    .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                End If

                                                ' This bound is the paragraph count after
                                                ' translation, while the shrink loop below uses
                                                ' ParagraphCount from before it. Paragraphs past 200
                                                ' reuse slot 200.
                                                For FontWork = 1 To .TextFrame.TextRange.Paragraphs.Count

                                                    If FontWork <= 200 Then
                                                        k = FontWork
                                                    Else
                                                        k = 200
                                                    End If ' ---FontWork FTMAX TEST---

                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Emboss = FT_Array(k).Emboss
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Italic = FT_Array(k).Italic
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Shadow = FT_Array(k).Shadow
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Subscript = FT_Array(k).Subscript
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Superscript = FT_Array(k).Superscript
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Underline = FT_Array(k).Underline
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Size = FT_Array(k).Size
                                                    .TextFrame.TextRange.Paragraphs(FontWork).Font.Color.RGB = FT_Array(k).Color
                                                Next '---FontWork---
                                                ' 行数が増えたときフォントを縮小する
                                                If ParagraphLineCount < .TextFrame.TextRange.Lines.Count Then
                                                    ' Same whole-frame shrink as in the group branch,
                                                    ' limited to 100 rounds and the 10 pt floor.
                                                    For j = 1 To 100

                                                        If ParagraphLineCount >= .TextFrame.TextRange.Lines.Count Then
                                                            Exit For
                                                        End If ' ---行数-----
                                                        For FontWork = 1 To ParagraphCount
                                                            If .TextFrame.TextRange.Paragraphs(FontWork).Font.Size <= 10 Then
                                                                '縮小せず
                                                            Else
                                                                .TextFrame.TextRange.Paragraphs(FontWork).Font.Size = .TextFrame.TextRange.Paragraphs(FontWork).Font.Size - 1
                                                            End If '---フォント---
                                                        Next '---FontWork---
                                                    Next '---フォント縮小Loop---
                                                End If
                                                ' 段落前幅より翻訳後幅が広がったとき、指定サイズにフォントを縮小する
                                                For ParagraphWork = 1 To .TextFrame.TextRange.Paragraphs.Count

                                                    If ParagraphWork > 200 Then
                                                        Exit For
                                                    End If

                                                    ' Same per-paragraph width shrink, measured against
                                                    ' the width saved before translation.
                                                    If .TextFrame.TextRange.Paragraphs(ParagraphWork).BoundWidth <= nParagraphLineWidth(ParagraphWork) Then
                                                        '一行は可能なので縮小せず
                                                    Else
                                                        For j = 1 To 100

                                                            If .TextFrame.TextRange.Paragraphs(ParagraphWork).BoundWidth <= nParagraphLineWidth(ParagraphWork) Then
                                                                Exit For
                                                            End If ' ---幅-----
                                                            If .TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size <= 10 Then
                                                                '縮小せず
                                                            Else
                                                                .TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size = .TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size - 1
                                                            End If '---フォント---

                                                        Next '---フォント縮小Loop---
                                                    End If
                                                Next '---ParagraphWork---
                                            End If
                                        End If
                                    Else
                                        ' Tables are reached only for top-level shapes without a
                                        ' text frame. Each cell's shape is processed on its own,
                                        ' with FT_Array and nParagraphLineWidth refilled for each
                                        ' cell.
                                        If .HasTable Then

                                            ' Cells are visited column by column, top to bottom
                                            ' within each column.
                                            For CellColumn = 1 To .Table.Columns.Count
                                                For CellRow = 1 To .Table.Rows.Count
                                                    ' Inside this With, a leading dot refers to the
                                                    ' cell's shape, not to the slide shape of the
                                                    ' enclosing With.
                                                    With .Table.Cell(CellRow, CellColumn).Shape
                                                        If .HasTextFrame Then
                                                            If .TextFrame.HasText Then

                                                                ' A cell whose text already carries the target
                                                                ' language ID is skipped. That is the ID set after
                                                                ' each translation below, so a cell translated once
                                                                ' is not sent again when the same slide is run
                                                                ' again.
                                                                If .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel) Then
                                                                Else
                                                                    flgspace = True
                                                                    For nCharPos = 1 To .TextFrame.TextRange.Length
                                                                        If Asc(.TextFrame.TextRange.Characters(nCharPos, 1).Text) >= 0 And Asc(.TextFrame.TextRange.Characters(nCharPos, 1).Text) <= 32 Then

                                                                        Else
                                                                            flgspace = False
                                                                        End If
                                                                    Next
                                                                    '空白文字のみの判定
                                                                    If flgspace = True Then

                                                                    Else
                                                                        ' Capture, break detection and translation follow
                                                                        ' the same steps as for text frames, applied to this
                                                                        ' cell.
                                                                        ParagraphLineCount = .TextFrame.TextRange.Lines.Count
                                                                        ParagraphCount = .TextFrame.TextRange.Paragraphs.Count
                                                                        For FontWork = 1 To ParagraphCount
                                                                            If FontWork > 200 Then
                                                                                Exit For
                                                                            End If
                                                                            FT_Array(FontWork).Emboss = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Emboss
                                                                            FT_Array(FontWork).Italic = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Italic
                                                                            FT_Array(FontWork).Shadow = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Shadow
                                                                            FT_Array(FontWork).Subscript = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Subscript
                                                                            FT_Array(FontWork).Superscript = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Superscript
                                                                            FT_Array(FontWork).Underline = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Underline
                                                                            FT_Array(FontWork).Size = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Size
                                                                            FT_Array(FontWork).Color = .TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Color.RGB

                                                                            nParagraphLineWidth(FontWork) = .TextFrame.TextRange.Paragraphs(FontWork).BoundWidth
                                                                        Next '---FontWork---
                                                                        flgCR = False
                                                                        For ParagraphWork = 1 To .TextFrame.TextRange.Paragraphs.Count

                                                                            For LineWork = 1 To .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines.Count

                                                                                nCharCount = .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count()
                                                                                nAsc = Asc(.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount).Text)
                                                                                Select Case nAsc
                                                                                    Case 11
                                                                                        flgCR = True
                                                                                        Exit For
                                                                                    Case Else
                                                                                        '処理なし
                                                                                End Select

                                                                            Next '---LineWork---

                                                                            If flgCR = True Then
                                                                                Exit For
                                                                            End If

                                                                        Next '---ParagraphWork---

                                                                        If flgCR = True Then

                                                                            For ParagraphWork = .TextFrame.TextRange.Paragraphs.Count To 1 Step -1
                                                                                For LineWork = .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines.Count To 1 Step -1
                                                                                    LineJoin = LineJoin + 1
                                                                                    If LineWork > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork - 1).Text, 1)) = 0 Then Continue For
                                                                                    nCharCount = .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters.Count()
                                                                                    nAsc = Asc(.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(nCharCount).Text)
                                                                                    Select Case nAsc
                                                                                        Case 13, 11, 10
                                                                                            nCharCount = nCharCount - 1
                                                                                        Case Else
                                                                                            '処理なし
                                                                                    End Select
                                                                                    If nCharCount > 0 Then
                                                                                        Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                                                                        .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Copy()
                                                                                        Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                                        If Result > 0 Then
                                                                                            .TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Paste()
                                                                                            My.Computer.Clipboard.Clear()
                                                                                        Else
                                                                                            GoTo TransNext
                                                                                        End If
                                                                                    End If
                                                                                    LineJoin = 0
                                                                                Next '---LineWork---

                                                                            Next '---ParagraphWork---

                                                                        Else

                                                                            Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                                                            .TextFrame.TextRange.Copy()
                                                                            Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                            If Result > 0 Then
                                                                                ' Unlike the text-frame branches, a cell takes its
                                                                                ' translation by Paste. The clipboard content is
                                                                                ' pasted over the whole text instead of being
                                                                                ' assigned as plain text.
                                                                                .TextFrame.TextRange.Paste()
                                                                                My.Computer.Clipboard.Clear()
                                                                            Else
                                                                                GoTo TransNext
                                                                            End If

                                                                        End If

                                                                        ' Word翻訳結果の言語ＩＤをPowerPointの言語ＩＤに変換する
                                                                        .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                                                        ' >>>フォントの変更<<<
                                                                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                                            .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                                        Else
                                                                            .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                                        End If

                                                                        ' The restore and the two shrink steps work as in
                                                                        ' the other text branches, against this cell's own
                                                                        ' saved values.
                                                                        For FontWork = 1 To ParagraphCount

                                                                            If FontWork <= 200 Then
                                                                                k = FontWork
                                                                            Else
                                                                                k = 200
                                                                            End If ' ---FontWork FTMAX TEST---

                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Emboss = FT_Array(k).Emboss
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Italic = FT_Array(k).Italic
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Shadow = FT_Array(k).Shadow
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Subscript = FT_Array(k).Subscript
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Superscript = FT_Array(k).Superscript
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Underline = FT_Array(k).Underline
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Size = FT_Array(k).Size
                                                                            .TextFrame.TextRange.Paragraphs(FontWork).Font.Color.RGB = FT_Array(k).Color
                                                                        Next '---FontWork---
                                                                        ' 行数が増えたときフォントを縮小する
                                                                        If ParagraphLineCount < .TextFrame.TextRange.Lines.Count Then
                                                                            For j = 1 To 100

                                                                                If ParagraphLineCount >= .TextFrame.TextRange.Lines.Count Then
                                                                                    Exit For
                                                                                End If ' ---行数-----
                                                                                For FontWork = 1 To ParagraphCount
                                                                                    If .TextFrame.TextRange.Paragraphs(FontWork).Font.Size <= 10 Then
                                                                                        '縮小せず
                                                                                    Else
                                                                                        .TextFrame.TextRange.Paragraphs(FontWork).Font.Size = .TextFrame.TextRange.Paragraphs(FontWork).Font.Size - 1
                                                                                    End If '---フォント---
                                                                                Next '---FontWork---
                                                                            Next '---フォント縮小Loop---
                                                                        End If
                                                                        ' 段落前幅より翻訳後幅が広がったとき、指定サイズにフォントを縮小する
                                                                        For ParagraphWork = 1 To .TextFrame.TextRange.Paragraphs.Count

                                                                            If ParagraphWork > 200 Then
                                                                                Exit For
                                                                            End If

                                                                            If .TextFrame.TextRange.Paragraphs(ParagraphWork).BoundWidth <= nParagraphLineWidth(ParagraphWork) Then
                                                                                '一行は可能なので縮小せず
                                                                            Else
                                                                                For j = 1 To 100

                                                                                    If .TextFrame.TextRange.Paragraphs(ParagraphWork).BoundWidth <= nParagraphLineWidth(ParagraphWork) Then
                                                                                        Exit For
                                                                                    End If ' ---幅-----
                                                                                    If .TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size <= 10 Then
                                                                                        '縮小せず
                                                                                    Else
                                                                                        .TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size = .TextFrame.TextRange.Paragraphs(ParagraphWork).Font.Size - 1
                                                                                    End If '---フォント---

                                                                                Next '---フォント縮小Loop---
                                                                            End If
                                                                        Next '---ParagraphWork---


                                                                    End If

                                                                End If
                                                            End If
                                                        End If
                                                    End With

                                                Next '---Cell Rows繰返し-----
                                            Next '---Cell Columnsc繰返し-----

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            End If
' Reached by jumps from the SmartArt and chart branches, which go on with the next shape.
TransNextShape:  '---未処理後の図形へ-----
        Next '---Sheps繰返し-----

' The shape loop falls through to here. A cancel or a failed text translation jumps past the notes
' page to TransNext.
NOSELECTION:

        'ノートページ
        On Error GoTo TransNotes

        ' The notes text is read from placeholder 2 of the notes page. If reading it raises an
        ' error, for example when that placeholder does not exist, the handler set just above
        ' jumps to TransNotes, and the notes are skipped without ending the run. Notes get
        ' translation, language ID and font name only: no blank check, saved formatting or
        ' shrinking.
        With oSlide.NotesPage.Shapes.Placeholders(2).TextFrame
            If .HasText Then

                ParagraphLineCount = .TextRange.Lines.Count
                ParagraphCount = .TextRange.Paragraphs.Count

                flgCR = False
                For ParagraphWork = 1 To .TextRange.Paragraphs.Count
                    For LineWork = 1 To .TextRange.Paragraphs(ParagraphWork).Lines.Count
                        nCharCount = .TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count()
                        nAsc = Asc(.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount).Text)
                        Select Case nAsc
                            Case 11
                                flgCR = True
                                Exit For
                            Case Else
                                '処理なし
                        End Select
                    Next '---LineWork---
                    If flgCR = True Then
                        Exit For
                    End If
                Next '---ParagraphWork---
                ' Notes use the same two strategies as shapes: backward break-delimited pieces
                ' when a manual break exists, otherwise one whole-text translation.
                If flgCR = True Then

                    For ParagraphWork = .TextRange.Paragraphs.Count To 1 Step -1
                        For LineWork = .TextRange.Paragraphs(ParagraphWork).Lines.Count To 1 Step -1
                            LineJoin = LineJoin + 1
                            If LineWork > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextRange.Paragraphs(ParagraphWork).Lines(LineWork - 1).Text, 1)) = 0 Then Continue For
                            nCharCount = .TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters.Count()
                            nAsc = Asc(.TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(nCharCount).Text)
                            Select Case nAsc
                                Case 13, 11, 10
                                    nCharCount = nCharCount - 1
                                Case Else
                                    '処理なし
                            End Select
                            If nCharCount > 0 Then

                                Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                                .TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Copy()
                                Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                If Result > 0 Then
                                    .TextRange.Paragraphs(ParagraphWork).Lines(LineWork, LineJoin).Characters(1, nCharCount).Paste()
                                    My.Computer.Clipboard.Clear()
                                Else
                                    GoTo TransNext
                                End If
                            End If
                            LineJoin = 0
                        Next '---LineWork---
                    Next '---ParagraphWork---
                Else

                    Result = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                    .TextRange.Copy()
                    Result = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                    If Result > 0 Then
                        ' The whole notes text is replaced as plain text, and the runs' earlier
                        ' formatting is not reapplied.
                        .TextRange.Text = My.Computer.Clipboard.GetText
                        My.Computer.Clipboard.Clear()
                    Else
                        GoTo TransNext
                    End If

                End If

                ' Word翻訳結果の言語ＩＤをPowerPointの言語ＩＤに変換する
                .TextRange.LanguageId = L_Select_LangID(regDataNew.nCJJC_Sel)

                ' >>>フォントの変更<<<
                If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                    ' Same font rule as for shapes: NameAscii when the L_Select string ends in
                    ' "3", otherwise NameFarEast.
                    .TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                Else
                    .TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                End If
            End If
        End With
' Reached after the notes page, or by an error while handling it. The handler is then set back to
' TransNext for the rest of the normal path.
TransNotes:

        On Error GoTo TransNext


        oSlide = Nothing

' Normal exit, also reached by a cancel, failed text translations and errors raised after the
' progress dialog opened. It calls JSWordClose, then JSWordKjdllState with Get on the MutexTrans
' id used at the start. The nonzero branch is empty, so that result does not change the outcome.
' Atoshimatu is then called on the progress dialog.
TransNext: 'ユーザー[キャンセル]時
        '閉じて破棄する。（排他時は使用しません。）

        Result = JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        '####### 排他処理START #########


        '◆◆◆排他処理 開放（JSWordCheck使用しない場合は消す）
        'オーダー：Get スキップ中のときは待つ(JSSleepTime)
        If JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", strDllProcID, 0) <> 0 Then
            '既に翻訳処理が起動している
            '開放指定なので現在の状態のまま制御を戻す
            '呼び出し主が開放（Set）する
        End If
        '####### 排他処理END #########
        frmTKeika.Atoshimatu()

        ' Only the copy made by CopyPaste is saved here. When the open presentation was translated
        ' in place, it is not saved by this function.
        If regDataNew.bCreateSheet Then
            Call oPPoint.ActivePresentation.Save()
        End If

        ' A cancelled or partly failed run also returns 0 here.
        Return 0
' Failure exit for errors raised before the progress dialog opened and for failed WordArt
' translation. It runs the same close, Get and Atoshimatu steps as TransNext, but does not save,
' and returns -1.
TransError:

        '閉じて破棄する。（排他時は使用しません。）
        Result = JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        '####### 排他処理START #########

        '◆◆◆排他処理 開放（JSWordCheck使用しない場合は消す）
        'オーダー：Get スキップ中のときは待つ(JSSleepTime)
        If JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", strDllProcID, 0) <> 0 Then
            '既に翻訳処理が起動している
            '開放指定なので現在の状態のまま制御を戻す
            '呼び出し主が開放（Set）する
        End If
        '####### 排他処理END #########
        frmTKeika.Atoshimatu()

        Return (-1)  '-----> 翻訳終了（NG）
    End Function

    ''' <summary>
    ''' Saves a copy of the active presentation beside it, opens that copy, deletes every slide
    ''' except the selected one, and saves it. Returns False with nothing opened when the
    ''' presentation has no saved path, the user answers No, or SaveCopyAs fails. Returns False
    ''' after opening if a slide deletion fails. strSaveFullName is passed ByVal, so the path built
    ''' here does not reach the caller's variable.
    ''' </summary>
    Private Function CopyPaste(ByVal strSaveFullName As String) As Boolean

        Dim myCopiedSlide As Long
        Dim myPasteSlide As Integer
        Dim i As Integer
        Dim strFolder As String
        Dim strMoto As String
        Dim strFileName As String


        ' Index of the selected slide in the original presentation, read before the copy is
        ' opened. It is the slide the copy keeps.
        myCopiedSlide = oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex

        ' 新規ファイル名を作成

        strFolder = oPPoint.ActiveWindow.Presentation.Path
        strMoto = oPPoint.ActiveWindow.Presentation.Name

        ' An empty Path or Name means the presentation has no saved location to build the new file
        ' name from, so the user is asked to save first.
        If (strFolder = "" Or strMoto = "") Then
            Call MsgBox("翻訳を実行する前に現在の文書を保管してください。", MsgBoxStyle.Exclamation, "アドイン翻訳")
            Return (False)
        End If

        ' CreateFileNameEx returns the copy's file name for this folder and original name, so the
        ' copy is written in the same folder as the original.
        strFileName = CreateFileNameEx(strFolder, strMoto)

        strSaveFullName = strFolder & "\" & strFileName

        Dim msg As String
        msg = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr _
            & vbCr & "訳文ファイル: " & strSaveFullName

        ' Answering No cancels before anything is written, and TransSheet then returns -1.
        If MsgBox(msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "アドイン翻訳") = MsgBoxResult.No Then
            Return (False)
        End If


        '翻訳ファイルをNEW作成 = PowerBookディレクトリの同名ファイルに保名
        Try

            ' SaveCopyAs writes the file without changing which file the open presentation is tied
            ' to, so the original stays open and unchanged. Any exception is caught here and
            ' reported to the user.
            Call oPPoint.ActivePresentation.SaveCopyAs(FileName:=strSaveFullName, _
                                                        FileFormat:=PowerPoint.PpSaveAsFileType.ppSaveAsDefault, _
                                                        EmbedTrueTypeFonts:=Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
        Catch

            Call MsgBox("訳文ファイルの作成に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            Return (False)
        End Try


        ' 原文と訳文とを同時に開く

        oPPoint.Presentations.Open(strSaveFullName, _
                                   Microsoft.Office.Core.MsoTriState.msoFalse, _
                                   Microsoft.Office.Core.MsoTriState.msoFalse, _
                                   Microsoft.Office.Core.MsoTriState.msoTrue)


        ' 訳文では原文をコピーしたスライド以外を削除する

        myPasteSlide = myCopiedSlide + 1

        ' >>>原文の後段を削除<<<
        For i = myCopiedSlide + 1 To oPPoint.ActivePresentation.Slides.Count
            ' Deletes the slides after the kept one. Each pass deletes the slide at myCopiedSlide
            ' + 1, because later slides move up by one after every delete; the bound is read once,
            ' before the first delete. Example: with 5 slides and slide 2 selected, passes 3 to 5
            ' remove original slides 3, 4 and 5.
            Try

                oPPoint.ActivePresentation.Slides(myPasteSlide).Delete()

            Catch ex As Exception

                ' A failed delete returns False, and the copy stays open without the slides
                ' already removed.
                Return (False)
            End Try

        Next

        ' >>>原文の前段を削除<<<
        For i = 1 To myCopiedSlide - 1
            ' Deletes the slides before the kept one by removing slide 1 myCopiedSlide - 1 times.
            ' Continuing the example, one pass removes original slide 1, and the kept slide
            ' becomes slide 1. With slide 1 selected, this loop does not run.
            oPPoint.ActivePresentation.Slides(1).Delete()
        Next

        ' The trimmed copy is saved with one slide before any translation. TransSheet saves it
        ' again after translating.
        Call oPPoint.ActivePresentation.Save()

        ' True tells TransSheet to go on with the copy as the active presentation.
        Return (True)

    End Function

End Module
