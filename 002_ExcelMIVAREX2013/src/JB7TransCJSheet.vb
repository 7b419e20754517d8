Imports Excel = Microsoft.Office.Interop.Excel

Module JB7TransCJSheet

    '以下シートの翻訳
    ''' <summary>
    ''' Translates the active sheet: a copy of it when bCreateSheet, otherwise the sheet itself after
    ''' the confirmation dialog (bDisplayAlert). Cells go through the book's per-cell path, then the
    ''' shapes, WordArt and headers of the sheet.
    ''' </summary>
    Public Sub Handler()

        Dim oSheet As Excel.Worksheet
        Dim ResultNum As Long
        Dim bRet As Boolean
        Dim dlg As COMJB7_TransKeikaDlg
        Dim assertDlg As COMJB7_AssertDialog

        If oExcel.Workbooks.Count = 0 Then
            MsgBox(MSG_NOSHEET2, MsgBoxStyle.Critical, MSG_OB_TITLE)
            Exit Sub
        End If

        'グラフシートは翻訳できない
        If Not TypeOf oExcel.ActiveSheet Is Excel.Worksheet Then
            MsgBox(MSG_CHART, MsgBoxStyle.Critical, MSG_OB_TITLE)
            Exit Sub
        End If

        gstrTransMode = "Sheet"

        ' Stays True unless the confirmation dialog clears it.
        gbCanceled = True

        oSheet = CType(oExcel.ActiveSheet(), Excel.Worksheet)
        '新しいシートを生成する設定であるか
        If regDataNew.bCreateSheet Then
            ' The copy is placed after the sheet and becomes the active one.
            oSheet.Copy(After:=oSheet)
            oSheet = CType(oExcel.ActiveSheet(), Excel.Worksheet)
        ElseIf regDataNew.bDisplayAlert Then
            assertDlg = New COMJB7_AssertDialog
            assertDlg.ShowDialog()
            If gbCanceled = True Then
                Exit Sub
            End If
        End If

        ResultNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 2)

        oSheet.Activate()
        oSheet.Cells.Select()
        If CanTranslate() Then
            dlg = New COMJB7_TransKeikaDlg
            dlg.Show()
            ResultNum = JESelTransBook(dlg)
            dlg.Atoshimatu()
            ' カーソル移動（現在ｼｰﾄの一番左上に戻す）
            oSheet.Range("A1").Select()

            ' The shapes, WordArt and headers follow unless the run was cancelled.
            If ResultNum <> -1 Then
                bRet = TransAutoShape(oSheet)
                If bRet Then bRet = TransTextEffect(oSheet)
                If bRet Then bRet = TransHeaderFooter(oSheet)
                MsgBox(MSG_SHEETTRANSCOMPLETE, MsgBoxStyle.Information, MSG_OB_TITLE)
            End If
        Else
            oSheet.Range("A1").Select()
        End If

        JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        ResultNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

    End Sub

End Module
