''' <summary>
''' What Word's callers read from COMJB7_Lib and 002's module (COMJB7_Lib.vb, linked) lacks: the
''' Word application, its title, the direction's file-name suffixes and the partial-translation
''' setting.
''' </summary>
Partial Module COMJB7_Lib

    ''' <summary>Set by ThisAddIn at Startup.</summary>
    Public oWord As Microsoft.Office.Interop.Word.Application
    Public WordAppName As String
    ''' <summary>
    ''' The suffix of the translated copy's file name for each direction, indexed like L_Select:
    ''' source then target, e.g. "_JCS" for Japanese to Simplified Chinese.
    ''' </summary>
    Public L_Select_LangExt(10) As String

    Partial Public Structure RegData
        ''' <summary>部分翻訳の時、原文の文字サイズを訳文に戻す</summary>
        Public bFSReflex As Boolean
    End Structure

End Module
