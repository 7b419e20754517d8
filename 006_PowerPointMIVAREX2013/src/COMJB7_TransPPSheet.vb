' Translates the text of the selected PowerPoint slide, either in place or in a new copy of the
' presentation reduced to that one slide. Each piece of text goes through the clipboard to an
' external translation engine, and the result is written back. TransSheet first calls CopyPaste
' when the copy option is set, or shows a warning dialog otherwise. It then sets the MutexTrans
' state, ungroups shapes and walks the shapes by type: WordArt, SmartArt, charts, text frames,
' tables and group items, and finally the slide's notes. For each text frame it records
' per-paragraph font attributes and widths in the shared FT_Array and nParagraphLineWidth,
' translates the whole range or each line, then restores the attributes and shrinks fonts until
' the text fits its old line count and widths. After the mutex state is set, the run ends through
' the ERR_PROC2 or ERR_PROC cleanup, which returns 0 or -1.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

''' <summary>
''' CopyPaste is private, so TransSheet is its only caller, and TransSheet returns -1 whenever
''' CopyPaste returns False.
''' </summary>
Module COMJB7_TransPPSheet
	
	'********************************************************************************
	'　機能：スライドを翻訳する
	'　返値：-1 ..... 処理中止
	'********************************************************************************
	Function TransSheet() As Long
		
		' Progress dialog shown non-modally during the run; its bSelTransFlag is the cancel signal
		' read once per shape, and both cleanup blocks call its Atoshimatu.
		Dim frmTKeika As New COMJB7_TransKeikaDlg
        Dim frmassert As COMJB7_AssertDialog

        ' i and j serve as counters in several separate loops while one shape is processed; the
        ' shape loop itself uses nShapeIdx, so these reuses don't disturb it.
        Dim i As Integer, j As Integer, k As Integer, FontWork As Integer, ParagraphWork As Integer
        Dim LineWork As Integer, nCharPos As Integer, CellRow As Integer, CellColumn As Integer, nShapeIdx As Integer
        Dim nParagraphCount As Integer, nLineCount As Integer
        ' bAllSpaceFlag stays True only when every character of a frame has a code from 0 to 32,
        ' and bYoukaFlag becomes True when any line ends in character 11; both are reset for each
        ' frame before use.
        Dim nCharCount As Integer, bAllSpaceFlag As Boolean, bYoukaFlag As Boolean
        Dim nAsc As Integer
        Dim RC As Long
        Dim oSld As PowerPoint.Slide, oShp As PowerPoint.Shape
        Dim oShp_In As PowerPoint.Shape
		Dim strSaveFullName As String
		
        frmassert = New COMJB7_AssertDialog()
        On Error GoTo ERR_PROC

        oPPoint.ActiveWindow.Selection.Unselect()
		
		strSaveFullName = ""

        ' Copy mode: CopyPaste saves a copy, opens it and leaves only the selected slide, so the
        ' rest of the run works on the opened copy and the original file is not touched. A False
        ' return (unsaved file, a No answer, a failed save or delete) ends with -1 before the
        ' mutex state is set.
        If regDataNew.bCreateSheet = True Then    '訳文シートを作成します
            If CopyPaste(strSaveFullName) = False Then
                Return -1
            End If
        Else                                        '現在のシートで翻訳します
            ' In-place mode: when bDisplayAlert is set, the warning dialog is shown modally and
            ' gbCanceled is read after it closes; True stops with -1 before anything on the slide
            ' changes.
            If regDataNew.bDisplayAlert = True Then     '警告メッセージを表示します
                frmassert.ShowDialog()
                If gbCanceled = True Then
                    Return -1
                End If
            End If
        End If
		
		' Show is non-modal, so control returns here at once and the shape loop runs while the
		' dialog stays open.
		frmTKeika.bSelTransFlag = False 'キャンセルボタン　初期化
		frmTKeika.Show()

        ' From here on, every exit passes through ERR_PROC2 or ERR_PROC. Both make the MutexTrans
        ' "Get" call that pairs with the "Set" on the next line. A runtime error goes to ERR_PROC.
        On Error GoTo ERR_PROC
        RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "MutexTrans", 1000)
		
		' Called once per run, after the mutex state is set and before any text is sent to the
		' engine.
		Call JSWordAppInitial(L_Select(regDataNew.nCJJC_Sel), 3) '補正ファイル、ユーザ辞書登録
		
		' The slide index comes from the active window's selection, so the run works on exactly
		' one slide; if no slide range can be read, the error goes to ERR_PROC and the function
		' returns -1.
		oSld = oPPoint.ActivePresentation.Slides(oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex) '選択されたスライドオブジェクトを取得
		
		' First pass: each group among the slide's shapes is broken up so its members become
		' separate shapes. The loop bound is read once when the loop starts, so shapes added by
		' ungrouping lie past it and aren't checked in this pass.
		For i = 1 To oSld.Shapes.Count ' スライドの中でループ
			oShp = oSld.Shapes(i) '　スライドの中の図形が、

			If oShp.Type = MsoShapeType.msoGroup Then '
                oShp.Ungroup() '　グループ化されていれば、グループを解除
            End If
			
			oShp = Nothing
		Next 
		
		' Second pass over the shapes; the count is read again here, so it includes the ungrouped
		' members. OLE objects are skipped, and every other shape goes through the group branch
		' and then the type chain below.
		For nShapeIdx = 1 To oSld.Shapes.Count  '　スライドの中の図形の数だけ、繰り返します
			' DoEvents lets the progress dialog handle a click on its cancel button between
			' shapes. A cancel goes to ERR_PROC, so the function returns -1 and, in copy mode,
			' does not save the copy.
			System.Windows.Forms.Application.DoEvents()
			
			If frmTKeika.bSelTransFlag = True Then '　キャンセルボタンが押されたら、翻訳を中止
				GoTo ERR_PROC
			End If
			
			If oSld.Shapes(nShapeIdx).Type = MsoShapeType.msoEmbeddedOLEObject Or oSld.Shapes(nShapeIdx).Type = MsoShapeType.msoLinkedOLEObject Then
				'埋め込みoleまたはリンクoleなのか
				'oleなら処理しない
			Else
				
                oShp = oSld.Shapes(nShapeIdx)
				
				' A shape still of group type here has each of its items handled below. Items get
				' the same WordArt, SmartArt and text-frame treatment as top-level shapes, but
				' charts and tables inside a group have no branch.
				If oShp.Type = MsoShapeType.msoGroup Then
					For	Each oShp_In In oShp.GroupItems '　オートシェープ全てにおいて行う
                        If oShp_In.Type = MsoShapeType.msoEmbeddedOLEObject Or oShp_In.Type = MsoShapeType.msoLinkedOLEObject Then
                            '埋め込みoleまたはリンクoleなのか
                            'oleなら処理しない
                        ElseIf oShp_In.Type = MsoShapeType.msoTextEffect Then '　ワードアートか否か
                
                            ' WordArt text is placed on the clipboard directly as plain text. A
                            ' positive RC from the engine call means the clipboard now holds the
                            ' result, which is read back as the new text.
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(oShp_In.TextEffect.Text)
                
                            RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                            If RC > 0 Then 'ペーストに成功
                                oShp_In.TextEffect.Text = My.Computer.Clipboard.GetText() '　訳文をセット
                                My.Computer.Clipboard.Clear()
                                ' After the text is replaced, the WordArt font name is set from
                                ' L_Select_Font for the current selection with index 1.
                                oShp_In.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            Else
                                GoTo ERR_PROC
                            End If
                        ElseIf oShp_In.Type = MsoShapeType.msoSmartArt Then 'スマートアートなのか??
                            ' A False return from TransAutoShape_SmartArt jumps to TRANS_FIN. That
                            ' skips the remaining shapes and the notes but still runs the
                            ' ERR_PROC2 cleanup and returns 0.
                            If TransAutoShape_SmartArt(oShp_In) = True Then
                                'スマートアート翻訳
                            Else
                                GoTo TRANS_FIN
                            End If
                        ElseIf oShp_In.HasTextFrame Then	'　テキストフレームをもつかどうか
                            If oShp_In.TextFrame.HasText Then '　テキストフレームに文字列が入っているかどうか
                                '　表'
                                bAllSpaceFlag = True
                                ' Only frames holding some character outside codes 0 to 32 are
                                ' sent for translation; a frame of spaces, tabs and breaks is left
                                ' as it is. Example: for "  A", the flag turns False at the A
                                ' (code 65).
                                For nCharPos = 1 To oShp_In.TextFrame.TextRange.Length
                                    If 0 <= Asc(oShp_In.TextFrame.TextRange.Characters(nCharPos, 1).Text) And Asc(oShp_In.TextFrame.TextRange.Characters(nCharPos, 1).Text) <= 32 Then
                                    Else
                                        bAllSpaceFlag = False
                                    End If
                                Next nCharPos
                                If bAllSpaceFlag = False Then
                                    ' Line and paragraph counts are taken before translation.
                                    ' nLineCount is the target the font-shrinking step compares
                                    ' against, and nParagraphCount bounds the restore loop and
                                    ' that step.
                                    nLineCount = oShp_In.TextFrame.TextRange.Lines().Count
                                    nParagraphCount = oShp_In.TextFrame.TextRange.Paragraphs().Count
                                    For FontWork = 1 To nParagraphCount
                                        ' Only paragraphs 1 to 200 are recorded, so FT_Array and
                                        ' nParagraphLineWidth are written at indexes 1 to 200
                                        ' only.
                                        If FontWork > 200 Then
                                            Exit For
                                        End If
                                        ' Each paragraph's attributes come from its first
                                        ' character, so after restoring, a paragraph with mixed
                                        ' formatting takes the formatting of its first character
                                        ' throughout.
                                        FT_Array(FontWork).Emboss = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Emboss
                                        FT_Array(FontWork).Italic = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Italic
                                        FT_Array(FontWork).Shadow = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Shadow
                                        FT_Array(FontWork).Subscript = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Subscript
                                        FT_Array(FontWork).Superscript = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Superscript
                                        FT_Array(FontWork).Underline = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Underline
                                        FT_Array(FontWork).Size = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Size
                                        FT_Array(FontWork).Color = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Color.RGB
                                        ' The width before translation is the limit the final
                                        ' shrinking step holds each paragraph to.
                                        nParagraphLineWidth(FontWork) = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).BoundWidth
                                    Next FontWork
                                    bYoukaFlag = False
                                    ' Scans line ends until the first one ending in character 11,
                                    ' the vertical tab PowerPoint stores for a line break inside a
                                    ' paragraph. One such line switches the whole frame to
                                    ' line-by-line translation.
                                    For ParagraphWork = 1 To oShp_In.TextFrame.TextRange.Paragraphs().Count
                                        For LineWork = 1 To oShp_In.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines().Count 'ラインの数だけ
                                            nCharCount = oShp_In.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count 'キャラクタカウント
                                            ' Characters(nCharCount, 1) is the last character of
                                            ' the line; a line ending without a break character
                                            ' just fails the test.
                                            nAsc = Asc(oShp_In.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount, 1).Text)
                                            If nAsc = 11 Then
                                                bYoukaFlag = True
                                                Exit For
                                            End If
                                        Next LineWork
                                        If bYoukaFlag = True Then
                                            Exit For
                                        End If
                                    Next ParagraphWork
                                    ' Line-by-line mode keeps each manual break in place by
                                    ' translating only the text before it. Paragraphs and lines
                                    ' are taken from last to first, so when a pasted translation
                                    ' changes a line's length, the lines still to be done, which
                                    ' lie before it, keep their positions.
                                    If bYoukaFlag = True Then
                                        '　段落の数だけ行う'
                                        For j = oShp_In.TextFrame.TextRange.Paragraphs().Count To 1 Step -1
                                            '　ラインの数だけ' '最後のラインの伴う改行（キャリッジリターン,垂直タブ、ラインフィード）は、翻訳後、一番最後のラインにincluedされる為、適当にカウントをマイナスする
                                            For i = oShp_In.TextFrame.TextRange.Paragraphs(j).Lines().Count To 1 Step -1
                                                nCharCount = oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters.Count
                                                nAsc = Asc(oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(nCharCount, 1).Text)
                                                ' Example: a line of 6 characters whose last one is
                                                ' code 11 sends characters 1 to 5 and leaves the
                                                ' break. A line made only of a break drops to 0 and
                                                ' is skipped by the next test.
                                                If nAsc = 13 Or nAsc = 11 Or nAsc = 10 Then nCharCount = nCharCount - 1
                                                If nCharCount > 0 Then
                                                    ' ClipTransInvoke is set to 1 before each engine
                                                    ' call for text, whereas the WordArt branches call
                                                    ' the engine without it.
                                                    RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1)
                                                    ' Copy puts exactly those characters on the
                                                    ' clipboard, and the Paste below replaces the same
                                                    ' span with the engine's result, leaving the break
                                                    ' after it in place.
                                                    oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Copy()
                                                    
                                                    RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                                    If RC > 0 Then 'ペーストに成功
                                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Paste()
                                                        My.Computer.Clipboard.Clear()
                                                    Else
                                                        ' A failed call in a text frame jumps to ERR_PROC2.
                                                        ' That ends the run but returns 0 and, in copy mode,
                                                        ' saves what was translated so far.
                                                        GoTo ERR_PROC2
                                                    End If
                                                End If
                                            Next i
                                        Next j
                                    Else
                                        '　ラインの数だけ'
                                        RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                                        ' Whole-frame mode: the entire range goes out in one call.
                                        ' Assigning the plain text that comes back replaces all
                                        ' runs, which is why the recorded attributes are applied
                                        ' again afterwards.
                                        oShp_In.TextFrame.TextRange.Copy()
                                        RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                        If RC > 0 Then 'ペーストに成功
                                            oShp_In.TextFrame.TextRange.Text = My.Computer.Clipboard.GetText() '　訳文をセット
                                            My.Computer.Clipboard.Clear()
                                        Else
                                            GoTo ERR_PROC2
                                        End If
                                    End If
                                    ' The whole range is tagged with the target language ID. The
                                    ' font is then set as the ASCII font when the last character
                                    ' of the L_Select value is "3", and as the Far East font
                                    ' otherwise.
                                    oShp_In.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                    If Right$(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                        oShp_In.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    Else
                                        oShp_In.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                    End If
                                    ' Attributes are restored for each paragraph counted before
                                    ' translation. Example: with 250 such paragraphs, paragraphs
                                    ' 201 to 250 all receive the attributes saved in slot 200.
                                    For j = 1 To nParagraphCount
                                        If j <= 200 Then
                                            k = j
                                        Else
                                            k = 200
                                        End If
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Emboss = FT_Array(k).Emboss
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Italic = FT_Array(k).Italic
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Shadow = FT_Array(k).Shadow
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Subscript = FT_Array(k).Subscript
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Superscript = FT_Array(k).Superscript
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Underline = FT_Array(k).Underline
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size = FT_Array(k).Size
                                        oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Color.RGB = FT_Array(k).Color
                                    Next j
                                    ' If the translation wraps onto more lines than before, every
                                    ' paragraph shrinks by 1 point per pass until the line count
                                    ' is back to the old one. Example: 18-point text that went
                                    ' from 3 to 4 lines steps to 17, 16 and so on, stopping at the
                                    ' first size that fits in 3 lines, or at 10.
                                    If nLineCount < oShp_In.TextFrame.TextRange.Lines().Count Then
                                        i = 1
                                        Do While nLineCount < oShp_In.TextFrame.TextRange.Lines().Count
                                            ' The 100-pass limit ends the loop even when every
                                            ' size has reached 10 and the text still takes extra
                                            ' lines, since no pass can change anything then.
                                            If i > 100 Then
                                                Exit Do
                                            End If
                                            For j = 1 To nParagraphCount
                                                If oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size > 10 Then
                                                    oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size = oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size - 1
                                                End If
                                            Next j
                                            i = i + 1
                                        Loop
                                    End If
                                    ' Per-paragraph width check for paragraphs 1 to 200: any
                                    ' paragraph now wider than its recorded width shrinks 1 point
                                    ' per pass, with the same 10-point floor and 100-pass limit.
                                    For i = 1 To oShp_In.TextFrame.TextRange.Paragraphs().Count
                                        If i > 200 Then
                                            Exit For
                                        End If
                                        If oShp_In.TextFrame.TextRange.Paragraphs(i).BoundWidth > nParagraphLineWidth(i) Then
                                            j = 1
                                            Do While oShp_In.TextFrame.TextRange.Paragraphs(i).BoundWidth > nParagraphLineWidth(i)
                                                If j > 100 Then
                                                    Exit Do
                                                End If
                                                ' A paragraph already at 10 points or less keeps its
                                                ' size, so from then on each pass only counts toward
                                                ' the limit.
                                                If oShp_In.TextFrame.TextRange.Paragraphs(i).Font.Size > 10 Then
                                                    oShp_In.TextFrame.TextRange.Paragraphs(i).Font.Size = oShp_In.TextFrame.TextRange.Paragraphs(i).Font.Size - 1
                                                End If
                                                j = j + 1
                                            Loop
                                        End If
                                    Next
                                End If
                            End If
                            '　テキストフレームに文字列が入っているか'
                            '　テキストボックスかオートシェープ　文字列あり'
                        End If
                    Next	'　オートシェープ全てにおいて行う'
                End If
                ' This chain runs for every non-OLE shape, including one just handled as a group.
                If oShp.Type = MsoShapeType.msoTextEffect Then '　ワードアートか否か
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetText(oShp.TextEffect.Text)
                    ' Same clipboard round trip as for WordArt inside a group. A failure here goes
                    ' to ERR_PROC and the run returns -1, unlike text-frame failures, which go to
                    ' ERR_PROC2 and return 0.
                    RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                    If RC > 0 Then 'ペーストに成功
                        oShp.TextEffect.Text = My.Computer.Clipboard.GetText() '　訳文をセット
                        My.Computer.Clipboard.Clear()
                        oShp.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    Else
                        GoTo ERR_PROC
                    End If
                ElseIf oShp.Type = MsoShapeType.msoSmartArt Then 'スマートアートなのか??
                    ' The shape is looked up again on the active slide by nShapeIdx rather than
                    ' taken from oShp; a False return ends the run through TRANS_FIN with 0.
                    If TransAutoShape_SmartArt(oPPoint.ActivePresentation.Slides(oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex).Shapes(nShapeIdx)) = True Then
                        'SmartArt　翻訳
                    Else
                        GoTo TRANS_FIN
                    End If
                ElseIf oShp.Type = MsoShapeType.msoChart Then 'チャートなのか??
                    ' Charts are handled by TransAutoShape_Chart, with the same early end through
                    ' TRANS_FIN on a False return.
                    If TransAutoShape_Chart(oPPoint.ActivePresentation.Slides(oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex).Shapes(nShapeIdx)) = True Then
                        'チャート　翻訳
                    Else
                        GoTo TRANS_FIN
                    End If
                ElseIf oShp.HasTextFrame Then	'　テキストフレームをもつかどうか
                    ' Top-level text frame: the same steps as for group items: skip blank frames,
                    ' record attributes, translate line by line or whole, restore, then shrink.
                    If oShp.TextFrame.HasText Then '　テキストフレームに文字列が入っているかどうか
                        bAllSpaceFlag = True
                        For nCharPos = 1 To oShp.TextFrame.TextRange.Length
                            If 0 <= Asc(oShp.TextFrame.TextRange.Characters(nCharPos, 1).Text) And Asc(oShp.TextFrame.TextRange.Characters(nCharPos, 1).Text) <= 32 Then
                            Else
                                bAllSpaceFlag = False
                            End If
                        Next nCharPos
                        If bAllSpaceFlag = False Then
                            nLineCount = oShp.TextFrame.TextRange.Lines().Count
                            nParagraphCount = oShp.TextFrame.TextRange.Paragraphs().Count
                            ' The bound here is the paragraph count read again from the range,
                            ' which equals nParagraphCount because nothing has changed yet.
                            For FontWork = 1 To oShp.TextFrame.TextRange.Paragraphs().Count
                                If FontWork > 200 Then
                                    Exit For
                                End If
                                FT_Array(FontWork).Emboss = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Emboss
                                FT_Array(FontWork).Italic = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Italic
                                FT_Array(FontWork).Shadow = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Shadow
                                FT_Array(FontWork).Subscript = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Subscript
                                FT_Array(FontWork).Superscript = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Superscript
                                FT_Array(FontWork).Underline = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Underline
                                FT_Array(FontWork).Size = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Size
                                FT_Array(FontWork).Color = oShp.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Color.RGB
                                nParagraphLineWidth(FontWork) = oShp.TextFrame.TextRange.Paragraphs(FontWork).BoundWidth
                            Next FontWork
                            bYoukaFlag = False
                            For ParagraphWork = 1 To oShp.TextFrame.TextRange.Paragraphs().Count
                                For LineWork = 1 To oShp.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines().Count 'ラインの数だけ
                                    nCharCount = oShp.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count 'キャラクタカウント
                                    nAsc = Asc(oShp.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount, 1).Text)
                                    If nAsc = 11 Then
                                        bYoukaFlag = True
                                        Exit For
                                    End If
                                Next LineWork
                                If bYoukaFlag = True Then
                                    Exit For
                                End If
                            Next ParagraphWork
                            ' Backward line-by-line translation, with the same break handling as
                            ' for group items.
                            If bYoukaFlag = True Then
                                '　段落の数だけ行う'
                                For j = oShp.TextFrame.TextRange.Paragraphs().Count To 1 Step -1
                                    '　ラインの数だけ' '最後のラインの伴う改行（キャリッジリターン,垂直タブ、ラインフィード）は、翻訳後、一番最後のラインにincluedされる為、適当にカウントをマイナスする
                                    For i = oShp.TextFrame.TextRange.Paragraphs(j).Lines().Count To 1 Step -1
                                        nCharCount = oShp.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters.Count
                                        nAsc = Asc(oShp.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(nCharCount, 1).Text)
                                        If nAsc = 13 Or nAsc = 11 Or nAsc = 10 Then nCharCount = nCharCount - 1
                                        If nCharCount > 0 Then
                                            RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                                            oShp.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Copy()
                                            RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                            If RC > 0 Then 'ペーストに成功
                                                oShp.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Paste()
                                                My.Computer.Clipboard.Clear()
                                            Else
                                                GoTo ERR_PROC2
                                            End If
                                        End If
                                    Next i
                                Next j
                            Else
                                '　ラインの数だけ'
                                RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                                oShp.TextFrame.TextRange.Copy()
                    
                                RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                If RC > 0 Then 'ペーストに成功
                                    oShp.TextFrame.TextRange.Text = My.Computer.Clipboard.GetText() '　訳文をセット
                                    My.Computer.Clipboard.Clear()
                                Else
                                    GoTo ERR_PROC2
                                End If
                            End If   '　ラインの数だけ'
                            oShp.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                            If Right$(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                oShp.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            Else
                                oShp.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                            End If
                            ' This restore loop runs over the paragraph count after translation
                            ' rather than nParagraphCount.
                            For j = 1 To oShp.TextFrame.TextRange.Paragraphs().Count
                                If j <= 200 Then
                                    k = j
                                Else
                                    k = 200
                                End If
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Emboss = FT_Array(k).Emboss
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Italic = FT_Array(k).Italic
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Shadow = FT_Array(k).Shadow
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Subscript = FT_Array(k).Subscript
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Superscript = FT_Array(k).Superscript
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Underline = FT_Array(k).Underline
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Size = FT_Array(k).Size
                                oShp.TextFrame.TextRange.Paragraphs(j).Font.Color.RGB = FT_Array(k).Color
                            Next j
                            ' Same line-count shrinking as for group items; the inner loop runs
                            ' over nParagraphCount from before translation.
                            If nLineCount < oShp.TextFrame.TextRange.Lines().Count Then
                                i = 1
                                Do While nLineCount < oShp.TextFrame.TextRange.Lines().Count
                                    If i > 100 Then
                                        Exit Do
                                    End If
                                    For j = 1 To nParagraphCount
                                        If oShp.TextFrame.TextRange.Paragraphs(j).Font.Size > 10 Then
                                            oShp.TextFrame.TextRange.Paragraphs(j).Font.Size = oShp.TextFrame.TextRange.Paragraphs(j).Font.Size - 1
                                        End If
                                    Next j
                                    i = i + 1
                                Loop
                            End If
                            For i = 1 To oShp.TextFrame.TextRange.Paragraphs().Count
                                If i > 200 Then
                                    Exit For
                                End If
                                If oShp.TextFrame.TextRange.Paragraphs(i).BoundWidth > nParagraphLineWidth(i) Then
                                    j = 1
                                    Do While oShp.TextFrame.TextRange.Paragraphs(i).BoundWidth > nParagraphLineWidth(i)
                                        If j > 100 Then
                                            Exit Do
                                        End If
                                        If oShp.TextFrame.TextRange.Paragraphs(i).Font.Size > 10 Then
                                            oShp.TextFrame.TextRange.Paragraphs(i).Font.Size = oShp.TextFrame.TextRange.Paragraphs(i).Font.Size - 1
                                        End If
                                        j = j + 1
                                    Loop
                                End If
                            Next i
                        End If
                    End If
                ElseIf oShp.HasTable Then
                    ' Tables are walked column by column, top to bottom within each column, and
                    ' each cell's text goes through the same steps as a text frame.
                    For CellColumn = 1 To oShp.Table.Columns.Count
                        For CellRow = 1 To oShp.Table.Rows.Count
                            ' Each cell exposes a Shape, so its text is reached through the same
                            ' TextFrame calls as a text box.
                            oShp_In = oShp.Table.Cell(CellRow, CellColumn).Shape
                            If oShp_In.HasTextFrame Then
                                If oShp_In.TextFrame.HasText Then
                                    ' Cells whose text already carries the target language ID are
                                    ' skipped; since translated cells are tagged with that ID, a
                                    ' cell handled by an earlier run is left untouched.
                                    If oShp_In.TextFrame.TextRange.LanguageID <> L_Select_LangID(regDataNew.nCJJC_Sel) Then
                                        bAllSpaceFlag = True
                                        For nCharPos = 1 To oShp_In.TextFrame.TextRange.Length
                                            If 0 <= Asc(oShp_In.TextFrame.TextRange.Characters(nCharPos, 1).Text) And Asc(oShp_In.TextFrame.TextRange.Characters(nCharPos, 1).Text) <= 32 Then
                                            Else
                                                bAllSpaceFlag = False
                                            End If
                                        Next nCharPos
                                        If bAllSpaceFlag = False Then
                                            nLineCount = oShp_In.TextFrame.TextRange.Lines().Count
                                            nParagraphCount = oShp_In.TextFrame.TextRange.Paragraphs().Count
                                            For FontWork = 1 To nParagraphCount
                                                If FontWork > 200 Then
                                                    Exit For
                                                End If
                                                FT_Array(FontWork).Emboss = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Emboss
                                                FT_Array(FontWork).Italic = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Italic
                                                FT_Array(FontWork).Shadow = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Shadow
                                                FT_Array(FontWork).Subscript = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Subscript
                                                FT_Array(FontWork).Superscript = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Superscript
                                                FT_Array(FontWork).Underline = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Underline
                                                FT_Array(FontWork).Size = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Size
                                                FT_Array(FontWork).Color = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).Characters(1).Font.Color.RGB
                                                nParagraphLineWidth(FontWork) = oShp_In.TextFrame.TextRange.Paragraphs(FontWork).BoundWidth
                                            Next FontWork '　+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                            bYoukaFlag = False
                                            For ParagraphWork = 1 To oShp_In.TextFrame.TextRange.Paragraphs().Count
                                                For LineWork = 1 To oShp_In.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines().Count 'ラインの数だけ
                                                    nCharCount = oShp_In.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count 'キャラクタカウント
                                                    nAsc = Asc(oShp_In.TextFrame.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount, 1).Text)
                                                    If nAsc = 11 Then
                                                        bYoukaFlag = True
                                                        Exit For
                                                    End If
                                                Next LineWork
                                                If bYoukaFlag = True Then
                                                    Exit For
                                                End If
                                            Next ParagraphWork
                                            If bYoukaFlag = True Then
                                                '　段落の数だけ行う'
                                                For j = oShp_In.TextFrame.TextRange.Paragraphs().Count To 1 Step -1
                                                    '　ラインの数だけ' '最後のラインの伴う改行（キャリッジリターン,垂直タブ、ラインフィード）は、翻訳後、一番最後のラインにincluedされる為、適当にカウントをマイナスする
                                                    For i = oShp_In.TextFrame.TextRange.Paragraphs(j).Lines().Count To 1 Step -1
                                                        nCharCount = oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters.Count
                                                        nAsc = Asc(oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(nCharCount, 1).Text)
                                                        If nAsc = 13 Or nAsc = 11 Or nAsc = 10 Then nCharCount = nCharCount - 1
                                                        If nCharCount > 0 Then
                                                            RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                                                            oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Copy()
                                                            RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                                            If RC > 0 Then 'ペーストに成功
                                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Paste()
                                                                My.Computer.Clipboard.Clear()
                                                            Else
                                                                GoTo ERR_PROC2
                                                            End If
                                                        End If
                                                    Next i
                                                Next j
                                            Else
                                                '　ラインの数だけ'
                                                RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                                                oShp_In.TextFrame.TextRange.Copy()
                                                RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                                If RC > 0 Then 'ペーストに成功
                                                    ' Here the result is pasted into the range from the
                                                    ' clipboard, instead of being assigned as plain text
                                                    ' through GetText as in the other whole-range
                                                    ' branches.
                                                    oShp_In.TextFrame.TextRange.Paste() '　訳文をセット
                                                    My.Computer.Clipboard.Clear()
                                                Else
                                                    GoTo ERR_PROC2
                                                End If
                                            End If 'ここまで
                                            oShp_In.TextFrame.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                                            If Right$(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                                                oShp_In.TextFrame.TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                            Else
                                                oShp_In.TextFrame.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                                            End If
                                            ' Paragraphs past 200 reuse slot 200.
                                            For j = 1 To nParagraphCount
                                                If j <= 200 Then
                                                    k = j
                                                Else
                                                    k = 200
                                                End If
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Emboss = FT_Array(k).Emboss
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Italic = FT_Array(k).Italic
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Shadow = FT_Array(k).Shadow
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Subscript = FT_Array(k).Subscript
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Superscript = FT_Array(k).Superscript
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Underline = FT_Array(k).Underline
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size = FT_Array(k).Size
                                                oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Color.RGB = FT_Array(k).Color
                                            Next j
                                            If nLineCount < oShp_In.TextFrame.TextRange.Lines().Count Then
                                                i = 1
                                                Do While nLineCount < oShp_In.TextFrame.TextRange.Lines().Count
                                                    If i > 100 Then
                                                        Exit Do
                                                    End If
                                                    For j = 1 To nParagraphCount
                                                        If oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size > 10 Then
                                                            oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size = oShp_In.TextFrame.TextRange.Paragraphs(j).Font.Size - 1
                                                        End If
                                                    Next j
                                                    i = i + 1
                                                Loop
                                            End If
                                            For i = 1 To oShp_In.TextFrame.TextRange.Paragraphs().Count
                                                If i > 200 Then
                                                    Exit For
                                                End If
                                                If oShp_In.TextFrame.TextRange.Paragraphs(i).BoundWidth > nParagraphLineWidth(i) Then
                                                    j = 1
                                                    Do While oShp_In.TextFrame.TextRange.Paragraphs(i).BoundWidth > nParagraphLineWidth(i)
                                                        If j > 100 Then
                                                            Exit Do
                                                        End If
                                                        If oShp_In.TextFrame.TextRange.Paragraphs(i).Font.Size > 10 Then
                                                            oShp_In.TextFrame.TextRange.Paragraphs(i).Font.Size = oShp_In.TextFrame.TextRange.Paragraphs(i).Font.Size - 1
                                                        End If
                                                        j = j + 1
                                                    Loop
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                            ' The cell shape reference is dropped before the next cell is taken.
                            oShp_In = Nothing
                        Next CellRow
                    Next CellColumn
                    '   +++++++++++++++++++++++++++++++++++++++
                End If '　ワードアートか否か　その他'
                oShp = Nothing
            End If 'oleかそうでないか
        Next	'　オートシェープ全てにおいて行う'
        ' From here, a runtime error in the notes step jumps to NOTES_ERR instead of ERR_PROC. A
        ' failure in the notes therefore still leads to TRANS_FIN and a return of 0 rather than
        ' -1.
        On Error GoTo NOTES_ERR

        ' The text translated here is the second placeholder of the slide's notes page; if the
        ' page has no such placeholder, the error takes the NOTES_ERR path.
        With oSld.NotesPage.Shapes.Placeholders(2).TextFrame
            If .HasText Then
                nLineCount = .TextRange.Lines().Count
                nParagraphCount = .TextRange.Paragraphs().Count
                bYoukaFlag = False
                For ParagraphWork = 1 To .TextRange.Paragraphs().Count
                    For LineWork = 1 To .TextRange.Paragraphs(ParagraphWork).Lines().Count 'ラインの数だけ
                        nCharCount = .TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters.Count 'キャラクタカウント
                        nAsc = Asc(.TextRange.Paragraphs(ParagraphWork).Lines(LineWork).Characters(nCharCount, 1).Text)
                        If nAsc = 11 Then
                            bYoukaFlag = True
                            Exit For
                        End If
                    Next LineWork
                    If bYoukaFlag = True Then
                        Exit For
                    End If
                Next ParagraphWork
                ' Notes use the same line-break test and backward line-by-line translation as
                ' slide text, but no blank-text check, attribute recording or font shrinking.
                If bYoukaFlag = True Then
                    '　段落の数だけ行う'
                    For j = .TextRange.Paragraphs().Count To 1 Step -1
                        '　ラインの数だけ' '最後のラインの伴う改行（キャリッジリターン,垂直タブ、ラインフィード）は、翻訳後、一番最後のラインにincluedされる為、適当にカウントをマイナスする
                        For i = .TextRange.Paragraphs(j).Lines().Count To 1 Step -1
                            nCharCount = .TextRange.Paragraphs(j).Lines(i).Characters.Count
                            nAsc = Asc(.TextRange.Paragraphs(j).Lines(i).Characters(nCharCount, 1).Text)
                            If nAsc = 13 Or nAsc = 11 Or nAsc = 10 Then nCharCount = nCharCount - 1
                            If nCharCount > 0 Then
                                RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                                .TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Copy()
                                RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                                If RC > 0 Then 'ペーストに成功
                                    .TextRange.Paragraphs(j).Lines(i).Characters(1, nCharCount).Paste()
                                    My.Computer.Clipboard.Clear()
                                Else
                                    ' A failed engine call for the notes also goes to ERR_PROC2
                                    ' and returns 0.
                                    GoTo ERR_PROC2
                                End If
                            End If
                        Next i
                    Next j
                Else
                    '　ラインの数だけ'
                    RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Set", "ClipTransInvoke", 1) 'ダイアログ表示をＯＦＦにする
                    .TextRange.Copy()
                    RC = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 4) 'ｸﾘｯﾌﾟﾎﾞｰﾄﾞ操作ＤＬＬ
                    If RC > 0 Then 'ペーストに成功
                        .TextRange.Text = My.Computer.Clipboard.GetText() '　訳文をセット
                        My.Computer.Clipboard.Clear()
                    Else
                        GoTo ERR_PROC2
                    End If
                End If   '　ラインの数だけ'
                ' Only the language ID and font name are set for the notes; their other font
                ' attributes stay as the translation left them.
                .TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel)
                If Right$(L_Select(regDataNew.nCJJC_Sel), 1) = "3" Then
                    .TextRange.Font.NameAscii = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                Else
                    .TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                End If
            End If
        End With
