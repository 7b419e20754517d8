''' <summary>
''' Dialog whose public flag starts False when the form loads and becomes True when the abort button
''' is clicked, so calling code can check it and close the form with Atoshimatu.
''' </summary>
Public Class COMJB7_TransKeikaDlg

    Private Sub COMJB7_TransKeikaDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        On Error GoTo ErrorHandler

        bSelTransFlag = False

        Exit Sub

ErrorHandler:
    End Sub

    Private Sub AbortBTN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbortBTN.Click

        On Error GoTo ErrorHandler

        bSelTransFlag = True

        Exit Sub

ErrorHandler:
    End Sub

    Public Sub Atoshimatu()

        Me.Close()

        Exit Sub

    End Sub

    ''' <summary>
    ''' Public so other code can read it while the dialog is open; only Load clears it.
    ''' </summary>
    Public bSelTransFlag As Boolean

End Class
