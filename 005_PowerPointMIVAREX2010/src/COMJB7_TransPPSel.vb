' Converts text selected in the active PowerPoint window, and the text inside grouped shapes,
' through an external engine using the clipboard. Text is copied or placed on the clipboard, then
' the engine call runs. A positive result means the clipboard content is pasted back or written
' into the shape. For a selection, MutexTrans is set, the engine is prepared and the user may
' confirm; the endsub path then closes the engine and gets MutexTrans. Settings in regDataNew
' choose whether the result stays on the clipboard or goes into the slide, and which language and
' font are applied.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core

Module COMJB7_TransPPSel

    ''' <summary>
    ''' Returns 0 without doing any other work.
    ''' </summary>
    Public Function TransJBV6SelWithHiddenSheet() As Long
        Dim nResult As Long = 0
        Return nResult
    End Function


    ''' <summary>
    ''' Returns True in every case.
    ''' </summary>
    Public Function CanTranslate() As Boolean
        Dim bResult As Boolean = True
        Return bResult
    End Function

    ''' <summary>
    ''' Returns -1 when the selection is not text, when the user cancels, or after a runtime error.
    ''' Otherwise it returns 0, even when the engine returns nothing.
    ''' </summary>
    Public Function JSVRSelTrans() As Long
        Dim bClipHasData As Boolean
        Dim AssDialog As COMJB7_AssertDialog
        Dim CompleteDialog As COMJB7_CompleteDialog
        Dim nStart As Integer
        Dim nNum As Long
        Dim nCount As Integer
        Dim TotalObjs As Integer
        Dim nLastCharas As Integer
        Dim nStartCr As Integer
        Dim bCrEndFound As Boolean
        Dim lClipCharas As Long
        Dim nFontSize As Single
        Dim nLineJoin As Integer

        CompleteDialog = New COMJB7_CompleteDialog

        AssDialog = New COMJB7_AssertDialog

        ' From here on, a runtime error jumps to endsub, so the engine close and the MutexTrans
        ' Get also run after failures.
        On Error GoTo endsub

        If oPPoint.ActiveWindow.Selection.Type <> PpSelectionType.ppSelectionText Then
            JSVRSelTrans = -1
            Exit Function
        End If

        ' The "Get" call on MutexTrans after endsub, or on cancel below, pairs with this call.
        nNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)


        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 3)

        ' Confirmation is asked only when the result goes back into the slide and alerts are on.
        ' Cancelling closes the engine, releases MutexTrans and returns -1.
        If regDataNew.bSelToClipboard = False Then
            If regDataNew.bDisplayAlert = True Then
                AssDialog.ShowDialog()
                AssDialog.Dispose()
                If gbCanceled = True Then
                    lClipCharas = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
                    nNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
                    JSVRSelTrans = -1
                    Exit Function
                End If
            End If
        End If

        With oPPoint.ActiveWindow.Selection


            '首先检查是否有表格，如果有表格或是图形把表格和图形略过。
            If (.ShapeRange.Type <> MsoShapeType.msoEmbeddedOLEObject) And (.ShapeRange.Type <> MsoShapeType.msoLinkedOLEObject) Then

                nFontSize = .TextRange.Characters(, -1).Font.Size

                ' Clipboard mode converts the whole selection in one pass and leaves the result on
                ' the clipboard without changing the slide text.
                If regDataNew.bSelToClipboard = True Then

                    nNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                    .TextRange.Copy()

                    ' bClipHasData is set only on this path, so in paste mode it stays False. It
                    ' decides whether the completion dialog appears at endsub.
                    bClipHasData = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) > 0
                    If bClipHasData = True Then
                        GoTo endsub
                    End If

                Else

                    TotalObjs = .TextRange.Paragraphs.Count

                    bCrEndFound = False
                    ' Searches backwards for any line ending in character code 11, the vertical
                    ' tab. Exit For leaves both loops at the first hit, because only whether one
                    ' exists matters.
                    For nStart = TotalObjs To 1 Step -1

                        nCount = .TextRange.Paragraphs(nStart).Lines.Count
                        While nCount >= 1

                            nLastCharas = .TextRange.Paragraphs(nStart).Lines(nCount).Characters.Count

                            nStartCr = Asc(.TextRange.Paragraphs(nStart).Lines(nCount).Characters(nLastCharas, 1).Text)
                            If nStartCr = 11 Then
                                bCrEndFound = True
                                Exit For
                            End If

                            nCount = nCount - 1
                        End While
                    Next

                    If bCrEndFound = True Then

                        ' Pieces are handled from the end backwards, so pasted text of a different
                        ' length lands after the lines still to be visited.
                        For nStart = TotalObjs To 1 Step -1

                            nCount = .TextRange.Paragraphs(nStart).Lines.Count
                            While nCount >= 1

                                ' A line that the frame's width wrapped waits and is sent with the lines
                                ' after it, up to the break, so a sentence goes whole.
                                nLineJoin = nLineJoin + 1
                                If nCount > 1 AndAlso InStr(vbVerticalTab & vbLf, Right(.TextRange.Paragraphs(nStart).Lines(nCount - 1).Text, 1)) = 0 Then
                                    nCount = nCount - 1
                                    Continue While
                                End If
                                nLastCharas = .TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).Characters.Count

                                nStartCr = Asc(.TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).Characters(nLastCharas, 1).Text)
                                ' A final paragraph mark, vertical tab or line feed is left out of
                                ' the copied characters, so the break stays in place after Paste.
                                If nStartCr = 13 Or nStartCr = 11 Or nStartCr = 10 Then
                                    nLastCharas = nLastCharas - 1
                                End If

                                ' A piece made only of a break character is skipped, and nLineJoin
                                ' is still reset.
                                If nLastCharas > 0 Then

                                    nNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                    .TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).Characters(1, nLastCharas).Copy()
                                    lClipCharas = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                                    ' A non-positive result ends the whole run at endsub. Pieces
                                    ' already pasted stay converted, and earlier pieces stay as
                                    ' they were.
                                    If lClipCharas > 0 Then

                                    Else
                                        GoTo endsub
                                    End If

                                    .TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                                    ' The last character of the string L_Select returns decides
                                    ' whether the Ascii or the Far East font name is set.
                                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                        .TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    Else
                                        .TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    End If

                                    .TextRange.Paragraphs(nStart).Lines(nCount, nLineJoin).Characters(1, nLastCharas).Paste()
                                    My.Computer.Clipboard.Clear()

                                End If
                                nLineJoin = 0
                                nCount = nCount - 1
                            End While
                        Next

                    Else

                        ' Without a vertical tab, the selection is copied, converted and pasted as
                        ' one range, with the same language and font steps as the piecewise path.
                        nNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                        .TextRange.Copy()

                        lClipCharas = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)
                        If lClipCharas > 0 Then

                        Else
                            GoTo endsub
                        End If

                        .TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)

                        If Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                            .TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        Else
                            .TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        End If
                        .TextRange.Paste()
                        My.Computer.Clipboard.Clear()

                    End If

                End If

            End If

        End With

