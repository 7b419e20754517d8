Imports Microsoft.Office.Interop

Module MIVAREX_ImportTMDic
    ''' <summary>
    ''' GBorB5 = 0 selects the GB font for column 2, and any other value selects the Big5 font.
    ''' </summary>
    Sub RunImport(ByVal GBorB5 As Integer)
        Dim sheet As Excel.Worksheet
        Dim TMIP1 As Object
        Dim RC, SCnt, WSCnt As Integer
        Dim TMCount, RCnt As Integer
        On Error GoTo Err
        If oExcel.ActiveWorkbook Is Nothing Then oExcel.Workbooks.Add()
        WSCnt = oExcel.ActiveWorkbook.Worksheets.Count
        sheet = oExcel.ActiveWorkbook.ActiveSheet
        SCnt = sheet.Index
        TMIP1 = CreateObject("ExcelTMIP1.Application")
        RC = TMIP1.SetDlgTitle(1)
        If RC >= 0 Then
            RC = TMIP1.SetInpTMDic(GBorB5)
            If RC >= 0 Then
                RC = TMIP1.SetInpTMRng()
                TMCount = 1
                RCnt = 1
                RC = 0
                ' From here on, errors no longer jump to Err. A failing step is skipped and the
                ' loop continues, except a fetch: RC is set to -1 first, so a fetch that raises ends
                ' the loop.
                On Error Resume Next
                ' The loop repeats only while the last call returned 0. Any other result ends it,
                ' not just -99999.
                Do While RC = 0
                    RC = -1
                    RC = TMIP1.GetTMStrFC(0, TMCount)
                    If (RC < 0) Then
                        If (RC = -99999) Then
                            Exit Do
                        End If
                    Else
                        sheet.Cells(RCnt, 1).Font.Name = regDataNew.szSJISFont
                        ' Each string reaches its cell by pasting the clipboard, which is why the
                        ' clipboard is erased at the end.
                        sheet.Cells(RCnt, 1).PasteSpecial()
                        RC = -1
                        RC = TMIP1.GetTMStrFC(1, TMCount)
                        If (RC < 0) Then
                            If (RC = -99999) Then
                                Exit Do
                            End If
                        Else
                            If GBorB5 = 0 Then
                                sheet.Cells(RCnt, 2).Font.Name = regDataNew.szGBFont
                            Else
                                sheet.Cells(RCnt, 2).Font.Name = regDataNew.szBIG5Font
                            End If
                            sheet.Cells(RCnt, 2).PasteSpecial()
                            ' TMCount counts pairs over the whole import. RCnt is the row
                            ' on the current sheet and restarts at 1, so pair 65,537 lands in row
                            ' 1 of the next sheet.
                            TMCount = TMCount + 1
                            RCnt = RCnt + 1
                            If RCnt > 65536 Then
                                sheet.Columns.EntireColumn("A:B").AutoFit()
                                SCnt = SCnt + 1
                                ' When there is no sheet beyond the current one, a new sheet is
                                ' appended after the last.
                                If SCnt > WSCnt Then
                                    oExcel.ActiveWorkbook.Worksheets.Add(, oExcel.ActiveWorkbook.Worksheets(oExcel.ActiveWorkbook.Worksheets.Count))
                                End If
                                sheet = oExcel.ActiveWorkbook.Worksheets(SCnt)
                                CType(sheet, Excel._Worksheet).Activate()
                                RCnt = 1
                            End If
                        End If
                    End If
                Loop
                sheet.Columns.EntireColumn("A:B").AutoFit()
            End If
        End If
' Reached on both an error and a normal finish; TMIP1 is still Nothing when the server could not be
' created.
Err:
        If Not TMIP1 Is Nothing Then
            TMIP1.ClipboardErase()
            TMIP1.ExitDicProcess()
        End If
        TMIP1 = Nothing
    End Sub
End Module
