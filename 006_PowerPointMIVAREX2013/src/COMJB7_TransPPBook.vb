' Translates the text of the active PowerPoint presentation in place by copying each piece of text
' to the clipboard, calling JSWordClipTransClip on it and writing the clipboard result back.
' TransBook drives a run: it optionally makes and opens a copy through CopyPasteAll or asks for
' confirmation, ungroups top-level groups, then walks every slide's shapes, table cells and notes
' placeholder, handing SmartArt to TransAutoShape_SmartArt and charts to TransAutoShape_Chart. For
' ordinary text it records per-paragraph font attributes and widths in FT_Array and
' nParagraphLineWidth, translates, restores them and shrinks fonts when the translation takes more
' room. TransAutoShape_Group and TransAutoShape_Sub offer a recursive, paragraph-by-paragraph path
' for grouped text shapes. The clipboard and those two arrays are shared scratch state, so each
' text's capture, translation and restore must finish before the next text starts.
Imports Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Partial Module COMJB7_TransPPBook
    Private iProgressPast As Long
    ''' <summary>
    ''' Number of slides, posted to p_hWnd as the total when a batch run starts.
    ''' </summary>
    Private iProgressEnd As Long

    ''' <summary>
    ''' When True the run is unattended: no copy or confirmation dialog, progress goes to p_hWnd, a
    ''' stop is requested through the registry instead of the progress dialog, and the presentation
    ''' is saved when the loop ends.
    ''' </summary>
    Public bBatch As Boolean
    ''' <summary>
    ''' Window handle that receives the PostMessage progress notifications in batch mode; it is not
    ''' used in interactive mode.
    ''' </summary>
    Public p_hWnd As Long

    ''' <summary>
    ''' Returns 0 whenever control reaches Trans_Exit, which includes normal completion, a user or
    ''' registry stop, a failed translation and a runtime error inside the slide loop. Returns -1
    ''' when CopyPasteAll fails or is declined, when the alert dialog is cancelled, or when an error
    ''' occurs before the loop's error handler is installed. A caller therefore cannot tell a
    ''' complete translation from a partial one by the return value alone.
    ''' </summary>
    Public Function TransBook() As Long
        Dim iAssert As Integer, bRet As Boolean, bNewDocFlag As Boolean, bSelTransFlag As Boolean
        Dim dlgTransKeika As New COMJB7_TransKeikaDlg
        Dim strFullName As String, dlgAssertDlg As New COMJB7_AssertDialog()
        Dim iSlideIdx As Integer, iShapeIdx As Integer, iWndResult As Long, iSlideNo As Integer
        Dim retStatus As Long, resultstat As Long, Cnt As Integer, iTextLines As Integer
        Dim bZenkakuSpaceFlag As Boolean, iBackUpSize As Integer, iWidth As Integer
        Dim i As Integer, j As Integer, iTextParagraphs As Integer, iQ_ShiftNo As Integer
        Dim lowC As Integer, iPosition As Integer, k As Integer, iQ_ParagraphsNo As Integer
        Dim iQ_LinesNo As Integer, iQ_CharactersCnt As Integer, iQ_AscValue As Integer
        Dim txtShape As PowerPoint.Shape, lpOutput As Long
        Dim sBuf As String

        ' Errors in the setup steps go to Trans_Exit_Err; that path does not call JSWordClose,
        ' since the translator has not been initialised yet at this point.
        On Error GoTo Trans_Exit_Err
        oPPoint.ActiveWindow.Selection.Unselect()

        ' sBuf starts empty so the "STOP" test cannot match until the registry actually returns
        ' that value.
        sBuf = ""
        ' Interactive runs choose between two safeguards: with bCreateBook the translation is done
        ' on a saved copy, otherwise bDisplayAlert may show a dialog whose cancel (gbCanceled)
        ' aborts. Batch runs skip both and work on the active presentation directly.
        If bBatch = False Then
            strFullName = ""
            If regDataNew.bCreateBook = True Then
                ' CopyPasteAll saves a copy next to the current file and opens it; the loop then
                ' reads oPPoint.ActivePresentation, so it translates whichever presentation is
                ' active after that open. False means the file was never saved, the user answered
                ' No, or the copy could not be written.
                If CopyPasteAll(strFullName) = False Then
                    TransBook = -1
                    Exit Function
                End If
            Else
                If regDataNew.bDisplayAlert = True Then
                    dlgAssertDlg.ShowDialog()
                    If gbCanceled Then
                        TransBook = -1
                        Exit Function
                    End If
                End If
            End If
        End If

        ' The progress dialog sets bSelTransFlag to True to request a stop, so it is cleared
        ' before the dialog is shown and then polled once per slide.
        dlgTransKeika.bSelTransFlag = False              'V1.04
        If bBatch = False Then
            dlgTransKeika.Show()
        Else
            ' Batch progress is reported as two kinds of messages to p_hWnd: wParam 1 with the
            ' slide total here, then wParam 2 with the slide index at the start of each slide.
            iProgressEnd = oPPoint.ActivePresentation.Slides.Count
            iWndResult = PostMessage(p_hWnd, 1054, 1, iProgressEnd)
        End If

        ' From here on any runtime error jumps to Trans_Main_Loop_Break, which still saves in copy
        ' or batch mode and returns 0, so slides already translated are kept even when a later one
        ' fails.
        On Error GoTo Trans_Main_Loop_Break
        ' MutexTrans is set with 1000 before the translator is initialised; every exit label below
        ' repeats this call with "Get" and 0, so keep that pairing when adding an exit.
        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)
        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 3)
        ' First pass: groups found at the top level of each slide are ungrouped so their members
        ' can be handled as ordinary shapes in the second pass. Nested groups come out as groups
        ' again, and the second pass handles those member by member.
        For iSlideIdx = 1 To oPPoint.ActivePresentation.Slides.Count
            With oPPoint.ActivePresentation.Slides(iSlideIdx)
                For iShapeIdx = 1 To .Shapes.Count
                    With .Shapes(iShapeIdx)
                        If .Type = MsoShapeType.msoGroup Then
                            .Ungroup()
                        End If
                    End With
                Next iShapeIdx
            End With
        Next iSlideIdx

        ' Second pass, one slide at a time: stop check first, then each shape, then the slide's
        ' notes text.
        For iSlideIdx = 1 To oPPoint.ActivePresentation.Slides.Count
            If bBatch = False Then
                ' DoEvents lets the progress dialog process its clicks, which is what allows
                ' bSelTransFlag to change while this loop runs.
                System.Windows.Forms.Application.DoEvents()
                If dlgTransKeika.bSelTransFlag = True Then        'V1.04
                    Exit For
                End If
            Else
                ' Batch stop request: the "FileTransGoSetting" value is read under
                ' HKEY_CURRENT_USER before each slide, and the value "STOP" ends the loop, which
                ' then saves what has been translated so far.
                bRet = JL4RegReadString("FileTransGoSetting", sBuf, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                If sBuf = "STOP" Then
                    Exit For
                End If
                iWndResult = PostMessage(p_hWnd, 1054, 2, iSlideIdx)
            End If
            With oPPoint.ActivePresentation.Slides(iSlideIdx)
                For iShapeIdx = 1 To .Shapes.Count
                    ' OLE objects, embedded or linked, are skipped without touching their
                    ' contents.
                    If (.Shapes(iShapeIdx).Type = MsoShapeType.msoEmbeddedOLEObject) Or (.Shapes(iShapeIdx).Type = MsoShapeType.msoLinkedOLEObject) Then
                        GoTo Trans_Main_Loop_Continue
                    Else
                        With .Shapes(iShapeIdx)
                            ' Group members are handled one by one with the same rules as
                            ' top-level shapes for OLE objects, WordArt, SmartArt and text frames;
                            ' charts and tables inside a group are not translated here.
                            If .Type = MsoShapeType.msoGroup Then
                                For Each txtShape In .GroupItems
                                    If (txtShape.Type = MsoShapeType.msoEmbeddedOLEObject) Or (txtShape.Type = MsoShapeType.msoLinkedOLEObject) Then
                                        GoTo Grouped_Items_Continue
                                    End If
                                    ' WordArt text is sent as plain text: set on the clipboard,
                                    ' translated, read back into TextEffect.Text, then given the
                                    ' first font from L_Select_Font. A failed translation goes to
                                    ' Trans_Exit, which skips the save performed at
                                    ' Trans_Main_Loop_Break.
                                    If (txtShape.Type = MsoShapeType.msoTextEffect) Then
                                        My.Computer.Clipboard.Clear()
                                        My.Computer.Clipboard.SetText(txtShape.TextEffect.Text)
                                        ' A positive return is taken as success and means the
                                        ' clipboard now holds the translated text; every call with
                                        ' arguments 1 and 4 in this function is tested the same
                                        ' way.
                                        lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                        If lpOutput > 0 Then
                                            txtShape.TextEffect.Text = My.Computer.Clipboard.GetText()
                                            My.Computer.Clipboard.Clear()
                                            txtShape.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        Else
                                            GoTo Trans_Exit
                                        End If
                                        GoTo Grouped_Items_Continue
                                    End If
                                    ' A SmartArt failure also ends the whole run through
                                    ' Trans_Exit, without saving.
                                    If (txtShape.Type = MsoShapeType.msoSmartArt) Then
                                        If TransAutoShape_SmartArt(txtShape) Then      'V1.03
                                            GoTo Grouped_Items_Continue
                                        Else
                                            GoTo Trans_Exit
                                        End If
                                    End If
                                    If txtShape.HasTextFrame Then
                                        If txtShape.TextFrame.HasText Then
                                            ' bZenkakuSpaceFlag stays True only when every
                                            ' character has a code from 0 to &H20, meaning the
                                            ' text is nothing but spaces and control characters,
                                            ' and such text is left untouched. Example: a frame
                                            ' holding two spaces and a paragraph mark keeps the
                                            ' flag True and is skipped, while "a " clears it at
                                            ' the first character.
                                            bZenkakuSpaceFlag = True
                                            For i = 1 To txtShape.TextFrame.TextRange.Length
                                                If (Asc(txtShape.TextFrame.TextRange.Characters(i, 1).Text) >= &H0 And Asc(txtShape.TextFrame.TextRange.Characters(i, 1).Text) <= &H20) = False Then
                                                    bZenkakuSpaceFlag = False
                                                End If
                                            Next i
                                            If bZenkakuSpaceFlag = False Then
                                                ' Line and paragraph counts before translation;
                                                ' iBackUpSize drives the shrink-to-fit loop further
                                                ' down and iTextParagraphs bounds the restore loops
                                                ' in this branch.
                                                iBackUpSize = txtShape.TextFrame.TextRange.Lines(-1, -1).Count
                                                iTextParagraphs = txtShape.TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                ' Formatting is captured per paragraph from its
                                                ' first character into FT_Array and the paragraph's
                                                ' width into nParagraphLineWidth, both indexed from
                                                ' 1; only the first 200 paragraphs are captured.
                                                For i = 1 To iTextParagraphs
                                                    If (i > 200) Then
                                                        Exit For
                                                    End If
                                                    ' Because only the first character is read, a
                                                    ' paragraph with mixed formatting gets that
                                                    ' character's look on every character when the
                                                    ' values are written back.
                                                    FT_Array(i).Emboss = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Emboss
                                                    FT_Array(i).Italic = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Italic
                                                    FT_Array(i).Shadow = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Shadow
                                                    FT_Array(i).Subscript = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Subscript
                                                    FT_Array(i).Superscript = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Superscript
                                                    FT_Array(i).Underline = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Underline
                                                    FT_Array(i).Size = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Size
                                                    FT_Array(i).Color = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Color.RGB
                                                    nParagraphLineWidth(i) = txtShape.TextFrame.TextRange.Paragraphs(i, -1).BoundWidth
                                                Next i
                                                ' Detects soft line breaks: character 11 (vertical
                                                ' tab) is what PowerPoint uses for a manual break
                                                ' inside a paragraph. One line ending in it switches
                                                ' this text to line-by-line translation so the
                                                ' breaks stay in place; otherwise the whole range is
                                                ' translated in one call. Example: a paragraph
                                                ' "Hello", soft break, "World" has a first line
                                                ' ending in 11, so per-line mode is chosen.
                                                bNewDocFlag = False
                                                For j = 1 To txtShape.TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                    For k = 1 To txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                                        iQ_CharactersCnt = txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                        ' Asc of the last character of the line, located
                                                        ' through the line's own character count.
                                                        iQ_AscValue = Asc(txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                                        If iQ_AscValue = 11 Then
                                                            bNewDocFlag = True
                                                            Exit For
                                                        End If
                                                    Next k
                                                    If bNewDocFlag Then Exit For
                                                Next j
                                                If bNewDocFlag Then
                                                    ' Lines are processed last paragraph first and last
                                                    ' line first, so pasting a translation of a
                                                    ' different length only moves text that has already
                                                    ' been done, and the positions of the lines still
                                                    ' waiting stay valid.
                                                    For j = txtShape.TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                                        For k = txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                                            iQ_CharactersCnt = txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                            iQ_AscValue = Asc(txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                                            ' The terminating break (13, 11 or 10) is left out
                                                            ' of the copied range so it survives the paste.
                                                            ' Example: a line "Hello" plus a soft break has 6
                                                            ' characters, so characters 1 to 5 are copied and
                                                            ' replaced; a line that is only a break drops to 0
                                                            ' and is skipped.
                                                            If (iQ_AscValue = 13) Or (iQ_AscValue = 11) Or (iQ_AscValue = 10) Then
                                                                iQ_CharactersCnt = iQ_CharactersCnt - 1
                                                            End If
                                                            If iQ_CharactersCnt > 0 Then
                                                                ' "ClipTransInvoke" is set to 1 before every copy; a
                                                                ' failed line translation ends the loop through
                                                                ' Trans_Main_Loop_Break, which keeps and saves what
                                                                ' is already done.
                                                                retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                ' Rich Copy and Paste of the same range hand the
                                                                ' text to the translator and put the clipboard
                                                                ' result back in place of the source line.
                                                                txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Copy()
                                                                lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                If lpOutput > 0 Then
                                                                    txtShape.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Paste()
                                                                    My.Computer.Clipboard.Clear()
                                                                Else
                                                                    GoTo Trans_Main_Loop_Break
                                                                End If
                                                            End If
                                                        Next k
                                                    Next j
                                                Else
                                                    ' Whole-range mode: the entire text goes through one
                                                    ' translation and comes back as plain text, so run
                                                    ' formatting is lost and is put back from FT_Array
                                                    ' below.
                                                    retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                    txtShape.TextFrame.TextRange.Copy()
                                                    lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                    If lpOutput > 0 Then
                                                        txtShape.TextFrame.TextRange.Text = My.Computer.Clipboard.GetText()
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        GoTo Trans_Main_Loop_Break
                                                    End If
                                                End If
                                                ' The target language ID and font follow
                                                ' regDataNew.nCJJC_Sel; when L_Select for it ends in
                                                ' "3" the ASCII font is replaced, otherwise the East
                                                ' Asian font.
                                                txtShape.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                    txtShape.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                Else
                                                    txtShape.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                End If
                                                ' Restore uses the paragraph count taken before
                                                ' translation; paragraphs past 200 reuse slot 200.
                                                ' Example: with 203 paragraphs, paragraphs 201 to
                                                ' 203 all get the formatting recorded for paragraph
                                                ' 200.
                                                For i = 1 To iTextParagraphs
                                                    If (i <= 200) Then
                                                        lowC = i
                                                    Else
                                                        lowC = 200
                                                    End If
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Emboss = FT_Array(lowC).Emboss
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Italic = FT_Array(lowC).Italic
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Shadow = FT_Array(lowC).Shadow
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Subscript = FT_Array(lowC).Subscript
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Superscript = FT_Array(lowC).Superscript
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Underline = FT_Array(lowC).Underline
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size = FT_Array(lowC).Size
                                                    txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Color.RGB = FT_Array(lowC).Color
                                                Next i
                                                ' Shrink to fit by line count: while the translation
                                                ' needs more lines than before, each paragraph above
                                                ' 10 pt loses 1 pt per round, for at most 100
                                                ' rounds. Example: 4 lines before and 6 after at 18
                                                ' pt shrinks to 17, 16 and so on until 4 lines fit
                                                ' or every paragraph is at 10 pt, after which the
                                                ' remaining rounds change nothing.
                                                If iBackUpSize < txtShape.TextFrame.TextRange.Lines(-1, -1).Count Then
                                                    Cnt = 1
                                                    Do While (iBackUpSize < txtShape.TextFrame.TextRange.Lines(-1, -1).Count)
                                                        If Cnt > 100 Then Exit Do
                                                        For i = 1 To iTextParagraphs
                                                            If txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size > 10 Then
                                                                txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size - 1
                                                            End If
                                                        Next i
                                                        Cnt = Cnt + 1
                                                    Loop
                                                End If
                                                ' Second fit, per paragraph: any of the first 200
                                                ' paragraphs now wider than its recorded BoundWidth
                                                ' is shrunk on its own, 1 pt at a time, down to 10
                                                ' pt and for at most 100 tries.
                                                For i = 1 To txtShape.TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                    If i > 200 Then Exit For
                                                    If txtShape.TextFrame.TextRange.Paragraphs(i, -1).BoundWidth > nParagraphLineWidth(i) Then
                                                        Cnt = 1
                                                        Do While txtShape.TextFrame.TextRange.Paragraphs(i, -1).BoundWidth > nParagraphLineWidth(i)
                                                            If Cnt > 100 Then Exit Do
                                                            If txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size > 10 Then
                                                                txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size = txtShape.TextFrame.TextRange.Paragraphs(i, -1).Font.Size - 1
                                                            End If
                                                            Cnt = Cnt + 1
                                                        Loop
                                                    End If
                                                Next i
                                            End If
                                        End If
                                    End If
Grouped_Items_Continue:
                                Next txtShape
                            End If
                            ' Top-level WordArt gets the same plain-text round trip as WordArt
                            ' inside a group, and the shape is then done.
                            If (.Type = MsoShapeType.msoTextEffect) Then
                                My.Computer.Clipboard.Clear()
                                My.Computer.Clipboard.SetText(.TextEffect.Text)
                                lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                If lpOutput > 0 Then
                                    .TextEffect.Text = My.Computer.Clipboard.GetText()
                                    My.Computer.Clipboard.Clear()
                                    .TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                Else
                                    GoTo Trans_Exit
                                End If
                                GoTo Trans_Main_Loop_Continue
                            End If
                            ' SmartArt and charts are passed to their own handlers as a fresh
                            ' reference taken from the slide; a False result ends the run through
                            ' Trans_Exit without saving.
                            If (.Type = MsoShapeType.msoSmartArt) Then
                                If TransAutoShape_SmartArt(oPPoint.ActivePresentation.Slides(iSlideIdx).Shapes(iShapeIdx)) Then      'V1.03
                                    GoTo Trans_Main_Loop_Continue
                                Else
                                    GoTo Trans_Exit
                                End If
                            End If
                            If (.Type = MsoShapeType.msoChart) Then
                                If TransAutoShape_Chart(oPPoint.ActivePresentation.Slides(iSlideIdx).Shapes(iShapeIdx)) Then      'V1.03
                                    GoTo Trans_Main_Loop_Continue
                                Else
                                    GoTo Trans_Exit
                                End If
                            End If
                            ' Ordinary text shapes follow the same steps as text inside a group
                            ' (blank check, capture, translate, restore, shrink), with Bold
                            ' captured and restored as well.
                            If .HasTextFrame Then
                                If .TextFrame.HasText Then
                                    bZenkakuSpaceFlag = True
                                    For i = 1 To .TextFrame.TextRange.Length
                                        If (Asc(.TextFrame.TextRange.Characters(i, 1).Text) >= &H0 And Asc(.TextFrame.TextRange.Characters(i, 1).Text) <= &H20) = False Then
                                            bZenkakuSpaceFlag = False
                                        End If
                                    Next i
                                    If bZenkakuSpaceFlag = False Then
                                        iBackUpSize = .TextFrame.TextRange.Lines(-1, -1).Count
                                        iTextParagraphs = .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                        For i = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            If (i > 200) Then
                                                Exit For
                                            End If
                                            FT_Array(i).Emboss = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Emboss
                                            FT_Array(i).Italic = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Italic
                                            FT_Array(i).Shadow = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Shadow
                                            FT_Array(i).Subscript = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Subscript
                                            FT_Array(i).Superscript = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Superscript
                                            FT_Array(i).Underline = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Underline
                                            FT_Array(i).Size = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Size
                                            FT_Array(i).Color = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Color.RGB
                                            FT_Array(i).Bold = .TextFrame.TextRange.Paragraphs(i, -1).Characters(1, -1).Font.Bold
                                            nParagraphLineWidth(i) = .TextFrame.TextRange.Paragraphs(i, -1).BoundWidth
                                        Next i
                                        bNewDocFlag = False
                                        For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            For k = 1 To .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                                iQ_CharactersCnt = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                iQ_AscValue = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                                If iQ_AscValue = 11 Then
                                                    bNewDocFlag = True
                                                    Exit For
                                                End If
                                            Next k
                                            If bNewDocFlag Then Exit For
                                        Next j
                                        If bNewDocFlag Then
                                            For j = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                                For k = .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                                    iQ_CharactersCnt = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                    iQ_AscValue = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                                    If (iQ_AscValue = 13) Or (iQ_AscValue = 11) Or (iQ_AscValue = 10) Then
                                                        iQ_CharactersCnt = iQ_CharactersCnt - 1
                                                    End If
                                                    If iQ_CharactersCnt > 0 Then
                                                        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                        .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Copy()
                                                        lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                        If lpOutput > 0 Then
                                                            .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Paste()
                                                            My.Computer.Clipboard.Clear()
                                                        Else
                                                            GoTo Trans_Main_Loop_Break
                                                        End If
                                                    End If
                                                Next k
                                            Next j
                                        Else
                                            retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                            .TextFrame.TextRange.Copy()
                                            lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                            If lpOutput > 0 Then
                                                .TextFrame.TextRange.Text = My.Computer.Clipboard.GetText()
                                                My.Computer.Clipboard.Clear()
                                            Else
                                                GoTo Trans_Main_Loop_Break
                                            End If
                                        End If
                                        .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                            .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        Else
                                            .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        End If
                                        ' Here the restore loop runs over the paragraph count
                                        ' after translation, each paragraph past 200 taking slot
                                        ' 200.
                                        For i = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            If (i <= 200) Then
                                                lowC = i
                                            Else
                                                lowC = 200
                                            End If
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Emboss = FT_Array(lowC).Emboss
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Italic = FT_Array(lowC).Italic
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Shadow = FT_Array(lowC).Shadow
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Subscript = FT_Array(lowC).Subscript
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Superscript = FT_Array(lowC).Superscript
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Underline = FT_Array(lowC).Underline
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Size = FT_Array(lowC).Size
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Color.RGB = FT_Array(lowC).Color
                                            .TextFrame.TextRange.Paragraphs(i, -1).Font.Bold = FT_Array(lowC).Bold
                                        Next i
                                        ' Same line-count shrink as in the group branch, bounded
                                        ' by the pre-translation paragraph count.
                                        If iBackUpSize < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                            Cnt = 1
                                            Do While (iBackUpSize < .TextFrame.TextRange.Lines(-1, -1).Count)
                                                If Cnt > 100 Then Exit Do
                                                For i = 1 To iTextParagraphs
                                                    If .TextFrame.TextRange.Paragraphs(i, -1).Font.Size > 10 Then
                                                        .TextFrame.TextRange.Paragraphs(i, -1).Font.Size = .TextFrame.TextRange.Paragraphs(i, -1).Font.Size - 1
                                                    End If
                                                Next i
                                                Cnt = Cnt + 1
                                            Loop
                                        End If
                                        For i = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                            If i > 200 Then Exit For
                                            If .TextFrame.TextRange.Paragraphs(i, -1).BoundWidth > nParagraphLineWidth(i) Then
                                                Cnt = 1
                                                Do While .TextFrame.TextRange.Paragraphs(i, -1).BoundWidth > nParagraphLineWidth(i)
                                                    If Cnt > 100 Then Exit Do
                                                    If .TextFrame.TextRange.Paragraphs(i, -1).Font.Size > 10 Then
                                                        .TextFrame.TextRange.Paragraphs(i, -1).Font.Size = .TextFrame.TextRange.Paragraphs(i, -1).Font.Size - 1
                                                    End If
                                                    Cnt = Cnt + 1
                                                Loop
                                            End If
                                        Next i
                                    End If
                                End If
                            Else
                                ' Tables: every cell shape is visited column by column, top to
                                ' bottom. lowC and i are the column and row counters here, so the
                                ' cell code below uses only j and k.
                                If .HasTable Then
                                    'Table Shape have any charactor
                                    For lowC = 1 To .Table.Columns.Count
                                        For i = 1 To .Table.Rows.Count
                                            With .Table.Cell(i, lowC).Shape
                                                If .HasTextFrame Then
                                                    If .TextFrame.HasText Then
                                                        ' Cells already marked with the target language ID
                                                        ' are skipped; each translated cell gets that ID
                                                        ' below, so running the translation again leaves it
                                                        ' alone.
                                                        If .TextFrame.TextRange.LanguageID <> L_Select_LangID(regDataNew.nCJJC_Sel) Then
                                                            bZenkakuSpaceFlag = True
                                                            For j = 1 To .TextFrame.TextRange.Length
                                                                If (Asc(.TextFrame.TextRange.Characters(j, 1).Text) >= &H0 And Asc(.TextFrame.TextRange.Characters(j, 1).Text) <= &H20) = False Then
                                                                    bZenkakuSpaceFlag = False
                                                                End If
                                                            Next j
                                                            If bZenkakuSpaceFlag = False Then
                                                                ' Same capture as for shapes, without Bold, using j
                                                                ' as the paragraph index.
                                                                iBackUpSize = .TextFrame.TextRange.Lines(-1, -1).Count
                                                                iTextParagraphs = .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                                For j = 1 To iTextParagraphs
                                                                    If j > 200 Then Exit For
                                                                    FT_Array(j).Emboss = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Emboss
                                                                    FT_Array(j).Italic = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Italic
                                                                    FT_Array(j).Shadow = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Shadow
                                                                    FT_Array(j).Subscript = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Subscript
                                                                    FT_Array(j).Superscript = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Superscript
                                                                    FT_Array(j).Underline = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Underline
                                                                    FT_Array(j).Size = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Size
                                                                    FT_Array(j).Color = .TextFrame.TextRange.Paragraphs(j, -1).Characters(1, -1).Font.Color.RGB
                                                                    nParagraphLineWidth(j) = .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth
                                                                Next j
                                                                bNewDocFlag = False
                                                                For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                                    For k = 1 To .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                                                        iQ_CharactersCnt = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                                        iQ_AscValue = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                                                        If iQ_AscValue = 11 Then
                                                                            bNewDocFlag = True
                                                                            Exit For
                                                                        End If
                                                                    Next k
                                                                    If bNewDocFlag Then Exit For
                                                                Next j
                                                                If bNewDocFlag Then
                                                                    For j = .TextFrame.TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                                                        For k = .TextFrame.TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                                                            iQ_CharactersCnt = .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                                                            iQ_AscValue = Asc(.TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                                                            If (iQ_AscValue = 13) Or (iQ_AscValue = 11) Or (iQ_AscValue = 10) Then
                                                                                iQ_CharactersCnt = iQ_CharactersCnt - 1
                                                                            End If
                                                                            If iQ_CharactersCnt > 0 Then
                                                                                retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                                .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Copy()
                                                                                lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                                If lpOutput > 0 Then
                                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Paste()
                                                                                    My.Computer.Clipboard.Clear()
                                                                                Else
                                                                                    GoTo Trans_Main_Loop_Break
                                                                                End If
                                                                            End If
                                                                        Next k
                                                                    Next j
                                                                Else
                                                                    retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                                    .TextFrame.TextRange.Copy()
                                                                    lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                                                    If lpOutput > 0 Then
                                                                        ' In table cells the whole-range result is pasted
                                                                        ' from the clipboard rather than assigned as plain
                                                                        ' text as in the shape branches.
                                                                        .TextFrame.TextRange.Paste()
                                                                        My.Computer.Clipboard.Clear()
                                                                    Else
                                                                        GoTo Trans_Main_Loop_Break
                                                                    End If
                                                                End If
                                                                .TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                                    .TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                                Else
                                                                    .TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                                                End If
                                                                '段落毎に値を復元
                                                                For j = 1 To iTextParagraphs
                                                                    ' k is the FT_Array slot here, clamped to 200 like
                                                                    ' lowC in the shape branches; the per-line loops
                                                                    ' above are finished with k, so its earlier value is
                                                                    ' no longer needed.
                                                                    If j <= 200 Then
                                                                        k = j
                                                                    Else
                                                                        k = 200
                                                                    End If
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Emboss = FT_Array(k).Emboss
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Italic = FT_Array(k).Italic
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Shadow = FT_Array(k).Shadow
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Subscript = FT_Array(k).Subscript
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Superscript = FT_Array(k).Superscript
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Underline = FT_Array(k).Underline
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = FT_Array(k).Size
                                                                    .TextFrame.TextRange.Paragraphs(j, -1).Font.Color.RGB = FT_Array(k).Color
                                                                Next j
                                                                If iBackUpSize < .TextFrame.TextRange.Lines(-1, -1).Count Then
                                                                    Cnt = 1
                                                                    Do While iBackUpSize < .TextFrame.TextRange.Lines(-1, -1).Count
                                                                        If Cnt > 100 Then Exit Do
                                                                        For j = 1 To iTextParagraphs
                                                                            If .TextFrame.TextRange.Paragraphs(j, -1).Font.Size > 10 Then
                                                                                .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = .TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                                            End If
                                                                        Next j
                                                                        Cnt = Cnt + 1
                                                                    Loop
                                                                End If
                                                                For j = 1 To .TextFrame.TextRange.Paragraphs(-1, -1).Count
                                                                    If j > 200 Then Exit For
                                                                    If .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth > nParagraphLineWidth(j) Then
                                                                        Cnt = 1
                                                                        Do While .TextFrame.TextRange.Paragraphs(j, -1).BoundWidth > nParagraphLineWidth(j)
                                                                            If Cnt > 100 Then Exit Do
                                                                            If .TextFrame.TextRange.Paragraphs(j, -1).Font.Size > 10 Then
                                                                                .TextFrame.TextRange.Paragraphs(j, -1).Font.Size = .TextFrame.TextRange.Paragraphs(j, -1).Font.Size - 1
                                                                            End If
                                                                            Cnt = Cnt + 1
                                                                        Loop
                                                                    End If
                                                                Next j
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End With
                                        Next i
                                    Next lowC
                                End If
                            End If
                        End With
                    End If
' Jump target for moving to the next shape; OLE objects, WordArt, SmartArt and charts come here
' once handled.
Trans_Main_Loop_Continue:
                Next iShapeIdx
                'Notesfields
                On Error GoTo Trans_Main_Loop_Afterしました
                ' Notes text: placeholder 2 of the notes page is translated after the slide's
                ' shapes. Errors here go to Trans_Main_Loop_Afterしました, so a notes page without
                ' that placeholder only loses its notes and the slide loop continues. Notes get
                ' line-by-line or whole-range translation plus language and font, but no
                ' formatting capture or shrinking.
                With .NotesPage.Shapes.Placeholders(2).TextFrame
                    If .HasText Then
                        iBackUpSize = .TextRange.Lines(-1, -1).Count
                        iTextParagraphs = .TextRange.Paragraphs(-1, -1).Count
                        bNewDocFlag = False
                        ' Same soft-break scan as for shapes: one line ending in character 11
                        ' selects per-line mode.
                        For j = 1 To .TextRange.Paragraphs(-1, -1).Count
                            For k = 1 To .TextRange.Paragraphs(j, -1).Lines(-1, -1).Count
                                iQ_CharactersCnt = .TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                iQ_AscValue = Asc(.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                If iQ_AscValue = 11 Then
                                    bNewDocFlag = True
                                    Exit For
                                End If
                            Next k
                            If bNewDocFlag Then Exit For
                        Next j
                        If bNewDocFlag Then
                            For j = .TextRange.Paragraphs(-1, -1).Count To 1 Step -1
                                For k = .TextRange.Paragraphs(j, -1).Lines(-1, -1).Count To 1 Step -1
                                    iQ_CharactersCnt = .TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(-1, -1).Count
                                    iQ_AscValue = Asc(.TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(iQ_CharactersCnt, 1).Text)
                                    If (iQ_AscValue = 13) Or (iQ_AscValue = 11) Or (iQ_AscValue = 10) Then
                                        iQ_CharactersCnt = iQ_CharactersCnt - 1
                                    End If
                                    If iQ_CharactersCnt > 0 Then
                                        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                        .TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Copy()
                                        lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                        ' A failed translation in the notes still ends the whole
                                        ' loop through Trans_Main_Loop_Break, as in the shape
                                        ' branches.
                                        If lpOutput > 0 Then
                                            .TextRange.Paragraphs(j, -1).Lines(k, -1).Characters(1, iQ_CharactersCnt).Paste()
                                            My.Computer.Clipboard.Clear()
                                        Else
                                            GoTo Trans_Main_Loop_Break
                                        End If
                                    End If
                                Next k
                            Next j
                        Else
                            retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                            .TextRange.Copy()
                            lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                            If lpOutput > 0 Then
                                .TextRange.Text = My.Computer.Clipboard.GetText()
                                My.Computer.Clipboard.Clear()
                            Else
                                GoTo Trans_Main_Loop_Break
                            End If
                        End If
                        .TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                            .TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        Else
                            .TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        End If
                    End If
                End With
Trans_Main_Loop_Afterしました:
                ' A notes error is cleared, then back to the main handler for the next slide.
                On Error GoTo -1
                On Error GoTo Trans_Main_Loop_Break
            End With
        Next iSlideIdx

' Reached when the slide loop finishes, on a stop request, on a failed text translation and on any
' runtime error in the loop. The presentation is saved only when working on a copy or in batch
' mode; an interactive in-place run leaves the changes unsaved for the user.
Trans_Main_Loop_Break:
        If regDataNew.bCreateBook = True Or bBatch = True Then
            oPPoint.ActivePresentation.Save()
        End If

' Reached directly when a WordArt, SmartArt or chart translation fails, so that path skips the
' save. JSWordClose pairs with the JSWordAppInitial call above, MutexTrans is reset, and in
' interactive mode the progress dialog is finished through Atoshimatu before 0 is returned.
Trans_Exit:
        lpOutput = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)  'V1.02

        If bBatch = False Then
            dlgTransKeika.Atoshimatu()
        End If
        TransBook = 0
        Exit Function

' Only errors from before the slide-loop handler land here, so JSWordAppInitial has not run and
' only MutexTrans is reset.
Trans_Exit_Err:
        retStatus = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)  'V1.02
        TransBook = -1
    End Function
    ''' <summary>
    ''' Translates every node of a SmartArt shape. Returns False when a node's translation fails or
    ''' a runtime error reaches the exit label.
    ''' </summary>
    Public Function TransAutoShape_SmartArt(ByVal shapeObj As PowerPoint.Shape) As Boolean   'V1.03
        Dim bRetStatus As Boolean

        ' Any runtime error while reading or translating nodes returns False, which TransBook
        ' treats like a failed translation and ends through Trans_Exit.
        On Error GoTo TransAutoShape_SmartArt_Exit
        bRetStatus = True

        ' A SmartArt without nodes has nothing to translate and counts as success.
        If (shapeObj.SmartArt.Nodes.Count > 0) Then
            bRetStatus = TransAutoShape_SmartArt_Sub(shapeObj.SmartArt.Nodes)
        End If

        Return bRetStatus

TransAutoShape_SmartArt_Exit:
        Return False

    End Function            'V1.03

    ''' <summary>
    ''' Depth-first walk over a node collection: each node's own text is translated first, then its
    ''' child nodes recursively; the first failure at any depth returns False all the way up.
    ''' </summary>
    Public Function TransAutoShape_SmartArt_Sub(ByVal SArtNodesObj As SmartArtNodes) As Boolean  'V1.03
        Dim i As Integer
        Dim iLangRet As Long

        On Error GoTo TransAutoShape_SmartArt_Sub_Exit

        If SArtNodesObj.Count > 0 Then
            For i = 1 To SArtNodesObj.Count
                ' Node text is copied as rich text and translated with arguments 1 and 2; unlike
                ' the calls in TransBook, only a negative result counts as failure here, so 0 is
                ' accepted.
                If SArtNodesObj.Item(i).TextFrame2.HasText Then
                    My.Computer.Clipboard.Clear()
                    SArtNodesObj.Item(i).TextFrame2.TextRange.Copy()
                    iLangRet = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    If iLangRet < 0 Then
                        GoTo TransAutoShape_SmartArt_Sub_Exit
                    End If
                    ' Language and font are set on the node's existing text before Paste replaces
                    ' it with the translation.
                    SArtNodesObj.Item(i).TextFrame2.TextRange(-1, -1).LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                    ' The test is reversed relative to TransBook: a selection whose L_Select ends
                    ' in "3" sets Font.Name, any other sets NameFarEast.
                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                        SArtNodesObj.Item(i).TextFrame2.TextRange(-1, -1).Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    Else
                        SArtNodesObj.Item(i).TextFrame2.TextRange(-1, -1).Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    End If
                    SArtNodesObj.Item(i).TextFrame2.TextRange.Paste()
                End If
                If SArtNodesObj.Item(i).Nodes.Count > 0 Then
                    If TransAutoShape_SmartArt_Sub(SArtNodesObj.Item(i).Nodes) = False Then
                        GoTo TransAutoShape_SmartArt_Sub_Exit
                    End If
                End If
            Next i
        End If
        Return True

TransAutoShape_SmartArt_Sub_Exit:
        Return False
    End Function            'V1.03

    ''' <summary>
    ''' Translates a shape's text one LF-separated segment at a time through plain-text clipboard
    ''' round trips, collects the results in strCopy joined by LF, then replaces the whole text in
    ''' one assignment and sets Font.Name, so all character formatting in the shape is replaced.
    ''' Empty text returns True at once, and an error or failed segment returns False before the
    ''' shape is changed.
    ''' </summary>
    Public Function TransAutoShape_Sub(ByVal shapeObj As PowerPoint.Shape) As Boolean  '*v1.01
        Dim strCopy As String = ""
        Dim lpCount As Long = 1
        Dim lpRet As Long
        Dim lpWord As Long
        Dim lpHint As Long = 0
        Dim lpOutput As Long
        Dim strOnePara As String
        Dim lpTimes As Long

        On Error GoTo Trans_Sub_Exit
        ' lpWord is treated as the number of characters; the loop reads one character at a time by
        ' position with TextRange(lpTimes, 1).
        lpWord = shapeObj.TextFrame2.TextRange(-1, -1).Count
        If lpWord <= 0 Then Return True
        ' lpCount is the first character of the current segment.
        While lpCount <= lpWord
            Dim bFoundFlag As Boolean
            bFoundFlag = False
            ' lpTimes ends on the next LF at or after lpCount, or at lpWord + 1 when there is
            ' none, with bFoundFlag telling the two apart.
            For lpTimes = lpCount To lpWord
                If shapeObj.TextFrame2.TextRange(lpTimes, 1).Text = vbLf Then
                    bFoundFlag = True
                    Exit For
                End If
            Next lpTimes
            ' A segment with at least one character is translated; when lpTimes equals lpCount the
            ' segment is empty (two LF in a row) and only an LF is appended, so blank lines are
            ' kept. Example: in "AB", LF, "C", the first pass finds the LF at 3, so lpRet is 2 and
            ' "AB" is translated.
            If lpTimes > lpCount Then
                lpRet = lpTimes - lpCount
                If Not bFoundFlag Then lpRet = lpRet + 1

                strOnePara = shapeObj.TextFrame2.TextRange(lpCount, lpRet).Text
                My.Computer.Clipboard.Clear()
                My.Computer.Clipboard.SetText(strOnePara)
                lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                If lpOutput < 0 Then
                    GoTo Trans_Sub_Exit
                End If
                strOnePara = My.Computer.Clipboard.GetText()     'Recive a result of one line text
                My.Computer.Clipboard.Clear()

                ' Trims the translator's text: lpHint first lands on the first NUL character, or
                ' Len + 1 when there is none, then steps back past one trailing LF and one CR.
                ' Example: "Hi", CR, LF has length 4 and no NUL, so lpHint goes 5, 4, 3, 2 and
                ' Left keeps "Hi".
                If Len(strOnePara) > 0 Then          'Cut unnecessary words from one line text
                    For lpHint = 1 To Len(strOnePara)
                        If Asc(Mid(strOnePara, lpHint, 1)) = 0 Then Exit For
                    Next lpHint
                    If lpHint > 0 Then lpHint = lpHint - 1
                    If Asc(Mid(strOnePara, lpHint, 1)) = 10 Then lpHint = lpHint - 1
                    If Asc(Mid(strOnePara, lpHint, 1)) = 13 Then lpHint = lpHint - 1
                End If
                strCopy = strCopy & Left(strOnePara, lpHint)

                ' An LF separator follows a segment only while its end lies before lpWord, so no
                ' separator is added after the last one. Example: for "AB", LF, "C", 2 + 1 is less
                ' than 4, so an LF follows "AB".
                If (lpRet + lpCount < lpWord) Then
                    strCopy = strCopy & vbLf
                End If
            Else
                strCopy = strCopy & vbLf
            End If
            ' The next segment starts just past the LF, or past the end of the text when none was
            ' found, which ends the loop.
            lpCount = lpTimes + 1
        End While
        ' All segments land in one assignment, so the shape is untouched unless every segment was
        ' translated.
        shapeObj.TextFrame2.TextRange(-1, -1).Text = strCopy
        shapeObj.TextFrame2.TextRange(-1, -1).Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
        Return True

