<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class COMJB7EnvDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(COMJB7EnvDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.BookOverwrite = New System.Windows.Forms.RadioButton
        Me.BookCreate = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.SheetOverwrite = New System.Windows.Forms.RadioButton
        Me.SheetCreate = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.SelOverwrite = New System.Windows.Forms.RadioButton
        Me.SelToClipboard = New System.Windows.Forms.RadioButton
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.FontListBox1 = New System.Windows.Forms.ListBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.FontListBox5 = New System.Windows.Forms.ListBox
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.FontListBox2 = New System.Windows.Forms.ListBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.FontListBox3 = New System.Windows.Forms.ListBox
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.FontListBox4 = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.NotDisplayAlert = New System.Windows.Forms.CheckBox
        Me.DontDisplayMessage = New System.Windows.Forms.CheckBox
        Me.BtnTransCfg = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(30, 515)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "キャンセル"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BookOverwrite)
        Me.GroupBox1.Controls.Add(Me.BookCreate)
        Me.GroupBox1.Location = New System.Drawing.Point(27, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(257, 80)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "ブック翻訳"
        '
        'BookOverwrite
        '
        Me.BookOverwrite.AutoSize = True
        Me.BookOverwrite.Location = New System.Drawing.Point(21, 50)
        Me.BookOverwrite.Name = "BookOverwrite"
        Me.BookOverwrite.Size = New System.Drawing.Size(165, 16)
        Me.BookOverwrite.TabIndex = 1
        Me.BookOverwrite.TabStop = True
        Me.BookOverwrite.Text = "ブックを翻訳結果で書き換える"
        Me.BookOverwrite.UseVisualStyleBackColor = True
        '
        'BookCreate
        '
        Me.BookCreate.AutoSize = True
        Me.BookCreate.Location = New System.Drawing.Point(21, 22)
        Me.BookCreate.Name = "BookCreate"
        Me.BookCreate.Size = New System.Drawing.Size(216, 16)
        Me.BookCreate.TabIndex = 0
        Me.BookCreate.TabStop = True
        Me.BookCreate.Text = "翻訳結果を新規ブックに出力する（推奨）"
        Me.BookCreate.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.SheetOverwrite)
        Me.GroupBox2.Controls.Add(Me.SheetCreate)
        Me.GroupBox2.Location = New System.Drawing.Point(27, 118)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(257, 80)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "シート翻訳"
        '
        'SheetOverwrite
        '
        Me.SheetOverwrite.AutoSize = True
        Me.SheetOverwrite.Location = New System.Drawing.Point(21, 50)
        Me.SheetOverwrite.Name = "SheetOverwrite"
        Me.SheetOverwrite.Size = New System.Drawing.Size(169, 16)
        Me.SheetOverwrite.TabIndex = 1
        Me.SheetOverwrite.TabStop = True
        Me.SheetOverwrite.Text = "シートを翻訳結果で書き換える"
        Me.SheetOverwrite.UseVisualStyleBackColor = True
        '
        'SheetCreate
        '
        Me.SheetCreate.AutoSize = True
        Me.SheetCreate.Location = New System.Drawing.Point(21, 22)
        Me.SheetCreate.Name = "SheetCreate"
        Me.SheetCreate.Size = New System.Drawing.Size(220, 16)
        Me.SheetCreate.TabIndex = 0
        Me.SheetCreate.TabStop = True
        Me.SheetCreate.Text = "翻訳結果を新規シートに出力する（推奨）"
        Me.SheetCreate.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.SelOverwrite)
        Me.GroupBox3.Controls.Add(Me.SelToClipboard)
        Me.GroupBox3.Location = New System.Drawing.Point(27, 224)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(257, 80)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "範囲指定翻訳 "
        '
        'SelOverwrite
        '
        Me.SelOverwrite.AutoSize = True
        Me.SelOverwrite.Location = New System.Drawing.Point(21, 50)
        Me.SelOverwrite.Name = "SelOverwrite"
        Me.SelOverwrite.Size = New System.Drawing.Size(189, 16)
        Me.SelOverwrite.TabIndex = 1
        Me.SelOverwrite.TabStop = True
        Me.SelOverwrite.Text = "選択範囲を翻訳結果で書き換える"
        Me.SelOverwrite.UseVisualStyleBackColor = True
        '
        'SelToClipboard
        '
        Me.SelToClipboard.AutoSize = True
        Me.SelToClipboard.Location = New System.Drawing.Point(21, 22)
        Me.SelToClipboard.Name = "SelToClipboard"
        Me.SelToClipboard.Size = New System.Drawing.Size(228, 16)
        Me.SelToClipboard.TabIndex = 0
        Me.SelToClipboard.TabStop = True
        Me.SelToClipboard.Text = "翻訳結果をクリップボードに出力する（推奨）"
        Me.SelToClipboard.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.FontListBox1)
        Me.GroupBox4.Location = New System.Drawing.Point(300, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(202, 100)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "日本語フォント"
        '
        'FontListBox1
        '
        Me.FontListBox1.FormattingEnabled = True
        Me.FontListBox1.ItemHeight = 12
        Me.FontListBox1.Location = New System.Drawing.Point(6, 18)
        Me.FontListBox1.Name = "FontListBox1"
        Me.FontListBox1.Size = New System.Drawing.Size(190, 76)
        Me.FontListBox1.TabIndex = 0
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.FontListBox5)
        Me.GroupBox5.Location = New System.Drawing.Point(300, 118)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(202, 100)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "英語フォント"
        '
        'FontListBox5
        '
        Me.FontListBox5.FormattingEnabled = True
        Me.FontListBox5.ItemHeight = 12
        Me.FontListBox5.Location = New System.Drawing.Point(6, 18)
        Me.FontListBox5.Name = "FontListBox5"
        Me.FontListBox5.Size = New System.Drawing.Size(190, 76)
        Me.FontListBox5.TabIndex = 0
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.FontListBox2)
        Me.GroupBox6.Location = New System.Drawing.Point(300, 224)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(202, 100)
        Me.GroupBox6.TabIndex = 6
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "簡体字フォント"
        '
        'FontListBox2
        '
        Me.FontListBox2.FormattingEnabled = True
        Me.FontListBox2.ItemHeight = 12
        Me.FontListBox2.Location = New System.Drawing.Point(6, 18)
        Me.FontListBox2.Name = "FontListBox2"
        Me.FontListBox2.Size = New System.Drawing.Size(190, 76)
        Me.FontListBox2.TabIndex = 0
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.FontListBox3)
        Me.GroupBox7.Location = New System.Drawing.Point(300, 330)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(202, 100)
        Me.GroupBox7.TabIndex = 7
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "繁体字フォント"
        '
        'FontListBox3
        '
        Me.FontListBox3.FormattingEnabled = True
        Me.FontListBox3.ItemHeight = 12
        Me.FontListBox3.Location = New System.Drawing.Point(6, 18)
        Me.FontListBox3.Name = "FontListBox3"
        Me.FontListBox3.Size = New System.Drawing.Size(190, 76)
        Me.FontListBox3.TabIndex = 0
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.FontListBox4)
        Me.GroupBox8.Location = New System.Drawing.Point(300, 436)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(202, 100)
        Me.GroupBox8.TabIndex = 8
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "韓国語フォント"
        '
        'FontListBox4
        '
        Me.FontListBox4.FormattingEnabled = True
        Me.FontListBox4.ItemHeight = 12
        Me.FontListBox4.Location = New System.Drawing.Point(6, 18)
        Me.FontListBox4.Name = "FontListBox4"
        Me.FontListBox4.Size = New System.Drawing.Size(190, 76)
        Me.FontListBox4.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 330)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(234, 55)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "注意．「書き換える」を選んだ場合、原文の内容は失われます。保存してから実行することをお勧めします。"
        '
        'NotDisplayAlert
        '
        Me.NotDisplayAlert.AutoSize = True
        Me.NotDisplayAlert.Location = New System.Drawing.Point(27, 399)
        Me.NotDisplayAlert.Name = "NotDisplayAlert"
        Me.NotDisplayAlert.Size = New System.Drawing.Size(197, 16)
        Me.NotDisplayAlert.TabIndex = 10
        Me.NotDisplayAlert.Text = "書き換え実行時に警告を表示しない"
        Me.NotDisplayAlert.UseVisualStyleBackColor = True
        '
        'DontDisplayMessage
        '
        Me.DontDisplayMessage.AutoSize = True
        Me.DontDisplayMessage.Location = New System.Drawing.Point(27, 431)
        Me.DontDisplayMessage.Name = "DontDisplayMessage"
        Me.DontDisplayMessage.Size = New System.Drawing.Size(260, 16)
        Me.DontDisplayMessage.TabIndex = 11
        Me.DontDisplayMessage.Text = "クリップボード出力時に確認メッセージを表示しない"
        Me.DontDisplayMessage.UseVisualStyleBackColor = True
        '
        'BtnTransCfg
        '
        Me.BtnTransCfg.Location = New System.Drawing.Point(27, 463)
        Me.BtnTransCfg.Name = "BtnTransCfg"
        Me.BtnTransCfg.Size = New System.Drawing.Size(257, 21)
        Me.BtnTransCfg.TabIndex = 12
        Me.BtnTransCfg.Text = "詳細設定"
        Me.BtnTransCfg.UseVisualStyleBackColor = True
        '
        'COMJB7EnvDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(527, 554)
        Me.Controls.Add(Me.BtnTransCfg)
        Me.Controls.Add(Me.DontDisplayMessage)
        Me.Controls.Add(Me.NotDisplayAlert)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox8)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "COMJB7EnvDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "環境設定"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BookOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents BookCreate As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents SheetOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents SheetCreate As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents SelOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents SelToClipboard As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents FontListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents FontListBox5 As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents FontListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents FontListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents FontListBox4 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NotDisplayAlert As System.Windows.Forms.CheckBox
    Friend WithEvents DontDisplayMessage As System.Windows.Forms.CheckBox
    Friend WithEvents BtnTransCfg As System.Windows.Forms.Button

End Class
