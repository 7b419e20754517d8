' Declares the Windows and translation-library entry points, shared state and messages for an
' Excel add-in. It saves its options under a per-user registry key and translates the text held in
' worksheet shapes, headers and footers. Every translation goes through the clipboard: the code
' clears it, puts the source text there (or copies a SmartArt range), calls JSWordClipTransClip
' with the language entry chosen by regDataNew.nCJJC_Sel, and reads the result back. The L_Select,
' L_Select_Font and L_Select_LangID tables and regDataNew must be filled before any Trans routine
' runs, and oExcel must be set because three of them check its version first. TransAutoShape walks
' a sheet's shapes, recursing through groups, charts and SmartArt node trees, and stops at the
' first failure. RegLoad fills regDataOld from the registry and RegSave writes regDataNew back,
' storing each flag as the string True or False.
Partial Module COMJB7_Lib

    ''' <summary>
    ''' Index values for GetSystemMetrics, selecting the screen width (0) and height (1).
    ''' </summary>
    Public Const SM_CXSCREEN As Short = 0
    Public Const SM_CYSCREEN As Short = 1

    ''' <summary>
    ''' Entry points of the translation library; the Trans routines below use only
    ''' JSWordClipTransClip and treat a negative return as failure.
    ''' </summary>
    Public Declare Function JSWordGetImageToClip Lib "JB7Trans" (ByVal pszDir As String, ByVal pszFn As String) As Integer
    Public Declare Function JSWordClipErase Lib "JB7Trans" () As Integer
    Public Declare Function JSWordClose Lib "JB7Trans" (ByVal pszFn As String) As Integer
    Public Declare Function JSWordClipTrans Lib "JB7Trans" (ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    Public Declare Function JSGetTransResult Lib "JB7Trans" (ByVal bmRet As Integer) As Object
    Public Declare Function JSWordClipTransClip Lib "JB7Trans" (ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    Public Declare Function JSWordStart Lib "JB7Trans" () As Integer
    Public Declare Function JSWordAppInitial Lib "JB7Trans" (ByVal pszFn As String, ByVal nArg As Integer) As Integer
    Public Declare Function JSWordTransCfg Lib "JB7Trans" (ByVal pszFn As String, ByVal nArg As Integer) As Integer
    Public Declare Function JSWordEnd Lib "JB7Trans" () As Integer
    Public Declare Function JSWordKjdllState Lib "JB7Trans" (ByVal pszFn As String, ByVal pszMode As String, ByVal pszKind As String, ByVal nArg As Integer) As Integer
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Long) As Long
    Public Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Long, ByVal pData As APPBARDATA) As Long
    Public Declare Function GetCursorPos Lib "user32" (ByVal lpPoint As POINTAPI) As Long

    Public wPoint As POINTAPI, wRect As RECT

    Public Const ABM_GETTASKBARPOS As Byte = 5
    Public Const MAX_PATH As Short = 260

    ''' <summary>
    ''' Layout passed to SHAppBarMessage; with ABM_GETTASKBARPOS the shell fills rc with the taskbar
    ''' rectangle.
    ''' </summary>
    Public Structure APPBARDATA
        Public cbSize As Long
        Public hWnd As Long
        Public uCallbackMessage As Long
        Public uEdge As Long
        Public rc As RECT
        Public LParam As Long
    End Structure

    Public Structure POINTAPI
        Public x As Long
        Public y As Long
    End Structure

    Public Structure RECT
        Public Left As Long
        Public Top As Long
        Public Right As Long
        Public Bottom As Long
    End Structure

    ''' <summary>
    ''' Add-in options as held in memory; RegLoad fills one copy and RegSave writes another, so the
    ''' two can be compared to see what changed.
    ''' </summary>
    Public Structure RegData
        Public bCreateBook As Boolean
        Public bCreateSheet As Boolean
        Public bSelToClipboard As Boolean
        Public bDisplayAlert As Boolean
        Public bDisplayCompleteMessage As Boolean
        Public nCJJC_Sel As Integer
        Public nLeftPos As Long
        Public nTopPos As Long
        Public nPosition As Integer
        Public nRowIndex As Integer
        Public nVisible As Integer
        Public bScreenCut As Boolean
        Public bFENotes As Boolean
        Public szGBFont As String
        Public szBIG5Font As String
        Public szSJISFont As String
        Public szEnglishFont As String
        Public szKoreanFont As String
    End Structure

    Public Declare Auto Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal LParam As IntPtr) As Long

    ''' <summary>
    ''' Shared result codes: -1 for an aborted run, 0 for success, 1 for failure.
    ''' </summary>
    Public Const CODE_ABORT As Short = (-1)
    Public Const CODE_SUCCESS As Short = 0
    Public Const CODE_FAILURE As Short = 1

    ''' <summary>
    ''' Predefined registry root handles, passed as the root argument of the registry helpers.
    ''' </summary>
    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002


    ''' <summary>
    ''' Japanese user messages for completion, wrong selections, protected or missing sheets, an
    ''' aborted run, an engine that will not start, and a missing licence key.
    ''' </summary>
    Public Const MSG_SHEETTRANSCOMPLETE = "シート翻訳が終了しました。"
    Public Const MSG_BOOKTRANSCOMPLETE = "ブック翻訳が終了しました。"
    Public Const MSG_CANTTRANSMULTISEL = "複数の選択範囲に対して一度にクリップボード翻訳を行うことはできません。"
    Public Const MSG_NOSHEET = "翻訳するシートがありません。"
    Public Const MSG_CHART = "このシートは翻訳出来ません"
    Public Const MSG_NOSHEET2 = "シートがありません。"
    Public Const MSG_NOBOOK = "翻訳するブックがありません。"
    Public Const MSG_CANTTRANSBUTCELLS = "セル以外のものは翻訳できません。選択しなおしてください。"
    Public Const MSG_CANTTRANSPROTECTEDSHEETS = "シートが保護されているため翻訳できません。"
    Public Const MSG_TRANSABORT = "翻訳が中断されました。"
    Public Const MSG_CANTSTARTTRANS = "翻訳が開始できません！"
    Public Const MSG_CANTSTARTSERVER = "翻訳エンジンが起動できません！"
    Public Const MSG_LICENCEKEYNOSET_A = "ライセンスキーが設定されていません。"
    Public Const MSG_LICENCEKEYNOSET_B = "ライセンスキー設定後にExcelを再起動してください。"
    Public Const MSG_OB_TITLE = "アドイン翻訳"

    ''' <summary>
    ''' Registry subkeys; every read and write in this module uses the EXCEL subkey under the
    ''' current user root.
    ''' </summary>
    Private Const REGENTRY_EXCEL = "Software\Quatevel\jBeijing7\EXCEL"
    Private Const REGENTRY_TITLE = "Software\Quatevel\jBeijing7"
    Private Const REGENTRY = "Software\Quatevel\jBeijing7"

    ''' <summary>
    ''' Settings as last read from the registry by RegLoad.
    ''' </summary>
    Public regDataOld As RegData
    ''' <summary>
    ''' Settings currently in effect; every Trans routine reads nCJJC_Sel from here and uses it as
    ''' the row index into the L_Select tables, so it must lie in 0..10.
    ''' </summary>
    Public regDataNew As RegData
    Public UseLanguage As Integer
    ''' <summary>
    ''' Per-language tables indexed 0..10. L_Select(n) is the first argument to the engine call, and
    ''' its last character picks the font property to set. L_Select_Font(n, 1) is the target font
    ''' and L_Select_LangID(n, 1) the language ID given to SmartArt text.
    ''' </summary>
    Public L_Select(10) As String
    Public L_Select_Str(10) As String
    Public L_Select_Font(10, 2) As String
    Public L_Select_LangID(10, 2) As Long
    Public nCJ_JCSel As Integer
    Public L_Select_Num As Long
    Public gstrTransMode As String
    Public gbCanceled As Boolean
    ''' <summary>
    ''' Excel application the add-in runs in; the shape routines read its Version and stop below
    ''' major version 9.
    ''' </summary>
    Public oExcel As Microsoft.Office.Interop.Excel.Application
    Public ExcelAppName As String



    ''' <summary>
    ''' Returns False only when the first value, CREATE_NEW_BOOK, cannot be read. Failed reads after
    ''' it are not checked, and the function still returns True.
    ''' </summary>
    Function RegLoad() As Boolean
        ' Resume Next keeps a failing call from aborting the load, so fields after a failed read
        ' keep whatever the helper left.
        On Error Resume Next
        Dim bRet As Boolean
        Dim strData As String

        strData = ""

        bRet = JL4RegReadString("CREATE_NEW_BOOK", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If Not bRet Then
            RegLoad = False
            Exit Function
        End If

        ' StrComp with no compare argument follows the module's compare mode, so only the exact
        ' string True, as RegSave writes it, turns the flag on. Any other text, or nothing, gives
        ' False.
        If StrComp(strData, "True") = 0 Then
            regDataOld.bCreateBook = True
        Else
            regDataOld.bCreateBook = False
        End If

        bRet = JL4RegReadString("CREATE_NEW_SHEET", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bCreateSheet = True
        Else
            regDataOld.bCreateSheet = False
        End If

        bRet = JL4RegReadString("SELECTION_TO_CLIPBOARD", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bSelToClipboard = True
        Else
            regDataOld.bSelToClipboard = False
        End If

        bRet = JL4RegReadString("DISPLAY_ALERT", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bDisplayAlert = True
        Else
            regDataOld.bDisplayAlert = False
        End If

        bRet = JL4RegReadString("DISPLAY_COMPLETE_MESSAGE", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If StrComp(strData, "True") = 0 Then
            regDataOld.bDisplayCompleteMessage = True
        Else
            regDataOld.bDisplayCompleteMessage = False
        End If

        ' Val reads the leading number and gives 0 when the text is empty or not numeric, so a
        ' missing entry selects language row 0.
        bRet = JL4RegReadString("CJJC_SELECT", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        regDataOld.nCJJC_Sel = Val(strData)

        ' Font names are read straight into the fields instead of through strData.
        bRet = JL4RegReadString("GBFONT", regDataOld.szGBFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegReadString("B5FONT", regDataOld.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegReadString("SJISFONT", regDataOld.szSJISFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegReadString("ENGLISHFONT", regDataOld.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegReadString("KSFONT", regDataOld.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        RegLoad = True


    End Function
    ''' <summary>
    ''' Writes regDataNew, not regDataOld, under the same names RegLoad reads. It returns False if
    ''' the first write fails or if any step raises an error; later write results go unchecked.
    ''' </summary>
    Function RegSave() As Boolean
        On Error GoTo L0
        Dim bRet As Boolean
        Dim strData As String
        ' Assigning a Boolean to a String gives True or False, the text that RegLoad compares
        ' against.
        strData = regDataNew.bCreateBook

        bRet = JL4RegWriteString("CREATE_NEW_BOOK", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        If Not bRet Then
            RegSave = False
            Exit Function
        End If
        strData = regDataNew.bCreateSheet
        bRet = JL4RegWriteString("CREATE_NEW_SHEET", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        strData = regDataNew.bSelToClipboard
        bRet = JL4RegWriteString("SELECTION_TO_CLIPBOARD", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        strData = regDataNew.bDisplayAlert
        bRet = JL4RegWriteString("DISPLAY_ALERT", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        strData = regDataNew.bDisplayCompleteMessage
        bRet = JL4RegWriteString("DISPLAY_COMPLETE_MESSAGE", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        ' The integer is stored as its decimal text, which Val reads back in RegLoad.
        strData = regDataNew.nCJJC_Sel
        bRet = JL4RegWriteString("CJJC_SELECT", strData, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        bRet = JL4RegWriteString("GBFONT", regDataNew.szGBFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegWriteString("B5FONT", regDataNew.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegWriteString("SJISFONT", regDataNew.szSJISFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegWriteString("ENGLISHFONT", regDataNew.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)
        bRet = JL4RegWriteString("KSFONT", regDataNew.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_EXCEL)

        RegSave = True

        Exit Function
L0:
        RegSave = False
    End Function



    '==========================================================
    ' Func. TransTextBox
    '
    ' Textboxのシェイプオブジェクトの翻訳
    '
    ' 引 数 : IN : TBObj : Shapeコレクション
    ' 履 歴 : 2010.07. Ver.3.0
    '==========================================================
    Public Function TransTextBox(ByVal TBObj As Microsoft.Office.Interop.Excel.Worksheet) As Boolean
        ' Translates every text box (shape type 17) on the sheet line by line, and sets the target
        ' font before writing the joined result back. A negative engine result returns False. Once
        ' the version check has passed, any runtime error jumps to err_return1, which returns
        ' True, so shapes not yet reached stay untranslated without the caller knowing.
        On Error GoTo err_return
        Dim i As Long, j As Long, k As Long, s As Long, flg As Boolean, l_LF As Long, l_Cnt_TF As Long, l_Dst As Long
        Dim ShapeObj As Microsoft.Office.Interop.Excel.Shape
        Dim strSrc As String, strDst As String, strWork As String, strDst2 As String
        Dim strL_Select As String

        TransTextBox = False 'エラー時の戻り値


        'Applicationが7・8の時は終了
        If Fix(Val(oExcel.Application.Version)) < 9 Then
            Exit Function
        End If

        strL_Select = L_Select(regDataNew.nCJJC_Sel)

        strL_Select = Left(strL_Select, 1)

        ' From here a runtime error goes to err_return1, which reports success, unlike a failed
        ' engine call.
        On Error GoTo err_return1
        l_Cnt_TF = TBObj.Shapes.Count

        For Each ShapeObj In TBObj.Shapes
            If ShapeObj.Type = 17 Then

                strDst2 = ""
                l_LF = 0
                i = 1
                ' j is the character count; each pass of the While loop handles one line, from
                ' position i up to the next LF (Chr(10)) or the end of the text.
                j = ShapeObj.TextFrame.Characters.Count

                If j > 0 Then
                    While i <= j

                        flg = False
                        ' When an LF is found, l_LF is its position and flg is True. With no LF
                        ' the loop runs out and leaves l_LF at j + 1.
                        For l_LF = i To j
                            If ShapeObj.TextFrame.Characters(l_LF, 1).Text = Chr(10) Then
                                flg = True
                                Exit For
                            End If
                        Next l_LF

                        ' l_LF equal to i means the line is empty (an LF right at i). No engine
                        ' call is made; only an LF is added. Example: in a LF LF b, the pass at i
                        ' = 3 adds the second LF and moves to i = 4.
                        If l_LF > i Then

                            ' k is the line length without its LF. Example: for ab LF cd (j = 5),
                            ' the first pass finds LF at 3, so k = 2 and the source is ab.
                            k = l_LF - i
                            If Not flg Then
                                k = k + 1
                            End If
                            strSrc = ShapeObj.TextFrame.Characters(i, k).Text
                            ' The clipboard carries the text both ways: the engine call reads the
                            ' source from it and leaves the translation on it. Other clipboard
                            ' content is lost.
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(strSrc)
                            s = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                            If s < 0 Then
                                GoTo err_return
                            Else
                                ' The translation is read back and the clipboard cleared at once,
                                ' so the next line does not pick up old text.
                                strDst = My.Computer.Clipboard.GetText()
                                My.Computer.Clipboard.Clear()
                                If Len(strDst) > 0 Then
                                    ' The engine result is cut at the first NUL character, if
                                    ' there is one. With no NUL the loop ends at Len + 1, and the
                                    ' minus one gives the full length. The result has its own
                                    ' index, l_Dst, so l_LF still marks where the next line starts.
                                    For l_Dst = 1 To Len(strDst)
                                        If Asc(Mid$(strDst, l_Dst, 1)) = 0 Then Exit For
                                    Next l_Dst
                                    If l_Dst > 0 Then l_Dst = l_Dst - 1

                                    ' LF is tested before CR, so a trailing CR LF loses both
                                    ' characters. Example: x y CR LF (length 4) gives l_Dst 4,
                                    ' then 3, then 2, leaving xy.
                                    If Asc(Mid$(strDst, l_Dst, 1)) = 10 Then l_Dst = l_Dst - 1
                                    If Asc(Mid$(strDst, l_Dst, 1)) = 13 Then l_Dst = l_Dst - 1
                                End If
                                strDst2 = strDst2 + Left$(strDst, l_Dst)
                                ' An LF is added after each translated line except the last. In
                                ' the ab LF cd example, the first line gives k + i = 3, less than
                                ' 5, so an LF follows ab.
                                If (k + i) < j Then
                                    strDst2 = strDst2 + Chr(10)
                                End If
                            End If
                        Else
                            strDst2 = strDst2 + Chr(10)
                        End If

                        ' Resumes just past the LF, or past the end when none was found, which
                        ' ends the loop.
                        i = l_LF + 1
                    End While
                    ' The font is set on the whole text before the new text replaces it.
                    ShapeObj.TextFrame.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    ShapeObj.TextFrame.Characters.Text = strDst2

                End If
            End If
        Next

err_return1:
        TransTextBox = True

        Exit Function

' Reached only when JSWordClipTransClip returns a negative value, or on an error before the
' handler switch.
err_return:
        TransTextBox = False
    End Function

    ''' <summary>
    ''' Walks the sheet's top-level shapes and hands each kind to its routine: groups (type 6),
    ''' charts, SmartArt, and text boxes, autoshapes and callouts (types 17, 1, 2). Other shapes are
    ''' skipped. Group and chart routines have no handler of their own, so an error inside them
    ''' lands at err_return here and returns False.
    ''' </summary>
    Public Function TransAutoShape(ByVal ASObj As Microsoft.Office.Interop.Excel.Worksheet) As Boolean
        On Error GoTo err_return
        Dim l_Cnt_MC(10) As Long, lCnt_SA(10) As Long, lCnt_SA2(10) As Long, l_Cnt_GI(10) As Long, flg As Boolean
        Dim ShapeObj As Microsoft.Office.Interop.Excel.Shape
        Dim strL_Select As String

        TransAutoShape = False 'エラー時の戻り値


        'Applicationが7・8の時は終了
        If Fix(Val(oExcel.Application.Version)) < 9 Then
            Exit Function
        End If

        strL_Select = L_Select(regDataNew.nCJJC_Sel)

        strL_Select = Left(strL_Select, 1)

        On Error GoTo err_return

        ' flg starts True, so a sheet with no shapes, or only groups, charts and skipped types,
        ' returns True.
        flg = True

        For Each ShapeObj In ASObj.Shapes

            If ShapeObj.Type = 6 Then
                ' A failed group or chart leaves through Exit Function with the False set above.
                If Not TransAutoShape_Group(ShapeObj) Then Exit Function
            ElseIf ShapeObj.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                If Not TransAutoShape_Chart(ShapeObj) Then Exit Function
            ElseIf ShapeObj.Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                flg = TransAutoShape_SmartArt(ShapeObj)

                ' The walk stops at the first group, chart, SmartArt or text shape that fails.
                ' Shapes handled before it keep their translation.
                If flg = False Then Exit Function

            ElseIf ShapeObj.Type = 17 Or ShapeObj.Type = 1 Or ShapeObj.Type = 2 Then

                flg = TransAutoShape_Sub(ShapeObj)
                If flg = False Then Exit Function
            End If
        Next

        ' Here flg holds the last SmartArt or text-shape result, which is True because any False
        ' result has already left the function.
        TransAutoShape = flg

        Exit Function

err_return:
        TransAutoShape = False
    End Function

    ''' <summary>
    ''' Handles the shapes drawn on a chart's surface with the same type dispatch as TransAutoShape,
    ''' calling back into the group and chart routines for nested items. It then applies the target
    ''' font to the chart title if there is one. The title text itself is not sent to the engine
    ''' here.
    ''' </summary>
    Public Function TransAutoShape_Chart(ByVal shapeObj As Microsoft.Office.Interop.Excel.Shape) As Boolean
        Dim flg As Boolean

        Dim Shape_CHObj As Microsoft.Office.Interop.Excel.Shape

        For Each Shape_CHObj In shapeObj.Chart.Shapes

            'Run through all the shapes on the chart

            If Shape_CHObj.Type = 6 Then
                'Determine if the shape type is a group of shapes
                'must run function to "unwind" the shapes within the group
                If Not TransAutoShape_Group(Shape_CHObj) Then GoTo err_return
            ElseIf Shape_CHObj.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                If Not TransAutoShape_Chart(Shape_CHObj) Then GoTo err_return
            ElseIf Shape_CHObj.Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                flg = TransAutoShape_SmartArt(Shape_CHObj)

                If flg = False Then GoTo err_return

            ElseIf Shape_CHObj.Type = 17 Or Shape_CHObj.Type = 1 Or Shape_CHObj.Type = 2 Then

                flg = TransAutoShape_Sub(Shape_CHObj)
                If flg = False Then GoTo err_return

            End If
        Next

        ' When the last character of the selected L_Select entry is 3, the plain font name is set;
        ' for any other entry the East Asian font name is set.
        If shapeObj.Chart.HasTitle Then
            If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            Else
                shapeObj.Chart.ChartTitle.Format.TextFrame2.TextRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
            End If
        End If

        TransAutoShape_Chart = True

        Exit Function

err_return:
        TransAutoShape_Chart = False
    End Function

    ''' <summary>
    ''' Recurses through a group's items with the same dispatch as TransAutoShape, so groups inside
    ''' groups are unwound to any depth. The first failing item ends it with False; errors pass up
    ''' to the caller's handler.
    ''' </summary>
    Public Function TransAutoShape_Group(ByVal shapeObj As Microsoft.Office.Interop.Excel.Shape) As Boolean
        Dim flg As Boolean
        Dim groupShape As Microsoft.Office.Interop.Excel.Shape

        For Each groupShape In shapeObj.GroupItems

            'Run through all the shapes in the group

            If groupShape.Type = 6 Then
                'Determine if the shape type is a group of shapes
                'must run function to "unwind" the shapes within the group
                If Not TransAutoShape_Group(groupShape) Then GoTo err_return
            ElseIf groupShape.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                If Not TransAutoShape_Chart(groupShape) Then GoTo err_return
            ElseIf groupShape.Type = Microsoft.Office.Core.MsoShapeType.msoSmartArt Then
                flg = TransAutoShape_SmartArt(groupShape)

                If flg = False Then GoTo err_return
            ElseIf groupShape.Type = 17 Or groupShape.Type = 1 Or groupShape.Type = 2 Then
                flg = TransAutoShape_Sub(groupShape)
                If flg = False Then GoTo err_return

            End If
        Next

        TransAutoShape_Group = True

        Exit Function

