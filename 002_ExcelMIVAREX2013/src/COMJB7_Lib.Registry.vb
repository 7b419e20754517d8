' Reads and writes the add-in's registry values and fills the default settings record. RegInit
' puts defaults into regDataOld. The JL4Reg functions use the current-user hive when w_HKey equals
' HKEY_CURRENT_USER and the local-machine hive for any other value, and they report failures as
' False instead of raising. GetTranslateType and GetTitle both read under REGENTRY_TITLE, the
' first from the current user and the second from the local machine.
Partial Module COMJB7_Lib

    ''' <summary>
    ''' Every flag shown is switched on, nCJJC_Sel starts at 1 and each script gets its font.
    ''' </summary>
    Sub RegInit()

        On Error Resume Next
        regDataOld.bCreateBook = True
        regDataOld.bCreateSheet = True
        regDataOld.bSelToClipboard = True
        regDataOld.bDisplayAlert = True
        regDataOld.bDisplayCompleteMessage = True
        regDataOld.nCJJC_Sel = 1
        regDataOld.szSJISFont = "ＭＳ 明朝"
        regDataOld.szGBFont = "SimSun"
        regDataOld.szBIG5Font = "MingLiU"
        regDataOld.szEnglishFont = "Times New Roman"
        regDataOld.szKoreanFont = "Gulim"

    End Sub

    ''' <summary>
    ''' Returns True only when the value exists and is not empty. strData is overwritten with
    ''' whatever was read, including an empty result, so a caller's preset survives only when an
    ''' error jumps to L0 first.
    ''' </summary>
    Function JL4RegReadString(ByVal strKey As String, ByRef strData As String, ByVal w_HKey As Integer, ByVal strRegentry As String) As Boolean
        On Error GoTo L0
        Dim bRet As Boolean
        Dim strValue As String
        Dim reg As Microsoft.Win32.RegistryKey

        strValue = ""

        If w_HKey = HKEY_CURRENT_USER Then
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If reg IsNot Nothing Then
                ' A missing value gives Nothing, which compares equal to "" and so yields False; a
                ' non-string value is converted to its text.
                strValue = reg.GetValue(strKey)
                reg.Close()
                If strValue <> "" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Else
                bRet = False
            End If
        Else
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If reg IsNot Nothing Then
                strValue = reg.GetValue(strKey)
                reg.Close()
                If strValue <> "" Then
                    bRet = True
                Else
                    bRet = False
                End If
            Else
                bRet = False
            End If
        End If
        strData = strValue
        Return bRet
L0:
        Return False
    End Function
    ''' <summary>
    ''' Opens the key as writable and creates it when it is absent, then stores strData as a string
    ''' value. An error, such as refused access to the local-machine hive, lands on L0 and returns
    ''' False.
    ''' </summary>
    Function JL4RegWriteString(ByVal strKey As String, ByVal strData As String, ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        Dim bRet As Boolean
        Dim reg As Microsoft.Win32.RegistryKey
        On Error GoTo L0
        bRet = True
        If w_HKey = HKEY_CURRENT_USER Then
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, True)
            If reg Is Nothing Then
                reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strRegentry)
                If reg Is Nothing Then
                    bRet = False
                End If
            End If

            If reg IsNot Nothing Then
                bRet = True
                reg.SetValue(strKey, strData)
                reg.Close()
                Return bRet
            End If
        Else
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, True)
            If reg Is Nothing Then
                reg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strRegentry)
                If reg Is Nothing Then
                    bRet = False
                End If
            End If
            If reg IsNot Nothing Then
                bRet = True
                reg.SetValue(strKey, strData)
                reg.Close()
            End If
        End If

        Return bRet
L0:
        Return False
    End Function
    ''' <summary>
    ''' Unlike the string read, this returns True whenever the key opens. A missing value converts
    ''' to 0. A stored "8" gives 8. Text that is not a number raises, returns False through L0 and
    ''' leaves lData unchanged.
    ''' </summary>
    Function JL4RegReadLong(ByVal strKey As String, ByRef lData As Long, ByVal w_HKey As Long, ByVal strRegentry As String) As Boolean
        On Error GoTo L0
        Dim bRet As Boolean
        Dim nValue As Long
        Dim reg As Microsoft.Win32.RegistryKey

        If w_HKey = HKEY_CURRENT_USER Then
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strRegentry, False)
            If reg IsNot Nothing Then
                nValue = reg.GetValue(strKey)
                reg.Close()
                bRet = True
            Else
                bRet = False
            End If
        Else
            reg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strRegentry, False)
            If reg IsNot Nothing Then
                nValue = reg.GetValue(strKey)
                reg.Close()
                bRet = True
            Else
                bRet = False
            End If
        End If
        lData = nValue
        Return bRet
L0:
        Return False
    End Function

    ''' <summary>
    ''' Val takes the leading number of the stored text, e.g. "15" gives 15.
    ''' </summary>
    Public Function GetTranslateType() As Integer
        On Error Resume Next

        Dim bRet As Boolean
        Dim strData As String

        strData = "1"
        bRet = JL4RegReadString("UseLanguage", strData, HKEY_CURRENT_USER, REGENTRY_TITLE)
        GetTranslateType = Val(strData)

    End Function

    Public Function GetTitle() As String
        On Error Resume Next

        Dim bRet As Boolean
        Dim strData As String

        strData = ""
        bRet = JL4RegReadString("TITLE", strData, HKEY_LOCAL_MACHINE, REGENTRY_TITLE)
        GetTitle = strData
    End Function

End Module
