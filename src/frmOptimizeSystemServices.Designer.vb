<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptimizeSystemServices
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意:  以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.btnXRestore = New DevComponents.DotNetBar.ButtonX()
        Me.btnXCancel = New DevComponents.DotNetBar.ButtonX()
        Me.btnXApply = New DevComponents.DotNetBar.ButtonX()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.sbToggle = New DevComponents.DotNetBar.Controls.SymbolBox()
        Me.atOptimizeService = New DevComponents.AdvTree.AdvTree()
        Me.chServiceDescription = New DevComponents.AdvTree.ColumnHeader()
        Me.chStartupMode = New DevComponents.AdvTree.ColumnHeader()
        Me.chStatus = New DevComponents.AdvTree.ColumnHeader()
        Me.chDefaultStartMode = New DevComponents.AdvTree.ColumnHeader()
        Me.chServiceName = New DevComponents.AdvTree.ColumnHeader()
        Me.chCheckCount = New DevComponents.AdvTree.ColumnHeader()
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.Panel1.SuspendLayout()
        CType(Me.atOptimizeService, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelEx1.DisabledBackColor = System.Drawing.Color.Empty
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEx1.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(752, 38)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.PanelEx1.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.None
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 17
        Me.PanelEx1.Text = "PanelEx1"
        '
        'btnXRestore
        '
        Me.btnXRestore.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnXRestore.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnXRestore.Location = New System.Drawing.Point(478, 7)
        Me.btnXRestore.Name = "btnXRestore"
        Me.btnXRestore.Size = New System.Drawing.Size(86, 30)
        Me.btnXRestore.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnXRestore.TabIndex = 19
        Me.btnXRestore.Text = "復原預設"
        '
        'btnXCancel
        '
        Me.btnXCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnXCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnXCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnXCancel.Location = New System.Drawing.Point(660, 7)
        Me.btnXCancel.Name = "btnXCancel"
        Me.btnXCancel.Size = New System.Drawing.Size(86, 30)
        Me.btnXCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnXCancel.TabIndex = 21
        Me.btnXCancel.Text = "關閉"
        '
        'btnXApply
        '
        Me.btnXApply.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnXApply.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnXApply.Enabled = False
        Me.btnXApply.Location = New System.Drawing.Point(569, 7)
        Me.btnXApply.Name = "btnXApply"
        Me.btnXApply.Size = New System.Drawing.Size(86, 30)
        Me.btnXApply.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnXApply.TabIndex = 20
        Me.btnXApply.Text = "套用設定"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.sbToggle)
        Me.Panel1.Controls.Add(Me.btnXApply)
        Me.Panel1.Controls.Add(Me.btnXCancel)
        Me.Panel1.Controls.Add(Me.btnXRestore)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 465)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(752, 44)
        Me.Panel1.TabIndex = 22
        '
        'sbToggle
        '
        Me.sbToggle.BackColor = System.Drawing.Color.Transparent
        Me.sbToggle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.sbToggle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.sbToggle.Location = New System.Drawing.Point(7, 8)
        Me.sbToggle.Name = "sbToggle"
        Me.sbToggle.Size = New System.Drawing.Size(28, 28)
        Me.sbToggle.Symbol = ""
        Me.sbToggle.SymbolSet = DevComponents.DotNetBar.eSymbolSet.Material
        Me.sbToggle.TabIndex = 219
        '
        'atOptimizeService
        '
        Me.atOptimizeService.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.atOptimizeService.BackColor = System.Drawing.SystemColors.Window
        Me.atOptimizeService.BackgroundStyle.Class = "TreeBorderKey"
        Me.atOptimizeService.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.atOptimizeService.Columns.Add(Me.chServiceDescription)
        Me.atOptimizeService.Columns.Add(Me.chStartupMode)
        Me.atOptimizeService.Columns.Add(Me.chStatus)
        Me.atOptimizeService.Columns.Add(Me.chDefaultStartMode)
        Me.atOptimizeService.Columns.Add(Me.chServiceName)
        Me.atOptimizeService.Columns.Add(Me.chCheckCount)
        Me.atOptimizeService.Dock = System.Windows.Forms.DockStyle.Fill
        Me.atOptimizeService.DragDropEnabled = False
        Me.atOptimizeService.DragDropNodeCopyEnabled = False
        Me.atOptimizeService.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY"
        Me.atOptimizeService.Location = New System.Drawing.Point(0, 38)
        Me.atOptimizeService.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.atOptimizeService.Name = "atOptimizeService"
        Me.atOptimizeService.NodesConnector = Me.NodeConnector1
        Me.atOptimizeService.NodeStyle = Me.ElementStyle1
        Me.atOptimizeService.PathSeparator = "-"
        Me.atOptimizeService.Size = New System.Drawing.Size(752, 427)
        Me.atOptimizeService.Styles.Add(Me.ElementStyle1)
        Me.atOptimizeService.TabIndex = 23
        '
        'chServiceDescription
        '
        Me.chServiceDescription.Name = "chServiceDescription"
        Me.chServiceDescription.Text = "服務描述"
        Me.chServiceDescription.Width.Absolute = 500
        '
        'chStartupMode
        '
        Me.chStartupMode.Name = "chStartupMode"
        Me.chStartupMode.Text = "啟動模式"
        Me.chStartupMode.Width.Absolute = 100
        '
        'chStatus
        '
        Me.chStatus.Name = "chStatus"
        Me.chStatus.Text = "服務狀態"
        Me.chStatus.Width.Absolute = 100
        '
        'chDefaultStartMode
        '
        Me.chDefaultStartMode.Name = "chDefaultStartMode"
        Me.chDefaultStartMode.Text = "預設啟動模式"
        Me.chDefaultStartMode.Width.Absolute = 150
        '
        'chServiceName
        '
        Me.chServiceName.Name = "chServiceName"
        Me.chServiceName.Text = "服務名稱"
        Me.chServiceName.Width.Absolute = 150
        '
        'chCheckCount
        '
        Me.chCheckCount.Name = "chCheckCount"
        Me.chCheckCount.Text = "更改次數"
        Me.chCheckCount.Width.Absolute = 150
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.WindowText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.WindowText
        '
        'frmOptimizeSystemServices
        '
        Me.AcceptButton = Me.btnXApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CancelButton = Me.btnXCancel
        Me.ClientSize = New System.Drawing.Size(752, 509)
        Me.Controls.Add(Me.atOptimizeService)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PanelEx1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptimizeSystemServices"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "系統避免服務全開機啟動"
        Me.Panel1.ResumeLayout(False)
        CType(Me.atOptimizeService, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents btnXRestore As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnXCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnXApply As DevComponents.DotNetBar.ButtonX
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents atOptimizeService As DevComponents.AdvTree.AdvTree
    Friend WithEvents chServiceDescription As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents chStartupMode As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents chStatus As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents chDefaultStartMode As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents chServiceName As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents chCheckCount As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents sbToggle As DevComponents.DotNetBar.Controls.SymbolBox
End Class