err_return:
        TransAutoShape_Group = False
    End Function

    ''' <summary>
    ''' Returns True for SmartArt with no nodes. Otherwise it returns the result of translating the
    ''' node tree, or False on any error.
    ''' </summary>
    Public Function TransAutoShape_SmartArt(ByVal shapeObj As Microsoft.Office.Interop.Excel.Shape) As Boolean
        On Error GoTo err_return
        Dim flg As Boolean

        flg = True

        If shapeObj.SmartArt.Nodes.Count > 0 Then

            flg = TransAutoShape_SmartArt_Sub(shapeObj.SmartArt.Nodes)

        End If

        TransAutoShape_SmartArt = flg

        Exit Function

err_return:
        TransAutoShape_SmartArt = False
    End Function

    ''' <summary>
    ''' Translates each node of a SmartArt node collection in place through the clipboard, then
    ''' recurses into its child nodes. Returns True only when every node at every depth succeeds. A
    ''' negative engine result, a failed child level or any runtime error gives False.
    ''' </summary>
    Public Function TransAutoShape_SmartArt_Sub(ByVal SArtNodesObj As Microsoft.Office.Core.SmartArtNodes) As Boolean

        Dim i As Integer, l_Cnt_SNS As Integer, s As Long

        On Error GoTo err_return2


        If SArtNodesObj.Count > 0 Then
            For i = 1 To SArtNodesObj.Count

                If SArtNodesObj(i).TextFrame2.HasText Then
                    ' The node's text range is copied with formatting, not set as plain text, and
                    ' the translation is pasted back over the same range.
                    My.Computer.Clipboard.Clear()

                    SArtNodesObj(i).TextFrame2.TextRange.Copy()

                    s = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    ' Exit Function here returns the function's default False, leaving earlier
                    ' nodes translated.
                    If s < 0 Then Exit Function
                    ' Language ID and font are set on the range before Paste writes the clipboard
                    ' contents over it.
                    SArtNodesObj(i).TextFrame2.TextRange.LanguageID = L_Select_LangID(regDataNew.nCJJC_Sel, 1)

                    If Right(L_Select(regDataNew.nCJJC_Sel), 1) <> "3" Then
                        SArtNodesObj(i).TextFrame2.TextRange.Font.NameFarEast = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    Else
                        SArtNodesObj(i).TextFrame2.TextRange.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    End If

                    SArtNodesObj(i).TextFrame2.TextRange.Paste()

                End If

                ' The function recurses into child nodes whether or not this node had text, and
                ' a failure there ends this level the same way.
                If SArtNodesObj(i).Nodes.Count > 0 Then
                    ' A False result from a child level ends this level with its default False as
                    ' well.
                    If Not TransAutoShape_SmartArt_Sub(SArtNodesObj(i).Nodes) Then Exit Function
                End If

            Next
        End If


' Every node done: success.
err_return1:
        TransAutoShape_SmartArt_Sub = True

        Exit Function

err_return2:

        TransAutoShape_SmartArt_Sub = False

    End Function


    ''' <summary>
    ''' Translates one shape's TextFrame text, one line at a time, with the same split, trim and
    ''' rejoin steps as TransTextBox. It writes the text and then sets the font. Unlike
    ''' TransTextBox, any runtime error returns False here, so callers can stop the walk.
    ''' </summary>
    Public Function TransAutoShape_Sub(ByVal shapeObj As Microsoft.Office.Interop.Excel.Shape) As Boolean

        Dim i As Long, j As Long, k As Long, s As Long, flg As Boolean, l_LF As Long, l_Dst As Long
        Dim strSrc As String, strDst As String, strWork As String, strDst2 As String

        On Error GoTo err_return2

        strDst2 = ""
        l_LF = 0
        i = 1
        ' Shapes with no characters are left untouched and count as success.
        j = shapeObj.TextFrame.Characters.Count

        If j > 0 Then
            While i <= j

                flg = False
                For l_LF = i To j
                    If shapeObj.TextFrame.Characters(l_LF, 1).Text = Chr(10) Then
                        flg = True
                        Exit For
                    End If
                Next l_LF

                If l_LF > i Then

                    k = l_LF - i
                    If Not flg Then
                        k = k + 1
                    End If
                    strSrc = shapeObj.TextFrame.Characters(i, k).Text
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetText(strSrc)
                    ' A negative result abandons the whole shape; its text is not written, so the
                    ' shape keeps its original text.
                    s = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    If s < 0 Then
                        GoTo err_return2
                    Else
                        strDst = My.Computer.Clipboard.GetText()
                        My.Computer.Clipboard.Clear()
                        If Len(strDst) > 0 Then
                            For l_Dst = 1 To Len(strDst)
                                If Asc(Mid$(strDst, l_Dst, 1)) = 0 Then Exit For
                            Next l_Dst
                            If l_Dst > 0 Then l_Dst = l_Dst - 1
                            If Asc(Mid$(strDst, l_Dst, 1)) = 10 Then l_Dst = l_Dst - 1
                            If Asc(Mid$(strDst, l_Dst, 1)) = 13 Then l_Dst = l_Dst - 1
                        End If
                        ' Left$ keeps the first l_Dst characters, dropping anything from a NUL
                        ' onward and a trailing line break.
                        strDst2 = strDst2 + Left$(strDst, l_Dst)
                        If (k + i) < j Then
                            strDst2 = strDst2 + Chr(10)
                        End If
                    End If
                Else
                    strDst2 = strDst2 + Chr(10)

                End If

                i = l_LF + 1

            End While

            ' All lines are written in one assignment, so on success the shape's text is replaced
            ' at once.
            shapeObj.TextFrame.Characters.Text = strDst2
            shapeObj.TextFrame.Characters.Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)

        End If

        TransAutoShape_Sub = True
        Exit Function

