Imports Microsoft.Office.Interop

Module MIVAREX_ExportUserDic
    ''' <summary>
    ''' Sends four columns per row to the engine. It first counts the filled rows, then exports each
    ''' one. Rows carry on to later sheets every 65,536 rows.
    ''' </summary>
    Sub Handler_4()
        Dim sheet As Excel.Worksheet
        Dim dic As Object
        Dim pcol As Integer
        Dim St_row, n, WsSheet, prow, idx, firstIdx As Integer
        Dim yomicol, tangocol, yomicol2, tangocol2 As Integer
        Dim YomiN, YomiTangoN As Boolean
        Dim yomi2, tango2, yomi, tango As String
        On Error GoTo Err
        If oExcel.ActiveWorkbook Is Nothing Then oExcel.Workbooks.Add()
        n = oExcel.ActiveWorkbook.ActiveSheet.Index
        firstIdx = n
        WsSheet = oExcel.ActiveWorkbook.Worksheets.Count
        sheet = oExcel.ActiveWorkbook.Worksheets(n)
        CType(sheet, Excel._Worksheet).Activate()
        dic = CreateObject("ExcelTMIP1.Application")
        pcol = dic.SetDlgTitle(2)
        If pcol >= 0 Then
            prow = 1
            St_row = 0
            n = 1
            idx = firstIdx
            Do
                ' n counts rows across all sheets, and prow is the row within the current sheet.
                ' For example, n = 65,537 gives row 1 of the next sheet.
                prow = (n - 1) Mod 65536 + 1
                ' Counting stops at the first row whose four columns are all empty.
                If sheet.Cells(prow, 1).Value = Nothing And sheet.Cells(prow, 2).Value = Nothing And sheet.Cells(prow, 3).Value = Nothing And sheet.Cells(prow, 4).Value = Nothing Then Exit Do
                If prow = 65536 Then
                    idx = idx + 1
                    ' Beyond the last sheet, the count ends with the rows found so far.
                    If idx > WsSheet Then Exit Do
                    sheet = oExcel.ActiveWorkbook.Sheets(idx)
                    CType(sheet, Excel._Worksheet).Activate()
                End If
                n = n + 1
            Loop
            ' n has moved one past the last filled row, so St_row is the number of rows to export.
            St_row = n - 1
            pcol = dic.SetExportUserDicRange(St_row, YomiN, YomiTangoN)
            If pcol >= 0 Then
                ' YomiN picks the column layout. When set, the four arguments come from columns
                ' 3, 4, 1, 2. Otherwise they come from columns 1, 2, 3, 4.
                If YomiN Then
                    yomicol = 1
                    tangocol = 2
                    yomicol2 = 3
                    tangocol2 = 4
                Else
                    yomicol2 = 1
                    tangocol2 = 2
                    yomicol = 3
                    tangocol = 4
                End If
                ' The export reads the same sheets as the count, from the active one.
                idx = firstIdx
                sheet = oExcel.ActiveWorkbook.Sheets(idx)
                For n = 1 To St_row
                    prow = (n - 1) Mod 65536 + 1
                    yomi2 = sheet.Cells(prow, yomicol2).Value
                    tango2 = sheet.Cells(prow, tangocol2).Value
                    yomi = sheet.Cells(prow, yomicol).Value
                    tango = sheet.Cells(prow, tangocol).Value
                    If (yomi2 = "" And tango2 = "" And yomi = "" And tango = "") Then Exit For
                    pcol = dic.ExportUserDic(yomi2, tango2, yomi, tango)
                    ' The sheet advances after row 65,536, whether or not the engine accepted it.
                    If prow = 65536 Then
                        idx = idx + 1
                        If idx > WsSheet Then Exit For
                        sheet = oExcel.ActiveWorkbook.Sheets(idx)
                        CType(sheet, Excel._Worksheet).Activate()
                    End If
                Next n
            End If
        End If
' Normal completion also falls through to this label, so the engine process is closed on both
' paths; dic is still Nothing when the error came before the server was created.
Err:
        If Not dic Is Nothing Then dic.ExitDicProcess()
        dic = Nothing
    End Sub

    ''' <summary>
    ''' Two-column variant: only two cells vary per row, and the other two arguments are fixed
    ''' strings set by YomiN.
    ''' </summary>
    Sub Handler_2()
        Dim sheet As Excel.Worksheet
        Dim dic As Object
        Dim pcol As Integer
        Dim St_row, n, WsSheet, prow, idx, firstIdx As Integer
        Dim yomicol, tangocol As Integer
        Dim YomiN, YomiTangoN As Boolean
        Dim yomi, tango, bunrui, hinshi As String
        On Error GoTo Err
        If oExcel.ActiveWorkbook Is Nothing Then oExcel.Workbooks.Add()
        n = oExcel.ActiveWorkbook.ActiveSheet.Index
        firstIdx = n
        WsSheet = oExcel.ActiveWorkbook.Worksheets.Count
        sheet = oExcel.ActiveWorkbook.Worksheets(n)
        CType(sheet, Excel._Worksheet).Activate()
        dic = CreateObject("ExcelTMIP1.Application")
        pcol = dic.SetDlgTitle(2)
        If pcol >= 0 Then
            prow = 1
            St_row = 0
            n = 1
            idx = firstIdx
            Do
                prow = (n - 1) Mod 65536 + 1
                ' Only columns 1 and 2 decide where counting stops.
                If sheet.Cells(prow, 1).Value = Nothing And sheet.Cells(prow, 2).Value = Nothing Then Exit Do
                If prow = 65536 Then
                    idx = idx + 1
                    If idx > WsSheet Then Exit Do
                    sheet = oExcel.ActiveWorkbook.Sheets(idx)
                    CType(sheet, Excel._Worksheet).Activate()
                End If
                n = n + 1
            Loop
            St_row = n - 1
            pcol = dic.SetExportUserDicRange(St_row, YomiN, YomiTangoN)
            If pcol >= 0 Then
                ' YomiN swaps which column feeds each argument and also changes the fixed
                ' string passed second.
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
                ' The export reads the same sheets as the count, from the active one.
                idx = firstIdx
                sheet = oExcel.ActiveWorkbook.Sheets(idx)
                For n = 1 To St_row
                    prow = (n - 1) Mod 65536 + 1
                    yomi = sheet.Cells(prow, tangocol).Value
                    tango = sheet.Cells(prow, yomicol).Value
                    If (yomi = "" And bunrui = "" And tango = "" And hinshi = "") Then Exit For
                    ' The argument order differs from Handler_4: the fixed bunrui goes second
                    ' and the column value tango goes third.
                    pcol = dic.ExportUserDic(yomi, bunrui, tango, hinshi)
                    If prow = 65536 Then
                        idx = idx + 1
                        If idx > WsSheet Then Exit For
                        sheet = oExcel.ActiveWorkbook.Sheets(idx)
                        CType(sheet, Excel._Worksheet).Activate()
                    End If
                Next n
            End If
        End If
Err:
        If Not dic Is Nothing Then dic.ExitDicProcess()
        dic = Nothing
    End Sub

End Module