Trans_Sub_Exit:
        Return False
    End Function            '*v1.01
    ''' <summary>
    ''' Recurses through a group: nested groups call this function again, SmartArt goes to
    ''' TransAutoShape_SmartArt, text boxes, autoshapes and callouts go to TransAutoShape_Sub, and
    ''' charts and other types are passed over. The first False stops the walk; there is no error
    ''' handler here, so runtime errors go to the caller's handler.
    ''' </summary>
    Public Function TransAutoShape_Group(ByVal shapeObj As PowerPoint.Shape) As Boolean  '*v1.01
        Dim txtShape As PowerPoint.Shape
        Dim bRetStatus As Boolean

        For Each txtShape In shapeObj.GroupItems

            If txtShape.Type = MsoShapeType.msoGroup Then
                If TransAutoShape_Group(txtShape) = False Then
                    Return False
                End If
            ElseIf txtShape.Type = MsoShapeType.msoChart Then

            Else
                If txtShape.Type = MsoShapeType.msoSmartArt Then
                    bRetStatus = TransAutoShape_SmartArt(txtShape)        'V1.03
                    If bRetStatus = False Then
                        Return False
                    End If
                Else
                    If txtShape.Type = MsoShapeType.msoTextBox Or txtShape.Type = MsoShapeType.msoAutoShape Or txtShape.Type = MsoShapeType.msoCallout Then
                        bRetStatus = TransAutoShape_Sub(txtShape)
                        If bRetStatus = False Then
                            Return False
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function            '*v1.01
    ''' <summary>
    ''' Makes the translated-copy file: the active presentation must already be saved (non-empty
    ''' Path and Name), otherwise the user is told to save first. The copy goes in the same folder
    ''' under the name from CreateFileNameEx, after a Yes/No confirmation showing the full path; No
    ''' returns False.
    ''' </summary>
    Private Function CopyPasteAll(ByVal strSaveFullName As String) As Boolean
        Dim strFileName As String
        Dim strKakuchoshi As String           '拡張子
        Dim strKakuninMsg As String
        Dim strPath As String

        ' With Resume Next every failing statement is passed over, and Err is tested only right
        ' after SaveCopyAs.
        On Error Resume Next
        strPath = oPPoint.ActiveWindow.Presentation.Path
        strFileName = oPPoint.ActiveWindow.Presentation.Name
        If strPath = "" Or strFileName = "" Then
            MsgBox("翻訳を実行する前に現在の文書を保管してください。", vbExclamation, "アドイン翻訳")
            Return False
        End If

        strKakuchoshi = CreateFileNameEx(strPath, strFileName)
        strSaveFullName = strPath & "\" & strKakuchoshi

        strKakuninMsg = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & _
                            "訳文ファイル: " & strSaveFullName
        If MsgBox(strKakuninMsg, vbQuestion + vbYesNo, "アドイン翻訳") = vbNo Then
            Return False
        End If

        ' SaveCopyAs writes the copy without changing which file the open presentation belongs to;
        ' Open then loads the copy read-write in a window of its own.
        oPPoint.ActivePresentation.SaveCopyAs(strSaveFullName, PowerPoint.PpSaveAsFileType.ppSaveAsDefault, MsoTriState.msoTriStateMixed)
        If Err.Number <> 0 Then
            MsgBox("訳文ファイルの作成に失敗しました。", vbOKOnly, "アドイン翻訳")
            Return False
        End If
        oPPoint.Presentations.Open(strSaveFullName, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
        Return True
    End Function
End Module
