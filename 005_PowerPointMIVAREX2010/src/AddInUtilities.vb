' Runs one batch translation from values in the add-in's per-user registry key. It copies the
' source presentation to the destination path, translates that copy in place and saves it. The
' shared bBatch flag is raised for the whole run, and TransRes is set to OK only after the final
' save.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports PowerPointMIVAREX_2010.COMJB7_Lib
Imports PowerPointMIVAREX_2010.COMJB7_TransPPBook

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class AddInUtilities
    Implements IAddInUtilities

    Public Sub batch() Implements IAddInUtilities.batch

        Dim bRet As Boolean
        Dim sDir As String = ""
        Dim sSrc As String = ""
        Dim sDst As String = ""

        bRet = JL4RegReadString("TransDir", sDir, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\PowerPoint")
        bRet = JL4RegReadString("TransSrc", sSrc, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\PowerPoint")
        bRet = JL4RegReadString("TransDst", sDst, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\PowerPoint")
        bRet = JL4RegReadLong("TransPHWND", p_hWnd, HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\PowerPoint")

        bBatch = True

        oPPoint.Presentations.Open(sSrc, office.MsoTriState.msoFalse, office.MsoTriState.msoFalse, office.MsoTriState.msoTrue)
        ' Alerts are switched off so SaveAs can write the destination without prompting. The
        ' Finally block turns them back on even if SaveAs throws.
        oPPoint.DisplayAlerts = CType(0, PowerPoint.PpAlertLevel)
        Try
            oPPoint.ActivePresentation.SaveAs(sDst, PowerPoint.PpSaveAsFileType.ppSaveAsDefault, office.MsoTriState.msoTriStateMixed)
        Finally
            oPPoint.DisplayAlerts = CType(-1, PowerPoint.PpAlertLevel)
        End Try

        ' Maps the direction code to a selection value: "0" gives 2, "1" gives 4, "2" gives 1 and
        ' "3" gives 3. The value is also copied into regDataNew, and any other code leaves both
        ' unchanged.
        Select Case sDir
            Case "0"
                nCJ_JCSel = 2
                regDataNew.nCJJC_Sel = nCJ_JCSel
            Case "1"
                nCJ_JCSel = 4
                regDataNew.nCJJC_Sel = nCJ_JCSel
            Case "2"
                nCJ_JCSel = 1
                regDataNew.nCJJC_Sel = nCJ_JCSel
            Case "3"
                nCJ_JCSel = 3
                regDataNew.nCJJC_Sel = nCJ_JCSel
        End Select

        'ドキュメント上書き

        TransBook()

        ' After SaveAs the active presentation is the sDst copy, so this save overwrites the
        ' destination and leaves sSrc untouched.
        oPPoint.ActivePresentation.Save()

        ' This line runs only if every earlier step succeeded, so an exception leaves TransRes
        ' without OK.
        bRet = JL4RegWriteString("TransRes", "OK", HKEY_CURRENT_USER, "Software\Quatevel\jBeijing7\PowerPoint")

        bBatch = False

    End Sub

End Class
