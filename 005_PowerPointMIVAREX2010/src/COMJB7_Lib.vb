''' <summary>
''' PowerPoint 用の共通モジュール: the engine's entry points, the settings kept under the
''' PowerPoint key, the translation-direction tables that the ribbon fills at Load (one language
''' ID per direction), and what the translation modules share (the application, the formats saved
''' per paragraph, the copy's file name).
''' </summary>
Partial Module COMJB7_Lib

    Public Declare Function JSWordClose Lib "JB7Trans" (ByVal pszFn As String) As Integer
    Public Declare Function JSWordClipTransClip Lib "JB7Trans" (ByVal pszFn As String, ByVal bmRet As Integer, ByVal nComm As Integer) As Integer
    Public Declare Function JSWordStart Lib "JB7Trans" () As Integer
    Public Declare Function JSWordAppInitial Lib "JB7Trans" (ByVal pszFn As String, ByVal nArg As Integer) As Integer
    Public Declare Function JSWordTransCfg Lib "JB7Trans" (ByVal pszFn As String, ByVal nArg As Integer) As Integer
    Public Declare Function JSWordEnd Lib "JB7Trans" () As Integer
    Public Declare Function JSWordKjdllState Lib "JB7Trans" (ByVal pszFn As String, ByVal pszMode As String, ByVal pszKind As String, ByVal nArg As Integer) As Integer
    Public Declare Auto Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal LParam As IntPtr) As Long

    Public Structure RegData
        Public bCreateBook As Boolean
        Public bCreateSheet As Boolean
        Public bSelToClipboard As Boolean
        Public bDisplayAlert As Boolean
        Public bDisplayCompleteMessage As Boolean
        Public nCJJC_Sel As Integer
        Public szGBFont As String
        Public szBIG5Font As String
        Public szSJISFont As String
        Public szEnglishFont As String
        Public szKoreanFont As String
    End Structure

    ''' <summary>
    ''' 段落の書式: what the translation modules read from a paragraph's first character before
    ''' translating and set on the paragraph again afterwards.
    ''' </summary>
    Public Structure FontType
        Public Emboss As Microsoft.Office.Core.MsoTriState
        Public Italic As Microsoft.Office.Core.MsoTriState
        Public Shadow As Microsoft.Office.Core.MsoTriState
        Public Subscript As Microsoft.Office.Core.MsoTriState
        Public Superscript As Microsoft.Office.Core.MsoTriState
        Public Underline As Microsoft.Office.Core.MsoTriState
        Public Size As Single
        Public Color As Integer
        Public Bold As Microsoft.Office.Core.MsoTriState
    End Structure

    Public Const HKEY_CURRENT_USER As Integer = &H80000001
    Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Private Const REGENTRY_PPOINT = "Software\Quatevel\jBeijing7\PowerPoint"
    Private Const REGENTRY_TITLE = "Software\Quatevel\jBeijing7"

    Public regDataOld As RegData
    Public regDataNew As RegData
    Public UseLanguage As Integer
    Public L_Select(10) As String
    Public L_Select_Str(10) As String
    Public L_Select_Font(10, 2) As String
    Public L_Select_LangID(10) As Long
    ''' <summary>
    ''' The suffix of a translated copy's file name, e.g. "_JCS".
    ''' </summary>
    Public L_Select_LangExt(10) As String
    Public nCJ_JCSel As Integer
    Public L_Select_Num As Long
    Public gbCanceled As Boolean
    Public oPPoint As Microsoft.Office.Interop.PowerPoint.Application
    Public PPAppName As String
    ''' <summary>
    ''' Indices 1 to 200, one per paragraph of the shape being translated.
    ''' </summary>
    Public FT_Array(200) As FontType
    Public nParagraphLineWidth(200) As Integer

    ''' <summary>
    ''' Only a missing CREATE_NEW_BOOK makes it return False, with regDataOld left as it was.
    ''' </summary>
    Function RegLoad() As Boolean
        On Error Resume Next
        Dim strData As String = ""

        If Not JL4RegReadString("CREATE_NEW_BOOK", strData, HKEY_CURRENT_USER, REGENTRY_PPOINT) Then
            Return False
        End If
        regDataOld.bCreateBook = (strData = "True")
        JL4RegReadString("CREATE_NEW_SHEET", strData, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        regDataOld.bCreateSheet = (strData = "True")
        JL4RegReadString("SELECTION_TO_CLIPBOARD", strData, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        regDataOld.bSelToClipboard = (strData = "True")
        JL4RegReadString("DISPLAY_ALERT", strData, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        regDataOld.bDisplayAlert = (strData = "True")
        JL4RegReadString("DISPLAY_COMPLETE_MESSAGE", strData, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        regDataOld.bDisplayCompleteMessage = (strData = "True")
        JL4RegReadString("CJJC_SELECT", strData, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        regDataOld.nCJJC_Sel = Val(strData)

        JL4RegReadString("GBFONT", regDataOld.szGBFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegReadString("B5FONT", regDataOld.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegReadString("SJISFONT", regDataOld.szSJISFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegReadString("ENGLISHFONT", regDataOld.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegReadString("KSFONT", regDataOld.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        Return True
    End Function

    ''' <summary>
    ''' Writes regDataNew; only the first write is checked.
    ''' </summary>
    Function RegSave() As Boolean
        On Error GoTo L0

        If Not JL4RegWriteString("CREATE_NEW_BOOK", regDataNew.bCreateBook, HKEY_CURRENT_USER, REGENTRY_PPOINT) Then
            Return False
        End If
        JL4RegWriteString("CREATE_NEW_SHEET", regDataNew.bCreateSheet, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("SELECTION_TO_CLIPBOARD", regDataNew.bSelToClipboard, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("DISPLAY_ALERT", regDataNew.bDisplayAlert, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("DISPLAY_COMPLETE_MESSAGE", regDataNew.bDisplayCompleteMessage, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("CJJC_SELECT", regDataNew.nCJJC_Sel, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("GBFONT", regDataNew.szGBFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("B5FONT", regDataNew.szBIG5Font, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("SJISFONT", regDataNew.szSJISFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("ENGLISHFONT", regDataNew.szEnglishFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        JL4RegWriteString("KSFONT", regDataNew.szKoreanFont, HKEY_CURRENT_USER, REGENTRY_PPOINT)
        Return True
L0:
        Return False
    End Function

    ''' <summary>
    ''' 訳文ファイル名: the name with the direction's suffix and the first number not yet taken in
    ''' strPath, e.g. "会議.xml" → "会議_JCS1.xml", then "会議_JCS2.xml".
    ''' </summary>
    Public Function CreateFileNameEx(ByVal strPath As String, ByVal strName As String) As String
        Dim ss As Long, ww As Long
        Dim strExt As String, dmy_Buff As String = ""

        ss = InStrRev(strName, ".")
        If ss > 1 Then
            strExt = Mid(strName, ss)
        Else
            ss = Len(strName) + 1
            strExt = ""
        End If
        For ww = 1 To 32767
            dmy_Buff = Left(strName, ss - 1) & L_Select_LangExt(nCJ_JCSel) & Format(ww) & strExt
            If ExistFile(strPath, dmy_Buff) = False Then Exit For
        Next ww
        CreateFileNameEx = dmy_Buff
    End Function

    Public Function ExistFile(ByVal strPath As String, ByVal strName As String) As Boolean
        ExistFile = My.Computer.FileSystem.FileExists(strPath & "\" & strName)
    End Function

End Module