err_return2:
        TransAutoShape_Sub = False

    End Function

    ''' <summary>
    ''' Translates WordArt (shape type 15) on the given sheet through TextEffect.Text, with the same
    ''' line splitting and trimming as TransTextBox. It sets FontName and then Text for each shape.
    ''' The result is False only when the version check fails, the first step errors, or the last
    ''' engine call returned a negative value. Any other runtime error jumps to err_return1 and
    ''' returns True.
    ''' </summary>
    Public Function TransTextEffect(ByVal TEObj As Object) As Boolean
        On Error GoTo err_return
        Dim i As Long, j As Long, k As Long, s As Long, flg As Boolean, l_LF As Long, l_Dst As Long
        Dim ShapeObj As Microsoft.Office.Interop.Excel.Shape
        Dim strSrc As String, strDst As String, strWork As String, strDst2 As String, strDst3 As String
        Dim strL_Select As String

        TransTextEffect = False 'エラー時の戻り値


        'Applicationが7・8の時は終了
        If Fix(Val(oExcel.Application.Version)) < 9 Then
            Exit Function
        End If

        strL_Select = L_Select(regDataNew.nCJJC_Sel)

        strL_Select = Left(strL_Select, 1)

        On Error GoTo err_return1
        ' s is reset so that err_return1 reports True unless an engine call fails.
        s = 0
        l_LF = TEObj.Shapes.Count


        For Each ShapeObj In TEObj.Shapes
            If ShapeObj.Type = 15 Then
                strDst3 = ""
                strDst2 = ""
                l_LF = 0
                i = 1
                ' j counts characters of the text string itself, and the LF search reads it with
                ' Mid$ one character at a time.
                j = Len(ShapeObj.TextEffect.Text)
                If j > 0 Then
                    While i <= j

                        flg = False
                        For l_LF = i To j
                            If Mid$(ShapeObj.TextEffect.Text, l_LF, 1) = Chr(10) Then
                                flg = True
                                Exit For
                            End If
                        Next l_LF

                        If l_LF > i Then

                            k = l_LF - i
                            If Not flg Then
                                k = k + 1
                            End If
                            strSrc = Mid$(ShapeObj.TextEffect.Text, i, k)
                            My.Computer.Clipboard.Clear()
                            My.Computer.Clipboard.SetText(strSrc)
                            s = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                            If s < 0 Then
                                ' A failed call goes to the same label as runtime errors; the s <
                                ' 0 test there tells the two apart.
                                GoTo err_return1
                            Else
                                strDst = My.Computer.Clipboard.GetText()
                                My.Computer.Clipboard.Clear()
                                If Len(strDst) > 0 Then
                                    For l_Dst = 1 To Len(strDst)
                                        If Asc(Mid$(strDst, l_Dst, 1)) = 0 Then Exit For
                                    Next l_Dst
                                    If l_Dst > 0 Then l_Dst = l_Dst - 1

                                    If Asc(Mid$(strDst, l_Dst, 1)) = 10 Then l_Dst = l_Dst - 1
                                    If Asc(Mid$(strDst, l_Dst, 1)) = 13 Then l_Dst = l_Dst - 1
                                End If
                                strDst2 = strDst2 + Left$(strDst, l_Dst)
                                If (k + i) < j Then
                                    strDst2 = strDst2 + Chr(10)
                                End If
                            End If
                        Else
                            strDst2 = strDst2 + Chr(10)
                        End If

                        i = l_LF + 1
                    End While
                    ShapeObj.TextEffect.FontName = L_Select_Font(regDataNew.nCJJC_Sel, 1)
                    ShapeObj.TextEffect.Text = strDst2

                End If
            End If
        Next


' Reached by falling out of the loop, by a runtime error, or by a failed engine call. Only the
' last of these gives False.
err_return1:
        If s < 0 Then
            TransTextEffect = False
            Exit Function
        End If
        TransTextEffect = True

        Exit Function

err_return:
        TransTextEffect = False
    End Function
    '==========================================================
    ' Func. TransHeaderFooter
    '
    ' シートのヘッダー・フッターの翻訳
    '
    ' 引 数 : IN : ASObj : wsheet
    ' 履 歴 : 2010.07. Ver.3.0
    '==========================================================
    Public Function TransHeaderFooter(ByVal ASObj As Microsoft.Office.Interop.Excel.Worksheet) As Boolean
        ' Translates the six header and footer sections of the sheet's page setup, line by line,
        ' after removing quoted font codes. Empty sections are skipped and each translated section
        ' is written back before the next is read. Returns False only when an engine call fails; a
        ' runtime error also lands at L_Return and, with s not negative, returns True.
        Dim i As Integer, j As Integer, k As Long, F As Integer, B As Integer
        Dim i_F As Integer, i_B As Long, i_C As Long, i_E As Long, i_D As Long, s As Long, flg As Boolean, l_LF As Long, l_Cnt_TF As Long
        Dim strSrc As String, strDst As String, strWork As String, strDst2 As String
        Dim strL_Select As String
        ' Indexed from 1: row 1 holds the left, center and right headers, row 2 the footers.
        Dim str_HF(2, 3) As String

        On Error GoTo err_return

        strL_Select = L_Select(regDataNew.nCJJC_Sel)

        strL_Select = Left(strL_Select, 1)

        ' Replaces the handler set above, so err_return can no longer be reached.
        On Error GoTo L_Return

        str_HF(1, 1) = ASObj.PageSetup.LeftHeader
        str_HF(1, 2) = ASObj.PageSetup.CenterHeader
        str_HF(1, 3) = ASObj.PageSetup.RightHeader
        str_HF(2, 1) = ASObj.PageSetup.LeftFooter
        str_HF(2, 2) = ASObj.PageSetup.CenterFooter
        str_HF(2, 3) = ASObj.PageSetup.RightFooter

        For i = 1 To 2
            For j = 1 To 3
                If Not str_HF(i, j) = "" Then
                    Dim strAnswer As String

                    strAnswer = ""
                    k = 1
                    ' i_C is the section length, k the start of the current line, and i_E the LF
                    ' position (or i_C + 1 when the search runs out), as in the shape routines.
                    i_C = Len(str_HF(i, j))
                    If i_C > 0 Then

                        While k <= i_C

                            flg = False
                            For i_E = k To i_C
                                If Mid$(str_HF(i, j), i_E, 1) = Chr(10) Then
                                    flg = True
                                    Exit For
                                End If
                            Next i_E

                            If i_E > k Then

                                i_B = i_E - k
                                If Not flg Then
                                    i_B = i_B + 1
                                End If
                                strSrc = Mid$(str_HF(i, j), k, i_B)
                                i_F = Len(strSrc)
                                F = 1

                                ' Finds the first code made of an ampersand and a double quote,
                                ' which opens a font code such as one naming a font and style in
                                ' quotes.
                                F = InStr(F, strSrc, "&" + Chr(34), CompareMethod.Binary)


                                ' Rebuilds the line without each such code, from the ampersand
                                ' through the closing quote. Example: ab, then the code with
                                ' Arial,Bold in quotes (positions 3 to 15), then cd, 17 characters
                                ' in all. strWork starts as ab, B is 15, no further code is found,
                                ' and Mid from 16 adds cd, giving abcd.
                                If F > 0 Then

                                    strWork = ""
                                    If F > 1 Then
                                        strWork = Mid(strSrc, 1, F - 1)
                                    End If

                                    While F > 0

                                        ' B is the closing quote, searched from just after the
                                        ' opening ampersand and quote.
                                        B = InStr(F + 2, strSrc, Chr(34), CompareMethod.Binary)

                                        ' When the closing quote is the last character, nothing
                                        ' follows it and the scan ends.
                                        If (B + 1 <= i_F) Then
                                            F = InStr(B + 1, strSrc, "&" + Chr(34), CompareMethod.Binary)
                                            If F > 0 Then
                                                strWork = strWork + Mid(strSrc, B + 1, F - B - 1)
                                            Else
                                                ' The length i_F - B + 1 reaches past the end; Mid
                                                ' returns only what is there, so this takes the rest
                                                ' of the line.
                                                strWork = strWork + Mid(strSrc, B + 1, i_F - B + 1)
                                                F = 0
                                            End If
                                        Else
                                            F = 0

                                        End If
                                    End While

                                    ' Only quoted font codes are removed; other ampersand codes
                                    ' stay in the text sent to the engine. The section is written
                                    ' back without the removed codes.
                                    strSrc = strWork

                                End If

                                My.Computer.Clipboard.Clear()
                                My.Computer.Clipboard.SetText(strSrc)
                                ' A negative result jumps to L_Return without writing this
                                ' section. Sections already written stay translated.
                                s = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                                If s < 0 Then
                                    GoTo L_Return
                                Else
                                    strDst = My.Computer.Clipboard.GetText()
                                    My.Computer.Clipboard.Clear()
                                    If Len(strDst) > 0 Then
                                        ' Same trimming as the shape routines: cut at the first
                                        ' NUL, then drop a trailing LF and CR.
                                        For i_D = 1 To Len(strDst)
                                            If Asc(Mid$(strDst, i_D, 1)) = 0 Then Exit For
                                        Next i_D
                                        If i_D > 0 Then i_D = i_D - 1

                                        If Asc(Mid$(strDst, i_D, 1)) = 10 Then i_D = i_D - 1
                                        If Asc(Mid$(strDst, i_D, 1)) = 13 Then i_D = i_D - 1
                                    End If
                                    strAnswer = strAnswer + Left$(strDst, i_D)
                                    ' Lines after the first are joined with LF; none is added
                                    ' after the last line of the section.
                                    If (i_B + k) < i_C Then
                                        strAnswer = strAnswer + Chr(10)
                                    End If
                                End If
                            Else
                                strAnswer = strAnswer + Chr(10)
                            End If
                            k = i_E + 1
                        End While

                        ' Writes the rebuilt text back to the section it was read from, using the
                        ' same row and column indexes as str_HF.
                        Select Case i
                            Case 1
                                Select Case j
                                    Case 1
                                        ASObj.PageSetup.LeftHeader = strAnswer
                                    Case 2
                                        ASObj.PageSetup.CenterHeader = strAnswer
                                    Case 3
                                        ASObj.PageSetup.RightHeader = strAnswer
                                End Select
                            Case 2
                                Select Case j
                                    Case 1
                                        ASObj.PageSetup.LeftFooter = strAnswer
                                    Case 2
                                        ASObj.PageSetup.CenterFooter = strAnswer
                                    Case 3
                                        ASObj.PageSetup.RightFooter = strAnswer
                                End Select
                        End Select

                    End If

                End If
            Next
        Next

L_Return:

        ' s is negative only when the last engine call failed; falling out of the loops or a
        ' runtime error with s not negative reports success.
        If s < 0 Then
            TransHeaderFooter = False
            Exit Function
        End If

        TransHeaderFooter = True

        Exit Function

err_return:
        TransHeaderFooter = True


    End Function


End Module
