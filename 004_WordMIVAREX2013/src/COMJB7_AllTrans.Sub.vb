''' <summary>
''' The rest of COMJB7_AllTrans that COMJB7_AllTrans.vb calls: the translated copy and its
''' side-by-side display, groups of shapes, and the font sizes kept for partial translation.
''' </summary>
Partial Module COMJB7_AllTrans

    '部分翻訳の折り返し用: 文字サイズとそのサイズが始まる文字位置 (最大100)
    Private OneLineFontSize(100) As Single
    Private OneLineFontChngPoint(100) As Int32

    ''' <summary>
    ''' Copies the active document's file (as last saved) beside it under a name from
    ''' CreateFileNameEx and opens it, so the copy is what the run translates and saves. False if the
    ''' document has never been saved, the user declines, or the copy fails. The same flow as
    ''' PowerPoint's CopyPasteAll.
    ''' </summary>
    Private Function CreateFileClone() As Boolean
        Dim strPath As String, strName As String, strExitName As String
        Dim sMessage As String, sTitle As String

        'ファイルを別名保存する
        On Error Resume Next

        sTitle = "アドイン翻訳"
        strExitName = ""

        DocOld = oWord.ActiveDocument
        strGenbunFullName = DocOld.FullName
        strPath = DocOld.Path
        strName = DocOld.Name

        'ファイル一度も保存されていない場合は文字列の長さは０ byes.
        If strPath = "" Or strName = "" Then
            MsgBox("翻訳を実行する前に現在の文書を保管してください。", CInt(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), sTitle)
            CreateFileClone = False
            Exit Function
        End If

        strSaveName = strPath & "\" & CreateFileNameEx(strPath, strName, strExitName)
        sMessage = "翻訳結果を以下のファイルに作成します。よろしいですか？" & vbCr & vbCr & "訳文ファイル: " & strSaveName

        If (MsgBox(sMessage, CInt(MsgBoxStyle.Question + MsgBoxStyle.YesNo), sTitle) = MsgBoxResult.No) Then
            CreateFileClone = False
            Exit Function
        End If

        FileCopy(strGenbunFullName, strSaveName)
        If (Err.Number <> 0) Then
            MsgBox("訳文ファイルの作成に失敗しました。", CInt(MsgBoxStyle.OkOnly), sTitle)
            CreateFileClone = False
            Exit Function
        End If
        ' The copy becomes the active document, which the rest of Main translates and saves.
        DocNew = oWord.Documents.Open(strSaveName)

        CreateFileClone = True
    End Function

    ''' <summary>Shows the original and the translated copy side by side.</summary>
    Private Sub DoubleWindowDisp()
        On Error Resume Next

        DocNew.Activate()
        oWord.Windows.CompareSideBySideWith(DocOld)
    End Sub

    ''' <summary>
    ''' Walks a group's shapes, groups within it too, and translates each shape's text frame
    ''' through TransShapes_AS_CALL_TB. False on a cancel, which stops TransShapes.
    ''' </summary>
    Public Function TransAutoShape_Group(ByVal shapeObj As Microsoft.Office.Interop.Word.Shape, ByVal TransKeikaDlg As COMJB7_TransKeikaDlg) As Boolean
        Dim groupShape As Microsoft.Office.Interop.Word.Shape

        Try
            For Each groupShape In shapeObj.GroupItems

                If groupShape.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                    If Not TransAutoShape_Group(groupShape, TransKeikaDlg) Then GoTo TransAutoShape_Group_Err
                ElseIf groupShape.TextFrame.HasText Then
                    If Not TransShapes_AS_CALL_TB(groupShape, TransKeikaDlg) Then GoTo TransAutoShape_Group_Err
                End If
            Next

            TransAutoShape_Group = True
            GoTo TransAutoShape_Group_Exit
TransAutoShape_Group_Err:
            TransAutoShape_Group = False

TransAutoShape_Group_Exit:
            Exit Function

        Catch shapeException As Exception

            TransAutoShape_Group = True

        End Try

    End Function

End Module
