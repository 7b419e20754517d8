Imports Excel = Microsoft.Office.Interop.Excel

Partial Module JB7TransCJSel

    ''' <summary>
    ''' 一時シートの名前: the selection is translated there, and a book run deletes a leftover one.
    ''' </summary>
    Const TEMPORARY_SHEET As String = "QuatevelSoftwareTemporarySheet"

    ''****************************************************************
    ''   機能：選択範囲を非表示の一時シートで翻訳し、
    ''         翻訳結果をクリップボードに置く（元のシートは変更しない）
    ''   戻値：0       正常終了
    ''         -1      翻訳できない・複数の選択範囲
    ''****************************************************************
    Public Function TransJESelWithHiddenSheet() As Integer
        Dim oSheet As Excel.Worksheet
        Dim oTmpSheet As Excel.Worksheet
        Dim oSelectRange As Excel.Range
        Dim oTmpRange As Excel.Range
        Dim RetVal As Integer

        ' When CanTranslate refuses, -1 comes back before the sheet, the selection or Excel's
        ' settings are touched.
        If Not CanTranslate() Then
            Return -1
        End If

        oSheet = CType(oExcel.ActiveSheet(), Excel.Worksheet)
        oSelectRange = CType(oExcel.Selection(), Excel.Range)

        '複数の選択範囲は翻訳できない
        If oSelectRange.Areas.Count > 1 Then
            ' A multi-area selection such as A1,C3 has Areas.Count 2 and ends here with -1, before
            ' any temporary sheet exists.
            MsgBox(MSG_CANTTRANSMULTISEL, MsgBoxStyle.Critical, MSG_OB_TITLE)
            Return -1
        End If

        '一時シートに選択範囲を同じ位置で複写して翻訳する
        oExcel.Application.ScreenUpdating = False
        ' With alerts off, the Delete below removes the temporary sheet without Excel's
        ' confirmation prompt.
        oExcel.Application.DisplayAlerts = False
        oTmpSheet = oExcel.Worksheets.Add(After:=oSheet)
        oTmpSheet.Name = TEMPORARY_SHEET
        ' Taking the original's Address keeps positions: a selection B2:C3 is copied onto B2:C3 of
        ' the new sheet.
        oTmpRange = oTmpSheet.Range(oSelectRange.Address)
        oSelectRange.Copy(oTmpRange)
        ' Worksheets.Add made the new sheet active, so selecting here gives JESelTransOnly the
        ' copied cells as its selection.
        oTmpRange.Select()
        RetVal = JESelTransOnly()

        '翻訳結果をクリップボードへ（翻訳できなかったときは置かない）
        If RetVal = 0 Then
            oTmpRange.Copy()
        End If

        '元のシートと選択範囲に戻し、一時シートを削除する
        oTmpSheet.Visible = Excel.XlSheetVisibility.xlSheetHidden
        ' The user's sheet and selection are restored before the delete, so the run leaves them
        ' where they were.
        oSheet.Activate()
        oSelectRange.Select()
        oTmpSheet.Delete()
        oExcel.Application.DisplayAlerts = True
        oExcel.Application.ScreenUpdating = True

        Return RetVal
    End Function

End Module
