' Writes worksheet rows into dictionaries held by the ExcelTMIP1.Application COM object. Handler_4
' sends four columns per row, while Handler_2 sends two columns plus fixed part-of-speech and
' class strings. Each handler runs two passes that start at the active sheet. The scan counts
' filled rows up to the first empty one, moving on to the next sheet after row 65536, and hands
' the count to SetExportUserDicRange. The export pass then reads the same rows in the same order
' and passes each one to ExportUserDic, and ExitDicProcess ends the object on both the normal path
' and the error path.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Module MIVAREX_ExportUserDic

    '******************************************************************************
    '　■関数名         MIVAREX_ExportUserDic.Handler_4
    '　■機能概要       システム辞書の出力
    '------------------------------------------------------------------------------
    Sub Handler_4()
        On Error GoTo ExitSub
        '　Workbookが選択されているか？
        If oExcel.ActiveWorkbook Is Nothing Then
            ' With no open workbook a blank one is added, so the scan finds an empty first row and
            ' St_row becomes 0.
            oExcel.Workbooks.Add()
        End If


        Dim ws As Excel.Worksheet, idx As Integer, firstIdx As Integer
        Dim WsSheet As Integer 'workbookの枚数
        Dim rowCnt As Integer
        Dim rng As Excel.Range
        Dim n As Integer, St_row As Integer, selrng_co As Integer
        Dim pcol As Integer, prow As Integer, dic As Object
        Dim yomicol As Integer, tangocol As Integer
        Dim yomicol2 As Integer, tangocol2 As Integer
        Dim yomi As String, tango As String
        Dim yomi2 As String, tango2 As String
        Dim YomiN As Boolean, TangoN As Boolean, YomiTangoN As Boolean

        idx = oExcel.ActiveWorkbook.ActiveSheet.Index 'アクティブシートのｲﾝﾃﾞｯｸｽ
        WsSheet = oExcel.ActiveWorkbook.Worksheets.Count 'シートの枚数
        ws = oExcel.ActiveWorkbook.Worksheets(idx) 'アクティブシート
        ' firstIdx lets the export pass restart on the sheet where the scan began, because the
        ' scan moves ws forward.
        firstIdx = idx



        ws.Activate()

        'TMオブジェクトのインスタンスを生成する
        dic = CreateObject("ExcelTMIP1.Application")

        'ｼｽﾃﾑ辞書のﾀｲﾄﾙ、と辞書名を取得
        pcol = dic.SetDlgTitle(2)

        '辞書画面のｹﾞｰとコントロールが無効な場合は中断する。
        If pcol >= 0 Then
            ' n is a running row number across sheets, not a row of one sheet.
            n = 1
            St_row = 0

            rowCnt = 1 'セル選択範囲の行数
            idx = firstIdx
            Do
                ' Maps the running count onto a sheet row, so n=65536 gives row 65536 and n=65537
                ' gives row 1 of the next sheet.
                prow = (n - 1) Mod 65536 + 1 'Excelの処理する行を求める
                ' A row ends the scan only when all four columns are empty, so a row with any one
                ' cell filled is counted.
                If ws.Cells(prow, 1).Value = Nothing And ws.Cells(prow, 2).Value = Nothing And ws.Cells(prow, 3).Value = Nothing And ws.Cells(prow, 4).Value = Nothing Then
                    '空白行を見つけたらﾙｰﾌﾟから抜ける
                    Exit Do
                Else
                    If prow = 65536 Then 'Excel最後の行まで検査が済んだら
                        idx = idx + 1
                        If idx > WsSheet Then
                            ' The filled row 65536 of the last sheet is counted too.
                            n = n + 1
                            Exit Do
                        End If
                        ws = oExcel.ActiveWorkbook.Sheets(idx) '次のシートへ
                        ws.Activate() '有効にする
                    End If
                End If
                n = n + 1
            Loop
            ' For example, rows 1–5 filled and row 6 empty ends the loop at n=6, which gives
            ' St_row=5.
            St_row = n - 1 'ひとつ前のレコードまでを対象とする

            '外部変数への代入準備
            pcol = dic.SetExportUserDicRange(St_row, YomiN, YomiTangoN)
            ' YomiN is read as it stands after SetExportUserDicRange, and it decides which column
            ' pair goes first; if it is left False, columns 3–4 are sent before columns 1–2.
            If pcol >= 0 Then
                If YomiN Then
                    yomicol = 1
                    tangocol = 2
                    yomicol2 = 3
                    tangocol2 = 4
                Else
                    yomicol = 3
                    tangocol = 4
                    yomicol2 = 1
                    tangocol2 = 2
                End If

                ' The export pass reads the same sheets as the scan, from the active one, advancing
                ' at the same 65536-row boundary.
                idx = firstIdx
                ws = oExcel.ActiveWorkbook.Sheets(idx)
                ' Walks at most St_row rows, and the empty-row exit and the last-sheet check can
                ' stop it earlier.
                For n = 1 To St_row
                    prow = (n - 1) Mod 65536 + 1 'Excelの処理する行を求める
                    yomi2 = ws.Cells(prow, yomicol2).Value
                    tango2 = ws.Cells(prow, tangocol2).Value
                    yomi = ws.Cells(prow, yomicol).Value
                    tango = ws.Cells(prow, tangocol).Value

                    '丸ごと空白項目をスキップする
                    If yomi2 = "" And tango2 = "" And yomi = "" And tango = "" Then Exit For

                    'ｸｴﾘｰとｸﾘｯﾌﾟﾎﾞｰﾄﾞ処理
                    pcol = dic.ExportUserDic(yomi2, tango2, yomi, tango)
                    ' The sheet advances after row 65536 whether or not its export succeeded.
                    If prow = 65536 Then 'Excelの行をすべて調べたら次ぎのｼｰトへ移る。
                        idx = idx + 1
                        If idx > WsSheet Then Exit For
                        ws = oExcel.ActiveWorkbook.Sheets(idx) '次のシートへ
                        ws.Activate() '有効にする
                    End If
                Next n
            End If
        End If
