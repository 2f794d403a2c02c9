<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form2))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = AppSettings.TabControlName
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(AppSettings.TabControlWidth, AppSettings.TabControlHeight)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ListBox1)
        Me.TabPage1.Controls.Add(Me.ProgressBar1)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Location = New System.Drawing.Point(4, AppSettings.TabPageTop)
        Me.TabPage1.Name = AppSettings.TabPageName
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(AppSettings.TabPageWidth, AppSettings.TabPageHeight)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = AppSettings.TabPageText
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(AppSettings.ButtonLeft, AppSettings.ButtonTop)
        Me.Button1.Name = AppSettings.ButtonName
        Me.Button1.Size = New System.Drawing.Size(AppSettings.ButtonWidth, AppSettings.ButtonHeight)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = AppSettings.ButtonText
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(AppSettings.ProgressBarLeft, AppSettings.ProgressBarTop)
        Me.ProgressBar1.Name = AppSettings.ProgressBarName
        Me.ProgressBar1.Size = New System.Drawing.Size(AppSettings.ProgressBarWidth, AppSettings.ProgressBarHeight)
        Me.ProgressBar1.TabIndex = 1
        '
        'ListBox1
        '
        Me.ListBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = AppSettings.ListBoxItemHeight
        Me.ListBox1.Location = New System.Drawing.Point(AppSettings.ListBoxLeft, AppSettings.ListBoxTop)
        Me.ListBox1.Name = AppSettings.ListBoxName
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ListBox1.Size = New System.Drawing.Size(AppSettings.ListBoxWidth, AppSettings.ListBoxHeight)
        Me.ListBox1.TabIndex = 2
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(AppSettings.AutoScaleWidth, AppSettings.AutoScaleHeight)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(AppSettings.FormClientWidth, AppSettings.FormClientHeight)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject(AppSettings.FormIconKey), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = AppSettings.FormName
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = AppSettings.FormText
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Button1 As Button
End Class
