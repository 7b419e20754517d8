' Runs an environment settings dialog that shows the values held in regDataNew, lets the user
' change them, and on OK writes them back and rebuilds the L_Select_Font language-pair table. On
' load it walks every installed font family, asks GDI through EnumFontFamiliesEx for that family's
' code page signature, and files the family under the Shift JIS, simplified Chinese, traditional
' Chinese, Korean and Latin lists whose bit is set. UseLanguage decides which of those lists are
' shown, which are saved on OK, and where their group boxes sit. The field nLangChk carries each
' signature from the enumeration callback back to the load handler, so CheckTTFontLang must run
' before each bit test.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing.Text

Public Class COMJB7EnvDialog

    ''' <summary>
    ''' Managed mirror of the Win32 LOGFONT layout; Sequential layout keeps the fields in
    ''' declaration order, so reordering or retyping any field would shift every later field in what
    ''' GDI reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Class LOGFONT
        Public lfHeight As Integer
        Public lfWidth As Integer
        Public lfEscapement As Integer
        Public lfOrientation As Integer
        Public lfWeight As Integer
        Public lfItalic As Byte
        Public lfUnderline As Byte
        Public lfStrikeOut As Byte
        Public lfCharSet As Byte
        Public lfOutPrecision As Byte
        Public lfClipPrecision As Byte
        Public lfQuality As Byte
        Public lfPitchAndFamily As Byte
        ''' <summary>
        ''' The face name is marshalled inline as a fixed 32-character buffer, the size GDI expects;
        ''' a longer name is cut to fit the buffer.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=LF_FACESIZE)> _
        Public lfFaceName As String
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Private Class TEXTMETRIC
        Public tmHeight As Integer
        Public tmAscent As Integer
        Public tmDescent As Integer
        Public tmInternalLeading As Integer
        Public tmExternalLeading As Integer
        Public tmAveCharWidth As Integer
        Public tmMaxCharWidth As Integer
        Public tmWeight As Integer
        Public tmOverhang As Integer
        Public tmDigitizedAspectX As Integer
        Public tmDigitizedAspectY As Integer
        Public tmFirstChar As Byte
        Public tmLastChar As Byte
        Public tmDefaultChar As Byte
        Public tmBreakChar As Byte
        Public tmItalic As Byte
        Public tmUnderlined As Byte
        Public tmStruckOut As Byte
        Public tmPitchAndFamily As Byte
        Public tmCharSet As Byte
    End Class

    ''' <summary>
    ''' Mirror of the ANSI NEWTEXTMETRIC layout, where the character fields are single bytes; the
    ''' callback only reads past it, so its size must match for the FONTSIGNATURE that follows to
    ''' land on the right offset.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Class NEWTEXTMETRIC
        Public tmHeight As Integer
        Public tmAscent As Integer
        Public tmDescent As Integer
        Public tmInternalLeading As Integer
        Public tmExternalLeading As Integer
        Public tmAveCharWidth As Integer
        Public tmMaxCharWidth As Integer
        Public tmWeight As Integer
        Public tmOverhang As Integer
        Public tmDigitizedAspectX As Integer
        Public tmDigitizedAspectY As Integer
        Public tmFirstChar As Byte
        Public tmLastChar As Byte
        Public tmDefaultChar As Byte
        Public tmBreakChar As Byte
        Public tmItalic As Byte
        Public tmUnderlined As Byte
        Public tmStruckOut As Byte
        Public tmPitchAndFamily As Byte
        Public tmCharSet As Byte
        Public ntmFlags As Integer
        Public ntmSizeEM As Integer
        Public ntmCellHeight As Integer
        Public ntmAveWidth As Integer
    End Class

    ''' <summary>
    ''' Holds the font's Unicode-range bits (four words) and code page bits (two words); CHK_
    ''' constants are tested against fsCsb(0) only.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Class FONTSIGNATURE
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> _
        Public fsUsb() As Integer

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> _
        Public fsCsb() As Integer
    End Class

    ''' <summary>
    ''' Layout handed to the callback through lpntme: the text metrics first, then the font
    ''' signature, which is the part this dialog reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Class NEWTEXTMETRICEX
        <MarshalAs(UnmanagedType.Struct)> _
        Public ntmTm As NEWTEXTMETRIC

        <MarshalAs(UnmanagedType.Struct)> _
        Public ntmFontSig As FONTSIGNATURE
    End Class

    <StructLayout(LayoutKind.Sequential)> _
    Private Class ENUMLOGFONTEX
        <MarshalAs(UnmanagedType.Struct)> _
        Public elfLogFont As LOGFONT

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=LF_FULLFACESIZE)> _
        Public elfFullName As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=LF_FACESIZE)> _
        Public elfStyle As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=LF_FACESIZE)> _
        Public elfScript As String
    End Class

    Private Const LF_FULLFACESIZE As Integer = 64
    Private Const LF_FACESIZE As Integer = 32
    Private Const DEFAULT_PITCH As Integer = 0
    Private Const FIXED_PITCH As Integer = 1
    Private Const VARIABLE_PITCH As Integer = 2
    ''' <summary>
    ''' Passed as lfCharSet so that the character set does not narrow the enumeration, leaving the
    ''' face name as the only filter.
    ''' </summary>
    Private Const DEFAULT_CHARSET As Integer = 1
    ''' <summary>
    ''' Bit masks tested against the first code page word of the signature; a family can carry
    ''' several bits and is then listed under several language boxes.
    ''' </summary>
    Private Const CHK_LATIN As Integer = 1
    Private Const CHK_SHIFT_JIS As Integer = &H20000
    Private Const CHK_SIMPLE_CHINESE As Integer = &H40000
    Private Const CHK_KOREAN As Integer = &H80000
    Private Const CHK_TRAD_CHINESE As Integer = &H100000

    ''' <summary>
    ''' Bound to the ANSI entry point, which matches the byte-sized character fields of the metric
    ''' classes above; lParam and dw are passed as zero.
    ''' </summary>
    Private Declare Function EnumFontFamiliesEx Lib "gdi32.dll" Alias "EnumFontFamiliesExA" (ByVal hdc As IntPtr, ByVal lpLogFont As LOGFONT, ByVal lpEnumFontProc As fpEnumFontFamExProc, ByVal lParam As Integer, ByVal dw As Integer) As Integer
    Private Declare Function GetDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer

    ''' <summary>
    ''' Result channel from EnumFontFamExProc to the caller: holds the code page bits of the last
    ''' family examined, and is reset at the start of each check.
    ''' </summary>
    Dim nLangChk As Integer

    ''' <summary>
    ''' Signature GDI calls for each face it enumerates; returning False ends the enumeration.
    ''' </summary>
    Private Delegate Function fpEnumFontFamExProc(ByVal lpelfe As IntPtr, ByVal lpntme As IntPtr, ByVal FontType As Integer, ByVal lParam As Integer) As Boolean

    ''' <summary>
    ''' Looks up one family by name and leaves its code page bits in nLangChk; the caller reads that
    ''' field right after this returns. It opens a device context for the whole screen, enumerates
    ''' faces matching the name across all character sets, and releases the context. Any exception
    ''' from the API calls is swallowed, so nLangChk then keeps the value set below.
    ''' </summary>
    Public Sub CheckTTFontLang(ByVal FontName As String)
        Dim hdc As IntPtr
        Dim logFont As New LOGFONT

        logFont.lfCharSet = DEFAULT_CHARSET
        ' Setting the face name restricts enumeration to this one family instead of every
        ' installed font.
        logFont.lfFaceName = FontName
        ' A family that no callback reports covers no language, not the previous family's.
        nLangChk = 0

        Try
            ' A zero window handle gives the screen's device context, and the release below passes
            ' the same zero handle to pair with it.
            hdc = GetDC(IntPtr.Zero)
            ' The callback runs synchronously inside this call, so nLangChk is final once it
            ' returns.
            EnumFontFamiliesEx(hdc, logFont, AddressOf EnumFontFamExProc, 0, 0)
            ReleaseDC(IntPtr.Zero, hdc)
        Catch
        End Try

        logFont = Nothing
    End Sub

    ''' <summary>
    ''' Copies the metric block GDI points to into a managed NEWTEXTMETRICEX and stores the first
    ''' code page word of its signature. Because it returns False, enumeration stops after the first
    ''' face reported, so only that face's signature is kept even when the family has entries for
    ''' several character sets.
    ''' </summary>
    Private Function EnumFontFamExProc(ByVal lpelfe As IntPtr, ByVal lpntme As IntPtr, ByVal FontType As Integer, ByVal lParam As Integer) As Boolean

        Dim defaultTextMetric As New NEWTEXTMETRICEX

        ' The class instance is filled in place from unmanaged memory; lpntme is only valid while
        ' the callback runs, which is why the value is copied out now.
        Marshal.PtrToStructure(lpntme, defaultTextMetric)
        With defaultTextMetric
            nLangChk = .ntmFontSig.fsCsb(0)
        End With

        defaultTextMetric = Nothing

        Return False
        'フォント列挙を終了する。
    End Function

    ''' <summary>
    ''' Saves the dialog's choices into regDataNew and then fills L_Select_Font for the current
    ''' UseLanguage. The checkbox fields are inverted for the two "do not display" options. The
    ''' Shift JIS font is always stored; each other language font is stored only when UseLanguage
    ''' lists that language, the same sets the load handler uses to show the boxes, so a hidden box
    ''' never overwrites the stored value.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' 環境設定を記憶
        regDataNew.bCreateBook = BookCreate.Checked

        ' 環境設定を記憶
        regDataNew.bCreateSheet = SheetCreate.Checked

        ' 環境設定を記憶
        regDataNew.bSelToClipboard = SelToClipboard.Checked

        ' 環境設定を記憶
        regDataNew.bDisplayAlert = (Not NotDisplayAlert.Checked)

        ' 環境設定を記憶
        regDataNew.bDisplayCompleteMessage = (Not DontDisplayMessage.Checked)

        ' 環境設定を記憶
        regDataNew.szSJISFont = FontListBox1.Text

        ' 環境設定を記憶
        If ((UseLanguage = 2) Or (UseLanguage = 3) Or (UseLanguage = 6) Or (UseLanguage = 7) Or (UseLanguage = 10) Or (UseLanguage = 11) Or (UseLanguage = 14) Or (UseLanguage = 15) Or (UseLanguage = 16) Or (UseLanguage = 17)) Then
            ' For values 1 to 15, UseLanguage behaves as bits: 2 means simplified Chinese, 4
            ' traditional Chinese, 8 Korean and 1 English, and 16 and 17 are listed by hand. For
            ' example 11 equals 8 + 2 + 1, so Korean, simplified Chinese and English are saved
            ' while traditional Chinese is not.
            regDataNew.szGBFont = FontListBox2.Text
        End If
        ' 環境設定を記憶
        If ((UseLanguage = 4) Or (UseLanguage = 5) Or (UseLanguage = 6) Or (UseLanguage = 7) Or (UseLanguage = 12) Or (UseLanguage = 13) Or (UseLanguage = 14) Or (UseLanguage = 15)) Then
            regDataNew.szBIG5Font = FontListBox3.Text
        End If
        ' 環境設定を記憶
        If ((UseLanguage = 8) Or (UseLanguage = 9) Or (UseLanguage = 10) Or (UseLanguage = 11) Or (UseLanguage = 12) Or (UseLanguage = 13) Or (UseLanguage = 14) Or (UseLanguage = 15) Or (UseLanguage = 16) Or (UseLanguage = 17)) Then
            regDataNew.szKoreanFont = FontListBox4.Text
        End If
        ' 環境設定を記憶
        If ((UseLanguage = 1) Or (UseLanguage = 3) Or (UseLanguage = 5) Or (UseLanguage = 7) Or (UseLanguage = 9) Or (UseLanguage = 11) Or (UseLanguage = 13) Or (UseLanguage = 15) Or (UseLanguage = 17)) Then
            regDataNew.szEnglishFont = FontListBox5.Text
        End If

        ' 言語対のフォントリストを記憶
        Select Case UseLanguage
            ' Each language pair takes two rows, the second the mirror of the first: row n holds
            ' (A, B) and row n+1 holds (B, A). For UseLanguage 7 rows 1 to 6 become Shift
            ' JIS/English, English/Shift JIS, Shift JIS/GB, GB/Shift JIS, Shift JIS/BIG5 and
            ' BIG5/Shift JIS. Rows a case does not write keep whatever they held before.
            Case 1
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 2
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 3
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 4
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 5
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 6
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 7
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont

                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 8
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont
            Case 9
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 10
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 11
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont

                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 12
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szBIG5Font
                L_Select_Font(2, 1) = regDataNew.szBIG5Font
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont
            Case 13
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont

                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 14
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szGBFont
                L_Select_Font(2, 1) = regDataNew.szGBFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szBIG5Font
                L_Select_Font(4, 1) = regDataNew.szBIG5Font
                L_Select_Font(4, 2) = regDataNew.szSJISFont

                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szSJISFont
            Case 15
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szEnglishFont
                L_Select_Font(2, 1) = regDataNew.szEnglishFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szSJISFont
                L_Select_Font(3, 2) = regDataNew.szGBFont
                L_Select_Font(4, 1) = regDataNew.szGBFont
                L_Select_Font(4, 2) = regDataNew.szSJISFont

                L_Select_Font(5, 1) = regDataNew.szSJISFont
                L_Select_Font(5, 2) = regDataNew.szBIG5Font
                L_Select_Font(6, 1) = regDataNew.szBIG5Font
                L_Select_Font(6, 2) = regDataNew.szSJISFont

                L_Select_Font(7, 1) = regDataNew.szSJISFont
                L_Select_Font(7, 2) = regDataNew.szKoreanFont
                L_Select_Font(8, 1) = regDataNew.szKoreanFont
                L_Select_Font(8, 2) = regDataNew.szSJISFont
            ' Unlike cases 1 to 15, the second pair here is simplified Chinese with Korean and
            ' does not involve the Shift JIS font.
            Case 16
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szGBFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szGBFont
            ' Case 17 adds an English/Korean pair in rows 5 and 6 on top of the two pairs of case
            ' 16.
            Case 17
                L_Select_Font(1, 1) = regDataNew.szSJISFont
                L_Select_Font(1, 2) = regDataNew.szKoreanFont
                L_Select_Font(2, 1) = regDataNew.szKoreanFont
                L_Select_Font(2, 2) = regDataNew.szSJISFont

                L_Select_Font(3, 1) = regDataNew.szGBFont
                L_Select_Font(3, 2) = regDataNew.szKoreanFont
                L_Select_Font(4, 1) = regDataNew.szKoreanFont
                L_Select_Font(4, 2) = regDataNew.szGBFont

                L_Select_Font(5, 1) = regDataNew.szEnglishFont
                L_Select_Font(5, 2) = regDataNew.szKoreanFont
                L_Select_Font(6, 1) = regDataNew.szKoreanFont
                L_Select_Font(6, 2) = regDataNew.szEnglishFont

        End Select

        ' Setting DialogResult before closing lets the caller of ShowDialog tell an accepted
        ' dialog from a cancelled one; regDataNew has already been written by this point.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel leaves regDataNew as the load handler left it; load itself may already have
        ' replaced font names that were not found in the lists.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the stored settings, then builds the five font lists and selects the stored font in
    ''' each. Only after that does it apply UseLanguage, disabling or hiding boxes and moving group
    ''' boxes so that the visible ones stack without gaps. Font names in regDataNew may be rewritten
    ''' here, before the user presses anything.
    ''' </summary>
    Private Sub COMJSV8EnvDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim MyFonts() As FontFamily
        Dim ofont As FontFamily
        Dim nLoop As Integer

        ' 書式
        BookCreate.Checked = regDataNew.bCreateBook
        ' Each option is a pair of mutually exclusive buttons, so the second of each pair gets the
        ' negated value.
        BookOverwrite.Checked = (Not regDataNew.bCreateBook)
        SheetCreate.Checked = regDataNew.bCreateSheet
        SheetOverwrite.Checked = (Not regDataNew.bCreateSheet)
        SelToClipboard.Checked = regDataNew.bSelToClipboard
        SelOverwrite.Checked = (Not regDataNew.bSelToClipboard)

        ' 警告
        If regDataNew.bDisplayAlert Then
            NotDisplayAlert.Checked = False
        Else
            NotDisplayAlert.Checked = True
        End If
        DontDisplayMessage.Checked = False

        If regDataNew.bDisplayCompleteMessage Then
            DontDisplayMessage.Checked = False
        Else
            DontDisplayMessage.Checked = True
        End If

        ' フォント

        Dim fonts As Drawing.Text.InstalledFontCollection
        ' Every installed family is checked, including those GDI reports nothing for; such a
        ' family keeps nLangChk at zero and lands in no list.
        fonts = New Drawing.Text.InstalledFontCollection
        MyFonts = fonts.Families

        For Each ofont In MyFonts
            Try
                ' The Try around each family means a failure for one family skips only that family
                ' and the loop carries on with the rest.
                CheckTTFontLang(ofont.Name)
                If ((nLangChk And CHK_SHIFT_JIS) = CHK_SHIFT_JIS) Then
                    FontListBox1.Items.Add(ofont.Name)
                End If
                If ((nLangChk And CHK_SIMPLE_CHINESE) = CHK_SIMPLE_CHINESE) Then
                    FontListBox2.Items.Add(ofont.Name)
                End If
                If ((nLangChk And CHK_TRAD_CHINESE) = CHK_TRAD_CHINESE) Then
                    FontListBox3.Items.Add(ofont.Name)
                End If
                If ((nLangChk And CHK_KOREAN) = CHK_KOREAN) Then
                    FontListBox4.Items.Add(ofont.Name)
                End If
                If ((nLangChk And CHK_LATIN) = CHK_LATIN) Then
                    FontListBox5.Items.Add(ofont.Name)
                End If
            Catch
            End Try
        Next ofont

        ' フォント選択禁止
        If FontListBox1.Items.Count > 0 Then
            ' With no stored font, the first listed font is selected and written back, so
            ' regDataNew always names a real entry once this list has items.
            If regDataNew.szSJISFont = "" Then
                FontListBox1.SelectedIndex = 0
                regDataNew.szSJISFont = FontListBox1.Text
            Else
                Dim boolFind As Boolean
                boolFind = False
                ' Moving SelectedIndex through the list makes Text return each entry in turn. Exit
                ' For leaves nLoop at the matching index; without a match nLoop ends one past the
                ' last index and is not used.
                For nLoop = 0 To (FontListBox1.Items.Count - 1)
                    FontListBox1.SelectedIndex = nLoop
                    If FontListBox1.Text = regDataNew.szSJISFont Then
                        boolFind = True
                        Exit For
                    End If
                Next
                If boolFind Then
                    FontListBox1.SelectedIndex = nLoop
                    regDataNew.szSJISFont = FontListBox1.Text
                Else
                    ' A stored font that is no longer installed, or no longer carries the bit, is
                    ' replaced by the first entry, and the stored value changes with it.
                    FontListBox1.SelectedIndex = 0
                    regDataNew.szSJISFont = FontListBox1.Text
                End If
            End If
        Else
            ' This branch is reached with no candidate. The group is greyed out, not hidden, and
            ' no entry is selected.
            GroupBox4.Enabled = False
            FontListBox1.Enabled = False
        End If

        ' フォント選択禁止
        If ((UseLanguage = 2) Or (UseLanguage = 3) Or (UseLanguage = 6) Or (UseLanguage = 7) Or (UseLanguage = 10) Or (UseLanguage = 11) Or (UseLanguage = 14) Or (UseLanguage = 15) Or (UseLanguage = 16) Or (UseLanguage = 17)) Then ' フォント選択禁止
            ' Same pattern as the Shift JIS list, except that a language UseLanguage does not
            ' include has its group both disabled and hidden, while an included language with no
            ' fonts is only disabled. In the disabled cases the stored name is left untouched.
            GroupBox6.Enabled = True
            If FontListBox2.Items.Count > 0 Then
                If regDataNew.szGBFont = "" Then
                    FontListBox2.SelectedIndex = 0
                    regDataNew.szGBFont = FontListBox2.Text
                Else
                    Dim boolFind As Boolean
                    boolFind = False
                    For nLoop = 0 To (FontListBox2.Items.Count - 1)
                        FontListBox2.SelectedIndex = nLoop
                        If FontListBox2.Text = regDataNew.szGBFont Then
                            boolFind = True
                            Exit For
                        End If
                    Next
                    If boolFind Then
                        FontListBox2.SelectedIndex = nLoop
                        regDataNew.szGBFont = FontListBox2.Text
                    Else
                        FontListBox2.SelectedIndex = 0
                        regDataNew.szGBFont = FontListBox2.Text
                    End If
                End If
            Else
                GroupBox6.Enabled = False
                FontListBox2.Enabled = False
            End If
        Else
            GroupBox6.Enabled = False
            FontListBox2.Enabled = False
            GroupBox6.Visible = False
            FontListBox2.Visible = False
        End If

        ' フォント選択禁止
        If ((UseLanguage = 4) Or (UseLanguage = 5) Or (UseLanguage = 6) Or (UseLanguage = 7) Or (UseLanguage = 12) Or (UseLanguage = 13) Or (UseLanguage = 14) Or (UseLanguage = 15)) Then ' フォント選択禁止
            ' Traditional Chinese list: shown for UseLanguage values with bit 4 set, that is 4 to
            ' 7 and 12 to 15, and never for 16 or 17.
            GroupBox7.Enabled = True
            If FontListBox3.Items.Count > 0 Then
                If regDataNew.szBIG5Font = "" Then
                    FontListBox3.SelectedIndex = 0
                    regDataNew.szBIG5Font = FontListBox3.Text
                Else
                    Dim boolFind As Boolean
                    boolFind = False
                    For nLoop = 0 To (FontListBox3.Items.Count - 1)
                        FontListBox3.SelectedIndex = nLoop
                        If FontListBox3.Text = regDataNew.szBIG5Font Then
                            boolFind = True
                            Exit For
                        End If
                    Next
                    If boolFind Then
                        FontListBox3.SelectedIndex = nLoop
                        regDataNew.szBIG5Font = FontListBox3.Text
                    Else
                        FontListBox3.SelectedIndex = 0
                        regDataNew.szBIG5Font = FontListBox3.Text
                    End If
                End If
            Else
                GroupBox7.Enabled = False
                FontListBox3.Enabled = False
            End If
        Else
            GroupBox7.Enabled = False
            FontListBox3.Enabled = False
            GroupBox7.Visible = False
            FontListBox3.Visible = False
        End If

        ' フォント選択禁止
        If ((UseLanguage = 8) Or (UseLanguage = 9) Or (UseLanguage = 10) Or (UseLanguage = 11) Or (UseLanguage = 12) Or (UseLanguage = 13) Or (UseLanguage = 14) Or (UseLanguage = 15) Or (UseLanguage = 16) Or (UseLanguage = 17)) Then ' フォント選択禁止
            ' Korean list: shown for 8 to 15 and for 16 and 17, matching the cases of the OK
            ' handler that store the Korean font.
            GroupBox8.Enabled = True
            If FontListBox4.Items.Count > 0 Then
                If regDataNew.szKoreanFont = "" Then
                    FontListBox4.SelectedIndex = 0
                    regDataNew.szKoreanFont = FontListBox4.Text
                Else
                    Dim boolFind As Boolean
                    boolFind = False
                    For nLoop = 0 To (FontListBox4.Items.Count - 1)
                        FontListBox4.SelectedIndex = nLoop
                        If FontListBox4.Text = regDataNew.szKoreanFont Then
                            boolFind = True
                            Exit For
                        End If
                    Next
                    If boolFind Then
                        FontListBox4.SelectedIndex = nLoop
                        regDataNew.szKoreanFont = FontListBox4.Text
                    Else
                        FontListBox4.SelectedIndex = 0
                        regDataNew.szKoreanFont = FontListBox4.Text
                    End If
                End If
            Else
                GroupBox8.Enabled = False
                FontListBox4.Enabled = False
            End If
        Else
            GroupBox8.Enabled = False
            FontListBox4.Enabled = False
            GroupBox8.Visible = False
            FontListBox4.Visible = False
        End If

        ' Latin list: shown for every odd UseLanguage from 1 to 17, the values where bit 1 is set.
        If ((UseLanguage = 1) Or (UseLanguage = 3) Or (UseLanguage = 5) Or (UseLanguage = 7) Or (UseLanguage = 9) Or (UseLanguage = 11) Or (UseLanguage = 13) Or (UseLanguage = 15) Or (UseLanguage = 17)) Then ' フォント選択禁止
            GroupBox5.Enabled = True
            If FontListBox5.Items.Count > 0 Then
                If regDataNew.szEnglishFont = "" Then
                    FontListBox5.SelectedIndex = 0
                    regDataNew.szEnglishFont = FontListBox5.Text
                Else
                    Dim boolFind As Boolean
                    boolFind = False
                    For nLoop = 0 To (FontListBox5.Items.Count - 1)
                        FontListBox5.SelectedIndex = nLoop
                        If FontListBox5.Text = regDataNew.szEnglishFont Then
                            boolFind = True
                            Exit For
                        End If
                    Next
                    If boolFind Then
                        FontListBox5.SelectedIndex = nLoop
                        regDataNew.szEnglishFont = FontListBox5.Text
                    Else
                        FontListBox5.SelectedIndex = 0
                        regDataNew.szEnglishFont = FontListBox5.Text
                    End If
                End If
            Else
                GroupBox5.Enabled = False
                FontListBox5.Enabled = False
            End If
        Else
            GroupBox5.Enabled = False
            FontListBox5.Enabled = False
            GroupBox5.Visible = False
            FontListBox5.Visible = False

        End If

        ' Rearranges the visible group boxes into fixed slots at X 300 with Y values 12, 118, 224
        ' and 330, each 106 below the last. Values not listed here, such as 1, 3, 7 and 15, keep
        ' the positions set in the designer.
        Dim PtL As Point

        ' フォント選択禁止
        Select Case UseLanguage
            ' With only simplified Chinese added, its box moves up into the second slot left free
            ' by the hidden boxes.
            Case 2
                PtL.X = 300
                PtL.Y = 118
                GroupBox6.Location = PtL
            Case 4
                PtL.X = 300
                PtL.Y = 118
                GroupBox7.Location = PtL
            Case 5
                PtL.X = 300
                PtL.Y = 224
                GroupBox7.Location = PtL
            Case 6
                PtL.X = 300
                PtL.Y = 118
                GroupBox6.Location = PtL
                PtL.X = 300
                PtL.Y = 224
                GroupBox7.Location = PtL
            Case 8
                PtL.X = 300
                PtL.Y = 118
                GroupBox8.Location = PtL
            Case 9
                PtL.X = 300
                PtL.Y = 224
                GroupBox8.Location = PtL
            Case 10
                PtL.X = 300
                PtL.Y = 118
                GroupBox6.Location = PtL
                PtL.X = 300
                PtL.Y = 224
                GroupBox8.Location = PtL
            Case 11
                PtL.X = 300
                PtL.Y = 330
                GroupBox8.Location = PtL
            Case 12
                PtL.X = 300
                PtL.Y = 118
                GroupBox7.Location = PtL
                PtL.X = 300
                PtL.Y = 224
                GroupBox8.Location = PtL
            Case 13
                PtL.X = 300
                PtL.Y = 224
                GroupBox7.Location = PtL
                PtL.X = 300
                PtL.Y = 330
                GroupBox8.Location = PtL
            Case 14
                PtL.X = 300
                PtL.Y = 118
                GroupBox6.Location = PtL
                PtL.X = 300
                PtL.Y = 224
                GroupBox7.Location = PtL
                PtL.X = 300
                PtL.Y = 330
                GroupBox8.Location = PtL
            ' For 16 and 17 the Korean box takes the top slot and the Shift JIS box moves down to
            ' the second, reordering rather than only closing gaps.
            Case 16
                PtL.X = 300
                PtL.Y = 118
                GroupBox4.Location = PtL
                PtL.X = 300
                PtL.Y = 224
                GroupBox6.Location = PtL
                PtL.X = 300
                PtL.Y = 12
                GroupBox8.Location = PtL
            Case 17
                PtL.X = 300
                PtL.Y = 118
                GroupBox4.Location = PtL
                PtL.X = 300
                PtL.Y = 224
                GroupBox6.Location = PtL
                PtL.X = 300
                PtL.Y = 12
                GroupBox8.Location = PtL
                PtL.X = 300
                PtL.Y = 330
                GroupBox5.Location = PtL
        End Select

    End Sub

    ''' <summary>
    ''' Passes the L_Select entry picked by regDataNew.nCJJC_Sel, along with the value 2, to
    ''' JSWordTransCfg; nothing in this dialog's controls or in regDataNew is changed by this
    ''' handler.
    ''' </summary>
    Private Sub BtnTransCfg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTransCfg.Click
        JSWordTransCfg(L_Select(regDataNew.nCJJC_Sel), 2)
    End Sub
End Class
