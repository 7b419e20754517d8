''' <summary>
''' Copies translation-memory dictionary entries from a late-bound "ExcelTMIP1.Application" COM
''' object into the active workbook, and adds a workbook first if none is active. The dialog title
''' and the dictionary type (GBorB5) are set first. Then each entry is fetched twice with
''' GetTMStrFC, source text (0) and then translation (1), and each result is pasted from the
''' clipboard into columns A and B of the current row. Output starts on the active sheet and moves
''' to the next sheet after 65536 rows, adding sheets beyond the original count. Whenever the COM
''' object was created, it is told at exit to erase the clipboard and end its dictionary process.
''' </summary>
Module MIVAREX_ImportTMDic
    Public Sub RunImport(ByVal GBorB5 As Integer)
        '====================================================
        ' 翻訳メモリ辞書のインポート
        '    入力パラメーター
        '        GBorB5 : 0-GB辞書の入力, 1-BIG5辞書の入力
        '====================================================
        Dim wkWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        ' 辞書をインポート中の宣言
        Dim TMIP1 As Object
        Dim RC As Integer
        Dim RCnt As Integer, WSCnt As Integer
        Dim TMCount As Integer, SCnt As Integer

        On Error GoTo ErrorExit
        ' 新規ブック作成
        If ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook Is Nothing Then
            ExcelMIVAREX_2013.COMJB7_Lib.oExcel.Workbooks.Add()
        End If
        ' ワークシート数のカウント
        WSCnt = ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets.Count
        ' SCnt is the 1-based index of the sheet where output starts. WSCnt holds the sheet count
        ' before any sheets are added, and every rollover compares against it.
        wkWorksheet = ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.ActiveSheet
        SCnt = wkWorksheet.Index
        TMIP1 = CreateObject("ExcelTMIP1.Application")
        With TMIP1
            ' ダイアログタイトルの設定
            RC = .SetDlgTitle(1)
            ' Each setup step must return a non-negative value; otherwise the import is skipped
            ' and only the cleanup runs.
            If RC >= 0 Then
                ' 翻訳メモリ辞書入力の設定
                RC = .SetInpTMDic(GBorB5)
                If RC >= 0 Then
                    ' 翻訳メモリ範囲の入力
                    RC = .SetInpTMRng()

                    ' 翻訳メモリ辞書のインポート
                    TMCount = 1
                    ' TMCount numbers the dictionary entries across all sheets, while RCnt is the
                    ' row on the current sheet and goes back to 1 on each rollover.
                    RCnt = 1
                    RC = 0
                    ' セルのフォントを変える
                    On Error Resume Next
                    ' Under Resume Next, a failing cell or font call is skipped and the loop goes
                    ' on. The loop repeats only while the translation fetch returned exactly 0, so
                    ' a positive return stops the import after that pair is pasted.
                    Do While (RC = 0)
                        ' A call that raises an error leaves -1, so no stale clipboard is pasted.
                        RC = -1
                        RC = .GetTMStrFC(0, TMCount)
                        If RC < 0 Then
                            ' Both -99999 and any other negative return end up at InputLoopEnd, so
                            ' the current sheet is auto-fitted either way.
                            If RC = -99999 Then
                                Exit Do
                            End If
                            GoTo InputLoopEnd
                        End If

                        ' 原文
                        wkWorksheet.Cells(RCnt, 1).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szSJISFont
                        wkWorksheet.Cells(RCnt, 1).PasteSpecial()
                        ' 訳文
                        RC = -1
                        RC = .GetTMStrFC(1, TMCount)
                        If RC < 0 Then
                            If RC = -99999 Then
                                Exit Do
                            End If
                            GoTo InputLoopEnd
                        End If

                        ' A GBorB5 of 0 gives the translation cell the GB font, and any other
                        ' value gives it the BIG5 font; the source cell is set to the SJIS font on
                        ' every row.
                        If GBorB5 = 0 Then
                            wkWorksheet.Cells(RCnt, 2).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szGBFont
                        Else
                            wkWorksheet.Cells(RCnt, 2).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szBIG5Font
                        End If
                        wkWorksheet.Cells(RCnt, 2).PasteSpecial()
                        TMCount = TMCount + 1
                        RCnt = RCnt + 1
                        ' 最大行数を超える場合
                        If RCnt > 65536 Then
                            ' 自動幅あわせ
                            wkWorksheet.Columns.EntireColumn("A:B").AutoFit()

                            ' Example: starting on sheet 2 of 3, the first rollover moves to the
                            ' existing sheet 3. The second makes SCnt 4, which exceeds WSCnt 3, so
                            ' a sheet is appended after the last one and used.
                            SCnt = SCnt + 1
                            ' ワークシート数を超える場合、新規作成
                            If SCnt > WSCnt Then
                                ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets.Add(, ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets(ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets.Count))
                            End If
                            wkWorksheet = ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets(SCnt)
                            wkWorksheet.Activate()
                            ' The new sheet is activated before the next paste, and writing
                            ' restarts at its first row.
                            RCnt = 1
                        End If
                    Loop
InputLoopEnd:
                    ' 自動幅あわせ
                    wkWorksheet.Columns.EntireColumn("A:B").AutoFit()
                End If
            End If
        End With
        ' 終了処理
ErrorExit:
        ' This point is reached both after the import finishes and by an error raised before
        ' Resume Next took effect. If CreateObject failed, TMIP1 is Nothing and no cleanup call is
        ' made.
        On Error GoTo ErrorExit
        If Not TMIP1 Is Nothing Then
            TMIP1.ClipboardErase()
            TMIP1.ExitDicProcess()
        End If
        TMIP1 = Nothing
    End Sub
End Module
