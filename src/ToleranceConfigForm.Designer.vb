<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToleranceConfigForm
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
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.寸法名 = New System.Windows.Forms.ColumnHeader()
        Me.種類 = New System.Windows.Forms.ColumnHeader()
        Me.設計寸法 = New System.Windows.Forms.ColumnHeader()
        Me.最大公差 = New System.Windows.Forms.ColumnHeader()
        Me.最小公差 = New System.Windows.Forms.ColumnHeader()
        Me.公差率 = New System.Windows.Forms.ColumnHeader()
        Me.加工寸法 = New System.Windows.Forms.ColumnHeader()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.CheckBox1 = New WelroRen.CheckBoxEx()
        Me.Button4 = New WelroRen.ButtonEx()
        Me.Label2 = New WelroRen.LabelEx()
        Me.Label1 = New WelroRen.LabelEx()
        Me.Button3 = New WelroRen.ButtonEx()
        Me.Button2 = New WelroRen.ButtonEx()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.寸法名, Me.種類, Me.設計寸法, Me.最大公差, Me.最小公差, Me.公差率, Me.加工寸法})
        Me.ListView1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(12, 12)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(758, 305)
        Me.ListView1.TabIndex = 56
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        '寸法名
        '
        Me.寸法名.Text = "寸法名"
        Me.寸法名.Width = 200
        '
        '種類
        '
        Me.種類.Text = "種類"
        Me.種類.Width = 130
        '
        '設計寸法
        '
        Me.設計寸法.Text = "設計寸法"
        Me.設計寸法.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.設計寸法.Width = 80
        '
        '最大公差
        '
        Me.最大公差.Text = "最大公差"
        Me.最大公差.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.最大公差.Width = 80
        '
        '最小公差
        '
        Me.最小公差.Text = "最小公差"
        Me.最小公差.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.最小公差.Width = 80
        '
        '公差率
        '
        Me.公差率.Text = "公差率(%)"
        Me.公差率.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.公差率.Width = 80
        '
        '加工寸法
        '
        Me.加工寸法.Text = "加工寸法"
        Me.加工寸法.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.加工寸法.Width = 80
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumericUpDown1.Location = New System.Drawing.Point(260, 328)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(55, 25)
        Me.NumericUpDown1.TabIndex = 58
        Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpDown1.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(12, 329)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(175, 21)
        Me.CheckBox1.TabIndex = 57
        Me.CheckBox1.Text = "対象の寸法に公差率を表示"
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Visible = False
        '
        'Button4
        '
        Me.Button4.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button4.Location = New System.Drawing.Point(358, 323)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(150, 30)
        Me.Button4.TabIndex = 59
        Me.Button4.Text = "設計寸法に戻す"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(321, 330)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 17)
        Me.Label2.TabIndex = 63
        Me.Label2.Text = "%"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(207, 330)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 17)
        Me.Label1.TabIndex = 62
        Me.Label1.Text = "公差率"
        '
        'Button3
        '
        Me.Button3.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button3.Location = New System.Drawing.Point(514, 323)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(150, 30)
        Me.Button3.TabIndex = 60
        Me.Button3.Text = "加工寸法を適用"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button2.Location = New System.Drawing.Point(670, 323)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(100, 30)
        Me.Button2.TabIndex = 61
        Me.Button2.Text = "閉じる"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ToleranceConfigForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 363)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.ListView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ToleranceConfigForm"
        Me.ShowIcon = False
        Me.Text = "公差率適用モデル作成ツール"
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents 寸法名 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 種類 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 設計寸法 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 最大公差 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 最小公差 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 公差率 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 加工寸法 As System.Windows.Forms.ColumnHeader
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents CheckBox1 As CheckBoxEx
    Friend WithEvents Button4 As ButtonEx
    Friend WithEvents Label2 As LabelEx
    Friend WithEvents Label1 As LabelEx
    Friend WithEvents Button3 As ButtonEx
    Friend WithEvents Button2 As ButtonEx
End Class
