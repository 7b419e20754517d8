' Dialog whose checkbox shows regDataNew.bDisplayAlert inverted, so checked means alerts are off.
' OK clears gbCanceled and writes the inverted state back. Cancel sets gbCanceled and leaves the
' setting alone.
#Region " Option "

Option Strict Off
Option Explicit On

#End Region

Imports PowerPointMIVAREX_2010.COMJB7_Lib

Public Class COMJB7_AssertDialog

    Private Sub COMJSV8_AssertDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo Err_Exit

        If regDataNew.bDisplayAlert Then
            DisplayAlert.Checked = False
        Else
            DisplayAlert.Checked = True
        End If

        Exit Sub

' Any error while loading closes the dialog instead of showing it.
Err_Exit:
        Close()

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        On Error GoTo Err_Exit

        gbCanceled = False
        If DisplayAlert.Checked Then
            regDataNew.bDisplayAlert = False
        Else
            regDataNew.bDisplayAlert = True
        End If

' OK reaches this label both by falling through and on error, so it always closes the dialog.
Err_Exit:
        Close()

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click

        On Error GoTo Err_Exit

        gbCanceled = True

Err_Exit:
        Close()

    End Sub
End Class
