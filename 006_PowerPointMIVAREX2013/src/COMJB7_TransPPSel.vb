' Translates selected PowerPoint text through the JSWord kernel functions: text goes onto the
' clipboard, the kernel is called, and after a positive result the code reads the translation back
' from the clipboard. JSVRSelTrans handles a text selection in the active window. It sets
' MutexTrans and initialises the kernel, then either leaves the translation on the clipboard or
' writes it back into the slide, line by line when the text holds code 11 breaks, and finally
' closes the kernel and resets MutexTrans. RGItemCall walks a grouped shape recursively and
' translates WordArt and text frames the same way.
Imports Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Module COMJB7_TransPPSel

''' <summary>
''' Does no work and always returns 0.
''' </summary>
Public Function TransJBV6SelWithHiddenSheet() As Long
    Dim lRes As Long
    lRes = 0
    TransJBV6SelWithHiddenSheet = lRes
End Function

''' <summary>
''' Always returns True; no condition is checked.
''' </summary>
Public Function CanTranslate() As Boolean
    CanTranslate = True
End Function


''' <summary>
''' Returns -1 when the selection isn't text or the user cancels the alert dialog, and 0 otherwise,
''' including after an OLE skip, a kernel failure or an error.
''' </summary>
Public Function JSVRSelTrans() As Long
    Dim bClipHasData As Boolean, bProceed As Boolean, CompleteDlg As New COMJB7_CompleteDialog
    Dim AssertDialog As New COMJB7_AssertDialog
    ' Any runtime error jumps to L2, so the kernel is still closed and MutexTrans reset.
    On Error GoTo L2
    '-- make sure the select type is ppSelectionText
    If oPPoint.ActiveWindow.Selection.Type <> PowerPoint.PpSelectionType.ppSelectionText Then
        JSVRSelTrans = -1 '没有文本被选中
        Exit Function
    End If
    Dim lRes As Long
    Dim lParaCount As Long, nParaIndex As Integer, nLineIndex As Integer, nChIndex As Integer
    Dim nChCount As Integer
    Dim sParaText As String, lCharCode As Long
    Dim sglFontSize As Single

    ' MutexTrans is set before any kernel work; every later path, including cancel and error,
    ' reaches a matching "Get" call with 0.
    lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)  '04.03.30

    lRes = JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 3)
    ' The confirmation dialog is shown only when the translation will be written back into the
    ' slide, not in clipboard mode.
    If regDataNew.bSelToClipboard = True Then
    Else
        If regDataNew.bDisplayAlert = True Then
            Call AssertDialog.ShowDialog()
            ' On cancel the kernel is closed and MutexTrans reset here, because the function
            ' leaves before reaching L2.
            If gbCanceled = True Then
                lRes = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
                lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
                JSVRSelTrans = -1
                Exit Function
            End If
        End If
    End If
    
    With oPPoint.ActiveWindow.Selection
        ' Embedded or linked OLE objects are left untouched; L1 falls straight through to the
        ' cleanup at L2.
        If (.ShapeRange.Type = MsoShapeType.msoEmbeddedOLEObject) Or (.ShapeRange.Type = MsoShapeType.msoLinkedOLEObject) Then
            GoTo L1 '考虑可能存在的OLE对象
        End If
        sglFontSize = .TextRange.Characters(-1, -1).Font.Size
        ' In clipboard mode the whole selection is translated onto the clipboard and the slide
        ' stays unchanged; bClipHasData later decides whether the completion dialog appears.
        If regDataNew.bSelToClipboard = True Then
            lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
            .TextRange.Copy()
            bClipHasData = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
            If Not bClipHasData Then
                GoTo L1
            End If
            GoTo L2
        End If
        lParaCount = .TextRange.Paragraphs(-1, -1).Count
        bProceed = False
        ' The first pass only looks for a line ending in character code 11 (vertical tab,
        ' PowerPoint's manual line break); finding one is enough to switch to line-by-line mode.
        For nParaIndex = lParaCount To 1 Step -1
            nLineIndex = .TextRange.Paragraphs(nParaIndex, -1).Lines(-1, -1).Count
            Do While nLineIndex >= 1
                nChCount = .TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Characters(-1, -1).Count
                lCharCode = Asc(.TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Characters(nChCount, 1).Text)
                If lCharCode = 11 Then
                    bProceed = True
                    GoTo OuterLoop
                End If
                nLineIndex = nLineIndex - 1
            Loop
        Next
