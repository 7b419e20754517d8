Partial Class PPointMIVAREX2010Ribbon
    Inherits Microsoft.Office.Tools.Ribbon.OfficeRibbon

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Ribbon overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = New Microsoft.Office.Tools.Ribbon.RibbonTab
        Me.COMPPJSV8Addin = New Microsoft.Office.Tools.Ribbon.RibbonGroup
        Me.TransMethodBtn = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.ALLTransBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.SlideTransBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.SelTransBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.EnvSettingBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.Tab1.SuspendLayout()
        Me.COMPPJSV8Addin.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.COMPPJSV8Addin)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'COMPPJSV8Addin
        '
        Me.COMPPJSV8Addin.Items.Add(Me.TransMethodBtn)
        Me.COMPPJSV8Addin.Items.Add(Me.ALLTransBTN)
        Me.COMPPJSV8Addin.Items.Add(Me.SlideTransBTN)
        Me.COMPPJSV8Addin.Items.Add(Me.SelTransBTN)
        Me.COMPPJSV8Addin.Items.Add(Me.EnvSettingBTN)
        Me.COMPPJSV8Addin.Label = "j・SeoulV8"
        Me.COMPPJSV8Addin.Name = "COMPPJSV8Addin"
        '
        'TransMethodBtn
        '
        Me.TransMethodBtn.Label = "韓国語→日本語"
        Me.TransMethodBtn.Name = "TransMethodBtn"
        Me.TransMethodBtn.ScreenTip = "翻訳方向"
        Me.TransMethodBtn.SuperTip = "韓国語から日本語、あるいは日本語から韓国語への翻訳方向を選択します。"
        '
        'ALLTransBTN
        '
        Me.ALLTransBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ALLTransBTN.Image = My.Resources.Resources.addin_01
        Me.ALLTransBTN.Label = "プレゼンテーション"
        Me.ALLTransBTN.Name = "ALLTransBTN"
        Me.ALLTransBTN.ScreenTip = "プレゼンテーション翻訳"
        Me.ALLTransBTN.ShowImage = True
        Me.ALLTransBTN.SuperTip = "現在作業中のプレゼンテーション全体を翻訳します。"
        '
        'SlideTransBTN
        '
        Me.SlideTransBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SlideTransBTN.Image = My.Resources.Resources.addin_02
        Me.SlideTransBTN.Label = "スライド"
        Me.SlideTransBTN.Name = "SlideTransBTN"
        Me.SlideTransBTN.ScreenTip = "スライド翻訳"
        Me.SlideTransBTN.ShowImage = True
        Me.SlideTransBTN.SuperTip = "現在のスライドを翻訳します"
        '
        'SelTransBTN
        '
        Me.SelTransBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.SelTransBTN.Image = My.Resources.Resources.addin_03
        Me.SelTransBTN.Label = "範囲"
        Me.SelTransBTN.Name = "SelTransBTN"
        Me.SelTransBTN.ScreenTip = "範囲指定翻訳"
        Me.SelTransBTN.ShowImage = True
        Me.SelTransBTN.SuperTip = "選択された範囲を翻訳します"
        '
        'EnvSettingBTN
        '
        Me.EnvSettingBTN.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.EnvSettingBTN.Image = My.Resources.Resources.addin_04
        Me.EnvSettingBTN.Label = "設定"
        Me.EnvSettingBTN.Name = "EnvSettingBTN"
        Me.EnvSettingBTN.ScreenTip = "環境設定"
        Me.EnvSettingBTN.ShowImage = True
        Me.EnvSettingBTN.SuperTip = "翻訳環境を設定します"
        '
        'PPointJSVR2010Ribbon
        '
        Me.Name = "PPointJSVR2010Ribbon"
        Me.RibbonType = "Microsoft.PowerPoint.Presentation"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.COMPPJSV8Addin.ResumeLayout(False)
        Me.COMPPJSV8Addin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents COMPPJSV8Addin As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents TransMethodBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ALLTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SlideTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SelTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents EnvSettingBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
