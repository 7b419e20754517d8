''' <summary>
''' Reads user dictionary entries from a late-bound "ExcelTMIP1.Application" COM object and writes
''' them as cell values into four columns of the active workbook, adding a workbook if none is
''' active. After SetImportUserDicRange, the entry count and two flags decide how many entries are
''' read, the column layout and the font of the original-text column. ImportUserDic is called once
''' per entry, and the Alphabet, Reading, Kanji and Keyword strings are then written to the current
''' row. Every 65536 entries the output moves to the next sheet, adding sheets past the starting
''' count. The COM process is ended on exit.
''' </summary>
Module MIVAREX_ImportUserDic
    Public Sub Handler()
        '==========================================
        ' ユーザー辞書のインポート
        '==========================================
        Dim wkWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        ' ユーザー辞書ダイアログの宣言
        Dim UDLIP1 As Object
        Dim RC As Integer
        Dim OldColumn As Integer
        Dim NewColumn As Integer
        Dim AlphabetColmun As Integer
        Dim ReadingColmun As Integer
        ' ユーザー辞書インポート中の宣言
        Dim RCnt As Integer, WSCnt As Integer
        Dim WillImportCnt As Integer, RowIndex As Integer
        Dim WillImp_Alpabet As Integer, WillImp_Kanji As Boolean
        Dim WillImp_Reading As Boolean
        Dim Alphabet As String, Kanji As String, Reading As String
        Dim Keyword As String
        Dim SCnt As Integer

        On Error GoTo ErrorExit
        ' 新規ブック作成
        If ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook Is Nothing Then
            ExcelMIVAREX_2013.COMJB7_Lib.oExcel.Workbooks.Add()
        End If
        ' ワークシート数のカウント
        WSCnt = ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets.Count
        wkWorksheet = ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.ActiveSheet
        SCnt = wkWorksheet.Index
        UDLIP1 = CreateObject("ExcelTMIP1.Application")
        With UDLIP1
            ' ダイアログタイトルの設定
            RC = .SetDlgTitle(3)
            If RC >= 0 Then
                ' ユーザー辞書インポートの設定
                RC = .SetImportUserDicRange(WillImportCnt, WillImp_Kanji, WillImp_Reading)
                If RC >= 0 And WillImportCnt >= 1 Then
                    ' With WillImp_Kanji set, columns A to D hold original, keyword, alphabet and
                    ' reading; otherwise they hold alphabet, reading, original and keyword.
                    If WillImp_Kanji = True Then
                        OldColumn = 1
                        NewColumn = 2
                        AlphabetColmun = 3
                        ReadingColmun = 4
                    Else
                        AlphabetColmun = 1
                        ReadingColmun = 2
                        OldColumn = 3
                        NewColumn = 4
                    End If
                    ' 各項目のキャラクタ数に応じた列位置の決定
                    WillImp_Alpabet = -1
                    Alphabet = ""
                    Reading = ""
                    Kanji = ""
                    Keyword = ""
                    ' ユーザー辞書のインポート
                    On Error Resume Next
                    For RCnt = 1 To WillImportCnt
                        ' RowIndex maps the running entry number onto a sheet row. Entry 65536
                        ' gives row 65536, and entry 65537 gives row 1 of the next sheet.
                        RowIndex = (RCnt - 1) Mod 65536 + 1
                        ' A call that raises an error leaves -1, so the entry is not written again.
                        RC = -1
                        RC = .ImportUserDic(Alphabet, Reading, Kanji, Keyword, WillImp_Alpabet)
                        If RC < 0 Then
                            ' A return of -99999 stops the import. Any other negative return still
                            ' counts the entry but leaves its row unwritten.
                            If RC = -99999 Then
                                Exit For
                            End If
                            ' A rejected entry 65536 still moves on to the next sheet.
                            GoTo NextSheet
                        End If
                        ' アルファベット列
                        wkWorksheet.Cells(RowIndex, AlphabetColmun).Value = Alphabet
                        wkWorksheet.Cells(RowIndex, AlphabetColmun).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szSJISFont
                        ' 読み列
                        wkWorksheet.Cells(RowIndex, ReadingColmun).Value = Reading
                        wkWorksheet.Cells(RowIndex, ReadingColmun).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szSJISFont
                        ' 原文列
                        wkWorksheet.Cells(RowIndex, OldColumn).Value = Kanji
                        ' When WillImp_Reading is True the original-text column gets the BIG5
                        ' font, otherwise the GB font; the other three columns use the SJIS font.
                        If WillImp_Reading = True Then
                            wkWorksheet.Cells(RowIndex, OldColumn).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szBIG5Font
                        Else
                            wkWorksheet.Cells(RowIndex, OldColumn).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szGBFont
                        End If
                        ' 訳文列
                        wkWorksheet.Cells(RowIndex, NewColumn).Value = Keyword
                        wkWorksheet.Cells(RowIndex, NewColumn).Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szSJISFont
                        ' This also sets the SJIS font on whichever cell is active in Excel,
                        ' independent of RowIndex.
                        ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveCell.Font.Name = ExcelMIVAREX_2013.COMJB7_Lib.regDataNew.szSJISFont
                        ' 備考列は出力しない
NextSheet:
                        ' 最大行数を超える場合
                        If RowIndex = 65536 Then
                            ' 自動幅あわせ
                            wkWorksheet.Columns.EntireColumn("A:D").AutoFit()

                            SCnt = SCnt + 1
                            ' ワークシート数を超える場合、新規作成
                            If SCnt > WSCnt Then
                                ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets.Add(, ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets(ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets.Count))
                            End If
                            wkWorksheet = ExcelMIVAREX_2013.COMJB7_Lib.oExcel.ActiveWorkbook.Worksheets(SCnt)
                            wkWorksheet.Activate()
                        End If
                    Next RCnt
                    ' 自動幅あわせ
                    wkWorksheet.Columns.EntireColumn("A:D").AutoFit()
                End If
            End If
        End With
        ' ダイアログ終了処理
ErrorExit:
        ' This point is reached after the loop or after an early error. Values here are assigned
        ' directly rather than pasted, so only ExitDicProcess is called, and only when
        ' CreateObject succeeded.
        On Error GoTo ErrorExit
        If Not UDLIP1 Is Nothing Then UDLIP1.ExitDicProcess()
        UDLIP1 = Nothing
    End Sub

End Module