OuterLoop:
        If bProceed = True Then
            ' Lines are handled last to first, because pasting a translation of different length
            ' can rewrap the text and would shift indexes not yet visited.
            For nParaIndex = lParaCount To 1 Step -1
                nLineIndex = .TextRange.Paragraphs(nParaIndex, -1).Lines(-1, -1).Count
                Do While nLineIndex >= 1
                    nChCount = .TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Characters(-1, -1).Count
                    lCharCode = Asc(.TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Characters(nChCount, 1).Text)
                    ' A trailing CR, VT or LF is kept out of the copy so the break survives the
                    ' paste; for example, 5 letters plus code 11 give nChCount 6, and only
                    ' characters 1 to 5 are replaced.
                    If lCharCode = 13 Or lCharCode = 11 Or lCharCode = 10 Then
                        nChCount = nChCount - 1
                    End If
                    ' A line holding only a break character ends with nChCount 0 and is skipped.
                    If nChCount > 0 Then
                        lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                        .TextRange.Paragraphs(nParaIndex).Lines(nLineIndex).Characters(1, nChCount).Copy()
                        lRes = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                        ' A kernel result of 0 or less stops the loop at L2, and lines already
                        ' pasted stay translated.
                        If lRes <= 0 Then
                            GoTo L2
                        End If
                        ' Language and font are set on the line before the paste; the font goes to
                        ' NameAscii when the string from L_Select ends in "3", otherwise to
                        ' NameFarEast.
                        .TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                            .TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        Else
                            .TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        End If
                        .TextRange.Paragraphs(nParaIndex, -1).Lines(nLineIndex, -1).Characters(1, nChCount).Paste()
                        'clear clipboard
                        My.Computer.Clipboard.Clear()
                    End If
                    nLineIndex = nLineIndex - 1
                Loop
            Next
        Else
            '以下是源代码，对不含11进制字符的文本进行粘贴
            lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
            .TextRange.Copy()
            lRes = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
            If lRes <= 0 Then
                GoTo L2
            End If
            .TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
            If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                .TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            Else
                .TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            End If
            .TextRange.Text = My.Computer.Clipboard.GetText()
            'clear clipboard
            My.Computer.Clipboard.Clear()
        End If
L1:
    End With

L2:
    ' Normal end, OLE skip, kernel failure and errors all arrive here; the completion dialog needs
    ' clipboard mode, a true bClipHasData and the setting enabled.
    lRes = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
    If regDataNew.bSelToClipboard = True And bClipHasData = True And regDataNew.bDisplayCompleteMessage = True Then
        CompleteDlg.Show()
    End If

    JSVRSelTrans = 0
    lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)  '04.03.30
End Function


''' <summary>
''' Returns True when the loop finishes. If an error jumps to the handler, it returns False, because
''' the result is never set on that path.
''' </summary>
Public Function RGItemCall(ByVal s As PowerPoint.Shape) As Boolean
    On Error GoTo RGItemCallErrH
    Dim lRes As Long
    Dim lParaIndex As Integer, bRG As Boolean
    Dim nGic As Integer, nTFPC As Integer
    Dim lRet As Long
    Dim bClipHasData As Boolean

    ' Items are visited first to last; only paragraphs inside one text frame are walked backwards.
    For nGic = 1 To s.GroupItems.Count
        ' OLE items get no translation but are still passed to the recursive call below.
        If Not (s.GroupItems(nGic).Type = MsoShapeType.msoEmbeddedOLEObject Or s.GroupItems(nGic).Type = MsoShapeType.msoLinkedOLEObject) Then
            If s.GroupItems(nGic).Type = MsoShapeType.msoTextEffect Then
                My.Computer.Clipboard.Clear()
                ' WordArt text is placed on the clipboard as a string, not copied from a text
                ' range.
                My.Computer.Clipboard.SetText(s.GroupItems(nGic).TextEffect.Text)
                If regDataNew.bSelToClipboard = True Then
                    ' The WordArt itself is left unchanged here; each later item overwrites the
                    ' clipboard, so what remains is the translation of the last item handled.
                    bClipHasData = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                Else
                    'call the kernel
                    lRet = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                    ' The WordArt text is replaced only after a positive kernel result.
                    If lRet > 0 Then
                        s.GroupItems(nGic).TextEffect.Text = My.Computer.Clipboard.GetText()
                        'clear clipboard
                        My.Computer.Clipboard.Clear()
                    End If
                End If
            ElseIf s.GroupItems(nGic).HasTextFrame Then
                If s.GroupItems(nGic).TextFrame.HasText Then
                    With s.GroupItems(nGic).TextFrame.TextRange
                        ' In clipboard mode the whole text is translated onto the clipboard and the
                        ' frame is left as it is.
                        If regDataNew.bSelToClipboard = True Then
                            .Copy()
                            bClipHasData = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                        Else
                            nTFPC = .Paragraphs(-1, -1).Count
                            ' Last to first, so a translation that changes the paragraph count never
                            ' shifts the indexes still to be done.
                            For lParaIndex = nTFPC To 1 Step -1
                                lRes = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                .Paragraphs(lParaIndex).Copy()
                                'call the kernel
                                lRet = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                If lRet > 0 Then
                                    .Paragraphs(lParaIndex).Paste()
                                    'clear clipboard
                                    My.Computer.Clipboard.Clear()
                                End If
                            Next
                        End If
                    End With
                End If
            End If
        End If
        ' The result is ignored, so an error inside one child ends only that child's call and the
        ' loop goes on with the next item.
        bRG = RGItemCall(s.GroupItems(nGic))
    Next

    RGItemCall = True
RGItemCallErrH:
End Function

End Module
