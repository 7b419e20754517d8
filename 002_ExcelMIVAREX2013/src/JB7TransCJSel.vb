' Translates the current Excel selection cell by cell through the clipboard, and supplies
' CanTranslate, which the book translation also calls before each sheet. Handler sets the
' MutexTrans state and calls JSWordAppInitial. It then either hands the selection to
' TransJESelWithHiddenSheet or, after the optional alert, checks CanTranslate and runs
' JESelTransOnly. CanTranslate reads gstrTransMode and regDataNew.bSelToClipboard to decide
' whether a protected sheet may be used. JSWordClose and the MutexTrans "Get" call run at the end
' of Handler on every path.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module JB7TransCJSel
    Public Sub Handler()

        Dim assertDlg As COMJB7_AssertDialog
        Dim completeDlg As COMJB7_CompleteDialog
        Dim RetVal As Long

        '画面表示設定
        completeDlg = New COMJB7_CompleteDialog
        assertDlg = New COMJB7_AssertDialog

        ' With Resume Next a failing statement is skipped, so the closing calls after BADEXIT
        ' still run.
        On Error Resume Next

        RetVal = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)

        JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 2)

        gstrTransMode = "Sel"

        ' The alert dialog must clear this flag; if it stays True, translation is skipped but the
        ' cleanup still runs.
        gbCanceled = True

        If regDataNew.bSelToClipboard Then
            ' The completion dialog appears only when the clipboard path returns 0.
            If TransJESelWithHiddenSheet() = 0 Then
                If regDataNew.bDisplayCompleteMessage Then
                    completeDlg.ShowDialog()
                End If
            End If
        Else
            If regDataNew.bDisplayAlert Then
                assertDlg.ShowDialog()
                If gbCanceled = True Then
                    GoTo BADEXIT
                End If
            End If

            '選択の翻訳
            If CanTranslate() Then
                JESelTransOnly()
            End If

        End If

BADEXIT:

        JSWordClose(L_Select(regDataNew.nCJJC_Sel))

        RetVal = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

    End Sub
    ''' <summary>
    ''' Returns False with a message when no workbook is open or the sheet is protected, and without
    ''' a message when no selection range can be read or the active sheet is hidden.
    ''' </summary>
    Public Function CanTranslate() As Boolean

        '翻訳できる状態かチェックする
        If oExcel.Workbooks.Count = 0 Then
            MsgBox("翻訳するシートがありません。", MsgBoxStyle.Critical, "アドイン翻訳")
            CanTranslate = False
            Exit Function
        End If

        Dim oSelectRange As Excel.Range         '選択された領域
        Dim oSheetNew As Excel.Worksheet        '新規作成するシート

        '選択されているセルがあることを確認
        Try
            oSelectRange = CType(oExcel.Selection(), Excel.Range)
        Catch ex As Exception
            CanTranslate = False
            Exit Function
        End Try
        'アクティブシートが保護されていない（アクティブシートがプロテクトされていることを確認）
        oSheetNew = CType(oExcel.ActiveSheet(), Excel.Worksheet)

        If oSheetNew.Visible = Excel.XlSheetVisibility.xlSheetHidden Or oSheetNew.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden Then
            CanTranslate = False
            Exit Function
        ElseIf oExcel.ActiveSheet.ProtectContents = True And (Not regDataNew.bSelToClipboard Or gstrTransMode <> "Sel") Then
            MsgBox("シートが保護されているため翻訳できません。", MsgBoxStyle.Critical, "アドイン翻訳")
            CanTranslate = False
            Exit Function
        End If

        '選択されているセルの取得
        oSelectRange = CType(oExcel.Selection(), Excel.Range)

        CanTranslate = True

    End Function

    Public Function JESelTransOnly() As Integer

        Dim oSheet As Excel.Worksheet
        Dim completeDlg As COMJB7_CompleteDialog
        Dim dlg As New COMJB7_TransKeikaDlg
        Dim oSelectRange As Excel.Range
        Dim oRange As Excel.Range

        Dim strW As String                      '翻訳後のデータを一時的に格納するための変数
        Dim strS As String                      '翻訳"する"データを一時的に格納するための変数
        Dim iRet As Long                        'API戻り値
        Dim i As Integer
        Dim RetVal As Long
        Dim sCurRow As Long
        Dim RangeFlg As Boolean


        completeDlg = New COMJB7_CompleteDialog

        oSheet = CType(oExcel.ActiveSheet(), Excel.Worksheet)

        oSelectRange = CType(oExcel.Selection(), Excel.Range)

        ' Work is capped at 10000 cells: A1:Z400 is 26 x 400 = 10400 cells and is refused with -1,
        ' while every other run returns 0.
        If oSelectRange.Cells.Count > 10000 Then
            MsgBox("選択された範囲が大きすぎます。（最大10000セル）", MsgBoxStyle.OkOnly, "アドイン翻訳")
            Return -1
        End If

        RangeFlg = False

        '選択されている最終セルを調べる
        sCurRow = oSelectRange.Count


        dlg.Show()

        ' The clipboard is erased once before the loop; each cell's Copy then refills it.
        strS = JSWordClipErase()

        '****************************************************
        '*  翻訳開始
        '****************************************************

        '選択範囲を1セルずつ取り出し
        Try
            For Each oRange In oSelectRange
                ' An error in one cell is swallowed and the loop goes on with the next cell;
                ' errors from the enumeration itself reach the outer handler, which shows the
                ' message.
                Try
                    'テキストボックス値の更新
                    oRange.Show()
                    ' 中断ボタンのクリックチェック
                    System.Windows.Forms.Application.DoEvents()
                    ' Cancel ends the loop, but the dialog is still closed and 0 is returned.
                    If dlg.bSelTransFlag Then
                        Exit For
                    End If
                    '非表示領域を除外する
                    If oExcel.Rows(oRange.Row).EntireRow.Hidden = False And oExcel.Columns(oRange.Column).EntireColumn.Hidden = False Then
                        If oRange.Text <> "" And IsNumeric(oRange.Value) = False Then
                            'クリップボードの初期化
                            'シート名および位置情報の退避

                            '現在カーソルが置かれているセルのコピー
                            RetVal = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                            oRange.Copy()
                            'クリップボードにあるデータを翻訳する
                            iRet = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                            If iRet > 0 Then

                                Try
                                    'クリップボードのデータを取り出し
                                    strW = My.Computer.Clipboard.GetText()
                                    For i = 1 To Len(strW)
                                        '改行はスペースに変換
                                        If Asc(Mid(strW, i, 1)) = 13 Or Asc(Mid(strW, i, 1)) = 10 Then
                                            Mid(strW, i, 1) = " "
                                        End If
                                    Next
                                    '該当セルへデータを貼付
                                    If regDataNew.bSelToClipboard Then
                                        ' In this branch the font is set before the value; the
                                        ' other branch keeps the cell's existing font.
                                        oRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                        oRange.Value = strW
                                    Else
                                        oRange.Value = strW
                                    End If

                                    'クリップボードのクリア
                                    My.Computer.Clipboard.Clear()
                                Catch ex As Exception
                                End Try
                            Else
                                ' A translation result of zero or less stops all remaining cells.
                                Exit For
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next oRange
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Excel アドイン")
        End Try

        dlg.Atoshimatu()

        JESelTransOnly = 0

    End Function

End Module