' This clears a notes error and restores ERR_PROC as the handler after the notes step.
NOTES_ERR:
        ' Resetting the active error lets the On Error statement after it take effect, so a later
        ' error is trapped again.
        On Error GoTo -1
        On Error GoTo ERR_PROC
' Reached by falling through after the notes, or by a False return from SmartArt or chart
' translation; it drops the slide reference and continues into the normal cleanup.
TRANS_FIN:
		
		oSld = Nothing
' Normal cleanup: JSWordClose, then the MutexTrans Get, then Atoshimatu on the progress dialog.
' ERR_PROC runs the same three calls in the same order.
ERR_PROC2:
        RC = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
		frmTKeika.Atoshimatu()
		
		' Returns 0 for a completed run, and also for runs stopped by a failed text-frame or notes
		' call or by a SmartArt or chart failure.
		TransSheet = 0
        ' Only copy mode saves. The active presentation is then the opened copy, so the
        ' translation is written to that file.
        If regDataNew.bCreateSheet = True Then	'訳文シートを作成した場合保存します。
            Call oPPoint.ActivePresentation.Save() 'プレゼンテーションの保存
		End If
		
		' Exit Function keeps the normal path from running into ERR_PROC.
		Exit Function
		
' Reached by runtime errors, by the cancel button and by a failed WordArt call; it runs the same
' cleanup but returns -1 and saves nothing.
ERR_PROC:
        RC = JSWordClose(L_Select(regDataNew.nCJJC_Sel))
        RC = JSWordKjdllState(L_Select(regDataNew.nCJJC_Sel), "Get", "MutexTrans", 0)
        frmTKeika.Atoshimatu()
        TransSheet = -1
	End Function
	
	'********************************************************************************
	'　機能：訳文シートを作成します。
	'　返値：True ..... 正常終了, False..... 処理中止
	'********************************************************************************
	Private Function CopyPaste(ByVal strSaveFullName As String) As Boolean
        Dim strMsg As String, k As Integer, i As Integer
        Dim l As Long

        ' The selected slide's index is read before the copy is opened; the deletion steps below
        ' count slides around it.
        l = oPPoint.ActiveWindow.Selection.SlideRange.SlideIndex

		Dim strPath As String
		Dim strName As String
		
		strPath = oPPoint.ActiveWindow.Presentation.Path
		strName = oPPoint.ActiveWindow.Presentation.Name
		
		' A presentation that was never saved has no path and so no folder for the copy; the user
		' is told to save first and False is returned.
		If strPath = "" Or strName = "" Then
			Call MsgBox("翻訳を実行する前に現在の文書を保管してください。", MsgBoxStyle.Exclamation, "アドイン翻訳")
			CopyPaste = False
			Exit Function
		End If

        Dim strSaveFileName As String
		'新しいファイル名を取得する。
        strSaveFileName = CreateFileNameEx(strPath, strName)
		strSaveFullName = strPath & "\" & strSaveFileName
		
        strMsg = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & "訳文ファイル: " & strSaveFullName

		' Answering No returns False, which TransSheet turns into -1 before any translation
		' starts.
		If MsgBox(strMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "アドイン翻訳") = MsgBoxResult.No Then
			CopyPaste = False
			Exit Function
		End If

        Try
            ' SaveCopyAs writes the copy to disk without changing the name or state of the open
            ' presentation; any exception shows a message and returns False.
            Call oPPoint.ActivePresentation.SaveCopyAs(strSaveFullName)
        Catch e As Exception
            Call MsgBox("訳文ファイルの作成に失敗しました。", MsgBoxStyle.OkOnly, "アドイン翻訳")
            CopyPaste = False
            Exit Function
        End Try

        ' The copy is opened with its own window, and the steps below act on
        ' oPPoint.ActivePresentation, which they take to be this copy.
        Call oPPoint.Presentations.Open(FileName:=strSaveFullName, WithWindow:=True)


        ' Slides after the selected one are all deleted at index k = l + 1, since each deletion
        ' moves the next slide into that position. Example: with 5 slides and slide 3 selected, l
        ' = 3, and the loop runs for i = 4 and 5, deleting item 4 twice to remove original slides
        ' 4 and 5.
        k = l + 1
        For i = l + 1 To oPPoint.ActivePresentation.Slides.Count
            Try
                Call oPPoint.ActivePresentation.Slides.Item(k).Delete()
            Catch ex As Exception
                ' A failed deletion returns False, and TransSheet then returns -1.
                CopyPaste = False
                Exit Function
            End Try
        Next i
        ' Slides before the selected one are removed by deleting item 1 l - 1 times. In the
        ' example, item 1 is deleted twice, leaving only original slide 3, now slide 1. An
        ' exception here isn't caught in CopyPaste and reaches the ERR_PROC handler active in
        ' TransSheet.
        For i = 1 To l - 1
            oPPoint.ActivePresentation.Slides.Item(1).Delete()
        Next

        ' The trimmed copy is saved before translation starts, so the file holds the single
        ' untranslated slide until TransSheet saves again at the end.
        oPPoint.ActivePresentation.Save()

        Return True

    End Function

End Module
