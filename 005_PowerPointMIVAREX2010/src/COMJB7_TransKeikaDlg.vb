' Dialog whose public flag is cleared when the form loads and set when the abort button is
' clicked, so the code that shows it can poll for an abort; Atoshimatu closes it.
Option Explicit On 

Public Class COMJB7_TransKeikaDlg
    Public bSelTransFlag As Boolean 'For アボートフラグ

    Private Sub COMJSV8_TransKeikaDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo PROC_ERR

        ' Cleared on each load, so the flag reads False until the abort button is clicked.
        bSelTransFlag = False       'For アボートフラグ

PROC_EXIT:
        Exit Sub
PROC_ERR:
        MsgBox("Class of COMJSV8_TransKeika.COMJSV8_TransKeikaDlg_Load Error" & Err.Description)
        Resume PROC_EXIT
    End Sub

    Private Sub AbortBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbortBTN.Click
        On Error GoTo PROC_ERR

        bSelTransFlag = True       'For アボートフラグ

PROC_EXIT:
        Exit Sub
PROC_ERR:
        MsgBox("Class of COMJSV8_TransKeika.AbortBTN_Click Error" & Err.Description)
        Resume PROC_EXIT
    End Sub


    Public Sub Atoshimatu()
        Me.Close()
    End Sub

End Class
