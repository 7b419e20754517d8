' Translates the active Word document in place. Main prepares the engine and view options, then
' processes body paragraphs, tables, floating shapes, SmartArt and charts in inline shapes, and
' headers and footers. It then refreshes tables of contents and indexes and restores what it
' changed. Each text piece takes the same clipboard round trip: copy the source, call
' JSWordClipTransClip, read the cleaned result with ATResTextEdit, and paste it back with a new
' language and font. Module fields carry shared state: NowPostion for progress, bBatch, p_hWnd and
' Go_Or_Stop for batch control, and the FE arrays that ATFECStartEnd fills for ATOneParagraphProc.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Partial Module COMJB7_AllTrans

    ' -- COMJB6_AllTrans.bas -- 全文翻訳実行処理 -----------------------------------------------------
    '
    '   機        能:  現在開いている翻訳対象環境の全文翻訳実行処理  
    '   機能識別No.  :   ***
    '   特記事項     :   ***
    '
    '   履        歴:   2014.02.02  Ver1.00  -- copy from Mivarex
    '
    '-------------------------------------------------------------------------------

    ' --- VBA申告(使用する関数, 定数, 変数等) ----------------------------------------

    '------ API定数 ------
    Private Const HKEY_CURRENT_USER As Long = &H80000001
    '------ API関数 ------
    Declare Auto Function PostMessage _
        Lib "user32" Alias "PostMessageA" _
       (ByVal hwnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByVal LParam As IntPtr) As Long

    '--- 定数 ---------------------------------------------------------------------
    'Windowsメッセージ
    Private Const WM_USER As Integer = &H400
    'メッセージの定数
    Private Const OFF_MESS_PROGRESS_MAX As Integer = 1
    ''' <summary>
    ''' Both message codes travel in wParam of a WM_USER + 30 post to the batch caller.
    ''' OFF_MESS_PROGRESS_MAX carries the total unit count in lParam once, before the body loop.
    ''' OFF_MESS_PROGRESS_POS carries the running NowPostion at each checkpoint afterwards.
    ''' </summary>
    Private Const OFF_MESS_PROGRESS_POS As Integer = 2

    '--- 変数 ---------------------------------------------------------------------

    Private iProgressPast As Long   'プログレスバー前回値
    Private iProgressEnd As Long    'プログレスバー終了値
    ''' <summary>
    ''' When True, no dialog is shown or polled. Cancellation comes from the registry value read
    ''' into Go_Or_Stop, and progress is posted to p_hWnd. When False, the progress dialog is shown
    ''' and its bSelTransFlag is checked after pumping messages.
    ''' </summary>
    Public bBatch As Boolean   'バッチ処理中フラグ　false:通常徐理　True:バッチ処理
    ''' <summary>
    ''' Nothing in this module assigns this handle, so a batch caller has to set it before Main
    ''' runs. Every PostMessage call in the module targets it.
    ''' </summary>
    Public p_hWnd As Long    'バッチ処理呼び出し元ｗｈｎｄ

    ''' <summary>
    ''' Running progress position shared by Main, TransTables and TransShapes. It grows by one per
    ''' body paragraph, per table and per top-level floating shape. The chart, SmartArt and
    ''' text-frame loops only re-post the current value.
    ''' </summary>
    Dim NowPostion As Long
    ''' <summary>
    ''' Filled by JL4RegReadString at each batch checkpoint from the FileTransGoSetting value under
    ''' the current user's registry. The text STOP ends the run at that checkpoint; any other text
    ''' lets it continue.
    ''' </summary>
    Dim Go_Or_Stop As String
    Dim Response As Long

    Private strGenbunFullName As Object
    Private nEncode As Object
    Private strSaveName As String

    Private DocOld As Word.Document
    Private DocNew As Word.Document

    '------ チャート対応 ------
    Private FNPos(100) As Long
    ''' <summary>
    ''' Kind of each note reference found in the current range, stored per slot in document order: 1
    ''' for a footnote, 2 for an endnote, 3 for a comment. Slots run from 1 to FENCountX, which is
    ''' capped at 100 so every index fits these arrays.
    ''' </summary>
    Private FESel(100) As Int32
    ''' <summary>
    ''' Start position of each slot's reference mark. ATOneParagraphProc uses it both as the split
    ''' point between body pieces and to decide whether two references are adjacent.
    ''' </summary>
    Private FENPos(100) As Long
    ''' <summary>
    ''' End position of each slot's reference mark. Only the last slot's value is read: it is
    ''' compared with the range end.
    ''' </summary>
    Private FENEPos(100) As Long
    ''' <summary>
    ''' Index of the slot's note within its own Footnotes, Endnotes or Comments collection of the
    ''' range. The note body is reached through this index.
    ''' </summary>
    Private FENIndex(100) As Long
    ''' <summary>
    ''' Per-slot decision for the body text after the reference: 1 means that piece is translated, 0
    ''' means there is no piece to translate.
    ''' </summary>
    Private FEJudg(100) As Int32


    ''' <summary>
    ''' Busy-waits for WaitTime milliseconds while pumping messages, so Word and the progress dialog
    ''' keep responding. Timer counts seconds since midnight, so a reading below the start means the
    ''' clock wrapped, and one day in milliseconds is added. Example: a start of 86399900 and a
    ''' reading of 50 give 50 + 86400000 - 86399900 = 150 ms elapsed.
    ''' </summary>
    Private Sub Wait(ByVal WaitTime As Integer)
        Dim StartTime As Integer
        Dim LoopTime As Integer
        Dim Differences As Integer

        StartTime = DateAndTime.Timer * 1000
        Do
            LoopTime = DateAndTime.Timer * 1000
            If StartTime > LoopTime Then
                LoopTime = LoopTime + 24 * 3600 * 1000
            End If
            Differences = LoopTime - StartTime
            System.Windows.Forms.Application.DoEvents()
        Loop Until Differences >= WaitTime
    End Sub

    ''' <summary>
    ''' Entry point for a full translation. Body paragraphs, tables, floating shapes, SmartArt,
    ''' charts and headers/footers are handled in that fixed order. A cancellation or failure in
    ''' most steps jumps to AllTransTrans_End, which still closes the engine and restores settings.
    ''' An exception takes the shorter restore in the Catch block. Every route then reaches
    ''' AllTransEndProc for the final JSWordKjdllState call and the release of the dialog
    ''' references.
    ''' </summary>
    Sub Main()
        Dim nRtnCode As Boolean

        Dim dlgAsset As New COMJB7_AssertDialog()
        Dim dlgTransKeika As COMJB7_TransKeikaDlg = New COMJB7_TransKeikaDlg()
        Dim dlgComp As New COMJB7_CompleteDialog

        Dim wkTrans As Long
        Dim strF_Pos As String
        Dim strParaName As String
        Dim MyStyle As Word.Style
        Dim i As Long
        Dim j As Long
        Dim p As Long
        Dim BodyTxtHalf As Boolean
        Dim nProc As Long       '2008.03.07 Add
        Dim nTemp As Long
        Dim lngParaCount As Long
        Dim nIndex As Long
        Dim nRtn As Int32            '2009.12.10

        Dim ObjectType As Object
        Dim ObjectInTable As Object
        Dim nDocTableCount As Long
        Dim nDocShapesCount As Long

        Dim sSaveName As String

        Dim bReplaceSelection As Boolean
        Dim bOldShowAll As Boolean
        Dim bOldShowFieldCodes As Boolean

        Try
            ' The MutexTrans Set call comes before anything else. The matching Get call at
            ' AllTransEndProc is reached on every exit, including the early exits for a cancelled
            ' confirmation or an empty Documents collection.
            nProc = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)
            JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 1)

            ' The confirmation dialog appears only in interactive mode, and only when no clone is
            ' requested and alerts are enabled. If gbCanceled is True afterwards, no translation
            ' is done and the run goes straight to AllTransEndProc.
            If bBatch = False Then
                'アサートダイアログ 2009.10.20
                If Not regDataNew.bCreateBook Then
                    If regDataNew.bDisplayAlert Then
                        dlgAsset.ShowDialog()
                        If gbCanceled Then GoTo AllTransEndProc
                    End If
                End If
            End If


            ' With no open document, the routine beeps and releases the engine before any view
            ' setting or option is changed.
            If oWord.Documents.Count = 0 Then
                Beep()
                GoTo AllTransEndProc
            End If

            ' In interactive mode with bCreateBook, CreateFileClone runs before any view setting
            ' is touched. A False result ends the run there. All later steps work on
            ' oWord.ActiveDocument.
            If bBatch = False Then
                '現在、開いている文書(fileOpen)を開発(新しいBooks2007起動クローン作成 2009.10.20)
                If regDataNew.bCreateBook Then
                    sSaveName = oWord.ActiveDocument.FullName
                    If Not CreateFileClone() Then
                        GoTo AllTransEndProc
                    End If
                    strF_Pos = oWord.ActiveDocument.Name
                End If
            End If


            ' The view type is kept in ObjectType and restored after translation; print view is
            ' forced for the whole run.
            ObjectType = oWord.ActiveWindow.View.Type
            oWord.ActiveWindow.View.Type = Word.WdViewType.wdPrintView

            'DBM選択用 2008.09.09
            bReplaceSelection = False

            ' Each of these option blocks sets its flag only when this routine is the one that
            ' switched the setting on. The restores at the end can then turn off just what was
            ' turned on here. With ReplaceSelection on, a paste into a selection replaces the
            ' selected text.
            If oWord.Options.ReplaceSelection = False Then
                oWord.Options.ReplaceSelection = True
                bReplaceSelection = True
            End If

            bOldShowAll = False

            ' ShowAll is forced on so hidden text and formatting marks are visible while ranges
            ' are measured. The paragraph loop switches it on again if it has been turned off in
            ' between.
            If oWord.ActiveDocument.ActiveWindow.View.ShowAll = False Then
                oWord.ActiveDocument.ActiveWindow.View.ShowAll = True
                bOldShowAll = True
            End If

            bOldShowFieldCodes = False
            ' ShowFieldCodes is handled the same way. Its restore also checks that it is still on.
            If oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = False Then
                oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = True
                bOldShowFieldCodes = True
            End If

            ' Tracked changes are hidden for the rest of the run. No flag is kept for this
            ' setting.
            oWord.ActiveDocument.ShowRevisions = False

            ' These counts, taken before any change, make up the progress maximum. Example: 40
            ' paragraphs, 2 tables and 3 floating shapes give a maximum of 45.
            lngParaCount = oWord.ActiveDocument.Paragraphs.Count
            nDocTableCount = oWord.ActiveDocument.Tables.Count
            nDocShapesCount = oWord.ActiveDocument.Shapes.Count

            ' Interactive runs show the progress dialog without blocking; batch runs tell the
            ' caller the maximum instead.
            If bBatch = False Then
                dlgTransKeika.Show()
            Else
                Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_MAX, lngParaCount + nDocTableCount + nDocShapesCount)
            End If

            '파라그라프에 대한 번역처리 시작
            j = 0   'パラグラフループ
            NowPostion = 0

            ' j is the 1-based paragraph index. lngParaCount is read again at the bottom of every
            ' pass, because a paste or a shape deletion can change the number of paragraphs. The
            ' loop therefore follows the document's current length, not the count taken at the
            ' start.
            While j < lngParaCount      'パラグラフループ 2011.09.30

                j = j + 1
                NowPostion = NowPostion + 1

                ' Cancellation checkpoint, once per paragraph. Batch mode reads the stop value and
                ' otherwise posts the new position. Interactive mode pumps messages so a click in
                ' the dialog can set bSelTransFlag before it is tested.
                If bBatch = True Then
                    nRtnCode = JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                    If Go_Or_Stop = "STOP" Then
                        GoTo AllTransTrans_End
                    Else
                        Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                    End If
                Else
                    System.Windows.Forms.Application.DoEvents()

                    ' 2005年10月21日 Add 中止 ------------------>>>>
                    If dlgTransKeika.bSelTransFlag = True Then
                        GoTo AllTransTrans_End
                    End If
                    ' 2005年10月21日 Add <<<<------------------
                End If

                MyStyle = oWord.ActiveDocument.Paragraphs(CInt(j)).Range.Style

                ' If a paragraph's style name cannot be read, the paragraph is skipped
                ' untranslated rather than ending the run.
                Try
                    strParaName = MyStyle.NameLocal
                Catch ex As Exception
                    GoTo AllTransNext7
                End Try

                'Code 見出しは適用いたしません。
                If Len(strParaName) >= 4 Then
                    strF_Pos = Left(strParaName, 4)
                    If strF_Pos = "Code" Then
                        GoTo AllTransNext7
                    End If
                ElseIf Len(strParaName) >= 2 Then
                    strF_Pos = Left(strParaName, 2)
                    If strF_Pos = "索引" Or strF_Pos = "目次" Then
                        GoTo AllTransNext7
                    End If
                End If

                ' BodyTxtHalf becomes True only when the paragraph holds at least one inline
                ' picture. Other inline shape types leave it False.
                BodyTxtHalf = False

                Dim lngInlineShapeCount As Int32 = oWord.ActiveDocument.Paragraphs(j).Range.InlineShapes.Count

                For p = 1 To lngInlineShapeCount
                    If oWord.ActiveDocument.Paragraphs(j).Range.InlineShapes(p).Type = WdInlineShapeType.wdInlineShapePicture Then
                        BodyTxtHalf = True
                        Exit For
                    End If
                Next p

                '2008.03.17 Picture以外にシェイプが存在したときは翻訳可能
                ' 2008.03.12 Add 20080312 パラグラフの最終文字が全角スペース、半角スペース、タブの3つでない場合のフラグ ↓

                Dim BodyTxtSpaceTSC As Boolean
                Dim nAscCode As Int32

                ' For a paragraph with a picture, BodyTxtSpaceTSC stays True only if every
                ' character that is not an inline shape is one of the five tested codes. Such a
                ' paragraph holds only pictures and blank characters, and it is not sent for
                ' translation. The scan runs from the last character backward and stops at the
                ' first character outside that set.
                If BodyTxtHalf = True Then
                    BodyTxtSpaceTSC = True
                    For p = oWord.ActiveDocument.Paragraphs(j).Range.Characters.Count To 1 Step -1
                        nAscCode = Asc(oWord.ActiveDocument.Paragraphs(j).Range.Characters(p).Text)

                        ' Characters that are themselves inline shapes are passed over, so only
                        ' the text around the pictures decides.
                        If oWord.ActiveDocument.Paragraphs(j).Range.Characters(p).InlineShapes.Count <= 0 Then
                            If Not (nAscCode = &H9 Or nAscCode = &HB Or nAscCode = &HD Or nAscCode = &H20 Or nAscCode = -32448) Then
                                BodyTxtSpaceTSC = False
                                Exit For
                            End If
                        End If

                    Next
                Else
                    BodyTxtSpaceTSC = False
                End If

                ' 2008.03.12 Add 20080312 パラグラフの最終文字が全角スペース、半角スペース、タブの3つでない場合のフラグ ↑

                '原文をすべて削除するも ※※2007/08/27
                If regDataNew.bFENotes And BodyTxtSpaceTSC = False And lngInlineShapeCount >= 1 Then
                    For nIndex = lngInlineShapeCount To 1 Step -1
                        oWord.ActiveDocument.Paragraphs(j).Range.InlineShapes(nIndex).Delete()
                    Next nIndex
                    lngInlineShapeCount = 0
                    BodyTxtHalf = False
                End If

                ' Paragraphs inside tables are left for TransTables, which visits every cell
                ' paragraph after this loop. Paragraphs made only of pictures and blanks are
                ' skipped as well.
                ObjectInTable = oWord.ActiveDocument.Paragraphs(CInt(j)).Range.Information(WdInformation.wdWithInTable)
                'DBM選択用 2008.09.09
                If oWord.ActiveDocument.ActiveWindow.View.ShowAll = False Then
                    oWord.ActiveDocument.ActiveWindow.View.ShowAll = True
                End If

                If (Not ObjectInTable) And Not BodyTxtSpaceTSC Then
                    ' 2008.03.12 Chg 20080312 パラグラフの最終文字が全角スペース、半角スペース、タブの3つでない時は翻訳可能とする
                    If Not ATOneParagraphProc(oWord.ActiveDocument.Paragraphs(CInt(j)), j, lngInlineShapeCount, i, BodyTxtHalf, False, False, False) Then
                        GoTo AllTransTrans_End
                    End If
                End If
AllTransNext7:
                ' Read again because the work on this paragraph can change the document's
                ' paragraph count.
                lngParaCount = oWord.ActiveDocument.Paragraphs.Count

            End While       'パラグラフループ 2011.09.30

            ' Only tables are handled in this step. Table-cell paragraphs, skipped by the body
            ' loop, go through TransTables with IsTable set, and a cancellation there skips the
            ' remaining steps.
            If oWord.ActiveDocument.Tables.Count > 0 Then
                If Not TransTables(oWord.ActiveDocument, dlgTransKeika) Then
                    GoTo AllTransTrans_End
                End If
            End If

            ' Each Wait(500) gives Word half a second of message pumping between steps. These
            ' pauses also account for much of the run's fixed duration.
            Wait(500)
            ' Floating shapes are processed after the body text and tables; a False result from
            ' TransShapes skips SmartArt, charts and headers/footers.
            If oWord.ActiveDocument.Shapes.Count > 0 Then
                If Not TransShapes(oWord.ActiveDocument.Shapes, dlgTransKeika) Then
                    GoTo AllTransTrans_End
                End If
            End If

            Wait(500)
            'AutoShapeの中のチャートとSmartArtとWordArt 2013.04.30
            If oWord.ActiveDocument.InlineShapes.Count > 0 Then
                ' The SmartArt pass is called as a statement, so a cancellation inside it still
                ' lets the chart and header/footer steps run.
                Call TransAutoShape_SmartArt(oWord.ActiveDocument.InlineShapes, dlgTransKeika)
            End If

            Wait(500)
            'AutoShapeの中のチャートとSmartArtとWordArt 2013.04.30
            If oWord.ActiveDocument.InlineShapes.Count > 0 Then
                ' Charts in inline shapes come after SmartArt. A cancellation here skips the
                ' header/footer step.
                If Not TransAutoShape_Chart(oWord.ActiveDocument.InlineShapes, dlgTransKeika) Then
                    GoTo AllTransTrans_End
                End If
            End If

            Wait(500)
            ' Headers and footers come last. Their result is stored but does not change what
            ' follows.
            nRtn = TransHeaderFooter(dlgTransKeika)
            Wait(500)
' Normal completion and every cancellation arrive here. The engine is closed first. Tables of
' contents and indexes are then updated so they show the translated headings and entries, and the
' settings changed at the start are restored.
AllTransTrans_End:
            wkTrans = JSWordClose(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel))

            Wait(500)
            ' 2018/10/10 目次更新追加
            nTemp = oWord.ActiveDocument.TablesOfContents.Count
            ' TablesOfContents and Indexes are 1-based Word collections; nTemp is 0 when the
            ' document has none, and the loop is skipped.
            If nTemp >= 1 Then
                For i = 1 To nTemp
                    oWord.ActiveDocument.TablesOfContents(i).Update()
                Next i
            End If

            ' 20181024 追加  索引対応 
            Wait(500)
            nTemp = oWord.ActiveDocument.Indexes.Count
            If nTemp >= 1 Then
                For i = 1 To nTemp
                    oWord.ActiveDocument.Indexes(i).Update()
                Next i
            End If

            Wait(500)
            ' ShowAll is switched off only if this routine switched it on.
            If bOldShowAll Then
                oWord.ActiveDocument.ActiveWindow.View.ShowAll = False
            End If

            Wait(500)
            ' The view type saved in ObjectType before translation is put back.
            oWord.ActiveWindow.View.Type = ObjectType

            Wait(500)
            ' Whenever bCreateBook is set, in batch mode as well, the zoom is set to 100 percent
            ' and the active document is saved.
            If regDataNew.bCreateBook Then
                oWord.ActiveDocument.ActiveWindow.View.Zoom.Percentage = 100
                Wait(500)
                oWord.ActiveDocument.Save()
                Wait(500)
            End If
            Wait(500)
            ' The progress dialog exists only on screen in interactive mode. Atoshimatu runs
            ' before Dispose.
            If bBatch = False Then
                dlgTransKeika.Atoshimatu()
                Wait(500)
                dlgTransKeika.Dispose()
                Wait(500)
            End If

            Wait(500)
            '見ているところまでは、戻さない。 メインドキュメントへ
            oWord.Selection.HomeKey(WdUnits.wdStory, WdMovementType.wdMove)
            Wait(500)
            ' Field codes are hidden again only if this routine turned them on and they are still
            ' showing.
            If bOldShowFieldCodes And oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = True Then
                oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = False
            End If

            Wait(500)
            'DBM選択用 2008.09.09
            If bReplaceSelection Then
                oWord.Options.ReplaceSelection = False
            End If

            Wait(500)

            ' The undo history is cleared, so the translation's many edits do not remain as
            ' separate undo steps.
            oWord.ActiveDocument.UndoClear()

            Wait(500)
            ' DoubleWindowDisp runs only in interactive mode with bCreateBook set, the same
            ' condition under which the clone was made.
            If (bBatch = False) And (regDataNew.bCreateBook = True) Then

                DoubleWindowDisp()

            End If

            Wait(500)

        Catch ex As Exception

            ' Exception path. It repeats only part of the normal restore: the dialog cleanup, the
            ' ShowFieldCodes and ReplaceSelection resets, the undo clear and the window display.
            ' It skips JSWordClose, the ShowAll and view-type restores, saving, and the
            ' table-of-contents and index updates. Any error inside is swallowed by the empty
            ' Catch.
            Try
                dlgTransKeika.Atoshimatu()
                Wait(500)
                If bOldShowFieldCodes And oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = True Then
                    oWord.ActiveDocument.ActiveWindow.View.ShowFieldCodes = False
                End If
                Wait(500)
                'DBM対応
                If bReplaceSelection Then
                    oWord.Options.ReplaceSelection = False
                End If

                Wait(500)

                oWord.ActiveDocument.UndoClear()

                Wait(500)
                If (bBatch = False) And (regDataNew.bCreateBook = True) Then
                    DoubleWindowDisp()
                End If
                Wait(500)

            Catch

            End Try
        End Try

' Every route ends here, including the early exits before the Try block's work. The
' JSWordKjdllState Get call for MutexTrans is the counterpart of the Set call at the start.
AllTransEndProc:
        nProc = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)

        Wait(500)           'SEED3 2014 Add

        ' The dialog references are dropped. Only the progress dialog was disposed above, and only
        ' in interactive mode.
        dlgAsset = Nothing
        dlgTransKeika = Nothing
        dlgComp = Nothing

    End Sub

    ''' <summary>
    ''' Translates one paragraph in place, split into segments when imgFlag is set. Each segment is
    ''' trimmed of control characters and skipped if empty, blank or hidden. Otherwise it takes one
    ''' of three routes: SelLangTrans, a plain clipboard round trip, or a split around footnote and
    ''' endnote references that also translates each note body. Every exit, including
    ''' ATOneParagraphProc_End and the Catch, returns True.
    ''' </summary>
    Friend Function ATOneParagraphProc(ByVal MyParagraph As Word.Paragraph, _
                                         ByVal i As Long, _
                                         ByVal ShapeCount As Long, _
                                         ByVal imgLoop As Long, _
                                         ByVal imgFlag As Boolean, _
                                         ByVal IsTBox As Boolean, _
                                         ByVal IsTable As Boolean, _
                                         ByVal IsHorF As Boolean) As Boolean


        Dim j As Integer
        Dim ss As Long
        Dim ii As Long, ll As Long

        Dim judg As Boolean
        Dim ShapeJudg As Boolean

        Dim AllFEC_Count As Long
        Dim SelFEC_Count As Long
        Dim WFECCount As Long
        Dim i_Sel, j_Sel As Integer
        Dim temp As Integer
        Dim tempSwap As Integer
        Dim SelLine_Start_Pos(2, 3) As Int32
        Dim WFN As Long
        Dim WFE As Long
        Dim WFC As Long
        Dim strTestX As String
        Dim strChar As String
        Dim Ret_Code As Long
        Dim wkTrans As Long
        Dim nWkX As Long
        Dim nWkY As Long
        Dim nCopyStart, nCopyEnd As Long
        Dim bFlagX As Boolean
        Dim WorkMyRange As Word.Range
        Dim OrgMyRange As Word.Range
        Dim SelMyRange As Word.Range
        Dim FENRange As Word.Range = Nothing
        Dim FontChngWk As Single
        Dim LinecntWk As Int32
        Dim LineChar_Count As Int32
        Dim iiWk As Int32
        Dim xx_mm As Int32
        Dim ll_iiXX As Int32
        Dim LongStringRetBuff As String
        Dim Findshape_Width As Long
        Dim Findshape_Height As Long
        Dim nParaCount As Long
        Dim bAll_Space As Boolean
        Dim BodyTxtHalf As Boolean
        Dim FENCountX As Int32
        Dim bRetStartFlag As Boolean
        Dim tStart As Long
        Dim tEnd As Long
        Dim tEnd_B As Long
        Dim ii_Start As Long

        Try

            'シェイプの数だけ繰り返す
            For imgLoop = 0 To ShapeCount
                j = 0

                'シェイプ内のテキストを全文翻訳 2014.02.02 from here
                If imgFlag Then

                    'シェイプを含んでいるパラグラフの場合の範囲を指定する
                    If imgLoop = 0 Then
                        nCopyStart = MyParagraph.Range.Start
                        nCopyEnd = MyParagraph.Range.InlineShapes(imgLoop + 1).Range.Start
                    Else
                        nCopyStart = MyParagraph.Range.InlineShapes(imgLoop).Range.End
                        If imgLoop < ShapeCount Then
                            nCopyEnd = MyParagraph.Range.InlineShapes(imgLoop + 1).Range.Start
                        Else
                            nCopyEnd = MyParagraph.Range.End
                        End If
                    End If

                    'シェイプ内翻訳のため範囲をセット
                    WorkMyRange = MyParagraph.Range
                    ' SetRange narrows the working range to the segment. Positions are character
                    ' offsets in the story, so the pictures themselves stay outside every segment.
                    WorkMyRange.SetRange(nCopyStart, nCopyEnd)

                Else
                    'パラグラフにシェイプが含まれている場合は、そのシェイプを消して、コピペで戻して、シェイプのサイズも戻しておく
                    If MyParagraph.Range.InlineShapes.Count > 0 Then
                        For ll = 1 To MyParagraph.Range.InlineShapes.Count
                            ' Each inline shape is cut and pasted back where it was. Its height
                            ' and width are read before the cut and set again afterwards, so the
                            ' paste does not resize it.
                            Findshape_Height = MyParagraph.Range.InlineShapes(ll).Height
                            Findshape_Width = MyParagraph.Range.InlineShapes(ll).Width
                            nCopyStart = MyParagraph.Range.InlineShapes(ll).Range.Start
                            MyParagraph.Range.InlineShapes(ll).Select()
                            oWord.Selection.Cut()
                            MyParagraph.Range.Select()
                            oWord.Selection.SetRange(nCopyStart, nCopyStart)
                            oWord.Selection.Paste()
                            MyParagraph.Range.InlineShapes(ll).Height = Findshape_Height
                            MyParagraph.Range.InlineShapes(ll).Width = Findshape_Width
                        Next ll
                        ' After the cut-and-paste round, the whole paragraph is the working range.
                        WorkMyRange = MyParagraph.Range
                    Else
                        WorkMyRange = MyParagraph.Range
                    End If

                End If

                'シェイプないの全文翻訳を対象外に
                With WorkMyRange
                    ' Hidden text is left out while the segment is tested for emptiness and its
                    ' leading control characters are counted. It is included while the end is
                    ' trimmed, and left out again for the blank and hidden checks below.
                    .TextRetrievalMode.IncludeHiddenText = False
                End With
                strTestX = WorkMyRange.Text
                ' A segment of at most two characters that starts with a control character, such
                ' as a lone paragraph mark, is skipped.
                If Len(strTestX) <= 2 And Left(strTestX, 1) < " " Then
                    GoTo ATOneNext3
                End If

                nWkX = 0

                ' Counts the leading characters below a space, stopping at the first printable
                ' character. Chr(2), Word's note-reference mark, and Chr(7), its end-of-cell mark,
                ' also stop the count. Example: Chr(12) and Chr(9) before text give a count of 2,
                ' and the start moves past both.
                For ss = 1 To Len(strTestX)
                    If Mid(strTestX, ss, 1) >= Chr(0) And _
                      Mid(strTestX, ss, 1) < " " And _
                      Mid(strTestX, ss, 1) <> Chr(2) And _
                      Mid(strTestX, ss, 1) <> Chr(7) Then
                        nWkX = ss
                    Else
                        Exit For
                    End If
                Next ss

                WorkMyRange.TextRetrievalMode.IncludeHiddenText = True

                If nWkX Then
                    WorkMyRange.MoveStart(WdUnits.wdCharacter, nWkX)
                End If
                nWkX = 0
                bFlagX = True

                ' Scans back from the end over control characters. Each one counts toward trimming
                ' except a line feed, which is passed over without counting. Example: a body
                ' segment ending in text plus Chr(13) loses one character.
                For ss = Len(WorkMyRange.Text) To 1 Step -1
                    If (Mid(WorkMyRange.Text, ss, 1) >= Chr(0) And _
                      Mid(WorkMyRange.Text, ss, 1) < " " And _
                      Mid(WorkMyRange.Text, ss, 1) <> Chr(2) And _
                      Mid(WorkMyRange.Text, ss, 1) <> Chr(&H7)) Then
                        If Asc(Mid(WorkMyRange.Text, ss, 1)) <> &HA Then
                            nWkX = nWkX + 1

                        End If
                    Else
                        ' In a table cell, a trailing end-of-cell Chr(7) is also trimmed, and the
                        ' scan stops there. A trailing Chr(2) clears bFlagX instead, which later
                        ' keeps line breaks in the result unconverted.
                        If IsTable Then
                            If Asc(Mid(WorkMyRange.Text, ss, 1)) = &H2 Then
                                bFlagX = False
                            End If
                            If Asc(Mid(WorkMyRange.Text, ss, 1)) = &H7 Then
                                nWkX = nWkX + 1
                            End If
                        End If

                        Exit For
                    End If
                Next ss

                ' MoveEnd with a negative count pulls the end back by the number of characters
                ' counted above.
                If nWkX > 0 Then
                    WorkMyRange.MoveEnd(WdUnits.wdCharacter, -nWkX)
                End If
                WorkMyRange.TextRetrievalMode.IncludeHiddenText = False

                ' 2012.08.31 未翻訳作成処理を対象に加えるため、既訳フィルターは廃止
                strTestX = WorkMyRange.Text

                ' After trimming, an empty segment is skipped.
                If strTestX = "" Then
                    GoTo ATOneNext3
                End If

                judg = True

                ' judg stays True when every character is a space or lower. Such a segment is
                ' skipped.
                For ss = 1 To Len(strTestX)
                    If Mid(strTestX, ss, 1) > " " Then
                        judg = False
                        Exit For
                    End If

                Next ss

                If judg = True Then
                    GoTo ATOneNext3
                End If

                OrgMyRange = WorkMyRange
                ' Font.Hidden returns -1 when the first character is hidden and &H98967F,
                ' Word's undefined value, when its formatting is mixed. In either case the
                ' whole range is left as it is and not translated.
                If WorkMyRange.Characters(1).Font.Hidden = &H98967F Or WorkMyRange.Characters(1).Font.Hidden = -1 Then
                    GoTo ATOneNext3
                End If

                '20161028 下方番地表記指定時はFEのみでも全部翻訳する
                If regDataNew.bFENotes Or IsTBox Or IsHorF Then
                    WorkMyRange.Select()

                    ' 部分翻訳対応  **************************** 20141224_from_here     ********************************
                    '全文翻訳時範囲内全てが空白だった場合に含まれているフット・エンドノートを部分翻訳対象にする
                    bAll_Space = False

                    For ss = 1 To Len(WorkMyRange.Text)
                        strChar = Mid(WorkMyRange.Text, ss, 1)
                        If Not (strChar >= Chr(0) And strChar < " ") And _
                          strChar <> "　" And _
                          strChar <> " " Then
                            bAll_Space = True
                            Exit For
                        End If
                    Next ss

                    If bAll_Space = True Then

                        ' bRetStartFlag records whether the segment holds any Chr(11) manual line
                        ' break. Only a segment longer than 1200 characters that contains one is
                        ' split into pieces. All other segments go to SelLangTrans whole.
                        tStart = WorkMyRange.Start
                        tEnd = WorkMyRange.End

                        bRetStartFlag = False
                        For ii = tEnd To tStart Step -1
                            If Mid(WorkMyRange.Text, ii - tStart + 1, 1) = Chr(&HB) Then
                                bRetStartFlag = True
                                Exit For
                            End If
                        Next ii

                        If bRetStartFlag = True And Len(WorkMyRange.Text) > 1200 Then

                            ' Splitting works from the end backward. For each end point, the inner
                            ' loop searches back for the previous line break, or the segment
                            ' start, and translates the piece in between. ii is then set to that
                            ' piece's start. Working backward keeps earlier positions valid while
                            ' pasted translations change the length of later text.
                            For ii = tEnd To tStart Step -1

                                tEnd_B = ii

                                For ll = tEnd_B To tStart Step -1

                                    '20161026 追加
                                    If Mid(WorkMyRange.Text, ll - tStart + 1, 1) = Chr(&HB) And ll <> tEnd_B _
                                    Or ll = tStart Then
                                        If ll > tStart Then
                                            ii_Start = ll + 1
                                        Else
                                            ii_Start = ll
                                        End If

                                        oWord.Selection.SetRange(ii_Start, tEnd_B)

                                        ' An empty piece that begins with a break makes the outer
                                        ' loop resume just before it, or stop at the segment
                                        ' start. A piece that merely starts with a break has its
                                        ' start moved past the break.
                                        If Left(oWord.Selection.Text, 1) = Chr(&HB) And ii_Start = tEnd_B Then
                                            If ii_Start - 1 < tStart Then
                                                Exit For
                                            Else
                                                ii = ii_Start
                                                Exit For
                                            End If
                                            '20161026 追加 ↑
                                        ElseIf Left(oWord.Selection.Text, 1) = Chr(&HB) Then
                                            ii_Start = ii_Start + 1
                                            oWord.Selection.SetRange(ii_Start, tEnd_B)

                                        End If

                                        ' If SelLangTrans reports False, the paragraph ends at
                                        ' ATOneParagraphProc_End.
                                        If SelLangTrans(oWord.Selection.Range, bFlagX, i, nParaCount, IsTBox, IsTable, IsHorF) = False Then
                                            GoTo ATOneParagraphProc_End
                                        End If

                                        ii = ii_Start

                                        Exit For
                                    End If

                                Next ll

                            Next ii

                        Else
                            If SelLangTrans(WorkMyRange, bFlagX, i, nParaCount, IsTBox, IsTable, IsHorF) = False Then
                                GoTo ATOneParagraphProc_End
                            End If
                        End If

                    End If

                    ' 部分翻訳対応 ***************************** 20141224_end_here    ********************************

                Else

                    '2008.03.17 Add ↓ FootNote/EndNote is Not included, or  is-txt-box
                    WorkMyRange.Select()
                    SelMyRange = oWord.Selection.Range

                    AllFEC_Count = oWord.Selection.Footnotes.Count
                    SelFEC_Count = oWord.Selection.Endnotes.Count

                    '  ★ actionpanecomments were disabled
                    WFECCount = 0
                    FENCountX = AllFEC_Count + SelFEC_Count + WFECCount
                    ' The cap keeps every slot index within the 101-element FE arrays.
                    If FENCountX > 100 Then
                        FENCountX = 100
                    End If

                    If IsTBox Then
                        FENCountX = 0
                    End If

                    ' Route two, for text with no notes. It needs a character other than a control
                    ' character, a half-width space or a full-width space. ChkStrAlphaNumeric must
                    ' report False. The segment's language must also differ from entry 1.
                    If FENCountX = 0 Then
                        BodyTxtHalf = False
                        '20100906 半角スペースとNullをループから外す。
                        For ss = 1 To Len(WorkMyRange.Text)
                            strChar = Mid(WorkMyRange.Text, ss, 1)
                            If Not (strChar >= Chr(0) And strChar < " ") And _
                              strChar <> "　" And _
                              strChar <> " " Then
                                BodyTxtHalf = True
                                Exit For
                            End If
                        Next ss

                        If BodyTxtHalf = True Then
                            'SEED3 2008対応 数字、拡張ASCII（ｱ,ｲ...ﾝ等）　またはEnter(Chr(13))のみの一文字パラグラフの時は翻訳対象から外す。
                            If ChkStrAlphaNumeric(WorkMyRange.Text) = False Then
                                ' Text already tagged with language entry 1, the language set on
                                ' translated text, counts as done. LanguageIDFarEast is compared
                                ' unless the L_Select string ends in 3, in which case LanguageID
                                ' is compared. And binds tighter than Or, so each half pairs one
                                ' suffix test with one language test.
                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" And WorkMyRange.LanguageIDFarEast <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Or _
                                   Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" And WorkMyRange.LanguageID <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Then
                                    'クリップ翻訳
                                    ' 2014.02.02 Change Clip Trans to Comment Trans
                                    wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                    'original copy
                                    WorkMyRange.Copy()

                                    ATSelLangFont(WorkMyRange, True)
                                    '部分翻訳の時は、折り返して戻す 2008.05.08
                                    If regDataNew.bFSReflex Then
                                        LinecntWk = WorkMyRange.Text.Length
                                        If LinecntWk > 100 Then
                                            LinecntWk = 100         'オーバーフロー対応！！！　2019/8/19
                                        End If
                                        LineChar_Count = 1
                                        OneLineFontSize(1) = WorkMyRange.Characters(1).Font.Size
                                        OneLineFontChngPoint(1) = 1
                                        If LinecntWk > 1 Then
                                            For xx_mm = 2 To LinecntWk
                                                Try
                                                    '前の文字と異なってたら、キャラクタの配列に加えて
                                                    If WorkMyRange.Characters(xx_mm).Font.Size <> OneLineFontSize(LineChar_Count) Then
                                                        LineChar_Count = LineChar_Count + 1
                                                        OneLineFontSize(LineChar_Count) = WorkMyRange.Characters(xx_mm).Font.Size
                                                        OneLineFontChngPoint(LineChar_Count) = xx_mm
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            Next xx_mm
                                        End If

                                    End If

                                    'limit +tab 0x09    limit is only first 100char
                                    Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                    ' A positive return means a result is ready. Otherwise the
                                    ' segment is tagged with language entry 2 and its font, set in
                                    ' italics, and the paragraph ends.
                                    If Ret_Code > 0 Then
                                        LongStringRetBuff = ATResTextEdit(bFlagX)

                                        ' 面倒なので decorate reset 文字装飾を必ず解除してから貼り付け
                                        WorkMyRange.Characters(1).Font.Superscript = 0
                                        WorkMyRange.Characters(1).Font.Subscript = 0
                                        WorkMyRange.Characters(1).Font.Hidden = 0
                                        WorkMyRange.Characters(1).Font.StrikeThrough = 0
                                        WorkMyRange.Characters(1).Font.DoubleStrikeThrough = 0
                                        WorkMyRange.Characters(1).Font.AllCaps = 0

                                        '2014.02.04 ClipboardでOpenしていると貼り付けに失敗する時あり。
                                        My.Computer.Clipboard.SetText(LongStringRetBuff)
                                        WorkMyRange.Paste()
                                        My.Computer.Clipboard.Clear()

                                        '部分翻訳用折り返し処理
                                        If regDataNew.bFSReflex Then
                                            iiWk = 1
                                            FontChngWk = OneLineFontSize(iiWk)
                                            For ll_iiXX = 1 To WorkMyRange.Text.Length
                                                If OneLineFontChngPoint(iiWk) = ll_iiXX Then
                                                    FontChngWk = OneLineFontSize(iiWk)
                                                    If iiWk < LineChar_Count Then
                                                        iiWk = iiWk + 1
                                                    End If
                                                End If

                                                WorkMyRange.Characters(ll_iiXX).Font.Size = FontChngWk
                                            Next ll_iiXX
                                        End If

                                    Else
                                        ATSelLangFont(WorkMyRange, False)
                                        GoTo ATOneParagraphProc_End
                                    End If
                                End If
                            End If
                        End If

                    Else
                        'FootEnd Note is Included
                        'Fort EndNoteあり
                        WFN = 1
                        WFE = 1
                        WFC = 1
                        '事前にポイントを集める
                        For ss = 1 To FENCountX
                            ' Example: an endnote at 80 and footnotes at 120 and 200 give case 2
                            ' first, which records the endnote and exhausts the endnotes. Case 5
                            ' then records the footnotes, leaving FENPos equal to 80, 120 and 200.
                            If AllFEC_Count > 0 And SelFEC_Count > 0 And WFECCount > 0 Then
                                temp = 1
                            ElseIf AllFEC_Count > 0 And SelFEC_Count > 0 Then
                                temp = 2
                            ElseIf AllFEC_Count > 0 And WFECCount > 0 Then
                                temp = 3
                            ElseIf SelFEC_Count > 0 And WFECCount > 0 Then
                                temp = 4
                            ElseIf AllFEC_Count > 0 Then
                                temp = 5
                            ElseIf SelFEC_Count > 0 Then
                                temp = 6
                            ElseIf WFECCount > 0 Then
                                temp = 7
                            End If


                            Select Case temp
                                Case 1
                                    ' With all three kinds present, the three next reference
                                    ' starts are sorted together with their kind codes by exchange
                                    ' sort. The kind with the smallest start is recorded.
                                    SelLine_Start_Pos(1, 1) = 1
                                    SelLine_Start_Pos(1, 2) = 2
                                    SelLine_Start_Pos(1, 3) = 3
                                    SelLine_Start_Pos(2, 1) = WorkMyRange.Footnotes(WFN).Reference.Start
                                    SelLine_Start_Pos(2, 2) = WorkMyRange.Endnotes(WFE).Reference.Start
                                    SelLine_Start_Pos(2, 3) = WorkMyRange.Comments(WFC).Reference.Start

                                    For i_Sel = 1 To 2
                                        For j_Sel = i_Sel + 1 To 3
                                            If SelLine_Start_Pos(2, i_Sel) > SelLine_Start_Pos(2, j_Sel) Then
                                                tempSwap = SelLine_Start_Pos(2, i_Sel)
                                                SelLine_Start_Pos(2, i_Sel) = SelLine_Start_Pos(2, j_Sel)
                                                SelLine_Start_Pos(2, j_Sel) = tempSwap
                                                tempSwap = SelLine_Start_Pos(1, i_Sel)
                                                SelLine_Start_Pos(1, i_Sel) = SelLine_Start_Pos(1, j_Sel)
                                                SelLine_Start_Pos(1, j_Sel) = tempSwap
                                            End If
                                        Next j_Sel
                                    Next i_Sel
                                    Select Case SelLine_Start_Pos(1, 1)
                                        Case 1
                                            ATFECStartEnd(WorkMyRange, ss, WFN, AllFEC_Count, 1)
                                        Case 2
                                            ATFECStartEnd(WorkMyRange, ss, WFE, SelFEC_Count, 2)
                                        Case 3
                                            ATFECStartEnd(WorkMyRange, ss, WFC, WFECCount, 3)
                                    End Select
                                Case 2
                                    If WorkMyRange.Footnotes(WFN).Reference.Start < WorkMyRange.Endnotes(WFE).Reference.Start Then
                                        ATFECStartEnd(WorkMyRange, ss, WFN, AllFEC_Count, 1)
                                    Else
                                        ATFECStartEnd(WorkMyRange, ss, WFE, SelFEC_Count, 2)
                                    End If
                                Case 3
                                    If WorkMyRange.Footnotes(WFN).Reference.Start < WorkMyRange.Comments(WFC).Reference.Start Then
                                        ATFECStartEnd(WorkMyRange, ss, WFN, AllFEC_Count, 1)
                                    Else
                                        ATFECStartEnd(WorkMyRange, ss, WFC, WFECCount, 3)
                                    End If
                                Case 4
                                    If WorkMyRange.Endnotes(WFE).Reference.Start < WorkMyRange.Comments(WFC).Reference.Start Then
                                        ATFECStartEnd(WorkMyRange, ss, WFE, SelFEC_Count, 2)
                                    Else
                                        ATFECStartEnd(WorkMyRange, ss, WFC, WFECCount, 3)
                                    End If
                                Case 5
                                    ATFECStartEnd(WorkMyRange, ss, WFN, AllFEC_Count, 1)
                                Case 6
                                    ATFECStartEnd(WorkMyRange, ss, WFE, SelFEC_Count, 2)
                                Case 7
                                    ATFECStartEnd(WorkMyRange, ss, WFC, WFECCount, 3)
                            End Select

                        Next ss

                        ' 2012.08.22 ﾊﾟﾗｸﾞﾗﾌの最終文字がコメント、ﾌｯﾄﾉｰﾄの終端文字と同じ場合に発生する。 from here ***
                        If WorkMyRange.End = FENEPos(FENCountX) Then
                            ' ｸﾞﾗﾌの最終文字とコメント、ﾌｯﾄﾉｰﾄの終端文字と重なっている場合
                            FEJudg(FENCountX) = 0
                        Else
                            ' The last slot's body piece runs from just after its reference to the
                            ' range end. It is translated only when the range does not end exactly
                            ' at that reference's end.
                            FEJudg(FENCountX) = 1
                        End If

                        ' 2012.08.22 ﾊﾟﾗｸﾞﾗﾌの最終文字がコメント、ﾌｯﾄﾉｰﾄの終端文字と同じ場合に発生する。 to here *****


                        If FENCountX > 1 Then
                            'ＦｏｏｔＥｎｄノートの部分翻訳判定
                            For ss = 1 To FENCountX - 1
                                ' A reference directly followed by the next one, at positions n
                                ' and n+1, leaves no text between them, so that slot's piece is
                                ' skipped. Example: FENPos 80 and 81 gives 0. FENPos 80 and 120
                                ' gives 1, and the piece from 81 to 120 is translated.
                                If FENPos(ss) + 1 = FENPos(ss + 1) Then
                                    '単独の時は全体を判定
                                    FEJudg(ss) = 0
                                Else
                                    FEJudg(ss) = 1

                                End If
                            Next
                        End If

                        ' Slots are handled last to first, so pasting a translation never moves
                        ' the stored positions of the references still to come. For each slot, the
                        ' body piece after its reference is translated first, then the note's own
                        ' text.
                        For ss = FENCountX To 1 Step -1
                            '全文訳後の残りか、原文が入っていた時はコピペ
                            If FEJudg(ss) = 1 Then
                                WorkMyRange = OrgMyRange
                                WorkMyRange.Select()
                                ' The last slot's piece ends at the range end; every other piece
                                ' ends where the next reference starts.
                                If ss = FENCountX Then
                                    nWkY = WorkMyRange.End
                                Else
                                    nWkY = FENPos(ss + 1)
                                End If
                                nWkX = FENPos(ss) + 1
                                WorkMyRange.SetRange(nWkX, nWkY)

                                ' The same skip rules as the plain route apply to each body piece:
                                ' ASCII-only text and text already in language entry 1 are left as
                                ' they are.
                                If ChkStrAlphaNumeric(WorkMyRange.Text) = False Then
                                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" And WorkMyRange.LanguageIDFarEast <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Or _
                                       Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" And WorkMyRange.LanguageID <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Then
                                        'クリップ翻訳
                                        ' 2014.02.02 Change Clip Trans to Comment Trans
                                        wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                        'original copy
                                        WorkMyRange.Copy()

                                        ATSelLangFont(WorkMyRange, True)
                                        '部分翻訳の時は、折り返して戻す 2008.05.08
                                        If regDataNew.bFSReflex Then
                                            LinecntWk = WorkMyRange.Text.Length
                                            If LinecntWk > 100 Then
                                                LinecntWk = 100         'オーバーフロー対応！！！　2019/8/19
                                            End If
                                            LineChar_Count = 1
                                            OneLineFontSize(1) = WorkMyRange.Characters(1).Font.Size
                                            OneLineFontChngPoint(1) = 1
                                            If LinecntWk > 1 Then
                                                For xx_mm = 2 To LinecntWk
                                                    Try
                                                        '前の文字と異なってたら、キャラクタの配列に加えて
                                                        If WorkMyRange.Characters(xx_mm).Font.Size <> OneLineFontSize(LineChar_Count) Then
                                                            LineChar_Count = LineChar_Count + 1
                                                            OneLineFontSize(LineChar_Count) = WorkMyRange.Characters(xx_mm).Font.Size
                                                            OneLineFontChngPoint(LineChar_Count) = xx_mm
                                                        End If
                                                    Catch ex As Exception

                                                    End Try
                                                Next xx_mm
                                            End If

                                        End If

                                        'limit +tab 0x09    limit is only first 100char
                                        Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                        ' The result handling matches the plain route: on failure
                                        ' the piece gets language entry 2 in italics and the
                                        ' paragraph ends.
                                        If Ret_Code > 0 Then
                                            LongStringRetBuff = ATResTextEdit(bFlagX)

                                            ' 面倒なので decorate reset 文字装飾を必ず解除してから貼り付け
                                            WorkMyRange.Characters(1).Font.Superscript = 0
                                            WorkMyRange.Characters(1).Font.Subscript = 0
                                            WorkMyRange.Characters(1).Font.Hidden = 0
                                            WorkMyRange.Characters(1).Font.StrikeThrough = 0
                                            WorkMyRange.Characters(1).Font.DoubleStrikeThrough = 0
                                            WorkMyRange.Characters(1).Font.AllCaps = 0

                                            '2014.02.04 ClipboardでOpenしていると貼り付けに失敗する時あり。
                                            My.Computer.Clipboard.SetText(LongStringRetBuff)
                                            WorkMyRange.Paste()
                                            My.Computer.Clipboard.Clear()

                                            '部分翻訳用折り返し処理
                                            If regDataNew.bFSReflex Then
                                                iiWk = 1
                                                FontChngWk = OneLineFontSize(iiWk)
                                                For ll_iiXX = 1 To WorkMyRange.Text.Length
                                                    If OneLineFontChngPoint(iiWk) = ll_iiXX Then
                                                        FontChngWk = OneLineFontSize(iiWk)
                                                        If iiWk < LineChar_Count Then
                                                            iiWk = iiWk + 1
                                                        End If
                                                    End If

                                                    WorkMyRange.Characters(ll_iiXX).Font.Size = FontChngWk
                                                Next ll_iiXX
                                            End If

                                        Else
                                            ATSelLangFont(WorkMyRange, False)
                                            GoTo ATOneParagraphProc_End
                                        End If
                                    End If
                                End If
                            End If


                            ' ShapeJudg is True for a note whose text ChkStrAlphaNumeric accepts,
                            ' and such a note is left untranslated. Notes of other texts go
                            ' through the clipboard round trip below.
                            Select Case FESel(ss)
                                Case 1
                                    ShapeJudg = ChkStrAlphaNumeric(SelMyRange.Footnotes(FENIndex(ss)).Range.Text)
                                Case 2
                                    ShapeJudg = ChkStrAlphaNumeric(SelMyRange.Endnotes(FENIndex(ss)).Range.Text)
                                Case 3
                                    ShapeJudg = ChkStrAlphaNumeric(SelMyRange.Comments(FENIndex(ss)).Range.Text)
                            End Select

                            '2008.03.17 Add ↓
                            'Footnoteの中身が数字、拡張ASCII（ｱ,ｲ...ﾝ等）　またはEnter(Chr(13))のみの一文字パラグラフの時は
                            '翻訳対象から外す。
                            If ShapeJudg = False Then
                                '2008.03.17 Add ↑

                                wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                ' FENRange points at the note body, which is copied to the
                                ' clipboard as the source. ATFEC_Proc then tags the note with
                                ' language entry 1 and its font.
                                Select Case FESel(ss)
                                    Case 1
                                        FENRange = SelMyRange.Footnotes(FENIndex(ss)).Range
                                    Case 2
                                        FENRange = SelMyRange.Endnotes(FENIndex(ss)).Range
                                    Case 3
                                        FENRange = SelMyRange.Comments(FENIndex(ss)).Range
                                End Select
                                FENRange.Copy()

                                'Fort EndNote言語ID入れる
                                ATFEC_Proc(SelMyRange, FESel(ss), FENIndex(ss), True)

                                'Fort EndNote部分翻訳折り返し 2008.05.16
                                If regDataNew.bFSReflex Then
                                    ' The note's font-size runs are recorded the same way as for
                                    ' body text and reapplied after the paste.
                                    LinecntWk = FENRange.Text.Length
                                    If LinecntWk > 100 Then
                                        LinecntWk = 100         'オーバーフロー対応！！！　2019/8/19
                                    End If
                                    LineChar_Count = 1
                                    OneLineFontSize(1) = FENRange.Characters(1).Font.Size
                                    OneLineFontChngPoint(1) = 1
                                    If LinecntWk > 1 Then
                                        For xx_mm = 2 To LinecntWk
                                            Try
                                                '前の文字と異なってたら、キャラクタの配列に加えて
                                                If FENRange.Characters(xx_mm).Font.Size <> OneLineFontSize(LineChar_Count) Then
                                                    LineChar_Count = LineChar_Count + 1
                                                    OneLineFontSize(LineChar_Count) = FENRange.Characters(xx_mm).Font.Size
                                                    OneLineFontChngPoint(LineChar_Count) = xx_mm
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Next xx_mm
                                    End If
                                End If

                                ' A failure tags the note with language entry 2, sets it in
                                ' italics and ends the paragraph.
                                Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                If Ret_Code > 0 Then
                                    LongStringRetBuff = ATResTextEdit(bFlagX)

                                    ' 面倒なので decorate reset 文字装飾を必ず解除してから貼り付け
                                    SelMyRange.Characters(1).Font.Superscript = 0
                                    SelMyRange.Characters(1).Font.Subscript = 0
                                    SelMyRange.Characters(1).Font.Hidden = 0
                                    SelMyRange.Characters(1).Font.StrikeThrough = 0
                                    SelMyRange.Characters(1).Font.DoubleStrikeThrough = 0
                                    SelMyRange.Characters(1).Font.AllCaps = 0

                                    '2014.02.04 ClipboardでOpenしていると貼り付けに失敗する時あり。
                                    My.Computer.Clipboard.SetText(LongStringRetBuff)
                                    '2014.02.02 from here
                                    Select Case FESel(ss)
                                        Case 1
                                            SelMyRange.Footnotes(FENIndex(ss)).Range.Paste()
                                        Case 2
                                            SelMyRange.Endnotes(FENIndex(ss)).Range.Paste()
                                        Case 3
                                            SelMyRange.Comments(FENIndex(ss)).Range.Paste()
                                    End Select
                                    My.Computer.Clipboard.Clear()

                                    '部分翻訳用折り返し処理 2008.05.16
                                    If regDataNew.bFSReflex Then
                                        iiWk = 1
                                        FontChngWk = OneLineFontSize(iiWk)
                                        For ll_iiXX = 1 To FENRange.Text.Length
                                            If OneLineFontChngPoint(iiWk) = ll_iiXX Then
                                                FontChngWk = OneLineFontSize(iiWk)
                                                If iiWk < LineChar_Count Then
                                                    iiWk = iiWk + 1
                                                End If
                                            End If

                                            FENRange.Characters(ll_iiXX).Font.Size = FontChngWk
                                        Next ll_iiXX
                                    End If

                                Else
                                    ATFEC_Proc(SelMyRange, FESel(ss), FENIndex(ss), False)
                                    Select Case FESel(ss)
                                        Case 1
                                            SelMyRange.Footnotes(FENIndex(ss)).Range.Font.Italic = -1
                                        Case 2
                                            SelMyRange.Endnotes(FENIndex(ss)).Range.Font.Italic = -1
                                        Case 3
                                            SelMyRange.Comments(FENIndex(ss)).Range.Font.Italic = -1
                                    End Select
                                    GoTo ATOneParagraphProc_End
                                End If
                            End If
                        Next ss

                        ' / if included FE
                        If SelMyRange.Start < FENPos(1) Then
                            'Fort EndNoteスタート前が残っていたら処理
                            WorkMyRange = SelMyRange
                            nWkY = FENPos(1)
                            nWkX = WorkMyRange.Start
                            WorkMyRange.SetRange(nWkX, nWkY)

                            If ChkStrAlphaNumeric(WorkMyRange.Text) = False Then
                                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" And WorkMyRange.LanguageIDFarEast <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Or _
                                   Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" And WorkMyRange.LanguageID <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Then
                                    'クリップ翻訳
                                    ' 2014.02.02 Change Clip Trans to Comment Trans
                                    wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                    'original copy
                                    WorkMyRange.Copy()

                                    ATSelLangFont(WorkMyRange, True)
                                    '部分翻訳の時は、折り返して戻す 2008.05.08
                                    If regDataNew.bFSReflex Then
                                        LinecntWk = WorkMyRange.Text.Length
                                        If LinecntWk > 100 Then
                                            LinecntWk = 100         'オーバーフロー対応！！！　2019/8/19
                                        End If
                                        LineChar_Count = 1
                                        OneLineFontSize(1) = WorkMyRange.Characters(1).Font.Size
                                        OneLineFontChngPoint(1) = 1
                                        If LinecntWk > 1 Then
                                            For xx_mm = 2 To LinecntWk
                                                Try
                                                    '前の文字と異なってたら、キャラクタの配列に加えて
                                                    If WorkMyRange.Characters(xx_mm).Font.Size <> OneLineFontSize(LineChar_Count) Then
                                                        LineChar_Count = LineChar_Count + 1
                                                        OneLineFontSize(LineChar_Count) = WorkMyRange.Characters(xx_mm).Font.Size
                                                        OneLineFontChngPoint(LineChar_Count) = xx_mm
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            Next xx_mm
                                        End If

                                    End If

                                    'limit +tab 0x09    limit is only first 100char
                                    Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                    If Ret_Code > 0 Then
                                        LongStringRetBuff = ATResTextEdit(bFlagX)

                                        ' 面倒なので decorate reset 文字装飾を必ず解除してから貼り付け
                                        WorkMyRange.Characters(1).Font.Superscript = 0
                                        WorkMyRange.Characters(1).Font.Subscript = 0
                                        WorkMyRange.Characters(1).Font.Hidden = 0
                                        WorkMyRange.Characters(1).Font.StrikeThrough = 0
                                        WorkMyRange.Characters(1).Font.DoubleStrikeThrough = 0
                                        WorkMyRange.Characters(1).Font.AllCaps = 0

                                        '2014.02.04 ClipboardでOpenしていると貼り付けに失敗する時あり。
                                        My.Computer.Clipboard.SetText(LongStringRetBuff)
                                        WorkMyRange.Paste()
                                        My.Computer.Clipboard.Clear()

                                        '部分翻訳用折り返し処理
                                        If regDataNew.bFSReflex Then
                                            iiWk = 1
                                            FontChngWk = OneLineFontSize(iiWk)
                                            For ll_iiXX = 1 To WorkMyRange.Text.Length
                                                If OneLineFontChngPoint(iiWk) = ll_iiXX Then
                                                    FontChngWk = OneLineFontSize(iiWk)
                                                    If iiWk < LineChar_Count Then
                                                        iiWk = iiWk + 1
                                                    End If
                                                End If

                                                WorkMyRange.Characters(ll_iiXX).Font.Size = FontChngWk
                                            Next ll_iiXX
                                        End If

                                    Else
                                        ATSelLangFont(WorkMyRange, False)
                                        GoTo ATOneParagraphProc_End
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If

