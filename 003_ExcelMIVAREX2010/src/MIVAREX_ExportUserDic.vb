Imports Microsoft.Office.Interop

Module MIVAREX_ExportUserDic
    ''' <summary>
    ''' Sends four columns per row to the engine. It first counts the filled rows, then exports each
    ''' one. Rows carry on to later sheets every 65,536 rows.
    ''' </summary>
    Sub Handler_4()
        Dim sheet As Excel.Worksheet
        Dim v As Object
        Dim hde As Integer
        Dim Line, j, Line1, Line2, iSheet, iFirst As Integer
        Dim j1, j2, j3, j4 As Integer
        Dim dicCheck, dicCheck2 As Boolean
        Dim ValYomiFile, ValYomiDisplayFile, ValHinshi, ValSubHinshi As String
        On Error GoTo Err
        If oExcel.ActiveWorkbook Is Nothing Then oExcel.Workbooks.Add()
        j = oExcel.ActiveWorkbook.ActiveSheet.Index
        iFirst = j
        Line1 = oExcel.ActiveWorkbook.Worksheets.Count
        sheet = oExcel.ActiveWorkbook.Worksheets(j)
        CType(sheet, Excel._Worksheet).Activate()
        v = CreateObject("ExcelTMIP1.Application")
        hde = v.SetDlgTitle(2)
        If hde >= 0 Then
            Line2 = 1
            Line = 0
            j = 1
            iSheet = iFirst
            Do
                ' j counts rows across all sheets, and Line2 is the row within the current sheet.
                ' For example, j = 65,537 gives row 1 of the next sheet.
                Line2 = (CInt(j) - 1) Mod 65536 + 1
                ' Counting stops at the first row whose four columns are all empty.
                If sheet.Cells(Line2, 1).Value = Nothing And sheet.Cells(Line2, 2).Value = Nothing And sheet.Cells(Line2, 3).Value = Nothing And sheet.Cells(Line2, 4).Value = Nothing Then Exit Do
                If Line2 = 65536 Then
                    iSheet = iSheet + 1
                    ' Beyond the last sheet, the count ends with the rows found so far.
                    If iSheet > Line1 Then Exit Do
                    sheet = oExcel.ActiveWorkbook.Sheets(iSheet)
                    CType(sheet, Excel._Worksheet).Activate()
                End If
                j = CInt(j) + 1
            Loop
            ' j has moved one past the last filled row, so Line is the number of rows to export.
            Line = CInt(j) - 1
            hde = v.SetExportUserDicRange(Line, dicCheck, dicCheck2)
            If hde >= 0 Then
                ' dicCheck picks the column layout. When set, the four arguments come from columns
                ' 3, 4, 1, 2. Otherwise they come from columns 1, 2, 3, 4.
                If dicCheck Then
                    j1 = 1
                    j2 = 2
                    j3 = 3
                    j4 = 4
                Else
                    j3 = 1
                    j4 = 2
                    j1 = 3
                    j2 = 4
                End If
                ' The export reads the same sheets as the count, from the active one.
                iSheet = iFirst
                sheet = oExcel.ActiveWorkbook.Sheets(iSheet)
                For j = 1 To Line
                    Line2 = (CInt(j) - 1) Mod 65536 + 1
                    ValYomiFile = sheet.Cells(Line2, j3).Value
                    ValYomiDisplayFile = sheet.Cells(Line2, j4).Value
                    ValHinshi = sheet.Cells(Line2, j1).Value
                    ValSubHinshi = sheet.Cells(Line2, j2).Value
                    If (ValYomiFile = "" And ValYomiDisplayFile = "" And ValHinshi = "" And ValSubHinshi = "") Then Exit For
                    hde = v.ExportUserDic(ValYomiFile, ValYomiDisplayFile, ValHinshi, ValSubHinshi)
                    ' The sheet advances after row 65,536, whether or not the engine accepted it.
                    If Line2 = 65536 Then
                        iSheet = iSheet + 1
                        If iSheet > Line1 Then Exit For
                        sheet = oExcel.ActiveWorkbook.Sheets(iSheet)
                        CType(sheet, Excel._Worksheet).Activate()
                    End If
                Next j
            End If
        End If
