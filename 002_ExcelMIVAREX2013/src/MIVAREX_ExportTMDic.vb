' Sends a two-column block of the active sheet into a replacement dictionary held by the
' ExcelTMIP1.Application COM object, with the source word in the first column and its replacement
' in the second. RunExport first settles the range and keeps only its constant cells. It then
' opens the dictionary chosen by GBorB5 and feeds it one row at a time: it copies a cell, has the
' object read it, and after both cells of a row are read it commits the pair with UpdateTMDic.
' Once the error trap at ExitSub is set, ExitDicProcess ends the object on both the normal path
' and the error path.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module MIVAREX_ExportTMDic
    ''' <summary>
    ''' Module-level state that is reset to True and 1 at the start of every RunExport call.
    ''' </summary>
    Dim bFirstSW As Boolean
    Dim lErrMesLine As Long
    Dim strEMWorkBookName As String
    '******************************************************************************
    '　■モジュール名       MIVAREX_exportTMDic
    '　■機能概要           ｴｸｾﾙに登録されている置換え辞書を変換する
    '------------------------------------------------------------------------------
    Sub RunExport(ByVal GBorB5 As Integer)
        On Error Resume Next
        bFirstSW = True
        lErrMesLine = 1
        Dim strErr As String
        Dim i2, n2, lResult As Long
        Dim strTmpSrc As String, strTmpDest As String
        Dim errNo As Integer

        ' i2 keeps the row count of the selection as the user made it, before any reselection
        ' below, and is checked against the constant rows at the -802 test.
        i2 = oExcel.ActiveWindow.RangeSelection.Rows.Count
        n2 = oExcel.ActiveWindow.RangeSelection.Columns.Count
        'ｾﾙの選択状態をﾁｪｯｸ
        If n2 < 2 Then
            ' When only one column or one cell is selected, the contiguous block around A1 is
            ' taken as the table instead.
            oExcel.Range("A1").Select()
            oExcel.Selection.CurrentRegion.Select()
        ElseIf n2 > 2 Then
            Call RunExportErrMsg(1, -902)
            Exit Sub
        End If

        If oExcel.ActiveWindow.RangeSelection.Count = 0 Then
            '処理するセルが無かった場合
        End If

        '選択された範囲で定数値となっている項目だけを取得する
        Dim oSpecialCells As Excel.Range
        Dim erritems As String
        ' SpecialCells raises an error when the range holds no constants, and Resume Next lets
        ' execution reach the Err check instead of stopping.
        oSpecialCells = oExcel.ActiveWindow.RangeSelection.SpecialCells(Excel.XlCellType.xlCellTypeConstants)
        ' Saved now, with the message, because the next On Error statement resets Err.
        errNo = Err.Number
        erritems = "ｴﾗｰ番号 " & Str(Err.Number) & Err.Source & " でｴﾗｰが発生しました。" & vbCr & Err.Description
        On Error GoTo 0
        If errNo <> 0 Then
            MsgBox(erritems, MsgBoxStyle.OkOnly, "エラー")
            Exit Sub
        End If
        On Error GoTo ExitSub

        Dim rngItemsRows As Long
        Dim rngItemsColumns As Long
        Dim rngItemsRow As Long
        Dim rngItemsColumn As Long

        rngItemsRows = oSpecialCells.Rows.Count
        rngItemsColumns = oSpecialCells.Columns.Count
        rngItemsRow = oSpecialCells.Row
        rngItemsColumn = oSpecialCells.Column

        ' The constant cells must form exactly two columns, so a second column that holds only
        ' formulas leaves one column and is rejected with -801.
        If (rngItemsRows <= 0) Or (rngItemsColumns <> 2) Then
            Call RunExportErrMsg(1, -801)
            Exit Sub
        End If

        ' For example, 10 selected rows with constants in only 8 rows gives 10 > 8 and ends with
        ' -802.
        If i2 > rngItemsRows Then
            Call RunExportErrMsg(1, -802)
            Exit Sub
        End If

        'TMオブジェクトのインスタンスを生成する
        Dim Dic
        Dic = CreateObject("ExcelTMIP1.Application")

        lResult = Dic.SetDlgTitle(0)
        'TMオブジェクトに置換辞書の外部変数を読み込む
        lResult = Dic.SetTMDic(GBorB5)
        If lResult < 0 Then
            GoTo ExitSub
        Else
            '書き出す変換辞書の最終行を設定する
            lResult = Dic.SetExpTMRng(rngItemsRows)
            '変換前後の単語を取得する
            i2 = 0
            ' A row where either cell shows empty text is skipped without calling the dictionary.
            For i2 = 1 To rngItemsRows
                If Len(oSpecialCells.Cells(i2, 1).Text) > 0 And Len(oSpecialCells.Cells(i2, 2).Text) > 0 Then

                    oSpecialCells.Cells(i2, 1).Copy()

                    lResult = Dic.GetRecStrFromCB(0)
                    'lResult <-99999＝Enterが押された
                    If lResult < 0 Then
                        If lResult = -99999 Then
                            Exit For
                        Else
                            ' Other negative codes are reported with the row number, the pair is
                            ' dropped and the loop goes on with the next row.
                            Call RunExportErrMsg(i2, lResult)
                        End If
                    Else
                        '検索文字列の場合は先頭が1だがその他では2だ。
                        oSpecialCells.Cells(i2, 2).Copy()

                        ' GBorB5 shifts the index, so 0 gives 1 and 1 gives 2, and UpdateTMDic
                        ' below uses the same index.
                        lResult = Dic.GetRecStrFromCB(1 + GBorB5)
                        'lResult <-99999＝Enterが押された
                        If lResult < 0 Then
                            If lResult = -99999 Then
                                Exit For
                            Else
                                Call RunExportErrMsg(i2, lResult)
                            End If
                        Else
                            '検索文字列の場合は先頭が1だがその他では2だ。
                            lResult = Dic.UpdateTMDic(1 + GBorB5)
                            'lResult <0＝Closeボタンで辞書を閉じた
                            If lResult < 0 Then
                                If lResult = -99999 Then
                                    Exit For
                                Else
                                    Call RunExportErrMsg(i2, lResult)
                                End If
                            End If
                        End If
                    End If
                End If
            Next i2
        End If

ExitSub:
        If Not Dic Is Nothing Then Call Dic.ExitDicProcess()
        Dic = Nothing
    End Sub
End Module
