Option Strict On
Option Explicit On

Partial Class Word2013JB7Ribbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    'RibbonBase はコンポーネント デザイナーのサポートに必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows.Forms クラス コンポジション デザイナーでサポートされている必要があります
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'この呼び出しは、コンポーネント デザイナーで必要です。
        InitializeComponent()

    End Sub

    'コンポーネントは、コンポーネント デザイナーで必要です。
    'コンポーネント デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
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

    'メモ: 以下のプロシージャは、コンポーネント デザイナーで必要です。
    'コンポーネント デザイナーを使って変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.COMJB7Addin = Me.Factory.CreateRibbonGroup
        Me.TransMethodBtn = Me.Factory.CreateRibbonButton
        Me.ALLTransBTN = Me.Factory.CreateRibbonButton
        Me.SelTransBTN = Me.Factory.CreateRibbonButton
        Me.EnvSettingBTN = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.COMJB7Addin.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Mso
        Me.Tab1.Groups.Add(Me.COMJB7Addin)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'COMJB7Addin
        '
        Me.COMJB7Addin.Items.Add(Me.TransMethodBtn)
        Me.COMJB7Addin.Items.Add(Me.ALLTransBTN)
        Me.COMJB7Addin.Items.Add(Me.SelTransBTN)
        Me.COMJB7Addin.Items.Add(Me.EnvSettingBTN)
        Me.COMJB7Addin.Label = "J北京7"
        Me.COMJB7Addin.Name = "COMJB7Addin"
        '
        'TransMethodBtn
        '
        Me.TransMethodBtn.Label = "中国語(簡)→日本語"
        Me.TransMethodBtn.Name = "TransMethodBtn"
        Me.TransMethodBtn.ScreenTip = "翻訳方向"
        Me.TransMethodBtn.SuperTip = "中国語から日本語、あるいは日本語から中国語への翻訳方向を選択します。"
        '
        'ALLTransBTN
        '
        Me.ALLTransBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ALLTransBTN.Image = My.Resources.Resources.addin_01
        Me.ALLTransBTN.Label = "全文"
        Me.ALLTransBTN.Name = "ALLTransBTN"
        Me.ALLTransBTN.ScreenTip = "全文翻訳"
        Me.ALLTransBTN.ShowImage = True
        Me.ALLTransBTN.SuperTip = "全文を翻訳します。"
        '
        'SelTransBTN
        '
        Me.SelTransBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SelTransBTN.Image = My.Resources.Resources.addin_03
        Me.SelTransBTN.Label = "範囲"
        Me.SelTransBTN.Name = "SelTransBTN"
        Me.SelTransBTN.ScreenTip = "範囲指定翻訳"
        Me.SelTransBTN.ShowImage = True
        Me.SelTransBTN.SuperTip = "指定された範囲を翻訳します。"
        '
        'EnvSettingBTN
        '
        Me.EnvSettingBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.EnvSettingBTN.Image = My.Resources.Resources.addin_04
        Me.EnvSettingBTN.Label = "設定"
        Me.EnvSettingBTN.Name = "EnvSettingBTN"
        Me.EnvSettingBTN.ScreenTip = "環境設定"
        Me.EnvSettingBTN.ShowImage = True
        Me.EnvSettingBTN.SuperTip = "翻訳環境を設定します。"
        '
        'Word2013JB7Ribbon
        '
        Me.Name = "Word2013JB7Ribbon"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.COMJB7Addin.ResumeLayout(False)
        Me.COMJB7Addin.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents COMJB7Addin As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents TransMethodBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ALLTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SelTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents EnvSettingBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