' Normal completion also falls through to this label, so the engine process is closed on both
' paths; v is still Nothing when the error came before the server was created.
Err:
        If Not v Is Nothing Then v.ExitDicProcess()
        v = Nothing
    End Sub

    ''' <summary>
    ''' Two-column variant: only two cells vary per row, and the other two arguments are fixed
    ''' strings set by dicCheck.
    ''' </summary>
    Sub Handler_2()
        Dim sheet As Excel.Worksheet
        Dim v As Object
        Dim hde As Integer
        Dim Line, j, Line1, Line2, iSheet, iFirst As Integer
        Dim j1, j2 As Integer
        Dim dicCheck, dicCheck2 As Boolean
        Dim ValYomiFile, ValYomiDisplayFile, ValHinshi, ValSubHinshi As String
        On Error GoTo Err
        If oExcel.ActiveWorkbook Is Nothing Then oExcel.Workbooks.Add()
        j = oExcel.ActiveWorkbook.ActiveSheet.Index
        iFirst = j
        Line1 = oExcel.ActiveWorkbook.Worksheets.Count
        sheet = oExcel.ActiveWorkbook.Worksheets(j)
        CType(sheet, Excel._Worksheet).Activate()
        v = CreateObject("ExcelTMIP1.Application")
        hde = v.SetDlgTitle(2)
        If hde >= 0 Then
            Line2 = 1
            Line = 0
            j = 1
            iSheet = iFirst
            Do
                Line2 = (CInt(j) - 1) Mod 65536 + 1
                ' Only columns 1 and 2 decide where counting stops.
                If sheet.Cells(Line2, 1).Value = Nothing And sheet.Cells(Line2, 2).Value = Nothing Then Exit Do
                If Line2 = 65536 Then
                    iSheet = iSheet + 1
                    If iSheet > Line1 Then Exit Do
                    sheet = oExcel.ActiveWorkbook.Sheets(iSheet)
                    CType(sheet, Excel._Worksheet).Activate()
                End If
                j = CInt(j) + 1
            Loop
            Line = CInt(j) - 1
            hde = v.SetExportUserDicRange(Line, dicCheck, dicCheck2)
            If hde >= 0 Then
                ' dicCheck swaps which column feeds each argument and also changes the fixed
                ' string passed second.
                If dicCheck Then
                    j1 = 1
                    ValSubHinshi = "名詞"
                    j2 = 2
                    ValHinshi = "一般名詞"
                Else
                    j2 = 1
                    ValHinshi = "普通名詞"
                    j1 = 2
                    ValSubHinshi = "名詞"
                End If
                ' The export reads the same sheets as the count, from the active one.
                iSheet = iFirst
                sheet = oExcel.ActiveWorkbook.Sheets(iSheet)
                For j = 1 To Line
                    Line2 = (CInt(j) - 1) Mod 65536 + 1
                    ValYomiFile = sheet.Cells(Line2, j2).Value
                    ValYomiDisplayFile = sheet.Cells(Line2, j1).Value
                    If (ValYomiFile = "" And ValHinshi = "" And ValYomiDisplayFile = "" And ValSubHinshi = "") Then Exit For
                    ' The argument order differs from Handler_4: the fixed ValHinshi goes second
                    ' and the column value ValYomiDisplayFile goes third.
                    hde = v.ExportUserDic(ValYomiFile, ValHinshi, ValYomiDisplayFile, ValSubHinshi)
                    If Line2 = 65536 Then
                        iSheet = iSheet + 1
                        If iSheet > Line1 Then Exit For
                        sheet = oExcel.ActiveWorkbook.Sheets(iSheet)
                        CType(sheet, Excel._Worksheet).Activate()
                    End If
                Next j
            End If
        End If
Err:
        If Not v Is Nothing Then v.ExitDicProcess()
        v = Nothing
    End Sub

End Module
