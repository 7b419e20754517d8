' Dialog that shows regDataNew.bDisplayCompleteMessage inverted as a don't-show checkbox. Clicking
' OK writes the inverted state back and returns DialogResult.OK.
#Region " Options "

Option Strict Off
Option Explicit On

#End Region

Imports PowerPointMIVAREX_2010.COMJB7_Lib

Public Class COMJB7_CompleteDialog

    Private Sub COMJSV8_CompleteDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo Err_Exit

        If regDataNew.bDisplayCompleteMessage Then
            DontDisplayMessage.Checked = False
        Else
            DontDisplayMessage.Checked = True
        End If

' An error during load only skips setting the checkbox. Unlike the alert dialog, the form still
' opens.
Err_Exit:


    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        If DontDisplayMessage.Checked Then
            regDataNew.bDisplayCompleteMessage = False
        Else
            regDataNew.bDisplayCompleteMessage = True
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

End Class
