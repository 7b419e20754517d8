''' <summary>
''' 範囲指定翻訳: translates the selection. With bSelToClipboard its translation is left on the
''' clipboard and the document is unchanged; otherwise, after the confirmation (bDisplayAlert), the
''' selected paragraphs are translated in place one by one, as the whole-document run does them.
''' </summary>
Module COMJB7_SelTrans

    Sub Main()
        Dim dlgAsset As New COMJB7_AssertDialog()
        Dim dlgComp As New COMJB7_CompleteDialog
        Dim nProc As Long
        Dim wkTrans As Long
        Dim j As Long
        Dim lngParaCount As Long
        Dim nShapeCount As Long
        Dim SelRange As Microsoft.Office.Interop.Word.Range

        ' Errors are ignored, so JSWordClose and the closing MutexTrans call always run.
        On Error Resume Next

        ' "Set" on MutexTrans here pairs with the "Get" at SelTransEnd.
        nProc = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)
        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 1)

        If oWord.Documents.Count = 0 Then
            Beep()
            GoTo SelTransEnd
        End If

        SelRange = oWord.Selection.Range

        If regDataNew.bSelToClipboard Then
            'クリップ翻訳: 訳文はクリップボードに残す
            wkTrans = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
            SelRange.Copy()
            If JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 0, 1) > 0 Then
                If regDataNew.bDisplayCompleteMessage Then
                    dlgComp.ShowDialog()
                End If
            End If
        Else
            ' Stays True unless the confirmation dialog clears it.
            gbCanceled = True
            If regDataNew.bDisplayAlert Then
                dlgAsset.ShowDialog()
                If gbCanceled Then GoTo SelTransEnd
            End If

            '選択範囲のパラグラフを翻訳 (翻訳で分かれたパラグラフも数え直す)
            j = 0
            lngParaCount = SelRange.Paragraphs.Count
            While j < lngParaCount
                j = j + 1
                nShapeCount = SelRange.Paragraphs(j).Range.InlineShapes.Count
                Call ATOneParagraphProc(SelRange.Paragraphs(j), j, nShapeCount, 0, nShapeCount >= 1, False, SelRange.Paragraphs(j).Range.Information(Microsoft.Office.Interop.Word.WdInformation.wdWithInTable), False)
                lngParaCount = SelRange.Paragraphs.Count
            End While
        End If

SelTransEnd:
        wkTrans = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        nProc = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

        dlgAsset = Nothing
        dlgComp = Nothing
    End Sub

End Module