' A skipped or finished segment continues with the next imgLoop pass.
ATOneNext3:
            Next imgLoop    'シェイプがある分繰返し  2014.02.02 to here

            ' The normal end, ATOneParagraphProc_End and the Catch all return True. An exception
            ' inside one paragraph therefore lets the caller move on to the next paragraph.
            ATOneParagraphProc = True

            GoTo ATOneParagraphProc_Exit
ATOneParagraphProc_End:
            ATOneParagraphProc = True

ATOneParagraphProc_Exit:

        Catch
            ATOneParagraphProc = True

        End Try

    End Function


    ''' <summary>
    ''' Returns True when every character lies between a space and Chr(127) or is a full-width
    ''' space; callers treat such text as having nothing to translate. An empty string also gives
    ''' True, because the loop never runs. It returns False whenever the L_Select string starts with
    ''' 3, and also on any error. Example: a figure label made of Latin letters and digits gives
    ''' True.
    ''' </summary>
    Private Function ChkStrAlphaNumeric(ByVal chkStr As String) As Boolean
        Dim WkX As Int32
        Dim ChkHanZen As String
        If Left(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
            Return False
        Else
            Try
                ChkStrAlphaNumeric = True
                For WkX = 1 To chkStr.Length
                    ChkHanZen = Mid(chkStr, WkX, 1)
                    If ChkHanZen >= " " And ChkHanZen <= Chr(&H7F) Or ChkHanZen = "　" Then '-!!!!!Checking Alphabet or Symbol
                    Else
                        ChkStrAlphaNumeric = False
                        Exit For
                    End If
                Next
            Catch
                ChkStrAlphaNumeric = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Translates a whole range with one engine call. Translated footnotes are appended as
    ''' &lt;&lt;...&gt;&gt; and endnotes as {{...}}, and the result is pasted over the range, so the
    ''' note translations travel inside the pasted text. Notes are skipped for text-box and
    ''' header/footer ranges. ASCII-only text and text already in language entry 1 are left
    ''' untouched. False means an engine call failed; an exception returns True.
    ''' </summary>
    Private Function SelLangTrans(ByVal WMyRange As Word.Range, _
                                         ByVal bDownAllow As Boolean, _
                                         ByVal i As Long, _
                                         ByVal paraCount As Long, _
                                         ByVal IsTBox As Boolean, _
                                         ByVal IsTable As Boolean, _
                                         ByVal IsHorF As Boolean) As Boolean


        Dim Ret_Code As Long
        Dim wkTrans As Long
        Dim Dmy_Buff As String

        Dim AllFEC_Count As Long
        Dim SelFEC_Count As Long
        Dim WFN As Long
        Dim WFE As Long

        Dim LongStringRetBuff As String
        Dim LineChar_Count As Int32 = 0
        Dim FontChngWk As Single
        Dim LinecntWk As Int32
        Dim iiWk As Int32
        Dim xx_mm As Int32
        Dim ll_iiXX As Int32

        Try
            'Fts EndNote以外が入っている場合は、注釈で出るための文字列が追加されている。2010.06.10
            If Not ChkStrAlphaNumeric(WMyRange.Text) Then
                ' The language test matches the one in ATOneParagraphProc: LanguageIDFarEast
                ' unless the L_Select string ends in 3, in which case LanguageID is compared
                ' against language entry 1.
                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" And WMyRange.LanguageIDFarEast <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Or _
                  Right(L_Select(regDataNew.nCJJC_Sel), 1) = "3" And WMyRange.LanguageID <> L_Select_LangID(regDataNew.nCJJC_Sel, 1) Then
                    '折り返し処理 2008.07.09 add
                    If regDataNew.bFSReflex Then
                        ' Here the font-size runs are recorded before the copy and before the
                        ' language change, and they are reapplied after the paste.
                        LinecntWk = WMyRange.Text.Length
                        If LinecntWk > 100 Then     'オーバーフロー対策 2019/8/19
                            LinecntWk = 100
                        End If
                        LineChar_Count = 1
                        OneLineFontSize(1) = WMyRange.Characters(1).Font.Size
                        OneLineFontChngPoint(1) = 1
                        If LinecntWk > 1 Then
                            For xx_mm = 2 To LinecntWk
                                Try
                                    '前の文字と異なってたら、キャラクタの配列に加えて
                                    If WMyRange.Characters(xx_mm).Font.Size <> OneLineFontSize(LineChar_Count) Then
                                        LineChar_Count = LineChar_Count + 1
                                        OneLineFontSize(LineChar_Count) = WMyRange.Characters(xx_mm).Font.Size
                                        OneLineFontChngPoint(LineChar_Count) = xx_mm
                                    End If
                                Catch ex As Exception

                                End Try
                            Next xx_mm
                        End If
                    End If
                    ' The range is copied to the clipboard and tagged with language entry 1 and
                    ' its font before the engine call.
                    wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                    'original copy
                    WMyRange.Copy()
                    ATSelLangFont(WMyRange, True)
                    Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                    If Ret_Code > 0 Then
                        LongStringRetBuff = ATResTextEdit(bDownAllow)
                        ' i and paraCount are ByVal, so these adjustments for multi-paragraph
                        ' ranges stay local to this call and do not move the caller's loops.
                        If WMyRange.Paragraphs.Count > 2 Then
                            i = i + (WMyRange.Paragraphs.Count - 1)
                            paraCount += WMyRange.Paragraphs.Count
                        End If
                        '2013.01.17
                        If IsTBox = False And IsHorF = False Then
                            ' Each footnote, then each endnote, gets its own engine call, and its
                            ' result is appended in index order. Example: body result A and one
                            ' footnote result n give A<<n>>. A failed note call returns False
                            ' without pasting anything.
                            AllFEC_Count = WMyRange.Footnotes.Count
                            If AllFEC_Count > 0 Then
                                For WFN = 1 To AllFEC_Count
                                    wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                    WMyRange.Footnotes(WFN).Range.Copy()
                                    Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                    If Ret_Code > 0 Then
                                        Dmy_Buff = ATResTextEdit(bDownAllow)
                                        LongStringRetBuff = LongStringRetBuff & "<<" & Dmy_Buff & ">>"
                                    Else
                                        GoTo SelLangTrans_Err
                                    End If
                                Next WFN
                            End If

                            SelFEC_Count = WMyRange.Endnotes.Count
                            '2013.01.17
                            If SelFEC_Count > 0 Then
                                For WFE = 1 To SelFEC_Count
                                    wkTrans = JSWordKjdllState(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                    WMyRange.Endnotes(WFE).Range.Copy()
                                    Ret_Code = JSWordClipTransClip(COMJB7_Lib.L_Select(regDataNew.nCJJC_Sel), 0, 1)
                                    If Ret_Code > 0 Then
                                        Dmy_Buff = ATResTextEdit(bDownAllow)
                                        LongStringRetBuff = LongStringRetBuff & "{{" & Dmy_Buff & "}}"
                                    Else
                                        GoTo SelLangTrans_Err
                                    End If
                                Next WFE
                            End If
                        End If

                        ' The first character's effects are cleared just before the range is
                        ' overwritten.
                        WMyRange.Characters(1).Font.Superscript = 0
                        WMyRange.Characters(1).Font.Subscript = 0
                        WMyRange.Characters(1).Font.Hidden = 0
                        WMyRange.Characters(1).Font.StrikeThrough = 0
                        WMyRange.Characters(1).Font.DoubleStrikeThrough = 0
                        WMyRange.Characters(1).Font.AllCaps = 0


                        '2014.02.04 ClipboardでOpenしていると貼り付けに失敗する時あり。
                        My.Computer.Clipboard.SetText(LongStringRetBuff)
                        WMyRange.Paste()
                        My.Computer.Clipboard.Clear()

                        '折り返し処理 2008.07.09 add
                        If regDataNew.bFSReflex Then
                            iiWk = 1
                            FontChngWk = OneLineFontSize(iiWk)
                            For ll_iiXX = 1 To WMyRange.Text.Length
                                If OneLineFontChngPoint(iiWk) = ll_iiXX Then
                                    FontChngWk = OneLineFontSize(iiWk)
                                    If iiWk < LineChar_Count Then
                                        iiWk = iiWk + 1
                                    End If
                                End If

                                WMyRange.Characters(ll_iiXX).Font.Size = FontChngWk
                            Next ll_iiXX
                        End If
                        '
                        If WMyRange.Paragraphs.Count > 2 Then
                            i = i + (WMyRange.Paragraphs.Count - 1)
                            paraCount += WMyRange.Paragraphs.Count
                        End If
                    Else
                        ' A failed body call tags the range with language entry 2 in italics and
                        ' returns False.
                        ATSelLangFont(WMyRange, False)
                        GoTo SelLangTrans_Err
                    End If
                End If
            End If
            SelLangTrans = True
            GoTo SelLangTrans_Exit
SelLangTrans_Err:
            SelLangTrans = False

        Catch ex As Exception
            SelLangTrans = True
        End Try
SelLangTrans_Exit:

    End Function

    ''' <summary>
    ''' With PP_Sw True, the range is tagged with language entry 1 and its font. With False, it gets
    ''' language entry 2, its font and italics, which marks text the engine did not translate. The
    ''' Far East language and font are set unless the L_Select string tested ends in 3, in which
    ''' case LanguageID and Font.Name are set. Errors are ignored.
    ''' </summary>
    Private Sub ATSelLangFont(ByVal WMyRange As Word.Range, ByVal PP_Sw As Boolean)

        Try
            If PP_Sw = True Then
                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                    WMyRange.LanguageIDFarEast = CInt(L_Select_LangID(regDataNew.nCJJC_Sel, 1))
                    WMyRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                Else
                    WMyRange.LanguageID = CInt(L_Select_LangID(regDataNew.nCJJC_Sel, 1))
                    WMyRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                End If
            Else
                If Left(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                    WMyRange.LanguageIDFarEast = CInt(L_Select_LangID(regDataNew.nCJJC_Sel, 2))
                    WMyRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 2)
                Else
                    WMyRange.LanguageID = CInt(L_Select_LangID(regDataNew.nCJJC_Sel, 2))
                    WMyRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 2)
                End If
                WMyRange.Font.Italic = True
            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Reads the engine result from the clipboard, clears the clipboard and strips trailing control
    ''' characters with LE_ControlCut. When bDownAllow is True, each line feed becomes Chr(11) and
    ''' each carriage return a space, so the result stays in one paragraph. Example: ab, CR, LF, c,
    ''' CR, LF becomes ab, space, Chr(11), c. Errors return an empty string.
    ''' </summary>
    Private Function ATResTextEdit(ByVal bDownAllow As Boolean) As String

        Dim nj As Long
        Dim tmp_Buff As String

        Try
            ATResTextEdit = ""

            tmp_Buff = My.Computer.Clipboard.GetText
            My.Computer.Clipboard.Clear()

            tmp_Buff = LE_ControlCut(tmp_Buff)

            If bDownAllow = True Then
                For nj = 1 To Len(tmp_Buff)
                    If Asc(Mid(tmp_Buff, nj, 1)) = 10 Then
                        Mid(tmp_Buff, nj, 1) = Chr(11)
                    End If
                    If Asc(Mid(tmp_Buff, nj, 1)) = 13 Then
                        Mid(tmp_Buff, nj, 1) = " "
                    End If
                Next nj
            End If

            ATResTextEdit = tmp_Buff

        Catch

            ATResTextEdit = ""

        End Try

    End Function

    ''' <summary>
    ''' Removes every trailing character below a space and stops at the first printable one from the
    ''' end; control characters inside the text are kept. Example: CR followed by LF alone gives an
    ''' empty string. An error returns the input unchanged.
    ''' </summary>
    Public Function LE_ControlCut(ByVal PstrText As String) As String

        Dim nc As Long
        Dim ncc As Long

        Try

            ncc = 0
            For nc = Len(PstrText) To 1 Step -1
                If Mid(PstrText, nc, 1) >= " " Then
                    Exit For
                End If
                ncc = ncc + 1
            Next nc
            If ncc > 0 Then
                LE_ControlCut = Left(PstrText, Len(PstrText) - ncc)
            Else
                LE_ControlCut = PstrText
            End If

        Catch

            LE_ControlCut = PstrText

        End Try

    End Function

    'Fort EndNote言語ID入れる 2008.02.12
    Private Sub ATFEC_Proc(ByVal WMyRange As Word.Range, ByVal WFESel As Long, ByVal WFENIndex As Long, ByVal PP_Sw As Boolean)
        ' Sets the language and font of one note in WMyRange. WFESel gives the kind (1 footnote, 2
        ' endnote, 3 comment) and WFENIndex its index. Entry 1 is used when PP_Sw is True and
        ' entry 2 otherwise. Far East properties are set unless the L_Select string ends in 3.
        ' Errors are ignored.
        Dim bsLangID As Long
        Dim bsNameFarEast As String

        Try
            If PP_Sw = True Then
                bsLangID = L_Select_LangID(regDataNew.nCJJC_Sel, 1)
                bsNameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                    Select Case WFESel
                        Case 1
                            WMyRange.Footnotes(WFENIndex).Range.LanguageIDFarEast = bsLangID
                            WMyRange.Footnotes(WFENIndex).Range.Font.NameFarEast = bsNameFarEast
                        Case 2
                            WMyRange.Endnotes(WFENIndex).Range.LanguageIDFarEast = bsLangID
                            WMyRange.Endnotes(WFENIndex).Range.Font.NameFarEast = bsNameFarEast
                        Case 3
                            WMyRange.Comments(WFENIndex).Range.LanguageIDFarEast = bsLangID
                            WMyRange.Comments(WFENIndex).Range.Font.NameFarEast = bsNameFarEast
                    End Select
                Else
                    Select Case WFESel
                        Case 1
                            WMyRange.Footnotes(WFENIndex).Range.LanguageID = bsLangID
                            WMyRange.Footnotes(WFENIndex).Range.Font.Name = bsNameFarEast
                        Case 2
                            WMyRange.Endnotes(WFENIndex).Range.LanguageID = bsLangID
                            WMyRange.Endnotes(WFENIndex).Range.Font.Name = bsNameFarEast
                        Case 3
                            WMyRange.Comments(WFENIndex).Range.LanguageID = bsLangID
                            WMyRange.Comments(WFENIndex).Range.Font.Name = bsNameFarEast
                    End Select
                End If
            Else
                bsLangID = L_Select_LangID(regDataNew.nCJJC_Sel, 2)
                bsNameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 2)
                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                    Select Case WFESel
                        Case 1
                            WMyRange.Footnotes(WFENIndex).Range.LanguageIDFarEast = bsLangID
                            WMyRange.Footnotes(WFENIndex).Range.Font.NameFarEast = bsNameFarEast
                        Case 2
                            WMyRange.Endnotes(WFENIndex).Range.LanguageIDFarEast = bsLangID
                            WMyRange.Endnotes(WFENIndex).Range.Font.NameFarEast = bsNameFarEast
                        Case 3
                            WMyRange.Comments(WFENIndex).Range.LanguageIDFarEast = bsLangID
                            WMyRange.Comments(WFENIndex).Range.Font.NameFarEast = bsNameFarEast
                    End Select
                Else
                    Select Case WFESel
                        Case 1
                            WMyRange.Footnotes(WFENIndex).Range.LanguageID = bsLangID
                            WMyRange.Footnotes(WFENIndex).Range.Font.Name = bsNameFarEast
                        Case 2
                            WMyRange.Endnotes(WFENIndex).Range.LanguageID = bsLangID
                            WMyRange.Endnotes(WFENIndex).Range.Font.Name = bsNameFarEast
                        Case 3
                            WMyRange.Comments(WFENIndex).Range.LanguageID = bsLangID
                            WMyRange.Comments(WFENIndex).Range.Font.Name = bsNameFarEast
                    End Select
                End If

            End If


        Catch
        End Try
    End Sub

    'Fort EndNote言語ID入れる 2008.02.12
    Private Sub ATFECStartEnd(ByVal WMyRange As Word.Range, ByVal Wk As Long, ByRef Wlmo As Long, ByRef FEC_Count As Long, ByVal lmoSw As Integer)

        ' Fills slot Wk with kind lmoSw, the start and end of the reference mark and the note
        ' index Wlmo, then advances the caller's cursor Wlmo by reference. When the cursor passes
        ' FEC_Count, the caller's count becomes 0 by reference, which removes that kind from later
        ' temp choices. Example: FEC_Count 2 and Wlmo 2 give Wlmo 3, so the count becomes 0.
        Try
            'Const lmoSw = 1　2011.01.25 消したため、仮引数に Byval lmoSw As Integer　をつけて代用
            FESel(Wk) = lmoSw
            Select Case lmoSw
                Case 1
                    FENPos(Wk) = WMyRange.Footnotes(Wlmo).Reference.Start
                    FENEPos(Wk) = WMyRange.Footnotes(Wlmo).Reference.End
                Case 2
                    FENPos(Wk) = WMyRange.Endnotes(Wlmo).Reference.Start
                    FENEPos(Wk) = WMyRange.Endnotes(Wlmo).Reference.End
                Case 3
                    FENPos(Wk) = WMyRange.Comments(Wlmo).Reference.Start
                    FENEPos(Wk) = WMyRange.Comments(Wlmo).Reference.End
            End Select
            FENIndex(Wk) = Wlmo
            Wlmo = Wlmo + 1
            If Wlmo > FEC_Count Then
                FEC_Count = 0
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the first free file name in strPath: the base name, the L_Select_LangExt text and a
    ''' counter starting at 1, then the extension. The last dot from the second character on splits
    ''' base from extension, and strExitName receives the extension with its dot. Example:
    ''' report.docx with suffix S gives reportS1.docx, or reportS2.docx if that exists. If all 32767
    ''' counters are taken, the last name tried is returned.
    ''' </summary>
    Private Function CreateFileNameEx(ByVal strPath As String, ByVal strName As String, ByRef strExitName As String) As String
        Dim ss As Long
        Dim tt As Long
        Dim ww As Long
        Dim dmy_Buff As String

        Try
            dmy_Buff = ""
            tt = Len(strName)
            For ss = tt To 2 Step -1
                If Mid(strName, ss, 1) = "." Then
                    Exit For
                End If
            Next ss

            strExitName = Right(strName, tt - ss + 1)

            For ww = 1 To 32767
                dmy_Buff = Left(strName, ss - 1) & L_Select_LangExt(nCJ_JCSel) & Format(ww)

                If ss > 1 Then dmy_Buff = dmy_Buff & strExitName
                If ExistFile(strPath, dmy_Buff, strExitName) = False Then Exit For
            Next ww
            CreateFileNameEx = dmy_Buff

        Catch

            CreateFileNameEx = ""

        End Try

    End Function

    ''' <summary>
    ''' Lists the files directly in strPath whose names end with strExitName and compares each full
    ''' path with strPath combined with strName. A match returns True. No match, or any error such
    ''' as a missing folder, returns False.
    ''' </summary>
    Public Function ExistFile(ByVal strPath As String, ByVal strName As String, ByVal strExitName As String) As Boolean

        Dim ss As Long
        Dim temp As String

        Try

            ExistFile = False

            Dim pattern As String = "*" & strExitName

            temp = System.IO.Path.Combine(strPath, strName)
            ss = -1

            For Each foundFile As String In My.Computer.FileSystem.GetFiles(strPath, FileIO.SearchOption.SearchTopLevelOnly, pattern)
                If foundFile = temp Then
                    ss = 1
                    Exit For
                End If
            Next


            If ss = -1 Then
                ExistFile = False
            Else
                ExistFile = True
            End If

        Catch

            ExistFile = False

        End Try

    End Function

    ''' <summary>
    ''' Translates the headers and footers of each section. The primary set is always done. The
    ''' even-page set is done only when odd and even headers differ, and the first-page set only
    ''' when a different first page is set. Each story's paragraphs go through ATOneParagraphProc
    ''' marked as header/footer text. i starts at 0, so the first section always qualifies.
    ''' </summary>
    Private Function TransHeaderFooter(ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean
        Dim Ret_Temp As Boolean
        Dim MyHeadSection As Word.Section
        Dim nCount As Long
        Dim LngRange As Long
        Dim LngCount As Long
        Dim HFindex(2) As Word.WdHeaderFooterIndex

        Dim i As Int32

        Dim nObjectsCount As Long

        Try

            HFindex(0) = WdHeaderFooterIndex.wdHeaderFooterPrimary
            HFindex(1) = WdHeaderFooterIndex.wdHeaderFooterEvenPages
            HFindex(2) = WdHeaderFooterIndex.wdHeaderFooterFirstPage

            i = 0
            For Each MyHeadSection In oWord.ActiveDocument.Sections

                With MyHeadSection
                    'PrimaryページをヘッダーとFOOTが大体一緒だから2ページ目から。
                    If Not (.Range.Information(WdInformation.wdActiveEndPageNumber) = i) Then
                        For i_Index As Long = 0 To 2

                            '2 else = evenpage, , ,2 else = FirstPage
                            If i_Index = 1 And .PageSetup.OddAndEvenPagesHeaderFooter = 0 Then
                                Continue For
                            ElseIf i_Index = 2 And MyHeadSection.PageSetup.DifferentFirstPageHeaderFooter = 0 Then
                                Exit For
                            End If

                            ' ヘッダー処理 2008.02.08
                            LngCount = .Headers(HFindex(i_Index)).Range.Paragraphs.Count
                            LngRange = 0

                            Do While LngRange < LngCount
                                LngRange = LngRange + 1
                                nCount = 0

                                nObjectsCount = .Headers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.InlineShapes.Count
                                Ret_Temp = False

                                ' Ret_Temp doubles as the imgFlag argument. It is True when the
                                ' paragraph has inline shapes, so the text around them is
                                ' translated segment by segment. With bFENotes, the shapes are
                                ' deleted last-first and the paragraph is handled as plain text.
                                If nObjectsCount >= 1 Then
                                    Ret_Temp = True
                                End If

                                If regDataNew.bFENotes Then
                                    If nObjectsCount >= 1 Then
                                        For LngIndex As Long = nObjectsCount To 1 Step -1
                                            .Headers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.InlineShapes(LngIndex).Delete()
                                        Next
                                        nObjectsCount = 0
                                        Ret_Temp = False
                                    End If
                                End If

                                ' A header paragraph already tagged with language entry 1 in its
                                ' Far East language is treated as translated, and an empty one is
                                ' skipped. The footer loop compares LanguageID instead and has no
                                ' length check.
                                If Not .Headers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.LanguageIDFarEast = L_Select_LangID(regDataNew.nCJJC_Sel, 1) Then
                                    '２００８３０２７for ドシェイプがあっても１文字も英語化されないバグ
                                    If Len(.Headers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.Text) > 0 Then
                                        Ret_Temp = ATOneParagraphProc(.Headers(HFindex(i_Index)).Range.Paragraphs(LngRange), LngRange, nObjectsCount, nCount, Ret_Temp, False, False, True)
                                        If Ret_Temp Then
                                        Else
                                            GoTo TransHeaderFooter_Err
                                        End If
                                    End If
                                End If

                            Loop

                            LngCount = .Footers(HFindex(i_Index)).Range.Paragraphs.Count
                            LngRange = 0
                            Do While LngRange < LngCount
                                LngRange = LngRange + 1
                                nCount = 0

                                nObjectsCount = .Footers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.InlineShapes.Count
                                Ret_Temp = False

                                If nObjectsCount >= 1 Then
                                    Ret_Temp = True
                                End If

                                If regDataNew.bFENotes Then
                                    If nObjectsCount >= 1 Then
                                        For LngIndex As Long = nObjectsCount To 1 Step -1
                                            .Footers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.InlineShapes(LngIndex).Delete()
                                        Next
                                        nObjectsCount = 0
                                        Ret_Temp = False
                                    End If
                                End If

                                '２００８１１２６　フッター左右違い　ApplyDiffRight =-1 である時数内右側にフッターが存在した時、回り込で翻訳されないバク　１１_２６
                                If Not .Footers(HFindex(i_Index)).Range.Paragraphs(LngRange).Range.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel, 1) Then
                                    If ATOneParagraphProc(.Footers(HFindex(i_Index)).Range.Paragraphs(LngRange), LngRange, nObjectsCount, nCount, Ret_Temp, False, False, True) = False Then
                                        GoTo TransHeaderFooter_Err
                                    End If
                                End If
                            Loop
                        Next i_Index
                        'ページ数取得
                        ' The page this section ends on; a next section ending on it is skipped.
                        i = CType(.Range.Information(WdInformation.wdActiveEndPageNumber), Int32)
                    End If
                End With
            Next

            ' After the header/footer pass, the selection returns to the first body paragraph.
            oWord.ActiveDocument.Paragraphs(1).Range.Select()

            TransHeaderFooter = True
            GoTo TransHeaderFooter_Exit

' Only a False result from a paragraph leads here. The Catch returns True, so an exception does
' not stop Main.
TransHeaderFooter_Err:
            TransHeaderFooter = False

        Catch

            TransHeaderFooter = True

        End Try
TransHeaderFooter_Exit:

    End Function

    'テキストボックス翻訳（暫定バージョン）
    Public Function TransShapes(ByVal TBObj As Word.Shapes, ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean

        ' Visits each floating shape in turn. Each shape adds one progress step and one
        ' cancellation check. Groups go to TransAutoShape_Group, canvases to
        ' TransShapes_Canvas_GroupTB, and autoshapes, callouts and text boxes holding text to
        ' TransShapes_AS_CALL_TB. Other types, such as pictures, are passed over. Only a
        ' cancellation or a False from the group handler returns False; an exception returns True.
        Dim TbAllAutoCount As Long      'AutoShapesの数
        Dim AllAutoCount As Int32

        'Topctrlはベース翻訳(、翻訳中表示)で profiteを算出する部分で使う
        Dim Topctrl(10) As Long
        Dim Midctrl(10) As Long
        Dim Lowctrl(10) As Long

        Dim ngTOP(10) As Long       'AutoShapesの数

        Dim TbShapes As Word.Shape      'ワードスクリーン内のすべてのシェイプ

        Try

            TbAllAutoCount = TBObj.Count

            ' No floating shapes means nothing to do, and the result is True.
            If TbAllAutoCount = 0 Then
                GoTo TransShapes_Last
            End If

            AllAutoCount = 0

            For Each TbShapes In TBObj

                AllAutoCount = AllAutoCount + 1
                NowPostion = NowPostion + 1

                If bBatch = True Then
                    Call JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                    If Go_Or_Stop = "STOP" Then
                        GoTo TransShapes_Err
                    Else
                        Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                    End If
                Else
                    System.Windows.Forms.Application.DoEvents()

                    ' 2005年10月21日 Add 中止 ------------------>>>>
                    If TransKeikaDlg.bSelTransFlag = True Then
                        GoTo TransShapes_Err
                    End If
                    ' 2005年10月21日 Add <<<<------------------
                End If


                If TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape Or _
                   TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoCallout Or _
                   TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Or _
                   TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Or _
                   TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoCanvas Then
                    If TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then

                        If Not TransAutoShape_Group(TbShapes, TransKeikaDlg) Then '2013.03.12
                            GoTo TransShapes_Err
                        End If

                    ElseIf TbShapes.Type = Microsoft.Office.Core.MsoShapeType.msoCanvas Then
                        'キャンバスを含んだグループの時
                        Call TransShapes_Canvas_GroupTB(TbShapes, TransKeikaDlg)
                    Else

                        If TbShapes.TextFrame.HasText Then
                            Call TransShapes_AS_CALL_TB(TbShapes, TransKeikaDlg)
                        End If
                        '2013.03.12 end_here
                    End If
                End If


            Next

TransShapes_Last:
            TransShapes = True
            GoTo TransShapes_Exit
TransShapes_Err:
            TransShapes = False

        Catch SHException As Exception

            TransShapes = True

        End Try
TransShapes_Exit:

    End Function

    '20130512 from here　AutoShapeの中のチャートとSmartArt
    Public Function TransAutoShape_Chart(ByVal shapeObj As Word.InlineShapes, ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean

        ' For each inline shape, checks for cancellation without advancing NowPostion and passes
        ' charts to TransAutoShape_Chart_Sub, whose result is not checked. On Error sends any
        ' runtime error to the same False exit as a cancellation.
        On Error GoTo TransAutoShape_Chart_Err

        Dim i As Int32          'ﾙｰﾌﾟｶｳﾝﾀ用

        TransAutoShape_Chart = True

        For Each aInlineShapes As Word.InlineShape In shapeObj

            If bBatch = False Then

                System.Windows.Forms.Application.DoEvents()

                If TransKeikaDlg.bSelTransFlag = True Then
                    GoTo TransAutoShape_Chart_Err
                End If
            Else
                Call JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                If Go_Or_Stop = "STOP" Then
                    GoTo TransAutoShape_Chart_Err
                Else
                    Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                End If
            End If

            If aInlineShapes.HasChart = Microsoft.Office.Core.MsoTriState.msoTrue Then

                Call TransAutoShape_Chart_Sub(aInlineShapes)

            End If

        Next

        Exit Function

TransAutoShape_Chart_Err:
        TransAutoShape_Chart = False

    End Function

    ''' <summary>
    ''' Translates only the chart title. It clears the clipboard, copies the title text, calls the
    ''' engine with arguments 1 and 2, sets the title font to entry 1's font and pastes the
    ''' clipboard back over the title. The pasted text is whatever the clipboard holds after the
    ''' call, without ATResTextEdit's cleanup. A negative return leaves the title untouched and
    ''' gives False.
    ''' </summary>
    Public Function TransAutoShape_Chart_Sub(ByVal shapeObj As Word.InlineShape) As Boolean

        Dim ret As Long

        Try

            If shapeObj.Chart.HasTitle Then

                'クリップボードの中をクリア
                My.Computer.Clipboard.Clear()

                'クリップボードにタイトル文字列設定
                shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.Copy()

                '翻訳作業領域に設定する 2014.01.24
                ret = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)

                If ret < 0 Then GoTo TransAutoShape_Chart_Sub_Error

                '初期言語サイズを設定         
                If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                    shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.Characters.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                Else
                    shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                End If

                'タイトル文字列貼り付け 
                shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.Paste()

            End If

            TransAutoShape_Chart_Sub = True

            Exit Function

