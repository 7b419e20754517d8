' Runs one batch conversion using values read from the current user's registry. It opens the
' source file in Word, saves it under the destination name, and sets a selection code from the
' direction value. It then runs COMJB7_AllTrans.Main on the active document, saves the document,
' and writes "OK" back to the registry. COMJB7_AllTrans.bBatch and p_hWnd are set before Main
' runs.
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
Public Class AddInUtilities
    Implements IAddInUtilities

    ''' <summary>
    ''' The order matters: SaveAs makes the destination file the active document, so Main and Save
    ''' act on it and not on the source.
    ''' </summary>
    Public Sub batch() Implements IAddInUtilities.batch
        Dim sTemp As String = ""    ' 翻訳方向
        Dim lRes As Boolean

        Dim sFromFile As String = "" ' 変換元ファイル名
        Dim sToFile As String = ""   ' 変換先ファイル名

        '　変換方向取得
        lRes = COMJB7_Lib.JL4RegReadString("TransDir", sTemp, COMJB7_Lib.HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\WORD")
        ' 変換元ファイル取得
        lRes = COMJB7_Lib.JL4RegReadString("TransSrc", sFromFile, COMJB7_Lib.HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\WORD")
        ' 変換先ファイル取得
        lRes = COMJB7_Lib.JL4RegReadString("TransDst", sToFile, COMJB7_Lib.HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\WORD")

        ' JBeiJing7のHWNDの取得
        lRes = COMJB7_Lib.JL4RegReadLong("TransPHWND", COMJB7_AllTrans.p_hWnd, COMJB7_Lib.HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\WORD")

        COMJB7_AllTrans.bBatch = True

        ' 変換元ファイルOpen
        Call COMJB7_Lib.oWord.Documents.Open(sFromFile)
        ' Alerts are off only around SaveAs, so saving over an existing destination raises no
        ' prompt.
        COMJB7_Lib.oWord.Application.DisplayAlerts = _
            Microsoft.Office.Interop.Word.WdAlertLevel.wdAlertsNone

        ' 変換先テキスト作成
        Call COMJB7_Lib.oWord.ActiveDocument.SaveAs(sToFile)
        COMJB7_Lib.oWord.Application.DisplayAlerts = _
            Microsoft.Office.Interop.Word.WdAlertLevel.wdAlertsAll

        ' 選択設定
        Select Case sTemp
            ' Example: "1" sets the code to 4 and copies it into regDataNew. Any other value
            ' leaves both unchanged.
            Case "0"
                COMJB7_Lib.nCJ_JCSel = 2
                COMJB7_Lib.regDataNew.nCJJC_Sel = COMJB7_Lib.nCJ_JCSel
            Case "1"
                COMJB7_Lib.nCJ_JCSel = 4
                COMJB7_Lib.regDataNew.nCJJC_Sel = COMJB7_Lib.nCJ_JCSel
            Case "2"
                COMJB7_Lib.nCJ_JCSel = 1
                COMJB7_Lib.regDataNew.nCJJC_Sel = COMJB7_Lib.nCJ_JCSel
            Case "3"
                COMJB7_Lib.nCJ_JCSel = 3
                COMJB7_Lib.regDataNew.nCJJC_Sel = COMJB7_Lib.nCJ_JCSel
        End Select

        ' 実行
        COMJB7_AllTrans.Main()

        ' データ保存
        COMJB7_Lib.oWord.ActiveDocument.Save()

        ' 結果の返し
        lRes = COMJB7_Lib.JL4RegWriteString("TransRes", "OK", COMJB7_Lib.HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\WORD")

        ' This is reached only if every earlier step succeeds. An exception leaves bBatch True.
        COMJB7_AllTrans.bBatch = False
    End Sub
End Class