' Reached on success, on failed conversion and on any runtime error. It always closes the engine
' and returns 0, or -1 after a runtime error, as the early exits do.
endsub:

        lClipCharas = JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        ' The completion dialog appears only in clipboard mode, after the engine returned data,
        ' and when the setting asks for it.
        If (regDataNew.bSelToClipboard = True) And (bClipHasData = True) And (regDataNew.bDisplayCompleteMessage = True) Then
            CompleteDialog.Show()
        End If

        If Err.Number <> 0 Then JSVRSelTrans = -1 Else JSVRSelTrans = 0
        nNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

    End Function


    '**************************************************************************************
    ' * Name: R_G_Item_Call
    ' * Type: Function
    ' * In: s ... the shape/group to decompose
    '**************************************************************************************
    Public Function RGItemCall(ByVal s As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean

        ' Only a full pass over the items reaches the assignment of True.
        On Error GoTo errortrap
        Dim nCount, ntextcount, nparagraphs As Integer
        Dim lTrunCharas As Long
        Dim lClipCharas As Long
        Dim bSubResult As Boolean

        With s.GroupItems
            For nCount = 1 To .Count

                ' OLE objects keep their content, but the recursive call after the branches still
                ' visits them.
                If (.Item(nCount).Type = MsoShapeType.msoEmbeddedOLEObject) Or (.Item(nCount).Type = MsoShapeType.msoLinkedOLEObject) Then

                ElseIf .Item(nCount).Type = MsoShapeType.msoTextEffect Then

                    ' The text effect's text goes onto the clipboard as plain text. In paste mode
                    ' it is read back with GetText, which sets only the text.
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetText(.Item(nCount).TextEffect.Text)

                    If regDataNew.bSelToClipboard = True Then
                        JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)

                    Else
                        lClipCharas = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)

                        If lClipCharas > 0 Then
                            .Item(nCount).TextEffect.Text = My.Computer.Clipboard.GetText()
                            My.Computer.Clipboard.Clear()
                        End If

                    End If

                ElseIf .Item(nCount).HasTextFrame <> MsoTriState.msoFalse Then

                    If .Item(nCount).TextFrame.HasText <> MsoTriState.msoFalse Then


                        With .Item(nCount).TextFrame.TextRange
                            nparagraphs = .Paragraphs.Count

                            ' Each paragraph is copied, converted and pasted back separately
                            ' whenever the engine returns a positive count.
                            For ntextcount = 1 To nparagraphs

                                lTrunCharas = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)


                                .Paragraphs(ntextcount).Copy()

                                lClipCharas = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4)

                                If lClipCharas > 0 Then

                                    .Paragraphs(ntextcount).Paste()
                                    My.Computer.Clipboard.Clear()
                                End If

                            Next
                        End With

                    End If

                End If


                'this function calls itself recursively.
                bSubResult = RGItemCall(.Item(nCount))

            Next
        End With

        ' Reached after every item and its nested call are done. A nested call returning False
        ' does not stop the loop.
        RGItemCall = True
        Exit Function

' A runtime error anywhere in the walk ends here, leaving the function value at its default of
' False.
errortrap:

    End Function


End Module