TransAutoShape_Chart_Sub_Error:
            TransAutoShape_Chart_Sub = False

        Catch ex As Exception

            TransAutoShape_Chart_Sub = False
        End Try

    End Function

    Public Function TransAutoShape_SmartArt(ByVal shapeObj As Word.InlineShapes, ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean

        ' Checks for cancellation per inline shape and hands each SmartArt node tree to
        ' TransAutoShape_SmartArt_Sub. The result is set to True after the loop whatever the sub
        ' returned, so only a cancellation or a runtime error gives False.
        On Error GoTo TransAutoShape_SmartArt_Err

        Dim i As Int32          'ﾙｰﾌﾟｶｳﾝﾀ用

        TransAutoShape_SmartArt = True

        For Each aInlineShapes As Word.InlineShape In shapeObj

            If bBatch = False Then

                System.Windows.Forms.Application.DoEvents()

                If TransKeikaDlg.bSelTransFlag = True Then
                    GoTo TransAutoShape_SmartArt_Err
                End If
            Else
                Call JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                If Go_Or_Stop = "STOP" Then
                    GoTo TransAutoShape_SmartArt_Err
                Else
                    Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                End If
            End If

            If aInlineShapes.HasSmartArt = Microsoft.Office.Core.MsoTriState.msoTrue Then

                If aInlineShapes.SmartArt.Nodes.Count > 0 Then

                    TransAutoShape_SmartArt = TransAutoShape_SmartArt_Sub(aInlineShapes.SmartArt.Nodes)

                End If

            End If

        Next

        TransAutoShape_SmartArt = True

        Exit Function

TransAutoShape_SmartArt_Err:
        TransAutoShape_SmartArt = False

    End Function

    Public Function TransAutoShape_SmartArt_Sub(ByVal SArtNodesObj As Microsoft.Office.Core.SmartArtNodes) As Boolean

        ' Walks SmartArt nodes depth first. Each node with text is copied, sent to the engine with
        ' arguments 1 and 2, tagged with language entry 1 and its font, and pasted back; its child
        ' nodes are then handled by recursion. A negative engine return ends this level with
        ' False. The results of the child levels are not checked.
        On Error GoTo TransAutoShape_SmartArt_Sub_Error

        Dim i As Int32          'ﾙｰﾌﾟｶｳﾝﾀ用
        Dim ret As Long

        If SArtNodesObj.Count > 0 Then
            For i = 1 To SArtNodesObj.Count

                If SArtNodesObj(i).TextFrame2.HasText Then

                    'クリップボードの中をクリア
                    My.Computer.Clipboard.Clear()

                    'クリップボードにタイトル文字列設定
                    SArtNodesObj(i).TextFrame2.TextRange.Copy()

                    '翻訳作業領域に設定する 2014.01.24
                    ret = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)

                    If ret < 0 Then GoTo TransAutoShape_SmartArt_Sub_Error


                    SArtNodesObj(i).TextFrame2.TextRange.Characters.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel, 1)

                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                        SArtNodesObj(i).TextFrame2.TextRange.Characters.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    Else
                        SArtNodesObj(i).TextFrame2.TextRange.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    End If

                    'タイトル文字列貼り付け 
                    SArtNodesObj(i).TextFrame2.TextRange.Paste()

                End If

                If SArtNodesObj(i).Nodes.Count > 0 Then

                    Call TransAutoShape_SmartArt_Sub(SArtNodesObj(i).Nodes)

                End If

            Next

        End If

        TransAutoShape_SmartArt_Sub = True

        Exit Function

