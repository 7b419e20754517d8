Imports Microsoft.Office.Interop

Module MIVAREX_ImportTMDic
    ''' <summary>
    ''' GBorB5 = 0 selects the GB font for column 2, and any other value selects the Big5 font.
    ''' </summary>
    Sub RunImport(ByVal GBorB5 As Integer)
        Dim sheet As Excel.Worksheet
        Dim v As Object
        Dim j, Line2, Line1 As Integer
        Dim iSheetCurr, iSheetRef As Integer
        On Error GoTo Err
        If oExcel.ActiveWorkbook Is Nothing Then oExcel.Workbooks.Add()
        Line1 = oExcel.ActiveWorkbook.Worksheets.Count
        sheet = oExcel.ActiveWorkbook.ActiveSheet
        Line2 = sheet.Index
        v = CreateObject("ExcelTMIP1.Application")
        j = v.SetDlgTitle(1)
        If j >= 0 Then
            j = v.SetInpTMDic(GBorB5)
            If j >= 0 Then
                j = v.SetInpTMRng()
                iSheetCurr = 1
                iSheetRef = 1
                j = 0
                ' From here on, errors no longer jump to Err. A failing step is skipped and the
                ' loop continues, except a fetch: j is set to -1 first, so a fetch that raises ends
                ' the loop.
                On Error Resume Next
                ' The loop repeats only while the last call returned 0. Any other result ends it,
                ' not just -99999.
                Do While j = 0
                    j = -1
                    j = v.GetTMStrFC(0, iSheetCurr)
                    If (j < 0) Then
                        If (j = -99999) Then
                            Exit Do
                        End If
                    Else
                        sheet.Cells(iSheetRef, 1).Font.Name = regDataNew.szSJISFont
                        ' Each string reaches its cell by pasting the clipboard, which is why the
                        ' clipboard is erased at the end.
                        sheet.Cells(iSheetRef, 1).PasteSpecial()
                        j = -1
                        j = v.GetTMStrFC(1, iSheetCurr)
                        If (j < 0) Then
                            If (j = -99999) Then
                                Exit Do
                            End If
                        Else
                            If GBorB5 = 0 Then
                                sheet.Cells(iSheetRef, 2).Font.Name = regDataNew.szGBFont
                            Else
                                sheet.Cells(iSheetRef, 2).Font.Name = regDataNew.szBIG5Font
                            End If
                            sheet.Cells(iSheetRef, 2).PasteSpecial()
                            ' iSheetCurr counts pairs over the whole import. iSheetRef is the row
                            ' on the current sheet and restarts at 1, so pair 65,537 lands in row
                            ' 1 of the next sheet.
                            iSheetCurr = iSheetCurr + 1
                            iSheetRef = iSheetRef + 1
                            If iSheetRef > 65536 Then
                                sheet.Columns.EntireColumn("A:B").AutoFit()
                                Line2 = Line2 + 1
                                ' When there is no sheet beyond the current one, a new sheet is
                                ' appended after the last.
                                If Line2 > Line1 Then
                                    oExcel.ActiveWorkbook.Worksheets.Add(, oExcel.ActiveWorkbook.Worksheets(oExcel.ActiveWorkbook.Worksheets.Count))
                                End If
                                sheet = oExcel.ActiveWorkbook.Worksheets(Line2)
                                CType(sheet, Excel._Worksheet).Activate()
                                iSheetRef = 1
                            End If
                        End If
                    End If
                Loop
                sheet.Columns.EntireColumn("A:B").AutoFit()
            End If
        End If
' Reached on both an error and a normal finish; v is still Nothing when the server could not be
' created.
Err:
        If Not v Is Nothing Then
            v.ClipboardErase()
            v.ExitDicProcess()
        End If
        v = Nothing
    End Sub
End Module
