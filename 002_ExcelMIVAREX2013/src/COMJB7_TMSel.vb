''' <summary>
''' 翻訳方向の選択ダイアログ: lists L_Select_Str(1 .. L_Select_Num) with the current direction
''' (nCJ_JCSel) selected. The ribbon reads TMListBox.SelectedIndex when DialogResult is OK.
''' </summary>
Public Class COMJB7_TMSel

    Private Sub COMJB7_TMSel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer

        TMListBox.Items.Clear()
        For i = 1 To L_Select_Num
            TMListBox.Items.Add(L_Select_Str(i))
        Next
        If nCJ_JCSel >= 1 And nCJ_JCSel <= TMListBox.Items.Count Then
            TMListBox.SelectedIndex = nCJ_JCSel - 1
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