ExitSub:
        ' dic stays Nothing when CreateObject failed, so the cleanup call is skipped in that case.
        If Not dic Is Nothing Then Call dic.ExitDicProcess()
        dic = Nothing
        Exit Sub
    End Sub
    '******************************************************************************
    '　■関数名         MIVAREX_ExportUserDic.Handler_2
    '　■機能概要       登録辞書の出力
    '------------------------------------------------------------------------------
    Sub Handler_2()
        ' Follows the same two-pass flow as Handler_4, but only columns 1 and 2 are scanned and
        ' read.
        On Error GoTo ExitSub
        '　Workbookが選択されているか？
        If oExcel.ActiveWorkbook Is Nothing Then
            oExcel.Workbooks.Add()
        End If


        Dim ws As Excel.Worksheet, idx As Integer, firstIdx As Integer
        Dim WsSheet As Integer 'workbookの枚数
        Dim rowCnt As Integer
        Dim rng As Excel.Range
        Dim n As Integer, St_row As Integer, selrng_co As Integer
        Dim pcol As Integer, prow As Integer, dic As Object
        Dim yomicol As Integer, tangocol As Integer
        Dim yomi As String, tango As String
        Dim hinshi As String, bunrui As String
        Dim YomiN As Boolean, TangoN As Boolean, YomiTangoN As Boolean

        idx = oExcel.ActiveWorkbook.ActiveSheet.Index 'アクティブシートのｲﾝﾃﾞｯｸｽ
        WsSheet = oExcel.ActiveWorkbook.Worksheets.Count 'シートの枚数
        ws = oExcel.ActiveWorkbook.Worksheets(idx) 'アクティブシート
        firstIdx = idx



        ws.Activate()

        'TMオブジェクトのインスタンスを生成する
        dic = CreateObject("ExcelTMIP1.Application")

        '辞書画面のｹﾞｰとコントロールが無効な場合は中断する。

        pcol = dic.SetDlgTitle(2)

        '辞書画面のｹﾞｰとコントロールが無効な場合は中断する。
        If pcol >= 0 Then
            n = 1
            St_row = 0

            rowCnt = 1 'セル選択範囲の行数
            idx = firstIdx
            Do
                prow = (n - 1) Mod 65536 + 1 'Excelの処理する行を求める
                ' Only columns 1 and 2 decide whether a row is empty, so data in later columns
                ' neither extends nor ends the count.
                If ws.Cells(prow, 1).Value = Nothing And ws.Cells(prow, 2).Value = Nothing Then
                    '空白行を見つけたらﾙｰﾌﾟから抜ける
                    Exit Do
                Else
                    If prow = 65536 Then 'Excel最後の行まで検査が済んだら
                        idx = idx + 1
                        If idx > WsSheet Then
                            ' The filled row 65536 of the last sheet is counted too.
                            n = n + 1
                            Exit Do
                        End If
                        ws = oExcel.ActiveWorkbook.Sheets(idx) '次のシートへ
                        ws.Activate() '有効にする
                    End If
                End If
                n = n + 1
            Loop
            St_row = n - 1 'ひとつ前のレコードまでを対象とする

            '外部変数への代入準備
            pcol = dic.SetExportUserDicRange(St_row, YomiN, YomiTangoN)
            If pcol >= 0 Then
                ' When YomiN is True, column 2 becomes the first argument of ExportUserDic and
                ' column 1 the third, with class 一般名詞. Otherwise column 1 goes first and column 2
                ' third, with 普通名詞, and 名詞 is passed in both cases.
                If YomiN Then
                    yomicol = 1
                    hinshi = "名詞"
                    tangocol = 2
                    bunrui = "一般名詞"
                Else
                    tangocol = 1
                    bunrui = "普通名詞"
                    yomicol = 2
                    hinshi = "名詞"
                End If

                idx = firstIdx
                ws = oExcel.ActiveWorkbook.Sheets(idx)
                For n = 1 To St_row
                    prow = (n - 1) Mod 65536 + 1 'Excelの処理する行を求める
                    '丸ごと空白項目をスキップする
                    yomi = ws.Cells(prow, tangocol).Value
                    tango = ws.Cells(prow, yomicol).Value
                    If yomi = "" And bunrui = "" And tango = "" And hinshi = "" Then Exit For

                    'ｸｴﾘｰとｸﾘｯﾌﾟﾎﾞｰﾄﾞ処理
                    pcol = dic.ExportUserDic(yomi, bunrui, tango, hinshi)
                    ' The sheet switch mirrors the scan, so each running n reads the same cell in
                    ' both passes.
                    If prow = 65536 Then 'Excelの行をすべて調べたら次ぎのｼｰトへ移る。
                        idx = idx + 1
                        If idx > WsSheet Then Exit For
                        ws = oExcel.ActiveWorkbook.Sheets(idx) '次のシートへ
                        ws.Activate() '有効にする
                    End If
                Next n
            End If
        End If
ExitSub:
        If Not dic Is Nothing Then Call dic.ExitDicProcess()
        dic = Nothing
        Exit Sub
    End Sub
End Module
