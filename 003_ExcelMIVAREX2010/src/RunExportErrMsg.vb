' Records one refused row of a translation-memory export as a line in a separate error workbook.
' The first call, made while bFirstSW is True, adds that workbook, names its first sheet and keeps
' the workbook's name in strEMWorkBookName; later calls reactivate it. Each message goes to column
' A at row lErrMesLine, which then advances, and the user's workbook and sheet are activated
' again.
Partial Module MIVAREX_ExportTMDic

    Private Sub RunExportErrMsg(ByVal lLineNum As Long, ByVal lErrNum As Long)
        On Error Resume Next

        Dim oErrShtE As Excel.Worksheet

        Dim strActWkN As String
        Dim strCellRg As String
        Dim strErrMsg As String
        Dim strActSht As String

        ''エラーが発生している対訳シートを選択
        strActWkN = oExcel.ActiveWorkbook.Name
        ' Both names are taken before Workbooks.Add makes the new book active.
        strActSht = CStr(oExcel.ActiveSheet.Name)

        If bFirstSW = True Then
            oExcel.Workbooks.Add()

            strEMWorkBookName = oExcel.ActiveWorkbook.Name
            oErrShtE = oExcel.ActiveWorkbook.Worksheets.Item(1)
            oErrShtE.Activate()
            oErrShtE.Name = "翻訳メモリ辞書一括登録エラーメッセージ"

            bFirstSW = False

        Else

            oExcel.Workbooks.Item(strEMWorkBookName).Activate()
            oErrShtE = oExcel.ActiveWorkbook.Worksheets.Item(1)
            oErrShtE.Activate()
        End If

        strErrMsg = "指定された範囲の " & lLineNum & "行目"

        Select Case lErrNum
            Case -101
                strErrMsg = strErrMsg & "の日本語の欄に日本語以外の文字が存在します"
            Case -201
                strErrMsg = strErrMsg & "の中国語(簡体字)の欄に中国語以外の文字が存在します"
            Case -301
                strErrMsg = strErrMsg & "の中国語(繁体字)の欄に中国語以外の文字が存在します"
            Case -401
                strErrMsg = strErrMsg & "を翻訳メモリ辞書(簡体字)登録中にエラーが発生しました"
            Case -402
                strErrMsg = strErrMsg & "を翻訳メモリ辞書(繁体字)登録中にエラーが発生しました"
            Case -801
                ' Codes that concern the whole range replace the row prefix; an unlisted code
                ' leaves only the prefix.
                strErrMsg = "指定された範囲に日本語あるいは中国語の欄が空白になっている行が存在します"
            Case -802
                strErrMsg = "指定された範囲に日本語も中国語も空白の行が存在します"
            Case -901
                strErrMsg = "指定された範囲の列数が２未満です"
            Case -902
                strErrMsg = "指定された範囲の列数が２より大きいです"
            Case -1001
                strErrMsg = "クリップボードがオープンできません"

        End Select

        ''エラーメッセージセット
        strCellRg = "A" & lErrMesLine.ToString
        ' E.g. row 2 with -201 and lErrMesLine at 1 puts the simplified-Chinese message in A1.
        oErrShtE.Range(strCellRg).Value = strErrMsg

        ''エラーメッセージ記録行数
        lErrMesLine = lErrMesLine + 1

        ''元の位置に戻す
        oExcel.Workbooks.Item(strActWkN).Activate()
        oExcel.Worksheets.Item(strActSht).Activate()


    End Sub

End Module
