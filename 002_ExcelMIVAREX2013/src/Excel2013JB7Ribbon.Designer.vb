<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Excel2013JB7Ribbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows フォーム デザイナでのコンポーネント構成をサポートするために必要です
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'この呼び出しは、コンポーネント デザイナで必要です。
        InitializeComponent()

    End Sub

    'コンポーネントは、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'This component is required by the Windows Form Designer.
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.COMJB7Addin = Me.Factory.CreateRibbonGroup
        Me.TransMethodBtn = Me.Factory.CreateRibbonButton
        Me.ALLTransBTN_New = Me.Factory.CreateRibbonButton
        Me.SheetTransBTN_New = Me.Factory.CreateRibbonButton
        Me.PartTransBTN_New = Me.Factory.CreateRibbonButton
        Me.EnvSettingBTN_New = Me.Factory.CreateRibbonButton
        Me.DicToolMenu = Me.Factory.CreateRibbonMenu
        Me.WriteUserDicBtn = Me.Factory.CreateRibbonButton
        Me.ReadUserDic = Me.Factory.CreateRibbonButton
        Me.Separator1 = Me.Factory.CreateRibbonSeparator
        Me.TransMemoryWriteMenu = Me.Factory.CreateRibbonMenu
        Me.TM_WriteSCDic = Me.Factory.CreateRibbonButton
        Me.TM_WriteTCDic = Me.Factory.CreateRibbonButton
        Me.TransMemoryReadMenu = Me.Factory.CreateRibbonMenu
        Me.TM_ReadSCDic = Me.Factory.CreateRibbonButton
        Me.TM_ReadTCDic = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.COMJB7Addin.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.COMJB7Addin)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'COMJB7Addin
        '
        Me.COMJB7Addin.Items.Add(Me.TransMethodBtn)
        Me.COMJB7Addin.Items.Add(Me.ALLTransBTN_New)
        Me.COMJB7Addin.Items.Add(Me.SheetTransBTN_New)
        Me.COMJB7Addin.Items.Add(Me.PartTransBTN_New)
        Me.COMJB7Addin.Items.Add(Me.EnvSettingBTN_New)
        Me.COMJB7Addin.Items.Add(Me.DicToolMenu)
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
        'ALLTransBTN_New
        '
        Me.ALLTransBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ALLTransBTN_New.Image = My.Resources.Resources.addin_01
        Me.ALLTransBTN_New.Label = "ブック"
        Me.ALLTransBTN_New.Name = "ALLTransBTN_New"
        Me.ALLTransBTN_New.ScreenTip = "ブック翻訳"
        Me.ALLTransBTN_New.ShowImage = True
        Me.ALLTransBTN_New.SuperTip = "現在作業中のブック全体を翻訳します。"
        '
        'SheetTransBTN_New
        '
        Me.SheetTransBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SheetTransBTN_New.Image = My.Resources.Resources.addin_02
        Me.SheetTransBTN_New.Label = "シート"
        Me.SheetTransBTN_New.Name = "SheetTransBTN_New"
        Me.SheetTransBTN_New.ScreenTip = "シート翻訳"
        Me.SheetTransBTN_New.ShowImage = True
        Me.SheetTransBTN_New.SuperTip = "現在のシートを翻訳します。"
        '
        'PartTransBTN_New
        '
        Me.PartTransBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.PartTransBTN_New.Image = My.Resources.Resources.addin_03
        Me.PartTransBTN_New.Label = "範囲"
        Me.PartTransBTN_New.Name = "PartTransBTN_New"
        Me.PartTransBTN_New.ScreenTip = "範囲指定翻訳"
        Me.PartTransBTN_New.ShowImage = True
        Me.PartTransBTN_New.SuperTip = "選択された範囲を翻訳します。"
        '
        'EnvSettingBTN_New
        '
        Me.EnvSettingBTN_New.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.EnvSettingBTN_New.Image = My.Resources.Resources.addin_04
        Me.EnvSettingBTN_New.Label = "設定"
        Me.EnvSettingBTN_New.Name = "EnvSettingBTN_New"
        Me.EnvSettingBTN_New.ScreenTip = "環境設定"
        Me.EnvSettingBTN_New.ShowImage = True
        Me.EnvSettingBTN_New.SuperTip = "翻訳環境を設定します。"
        '
        'DicToolMenu
        '
        Me.DicToolMenu.Items.Add(Me.WriteUserDicBtn)
        Me.DicToolMenu.Items.Add(Me.ReadUserDic)
        Me.DicToolMenu.Items.Add(Me.Separator1)
        Me.DicToolMenu.Items.Add(Me.TransMemoryWriteMenu)
        Me.DicToolMenu.Items.Add(Me.TransMemoryReadMenu)
        Me.DicToolMenu.Label = "ツール"
        Me.DicToolMenu.Name = "DicToolMenu"
        '
        'WriteUserDicBtn
        '
        Me.WriteUserDicBtn.Label = "ユーザ辞書に書き出し"
        Me.WriteUserDicBtn.Name = "WriteUserDicBtn"
        Me.WriteUserDicBtn.ShowImage = True
        '
        'ReadUserDic
        '
        Me.ReadUserDic.Label = "ユーザ辞書から読み込み"
        Me.ReadUserDic.Name = "ReadUserDic"
        Me.ReadUserDic.ShowImage = True
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'TransMemoryWriteMenu
        '
        Me.TransMemoryWriteMenu.Items.Add(Me.TM_WriteSCDic)
        Me.TransMemoryWriteMenu.Items.Add(Me.TM_WriteTCDic)
        Me.TransMemoryWriteMenu.Label = "翻訳メモリ辞書に書き出し"
        Me.TransMemoryWriteMenu.Name = "TransMemoryWriteMenu"
        Me.TransMemoryWriteMenu.ShowImage = True
        '
        'TM_WriteSCDic
        '
        Me.TM_WriteSCDic.Label = "簡体字辞書に書き出し"
        Me.TM_WriteSCDic.Name = "TM_WriteSCDic"
        Me.TM_WriteSCDic.ShowImage = True
        '
        'TM_WriteTCDic
        '
        Me.TM_WriteTCDic.Label = "繁体字辞書に書き出し"
        Me.TM_WriteTCDic.Name = "TM_WriteTCDic"
        Me.TM_WriteTCDic.ShowImage = True
        '
        'TransMemoryReadMenu
        '
        Me.TransMemoryReadMenu.Items.Add(Me.TM_ReadSCDic)
        Me.TransMemoryReadMenu.Items.Add(Me.TM_ReadTCDic)
        Me.TransMemoryReadMenu.Label = "翻訳メモリ辞書から読み込み"
        Me.TransMemoryReadMenu.Name = "TransMemoryReadMenu"
        Me.TransMemoryReadMenu.ShowImage = True
        '
        'TM_ReadSCDic
        '
        Me.TM_ReadSCDic.Label = "簡体字辞書から読み込み"
        Me.TM_ReadSCDic.Name = "TM_ReadSCDic"
        Me.TM_ReadSCDic.ShowImage = True
        '
        'TM_ReadTCDic
        '
        Me.TM_ReadTCDic.Label = "繁体字辞書から読み込み"
        Me.TM_ReadTCDic.Name = "TM_ReadTCDic"
        Me.TM_ReadTCDic.ShowImage = True
        '
        'Excel2013JB7Ribbon
        '
        Me.Name = "Excel2013JB7Ribbon"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.COMJB7Addin.ResumeLayout(False)
        Me.COMJB7Addin.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents COMJB7Addin As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents TransMethodBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ALLTransBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SheetTransBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents PartTransBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents EnvSettingBTN_New As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents DicToolMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents WriteUserDicBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ReadUserDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents TransMemoryWriteMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents TM_WriteSCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TM_WriteTCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TransMemoryReadMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
    Friend WithEvents TM_ReadSCDic As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TM_ReadTCDic As Microsoft.Office.Tools.Ribbon.RibbonButton

End Class