TransAutoShape_SmartArt_Sub_Error:
        TransAutoShape_SmartArt_Sub = False
        Exit Function

    End Function
    '20130512 to here　AutoShapeの中のチャートとSmartArt

    Private Function TransShapes_AS_CALL_TB(ByVal s As Word.Shape, _
     ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean
        ' Translates a text frame's paragraphs one at a time through ATOneParagraphProc marked as
        ' text-box text. Segment mode is on for paragraphs with inline shapes. The paragraph count
        ' is read once. Each paragraph is a cancellation checkpoint that re-posts the current
        ' NowPostion. A cancellation returns False and an exception True.
        Dim ss As Long
        Dim i As Long
        Dim BodyTxtHalf As Boolean
        Dim judg As Boolean
        Dim nParaCount As Long
        Dim nShapeCount As Long

        Try
            If s.TextFrame.HasText Then
                With s.TextFrame
                    nParaCount = .ContainingRange.Paragraphs.Count
                    '繰り返し  画像があっても3字文翻訳
                    ss = 0
                    While ss < nParaCount

                        If bBatch = False Then
                            System.Windows.Forms.Application.DoEvents()

                            If TransKeikaDlg.bSelTransFlag = True Then
                                GoTo TransShapes_AS_CALL_TB_Err
                            End If
                        Else
                            Call JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                            If Go_Or_Stop = "STOP" Then
                                GoTo TransShapes_AS_CALL_TB_Err
                            Else
                                Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                            End If
                        End If

                        ss = ss + 1

                        nShapeCount = .ContainingRange.Paragraphs(ss).Range.InlineShapes.Count
                        BodyTxtHalf = False

                        If nShapeCount >= 1 Then
                            BodyTxtHalf = True
                        End If
                        '20100709追加 ↑

                        judg = ATOneParagraphProc(.ContainingRange.Paragraphs(ss), ss, nShapeCount, i, BodyTxtHalf, True, False, False)
                        If judg = False Then
                            GoTo TransShapes_AS_CALL_TB_Err
                        End If
                    End While

                End With
            End If

            TransShapes_AS_CALL_TB = True
            GoTo TransShapes_AS_CALL_TB_Exit
TransShapes_AS_CALL_TB_Err:
            TransShapes_AS_CALL_TB = False

TransShapes_AS_CALL_TB_Exit:
            Exit Function

        Catch shapeException As Exception

            TransShapes_AS_CALL_TB = True

        End Try

    End Function
    '↑' テキストボックス翻訳（暫定バージョン）

    Private Function TransShapes_Canvas_GroupTB(ByVal s As Word.Shape, _
     ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean

        ' Goes through the canvas's items and opens one level of nested groups. Each item reaches
        ' TransShapes_Canvas, whose results are not checked. Each item is a cancellation
        ' checkpoint, and a cancellation returns False.
        Try
            For Each canvasShape As Word.Shape In s.GroupItems

                If bBatch = False Then
                    System.Windows.Forms.Application.DoEvents()

                    If TransKeikaDlg.bSelTransFlag = True Then
                        GoTo TransShapes_Canvas_GroupTB_Err
                    End If
                Else
                    Call JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                    If Go_Or_Stop = "STOP" Then
                        GoTo TransShapes_Canvas_GroupTB_Err
                    Else
                        Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                    End If
                End If

                ' 2008年04月09日 Add 縦書き対応 canvas box を包含するglope ------------------>>>>
                If canvasShape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                    ''20100709追加 ↓
                    For Each groupShape As Word.Shape In canvasShape.GroupItems
                        TransShapes_Canvas(groupShape)
                    Next
                    ''20100709追加 ↑
                Else
                    TransShapes_Canvas(canvasShape)
                End If

            Next

            TransShapes_Canvas_GroupTB = True
            GoTo TransShapes_Canvas_GroupTB_Exit

TransShapes_Canvas_GroupTB_Err:
            TransShapes_Canvas_GroupTB = False

TransShapes_Canvas_GroupTB_Exit:
            Exit Function

        Catch shapeException As Exception

            TransShapes_Canvas_GroupTB = True

        End Try

    End Function
    '↑' テキストボックス翻訳（暫定バージョン）

    Private Function TransShapes_Canvas(ByVal s As Word.Shape) As Boolean
        ' The same per-paragraph loop as TransShapes_AS_CALL_TB, but over TextFrame.TextRange and
        ' without cancellation checks. A False paragraph result returns False and an exception
        ' returns True.
        Dim ss As Long
        Dim i As Long
        Dim nShapeCount As Long
        Dim nParaCount As Long          '2008.03.13 add 20080313

        Try
            If s.TextFrame.HasText Then
                With s.TextFrame
                    nParaCount = .TextRange.Paragraphs.Count
                    ss = 0
                    While ss < nParaCount

                        ss = ss + 1
                        nShapeCount = .TextRange.Paragraphs(ss).Range.InlineShapes.Count
                        Dim BodyTxtHalf As Boolean = False

                        If nShapeCount >= 1 Then
                            BodyTxtHalf = True
                        End If
                        '20100709追加 ↑
                        ' 2008.03.13 変更 20080313
                        Dim judg As Boolean = ATOneParagraphProc(.TextRange.Paragraphs(ss), ss, nShapeCount, i, BodyTxtHalf, True, False, False)
                        If judg = False Then
                            GoTo TransShapes_Canvas_Err
                        End If
                    End While

                End With
            End If

            TransShapes_Canvas = True
            GoTo TransShapes_Canvas_Exit
TransShapes_Canvas_Err:
            TransShapes_Canvas = False

TransShapes_Canvas_Exit:
            Exit Function

        Catch shapeException As Exception

            TransShapes_Canvas = True

        End Try

    End Function
    '↑' テキストボックス翻訳（暫定バージョン）

    'Text Effectツールを用いた時のテキストを翻訳
    Private Function TransTextEffect() As Boolean

        ' For each inline picture, sends its TextEffect text to the engine through the clipboard
        ' and writes the cleaned result back with entry 1's font. Line breaks are left unconverted
        ' because ATResTextEdit gets False. Errors on one picture are swallowed and the loop
        ' continues. A negative engine return jumps out to the False exit.
        Dim WS As Word.InlineShape
        Dim Sel_Buff1 As String

        Try

            For Each WS In oWord.ActiveDocument.InlineShapes

                Try
                    If WS.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapePicture Then

                        With WS.TextEffect
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(.Text)
                            If JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 0, 1) < 0 Then
                                GoTo TransTextEffect_Err
                            End If
                            Sel_Buff1 = ATResTextEdit(False)
                            .FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            .Text = Sel_Buff1
                        End With

                    End If
                Catch

                End Try

            Next

            TransTextEffect = True
            GoTo TransTextEffect_Exit

TransTextEffect_Err:
            TransTextEffect = False
        Catch
            TransTextEffect = True

        End Try
TransTextEffect_Exit:

    End Function

    ''' <summary>
    ''' Translates every paragraph in every cell of every table. A first pass totals the cell
    ''' paragraphs into AllParaCount. The second pass counts one progress step and one cancellation
    ''' check per table, then sends each cell paragraph to ATOneParagraphProc with IsTable set, so
    ''' end-of-cell marks are trimmed. A cancellation or a False result returns False; an exception
    ''' returns True.
    ''' </summary>
    Private Function TransTables(ByVal TTObj As Object, ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean
        Dim ss As Long
        Dim i As Long
        Dim AllParaCount As Long
        Dim ii As Long
        Dim tt As Long
        Dim BodyTxtHalf As Boolean
        Dim judg As Boolean
        Dim TTRange As Word.Range
        Dim TTCell As Word.Cell
        Dim DocTable As Word.Table
        Dim CellParaCount As Long
        Dim i_Table As Long
        Dim nShapeCount As Long

        Try
            i_Table = TTObj.Tables.Count
            If i_Table < 1 Then
                GoTo TransTables_Last
            End If

            AllParaCount = 0
            ss = 0
            '1回目の繰り返し
            For i = 1 To i_Table
                DocTable = TTObj.Tables(i)
                For Each TTCell In DocTable.Range.Cells
                    TTRange = TTCell.Range
                    AllParaCount = AllParaCount + TTRange.Paragraphs.Count
                Next
            Next
            '2回目の繰り返し
            For i = 1 To i_Table
                NowPostion = NowPostion + 1

                If bBatch = False Then
                    System.Windows.Forms.Application.DoEvents()

                    If TransKeikaDlg.bSelTransFlag = True Then
                        GoTo TransTables_Err
                    End If
                Else
                    judg = JL4RegReadString("FileTransGoSetting", Go_Or_Stop, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7")
                    If Go_Or_Stop = "STOP" Then
                        GoTo TransTables_Err
                    Else
                        Call PostMessage(p_hWnd, WM_USER + 30, OFF_MESS_PROGRESS_POS, NowPostion)
                    End If
                End If

                DocTable = TTObj.Tables(i)
                For Each TTCell In DocTable.Range.Cells
                    TTRange = TTCell.Range
                    ' Here CellParaCount holds the cell's paragraph count, which is read
                    ' once per cell.
                    CellParaCount = TTRange.Paragraphs.Count
                    ii = 0               'セル内の段落数。

                    While ii < CellParaCount
                        ii = ii + 1
                        'ss:全体の中の何番目かがわかるように使用している。判断してますので抜かない。
                        ss = ss + 1

                        nShapeCount = TTRange.Paragraphs(ii).Range.InlineShapes.Count
                        BodyTxtHalf = False
                        If nShapeCount >= 1 Then
                            BodyTxtHalf = True
                        End If

                        ' With bFENotes, a cell paragraph loses its inline shapes, deleted from
                        ' the last index down, and is handled as plain text.
                        If regDataNew.bFENotes Then
                            If nShapeCount >= 1 Then
                                For nShapeLoop As Long = nShapeCount To 1 Step -1
                                    TTRange.Paragraphs(ii).Range.InlineShapes(nShapeLoop).Delete()
                                Next nShapeLoop
                                nShapeCount = 0
                                BodyTxtHalf = False
                            End If
                        End If
                        ' ii is the paragraph's index within its cell. tt is passed as the image
                        ' loop start and is overwritten inside the callee.
                        judg = ATOneParagraphProc(TTRange.Paragraphs(ii), ii, nShapeCount, tt, BodyTxtHalf, False, True, False)
                        If judg = True Then
                        Else
                            GoTo TransTables_Err
                        End If
                    End While
                Next
            Next
TransTables_Last:
            TransTables = True
            GoTo TransTables_Exit

TransTables_Err:
            TransTables = False

TransTables_Exit:
            Exit Function

        Catch TransTablesException As Exception

            TransTables = True

        End Try

    End Function

End Module
