' Exports a two-column worksheet selection into a translation-memory dictionary held by a COM
' object created by ProgID. RunExport checks the selection, keeps only its constant cells and
' rejects ranges that are not two full columns. For each row where both cells have text, it copies
' each cell to the clipboard, has the COM object read it, then asks it to update the dictionary.
' GBorB5 selects the dictionary and shifts the field index used for the second column.
Option Strict Off
Option Explicit On


Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel


Partial Module MIVAREX_ExportTMDic
    Dim bFirstSW As Boolean
    Dim lErrMesLine As Long
    Dim strEMWorkBookName As String

    Sub RunExport(ByVal GBorB5 As Integer)
        On Error Resume Next

        Dim iEcheck As Integer
        bFirstSW = True
        lErrMesLine = 1
        Dim oOtherApp As Object

        Dim lRetCode As Long
        Dim strErrMsg As String
        Dim lExpRw As Long
        Dim lSelRowCnt As Long
        Dim rngCellTR As Excel.Range
        Dim lSelTMRwMaxNum As Long
        Dim lSelTMColMaxNum As Long

        ' This row count comes from the selection as the user made it, before SpecialCells keeps
        ' only constants, so the two counts can be compared further down.
        lSelRowCnt = oExcel.ActiveWindow.RangeSelection.Rows.Count
        lSelTMColMaxNum = oExcel.ActiveWindow.RangeSelection.Columns.Count
        ' A single column or single cell is replaced by the current region around A1, while three
        ' or more columns are rejected with code -902.
        If lSelTMColMaxNum < 2 Then
            ''範囲指定がない場合、全範囲を選択
            oExcel.Range("A1").Select()
            oExcel.Selection.CurrentRegion.Select()

        ElseIf lSelTMColMaxNum > 2 Then
            ''エラーメッセージ 指定された範囲の列数が２以外で選択されています
            RunExportErrMsg(1, -902)
            Exit Sub
        End If
        If oExcel.ActiveWindow.RangeSelection.Count = 0 Then
        End If

        Dim lSelCol As Long
        Dim lSelRow As Long


        ''範囲選択された翻訳メモリ部分を取り出し
        rngCellTR = oExcel.ActiveWindow.RangeSelection.SpecialCells(Excel.XlCellType.xlCellTypeConstants)

        ' Err.Number and the message are saved first because the On Error statement that follows
        ' resets the Err object.
        iEcheck = Err.Number
        strErrMsg = "ｴﾗｰ番号 " & Str(Err.Number) & Err.Source & " でｴﾗｰが発生しました。" & vbCr & Err.Description
        On Error GoTo 0

        If iEcheck <> 0 Then   'エラーが発生した
            MsgBox(strErrMsg, vbOKOnly, "エラー")
            Exit Sub
        End If

        On Error GoTo ExitDicProc

        ''範囲選択した翻訳メモリ行数列数
        lSelTMRwMaxNum = rngCellTR.Rows.Count
        lSelTMColMaxNum = rngCellTR.Columns.Count

        lSelRow = rngCellTR.Row
        lSelCol = rngCellTR.Column

        ''1行も列もないならばエラー
        ''列数が２でないならばエラー
        If lSelTMRwMaxNum <= 0 Or lSelTMColMaxNum <> 2 Then

            'エラーメッセージ 指定された範囲に中国語の欄がない、又は日本語の欄がない行が存在します
            RunExportErrMsg(1, -801)
            Exit Sub

        ElseIf lSelRowCnt > lSelTMRwMaxNum Then

            ''エラーメッセージ 指定された範囲に日本語も中国語も空白の行が存在します
            RunExportErrMsg(1, -802)
            Exit Sub
        End If

        ''JB7辞書にテキストをセット
        oOtherApp = CreateObject("ExcelTMIP1.Application")

        lRetCode = oOtherApp.SetDlgTitle(0)

        ' A negative result skips the whole loop, but the exit label still closes the COM object.
        lRetCode = oOtherApp.SetTMDic(GBorB5)
        If lRetCode >= 0 Then
            lRetCode = oOtherApp.SetExpTMRng(lSelTMRwMaxNum)

            lExpRw = 0
            For lExpRw = 1 To lSelTMRwMaxNum

                ' Rows with either cell empty are skipped without any message.
                If Len(rngCellTR.Cells(lExpRw, 1).Text) > 0 And _
                   Len(rngCellTR.Cells(lExpRw, 2).Text) > 0 Then
                    ''中国語
                    rngCellTR.Cells(lExpRw, 1).Copy()
                    lRetCode = oOtherApp.GetRecStrFromCB(0)

                    ' -99999 stops the export for all remaining rows, while other negative codes
                    ' are reported with the row number and the loop continues.
                    If lRetCode < 0 Then
                        If lRetCode = -99999 Then
                            Exit For
                        Else
                            RunExportErrMsg(lExpRw, lRetCode)
                        End If
                    Else
                        ''日本語

                        rngCellTR.Cells(lExpRw, 2).Copy()
                        ' The second column uses field 1 + GBorB5, so GBorB5 = 1 reads field 2.
                        lRetCode = oOtherApp.GetRecStrFromCB(1 + GBorB5)

                        If lRetCode < 0 Then
                            If lRetCode = -99999 Then
                                Exit For
                            Else

                                RunExportErrMsg(lExpRw, lRetCode)
                            End If

                        Else

                            lRetCode = oOtherApp.UpdateTMDic(1 + GBorB5)

                            If lRetCode < 0 Then
                                If lRetCode = -99999 Then
                                    Exit For
                                Else

                                    RunExportErrMsg(lExpRw, lRetCode)
                                End If
                            End If
                        End If
                    End If
                End If
            Next lExpRw
        End If

' Reached both at the normal end and through On Error GoTo, also before oOtherApp is created.
ExitDicProc:
        If Not oOtherApp Is Nothing Then oOtherApp.ExitDicProcess()

        oOtherApp = Nothing

    End Sub

End Module
