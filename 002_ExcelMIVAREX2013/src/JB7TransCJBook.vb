' Translates every sheet of the active Excel workbook through the clipboard, cell by cell, then
' runs the shape, text-effect and header/footer passes on each sheet. Handler picks the target
' workbook, which is either the active one or a new copy of all its sheets. It counts the used
' cells of translatable sheets into iProgressEnd, then calls JESelTransBook once per sheet.
' JESelTransBook reports progress to a modeless dialog or, when bBatch is set, by posting messages
' to p_hWnd. It adds each finished sheet's count to iProgressPast, so positions keep rising across
' sheets. A "Set"/"Get" pair of MutexTrans state calls brackets the work, and every exit after the
' "Set" makes the matching "Get" call.
Imports Microsoft.Office.Interop.Excel.Constants
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Excel = Microsoft.Office.Interop.Excel

Module JB7TransCJBook

    '以下ブックの翻訳
    Const WM_USER As UInt64 = &H400UL
    ''' <summary>
    ''' Private window message number: &amp;H400 (1024) plus 30 gives 1054; the wParam sent with it
    ''' says whether lParam is the progress maximum (1) or the current position (2).
    ''' </summary>
    Const WM_OFFICE_MESS As UInt64 = WM_USER + 30

    Const OFF_MESS_PROGRESS_MAX As Long = 1
    Const OFF_MESS_PROGRESS_POS As Long = 2
    ''' <summary>
    ''' iProgressEnd is the used-cell total over all translatable sheets; iProgressPast is the count
    ''' already processed on earlier sheets; Handler resets both and JESelTransBook reads and
    ''' advances iProgressPast.
    ''' </summary>
    Dim iProgressPast, iProgressEnd As Long

    Public bBatch As Boolean   'バッチ処理の場合True
    ''' <summary>
    ''' Read only in batch mode, as the PostMessage target for progress maximum and position.
    ''' </summary>
    Public p_hWnd As Long      'オフィスでのプログレスメッセージ表示先取得ハンドル
    ''' <summary>
    ''' Returns without translating when no workbook is open, when the active-sheet probe fails,
    ''' when copying to a new workbook fails, or when the alert dialog leaves gbCanceled True.
    ''' </summary>
    Public Sub Handler()

        Dim unsetflg As Long
        Dim oSheetNew As Excel.Worksheet
        Dim pSheet As Excel.Worksheet
        Dim i As Long
        Dim ResultNum As Long
        Dim oWb As Excel.Workbook
        Dim oWbOrg As Excel.Workbook
        Dim RetVal As Long
        Dim bRet As Boolean
        ' Index i holds the original visibility of sheet i, so the same value can be written back
        ' to both the copy and the original workbook.
        Dim intHideSheet(260) As Long
        Dim target_array(260) As String
        Dim source_array(260) As String
        Dim dlg As New COMJB7_TransKeikaDlg
        Dim assertDlg As COMJB7_AssertDialog

        assertDlg = New COMJB7_AssertDialog
        '一時シート削除
        Try
            ' DisplayAlerts is off so Delete does not ask for confirmation; when the temporary
            ' sheet does not exist, the exception is swallowed.
            oExcel.Application.DisplayAlerts = False
            oExcel.Worksheets("QuatevelSoftwareTemporarySheet").Visible = Excel.XlSheetVisibility.xlSheetHidden
            oExcel.Worksheets("QuatevelSoftwareTemporarySheet").Delete()
            oExcel.Application.DisplayAlerts = True
        Catch ex As Exception
        End Try

        gstrTransMode = "Book"

        If oExcel.Workbooks.Count = 0 Then
            MsgBox("翻訳するブックがありません。", MsgBoxStyle.Critical, "アドイン翻訳")
            Exit Sub
        End If

        'アクティブシート名取得
        'アクティブシートがないことを確認
        Try
            ' Adding a hidden sheet, reactivating the original and deleting the new one throws
            ' when there is no usable active sheet, so this probe aborts before the MutexTrans
            ' state is set.
            oExcel.Application.DisplayAlerts = False
            pSheet = oExcel.ActiveSheet()
            oSheetNew = oExcel.Worksheets.Add
            oSheetNew.Visible = Excel.XlSheetVisibility.xlSheetHidden
            pSheet.Activate()
            oSheetNew.Delete()
            oExcel.Application.DisplayAlerts = True
        Catch ex As Exception
            If oExcel.Application.DisplayAlerts = False Then
                oExcel.Application.DisplayAlerts = True
            End If
            MsgBox("ブック翻訳に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            Exit Sub
        End Try

        ' Starts True so the alert dialog must clear it for translation to go on; nothing else in
        ' this method resets it.
        gbCanceled = True

        ' Every later exit from this method makes the matching "Get" call with 0.
        ResultNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        If bBatch Then
            oWb = oExcel.ActiveWorkbook
        Else
            '新しいブックを生成する設定であるか
            If regDataNew.bCreateBook Then

                '新しいブックを生成
                Try
                    oWbOrg = oExcel.ActiveWorkbook
                    unsetflg = 1
                    oExcel.Application.ScreenUpdating = False
                    'いったん非表示のシートを全部表への表示状態にする
                    For i = 1 To oExcel.Worksheets.Count
                        pSheet = oExcel.Worksheets(i)
                        intHideSheet(i) = pSheet.Visible
                        pSheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
                    Next

                    ResultNum = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)

                    ' Copy with no destination puts the sheets into a new workbook that becomes
                    ' active, so oWb and every later ActiveWorkbook call refer to the copy and the
                    ' original keeps its cell contents.
                    oExcel.ActiveWorkbook.Worksheets.Copy()
                    oWb = oExcel.ActiveWorkbook
                    oWb.Activate()

                    'シートの表示/非表示を戻す
                    oWb = oExcel.ActiveWorkbook
                    For i = 1 To oExcel.Worksheets.Count
                        pSheet = oExcel.Worksheets(i)
                        pSheet.Visible = CType(intHideSheet(i), Excel.XlSheetVisibility)
                    Next i
                    For i = 1 To oExcel.Worksheets.Count
                        pSheet = oWbOrg.Worksheets(i)
                        pSheet.Visible = CType(intHideSheet(i), Excel.XlSheetVisibility)
                    Next i

                    oExcel.Application.ScreenUpdating = True
                Catch ex As Exception
                    If oExcel.Application.ScreenUpdating = False Then
                        oExcel.Application.ScreenUpdating = True
                    End If
                    MsgBox("ブック翻訳に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
                    RetVal = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
                    Exit Sub
                End Try
            ElseIf regDataNew.bDisplayAlert Then
                assertDlg.ShowDialog()
                If gbCanceled = True Then
                    RetVal = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
                    Exit Sub
                End If
                oWb = oExcel.ActiveWorkbook
            Else
                oWb = oExcel.ActiveWorkbook
            End If
        End If

        iProgressPast = 0
        iProgressEnd = 0

        '翻訳対象セルを数える(最終セルまで）
        For i = 1 To oExcel.ActiveWorkbook.Sheets.Count
            Try
                ' The first pass only counts: each sheet passing CanTranslate adds its UsedRange
                ' cell count, so sheets with 50 and 30 used cells give iProgressEnd 80; a sheet
                ' that throws is skipped.
                oSheetNew = oExcel.ActiveWorkbook.Sheets.Item(i)
                oSheetNew.Activate()
                ' Selecting all cells makes Selection a Range, which CanTranslate casts.
                oSheetNew.Cells.Select()
                If CanTranslate() Then
                    iProgressEnd += oSheetNew.UsedRange.Count
                End If
            Catch ex As Exception

            End Try
        Next


        If bBatch = False Then
            dlg.Show()
        Else
            ' Batch mode sends the total as the progress maximum; interactive mode shows the
            ' dialog instead.
            RetVal = PostMessage(p_hWnd, WM_OFFICE_MESS, OFF_MESS_PROGRESS_MAX, iProgressEnd)
        End If

        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 2)

        Dim save_sheet As String = ""

        ' The second pass uses the same sheet order as the count, so positions posted by
        ' JESelTransBook run from 1 up to iProgressEnd.
        For i = 1 To oExcel.ActiveWorkbook.Sheets.Count
            Try
                oSheetNew = oExcel.ActiveWorkbook.Sheets.Item(i)
                ' The first sheet is remembered so it can be reactivated after the loop.
                If save_sheet = "" Then
                    save_sheet = oSheetNew.Name
                End If
                oSheetNew.Activate()
                oSheetNew.Cells.Select()
                If CanTranslate() Then
                    ResultNum = JESelTransBook(dlg)
                    ' カーソル移動（現在ｼｰﾄの一番左上に戻す）
                    oExcel.ActiveSheet.Range(" A1").Select()
                    ' Only -1, from the cancel button, stops the remaining sheets; a return of 0,
                    ' including the batch STOP case, moves on to the next sheet.
                    If ResultNum <> -1 Then
                    Else
                        Exit For
                    End If
                Else
                    ' カーソル移動（現在ｼｰﾄの一番左上に戻す）
                    oExcel.ActiveSheet.Range("A1").Select()
                End If

                ' A False from any of these passes ends the sheet loop, while an exception in any
                ' step skips only the current sheet.
                bRet = TransAutoShape(oSheetNew)
                If bRet = False Then Exit For
                bRet = TransTextEffect(oSheetNew)
                If bRet = False Then Exit For
                bRet = TransHeaderFooter(oSheetNew)
                If bRet = False Then Exit For
            Catch ex As Exception

            End Try
        Next

        If save_sheet <> "" Then
            oExcel.Worksheets(save_sheet).Activate()
        End If

        JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        RetVal = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

        If bBatch = False Then
            dlg.Atoshimatu()
        End If

        ' The completion message is skipped in batch mode and after a cancel.
        If bBatch = False AndAlso ResultNum <> -1 Then
            oExcel.Application.WindowState = Excel.XlWindowState.xlNormal
            MsgBox("ブック翻訳が終了しました。", MsgBoxStyle.Information, "アドイン翻訳")
        End If

        Exit Sub

    End Sub
    ''****************************************************************
    ''   機能：ブック内全Sheet（表示されているSheetのみ）の
    ''         選択された範囲を翻訳する
    ''   戻値：0       正常終了
    ''         -1      中断
    ''   引数：TKDlg   翻訳経過ダイアログ
    ''   備考：なし
    ''****************************************************************
    Public Function JESelTransBook(ByVal TKDlg As COMJB7_TransKeikaDlg) As Long
        Dim oSheet As Excel.Worksheet           'カーソルが乗っているシート
        Dim oSelectRange As Excel.Range         '選択された領域
        Dim oRange As Excel.Range               '選択された領域
        Dim i As Integer                        'カウント変数
        Dim iRet As Long                        'API戻り値
        Dim strW As String                      '翻訳後のデータを一時的に格納するための変数
        Dim strS As String                      '翻訳"する"データを一時的に格納するための変数
        Dim nLastNum As Long
        Dim RetVal As Long
        Dim strscript As String = ""
        Dim prgshow As Long
        Dim iProgressCur As Long

        On Error GoTo BADEXIT

        ' Works on the whole UsedRange of the active sheet, whatever the selection; any runtime
        ' error jumps to BADEXIT and the function returns its default 0.
        oSheet = oExcel.ActiveSheet()

        oSelectRange = oSheet.UsedRange
        prgshow = 1
        nLastNum = oSelectRange.Count
        iProgressCur = 0
        For Each oRange In oSelectRange
            ' Every visited cell is counted, including skipped ones, so the count matches the
            ' UsedRange count Handler added to iProgressEnd.
            iProgressCur += 1
            If bBatch = False Then
                'テキストボックス値の更新
                oRange.Show()
                ' 中断ボタンのクリックチェック
                System.Windows.Forms.Application.DoEvents()
                If TKDlg.bSelTransFlag Then
                    Return -1
                End If
            Else
                ' A "STOP" value ends this sheet with a return value of 0.
                RetVal = JL4RegReadString("FileTransGoSetting", strscript, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                If strscript = "STOP" Then
                    Exit Function
                End If
                ' The position is cumulative: with 50 cells on the first sheet, the third cell of
                ' the second sheet posts 53.
                RetVal = PostMessage(p_hWnd, WM_OFFICE_MESS, OFF_MESS_PROGRESS_POS, iProgressPast + iProgressCur)
            End If

            '非表示領域を除外する
            If oExcel.Rows(oRange.Row).EntireRow.Hidden = False And oExcel.Columns(oRange.Column).EntireColumn.Hidden = False Then
                ' Cells that are empty or numeric keep their content.
                If oRange.Text <> "" And IsNumeric(oRange.Value) = False Then
                    'クリップボードの初期化
                    'シート名および位置情報の退避
                    strS = JSWordClipErase()

                    '現在カーソルが置かれているセルのコピー
                    oRange.Copy()
                    'クリップボードにあるデータを翻訳する
                    iRet = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    ' A result of zero or less ends this sheet with return value 0, so Handler
                    ' goes on to the next sheet.
                    If iRet > 0 Then
                        'クリップボードのデータを取り出し
                        strW = My.Computer.Clipboard.GetText()
                        ' CR and LF are both replaced, so "a" CR LF "b" becomes "a", two spaces, "b"
                        ' with the same length.
                        For i = 1 To Len(strW)
                            '改行はスペースに変換
                            If Asc(Mid(strW, i, 1)) = 13 Or Asc(Mid(strW, i, 1)) = 10 Then
                                Mid(strW, i, 1) = " "
                            End If
                        Next

                        ' Writing Value replaces any formula in the cell with the translated text.
                        oRange.Value = strW
                        oRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                        'クリップボードのクリア
                        My.Computer.Clipboard.Clear()
                    Else
                        Exit Function
                    End If
                End If
            End If
        Next oRange
        ' Reached only when every cell was visited; the early exits leave iProgressPast unchanged.
        iProgressPast += iProgressCur

        JESelTransBook = 0

BADEXIT:
    End Function
End Module
